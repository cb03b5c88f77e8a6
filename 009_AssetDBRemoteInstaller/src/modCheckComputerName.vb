' Confirms that a machine reached at a given address carries the expected computer name. The name
' is cut to its first dot-separated label and compared with the local COMPUTERNAME; otherwise the
' remote registry's active computer name is read, with WMI used when that comes back empty. A
' match returns True, while a mismatch or lookup error raises an exception prefixed "Error in
' CheckComputerName".
Imports Microsoft.Win32
Imports System.Management

Module modCheckComputerName

    ''' <summary>
    ''' Worked case: Computer "pc01.corp.local" gives "PC01"; if the remote registry returns "pc01",
    ''' the upper-cased values match and the result is True. An empty short name falls past both
    ''' branches and returns the default False.
    ''' </summary>
    Function CheckComputerName(ByVal Computer As String, ByVal IPAddress As String) As Boolean
        Dim UpperComputerName As String
        Dim RemoteName As String

        ' This local comparison is not upper-cased, and any error here is ignored so the remote
        ' check still runs.
        Try
            ' Get the local computer name
            If SmallComputerName(Computer) = Environ("COMPUTERNAME") Then
                Return True
            End If
        Catch ex As Exception

        End Try

        Try

            ' Return true if they match
            UpperComputerName = UCase(SmallComputerName(Computer))

            If UpperComputerName.Length > 0 Then
                ' Connect to the computer and get the computer name from the registry
                RemoteName = ""
                ' For IPv6 the registry and WMI are reached by computer name, for IPv4 by the
                ' address itself.
                If InStr(IPAddress, ":") > 0 Then
                    ' An IPv6 address was provided
                    RemoteName = UCase(GetString(Computer, RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName"))
                    ' If it is empty, revert to WMI
                    If RemoteName.Length = 0 Then RemoteName = UCase(GetWMIComputerName(Computer))
                    If UpperComputerName = RemoteName Then
                        Return True
                    Else
                        ' Caught below and re-wrapped, so the caller's message carries both
                        ' prefixes.
                        Throw New Exception("Computer name does not match, name found : " & RemoteName)
                    End If

                Else
                    ' An IPv4 address was provided
                    RemoteName = UCase(GetString(IPAddress, RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName"))
                    ' If it is empty, revert to WMI
                    If RemoteName.Length = 0 Then RemoteName = UCase(GetWMIComputerName(IPAddress))
                    If UpperComputerName = RemoteName Then
                        Return True
                    Else
                        Throw New Exception("Computer name does not match, name found : " & RemoteName)
                    End If

                End If
            End If

        Catch ex As Exception
            Throw New Exception("Error in CheckComputerName : " & ex.Message)
        End Try
    End Function

    Private Function GetWMIComputerName(ByVal IPAddress As String) As String

        Dim ComputerName As String = ""

        ' Targets the Win32_ComputerSystem class in root\cimv2 on the given host.
        Dim objClass As New ManagementClass("\\" & IPAddress & "\root\cimv2:Win32_ComputerSystem")
        Dim obj As ManagementObject = Nothing

        Try
            ' With several instances the last Name wins; with none the empty string is returned.
            For Each obj In objClass.GetInstances
                ComputerName = obj("Name")
            Next
        Catch ex As Exception
            Throw New Exception("Error in GetWMIComputerName : " & ex.Message)
        Finally
            ' clean up
            If Not obj Is Nothing Then
                obj.Dispose()
            End If
            If Not objClass Is Nothing Then
                objClass.Dispose()
            End If
            obj = Nothing
            objClass = Nothing
        End Try

        Return ComputerName
    End Function

    ''' <summary>
    ''' Gets the small computer name from a FQDN value 
    ''' </summary>
    Function SmallComputerName(ByVal ComputerName As String) As String
        SmallComputerName = ""
        Try
            ' Keeps the text before the first dot: "host.example.com" gives "host"; a name without
            ' a dot is returned unchanged.
            If InStr(ComputerName, ".") > 0 Then
                Dim NameParts() As String = Split(ComputerName, ".")
                SmallComputerName = NameParts(0)
            Else
                SmallComputerName = ComputerName
            End If
        Catch ex As Exception
            Throw New Exception("Error in 'SmallComputerName' : " & ex.Message)
        End Try
    End Function

End Module
