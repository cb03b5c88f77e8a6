Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Diagnostics
Module modGetLoggedOnUser
    ''' <summary>
    ''' The result is kept in the function-name variable, starting as "". Each stage that finds a
    ''' name exits at once, so the first source to succeed wins.
    ''' </summary>
    Function GetUserName(ByVal Computer As String, ByVal IPAddress As String) As String

        GetUserName = ""

        Dim hku As RegistryKey
        Dim sSubKey() As String
        Dim subKey() As String

        Try

            'Try explorer process name - This works for Windows 8.1 with enhanced security
            Try
                ' An empty name becomes "." for the local machine, and the registry and WMI stages
                ' below receive the same value.
                If Computer = "" Then Computer = "."

                Dim Processes() As Process = Process.GetProcessesByName("explorer", Computer)
                ' No explorer process is taken to mean no interactive user, and none of the later
                ' sources are tried.
                If Processes.Length = 0 Then
                    GetUserName = ""
                    Exit Function
                End If

                GetUserName = GetProcessUserName(Computer, "explorer.exe")
                If GetUserName.Length > 0 Then
                    Exit Function
                End If
            Catch ex As Exception

            End Try


            ' Reached when the explorer lookup threw or gave no name. A Nothing result from
            ' GetProcessUserName also lands here, because its Length check throws.
            hku = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.Users, Computer)
            Dim Root As RegistryKey = hku.OpenSubKey("")
            sSubKey = Root.GetSubKeyNames

            For i As Integer = 0 To sSubKey.Length - 1
                ' .DEFAULT and the well-known SIDs for LocalSystem, LocalService and
                ' NetworkService are skipped, leaving user profiles.
                Select Case sSubKey(i).ToString
                    Case ".DEFAULT"
                    Case "S-1-5-18"
                    Case "S-1-5-19"
                    Case "S-1-5-20"
                    Case Else
                        ' Profile keys ending in "Classes", such as a SID followed by _Classes,
                        ' are skipped. A name shorter than seven characters makes Substring throw
                        ' into the outer handler.
                        If sSubKey(i).Substring(sSubKey(i).Length - 7) <> "Classes" Then

                            Try

                                ' The subkey names are not used; this only tests that the profile
                                ' has a Volatile Environment key. A missing key returns Nothing,
                                ' the call on it throws, and the Catch moves on to the next
                                ' profile.
                                subKey = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.Users, Computer).OpenSubKey(sSubKey(i) & "\Volatile Environment").GetSubKeyNames()
                                'Look in the winlogon registry - wont always be there after some logon

                                'Use this to try and find 'Out of the box' logged on user
                                Try
                                    ' The Winlogon values are machine-wide rather than per
                                    ' profile, and are used only when both domain and user are
                                    ' non-empty. Registry errors rethrown by modRegistry.GetString
                                    ' are swallowed.
                                    Dim Domain As String = modRegistry.GetString(Computer, RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultDomainName", False, "")
                                    If Domain.Length > 0 Then
                                        Dim User As String = modRegistry.GetString(Computer, RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultUserName", False, "")
                                        If User.Length > 0 Then
                                            GetUserName = Domain & "\" & User
                                            Erase sSubKey
                                            Erase subKey
                                            Exit Function
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                Try
                                    ' Falls back to the profile's own session values, again
                                    ' needing both parts non-empty.
                                    Dim Domain2 As String = modRegistry.GetString(Computer, RegistryHive.Users, sSubKey(i) & "\Volatile Environment", "USERDOMAIN", False, "")
                                    If Domain2.Length > 0 Then
                                        Dim User2 As String = modRegistry.GetString(Computer, RegistryHive.Users, sSubKey(i) & "\Volatile Environment", "USERNAME", False, "")
                                        If User2.Length > 0 Then
                                            GetUserName = Domain2 & "\" & User2
                                            Erase sSubKey
                                            Erase subKey
                                            Exit Function
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                'WMI to the rescue maybe

                                GetUserName = GetWMIUserName(Computer)
                                Erase sSubKey
                                Erase subKey
                                ' The loop ends after the first profile with a Volatile
                                ' Environment key, whatever WMI returned.
                                Exit Function

                            Catch ex As Exception

                            End Try

                        End If
                End Select
            Next

        Catch ex As Exception
            ' Only this exact access-denied message sends the search to WMI; any other outer
            ' failure leaves the result as "".
            If ex.Message = "Attempted to perform an unauthorized operation." Then
                'Try WMI
                GetUserName = GetWMIUserName(Computer)
            End If
        End Try

    End Function

    Private Function GetProcessUserName(ByVal Computer As String, ByVal Process As String) As String
        GetProcessUserName = ""

        Dim objWMIService As ManagementObjectSearcher = Nothing
        Dim objQuery As ObjectQuery = Nothing
        Dim oMs As ManagementScope = Nothing
        Dim oReturn As ManagementObject = Nothing

        Try

            objQuery = New ObjectQuery("Select * from Win32_Process Where Name = '" & Process & "'")
            oMs = New ManagementScope("\\" & Computer & "\root\cimv2")
            oMs.Connect()

            objWMIService = New ManagementObjectSearcher(oMs, objQuery)

            If objWMIService.Get().Count = 0 Then
                GetProcessUserName = Nothing
                Exit Function
            End If

            For Each oReturn In objWMIService.Get()
                Dim ownerInfo(1) As String
                ' GetOwner writes its out parameters back into the array, User into element 0 and
                ' Domain into element 1, hence the reversed order when joining.
                oReturn.InvokeMethod("GetOwner", ownerInfo)
                GetProcessUserName = ownerInfo(1) & "\" & ownerInfo(0)
                Exit Function
            Next

        Catch ex As Exception

        Finally
            If objWMIService IsNot Nothing Then
                objWMIService.Dispose()
            End If
            If oReturn IsNot Nothing Then
                oReturn.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads UserName from Win32_ComputerSystem, keeping the last instance's value. A failure, or a
    ''' null UserName, gives "".
    ''' </summary>
    Private Function GetWMIUserName(ByVal Computer As String) As String
        GetWMIUserName = ""
        Dim mCc As New ManagementClass("\\" & Computer & "\root\cimv2:Win32_ComputerSystem")
        Dim oItem As ManagementObject = Nothing

        Try

            For Each oItem In mCc.GetInstances
                GetWMIUserName = CStr(oItem("UserName"))
            Next

        Catch ex As Exception

        Finally
            If oItem IsNot Nothing Then
                oItem.Dispose()
            End If
            If mCc IsNot Nothing Then
                mCc.Dispose()
            End If

            oItem = Nothing
            mCc = Nothing
        End Try

        If GetWMIUserName Is Nothing Then
            GetWMIUserName = ""
        End If

    End Function

End Module
