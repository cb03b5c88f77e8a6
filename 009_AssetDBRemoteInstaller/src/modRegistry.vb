' Reads one string value from a registry hive on a given computer, opening the subkey read-only; a
' missing subkey or value gives an empty string.
Imports System.Management
Imports Microsoft.Win32

Module modRegistry

    Public Function GetString(ByVal Computer As String, ByVal Hive As Microsoft.Win32.RegistryHive, ByVal SubKey As String, ByVal Value As String)
        Try
            Dim ThisKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            ThisKey = ThisKey.OpenSubKey(SubKey, False)
            If Not ThisKey Is Nothing Then
                GetString = ThisKey.GetValue(Value, "")
                ThisKey.Close()
            Else
                GetString = ""
            End If
        Catch Ex As Exception
            ' Any failure is rethrown with its message prefixed "Registry Exception : ".
            Dim myExcept As New Exception("Registry Exception : " & Ex.Message)
            Throw myExcept
        End Try
    End Function

End Module
