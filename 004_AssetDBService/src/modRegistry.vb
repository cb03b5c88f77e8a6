' Reads and writes string values under a registry hive on a named machine through
' RemoteRegistryKey. GetString rethrows any failure wrapped with a "Registry Exception" prefix,
' while SaveString returns "" on success and the error text on failure.
Option Strict On
Option Explicit On

Imports Microsoft.Win32

Module modRegistry
    ''' <summary>
    ''' UseIPAddress picks whether IPAddress or Computer names the target. A missing key or a
    ''' missing value gives "".
    ''' </summary>
    Public Function GetString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal SubKey As String, ByVal Value As String, ByVal UseIPAddress As Boolean, ByVal IPAddress As String) As String

        Try

            Dim RegKey As RegistryKey
            If UseIPAddress Then
                RegKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, IPAddress).OpenSubKey(SubKey, False)
            Else
                RegKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer).OpenSubKey(SubKey, False)
            End If

            If Not RegKey Is Nothing Then
                GetString = CStr(RegKey.GetValue(Value, ""))
                RegKey.Close()
                Exit Function
            End If

            GetString = ""

        Catch ex As Exception

            Throw New Exception("Registry Exception : " & ex.Message)

        End Try

    End Function


    Function SaveString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal Subkey As String, ByVal KeyName As String, ByVal Value As String) As String
        Dim rk As RegistryKey
        Try

            ' CreateSubKey opens the key when it exists, and otherwise creates it along with any
            ' missing parents.
            rk = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer).CreateSubKey(Subkey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            rk.SetValue(KeyName, Value)
            rk.Close()

            Return ""

        Catch ex As Exception

            Return "Error setting registry key:" & ex.Message

        End Try

    End Function


End Module
