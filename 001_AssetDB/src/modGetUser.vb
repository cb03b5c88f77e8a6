Imports System
Imports Microsoft.Win32
Imports System.Net
Imports System.Data
Imports System.Text
Imports System.DirectoryServices
Imports System.Management
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Net.NetworkInformation


Module modGetUser

    Public Function GetUserName(ByVal Computer As String, ByVal IPAddress As String) As String
        Dim strPID As String
        Dim i As Integer
        Dim SIDS() As String
        Dim KeyNames() As String
        Dim strKey As String

        Dim sDomain As String
        Dim sUser As String

        Dim proc() As Process

        GetUserName = ""

        Try

            ' FIND LOGGED ON USER
            Try
                ' GET LOGGED ON USER BY EXPLORER.EXE
                ' IE. NORMALY THE FIRST USER IN
                proc = Process.GetProcessesByName("explorer", Computer)

                ' No explorer process is taken as no logged-on user, so "" is returned without
                ' touching the registry; if the process query itself fails, the registry scan
                ' still runs.
                If proc.Length = 0 Then
                    GetUserName = ""
                    Exit Function
                End If

            Catch ex As Exception
                ' DO NOTHING CONTINUE WITH USER ALLOCATION
                ' IF WE GET NO USERNAME BACK FROM EXPLORER
            End Try

            Dim key As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)

            Dim key1 As RegistryKey = key.OpenSubKey("")
            SIDS = key1.GetSubKeyNames()

            For i = 0 To SIDS.Length - 1
                strPID = SIDS(i).ToString

                ' .DEFAULT and the LocalSystem, LocalService and NetworkService SIDs are skipped,
                ' as are names ending in "Classes", which are per-user class hives rather than
                ' sessions.
                If strPID = ".DEFAULT" Then Continue For
                If strPID = "S-1-5-18" Then Continue For
                If strPID = "S-1-5-19" Then Continue For
                If strPID = "S-1-5-20" Then Continue For

                strKey = SIDS(i)
                If strKey.Substring(strKey.Length - 7) = "Classes" Then Continue For

                Try

                    Dim key2 As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)

                    ' OpenSubKey gives Nothing when the SID has no Volatile Environment key, so
                    ' the next line throws and the catch below moves on to the next SID; only the
                    ' first SID that has the key is used, since every path past here returns.
                    Dim key3 As RegistryKey = key2.OpenSubKey(SIDS(i) & "\Volatile Environment")
                    KeyNames = key3.GetSubKeyNames()

                    Try

                        ' GET DOMAIN\USERNAME
                        sDomain = modRegistry.GetString(Computer, RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultDomainName", False)
                        If sDomain.Length > 0 Then
                            sUser = modRegistry.GetString(Computer, RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultUserName", False)
                            If sUser.Length > 0 Then
                                GetUserName = sDomain & "\" & sUser

                                SIDS = Nothing
                                KeyNames = Nothing

                                Return (GetUserName)
                            End If
                        End If

                    Catch ex As Exception
                        ' DO NOTHING CONTINUE WITH USER ALLOCATION
                        ' IF WE GET NO USERNAME BACK FROM EXPLORER
                    End Try

                    Try
                        ' GET DOMAIN\USERNAME
                        sDomain = modRegistry.GetString(Computer, RegistryHive.Users, SIDS(i) & "\Volatile Environment", "USERDOMAIN", False)
                        If sDomain.Length > 0 Then
                            sUser = modRegistry.GetString(Computer, RegistryHive.Users, SIDS(i) & "\Volatile Environment", "USERNAME", False)
                            If sUser.Length > 0 Then
                                GetUserName = sDomain & "\" & sUser

                                SIDS = Nothing
                                KeyNames = Nothing

                                Return (GetUserName)
                            End If
                        End If

                    Catch ex As Exception
                        ' DO NOTHING CONTINUE WITH USER ALLOCATION
                        ' IF WE GET NO USERNAME BACK FROM EXPLORER
                    End Try

                    GetUserName = GetWMIUserName(Computer)

                    SIDS = Nothing
                    KeyNames = Nothing

                    Return (GetUserName)

                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception

            ' Only this exact message text leads to the WMI lookup; any other error leaves the
            ' result as "".
            If ex.Message = "Attempted to perform an unauthorized operation." Then
                GetUserName = GetWMIUserName(Computer)
            End If

        End Try

    End Function

    Private Function GetWMIUserName(ByVal Computer As String) As String

        GetWMIUserName = ""

        Dim theClass As ManagementClass = New ManagementClass("\\" & Computer & "\root\cimv2:Win32_ComputerSystem")
        Dim theObject As ManagementObject = Nothing

        Try
            For Each theObject In theClass.GetInstances
                ' Each instance overwrites the result, so the last one wins; a null UserName gives
                ' Nothing, which is turned into "" after the loop.
                GetWMIUserName = theObject("UserName")
            Next

        Catch ex As Exception

        Finally
            If theObject IsNot Nothing Then theObject.Dispose()
            If theClass IsNot Nothing Then theClass.Dispose()
            theObject = Nothing
            theClass = Nothing

        End Try

        If GetWMIUserName Is Nothing Then GetWMIUserName = ""

    End Function

End Module
