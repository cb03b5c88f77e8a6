' Reads the proxy settings of a user session on a remote computer and shows them on Formx.
' CheckUsersProxySettings walks the SID subkeys of the remote HKEY_USERS hive. It keeps those that
' KeyExists finds with a Volatile Environment subkey, and reads three Internet Settings values for
' each through GetString. Every registry failure is swallowed, so the labels keep their previous
' text when nothing is read.
Imports System
Imports Microsoft.Win32
Imports System.Data
Imports System.DirectoryServices
Imports System.Management
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Net.NetworkInformation


Module modCheckLoggedOnUsersProxySettings

    Public Sub CheckUsersProxySettings(ByVal Computer As String)
        Dim objHKU As RegistryKey
        Dim arrSubkeys() As String

        Try
            ' GET THE USERS SID
            objHKU = RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
            arrSubkeys = objHKU.GetSubKeyNames()
            For Each subkey As String In arrSubkeys

                ' Names of 20 characters or fewer, such as ".DEFAULT" or "S-1-5-18" (8
                ' characters), are passed over, so only long per-user SIDs remain; this also keeps
                ' the Substring below in range.
                If subkey.Length <= 20 Then Continue For

                If subkey.Substring(subkey.Length - 8) = "_Classes" Then Continue For

                ' If more than one matching SID has this key, the labels end up holding the last
                ' one's values.
                If KeyExists(Computer, subkey, "Volatile Environment") Then

                    Formx.lblProxyServer.Text = GetString(Computer, RegistryHive.Users, subkey & "\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyServer")
                    Formx.lblProxyEnabled.Text = GetString(Computer, RegistryHive.Users, subkey & "\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyEnable")
                    Formx.lblProxyBypass.Text = GetString(Computer, RegistryHive.Users, subkey & "\Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyOverride")
                    Formx.ToolTip.SetToolTip(Formx.lblProxyBypass, Formx.lblProxyBypass.Text)

                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    Private Function KeyExists(ByVal Computer As String, ByVal User As String, ByVal Name As String) As Boolean

        Dim objSubKey As RegistryKey = Nothing

        Try

            objSubKey = RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer).OpenSubKey(User & "\" & Name, False)
            If objSubKey IsNot Nothing Then
                Return True
            End If

        Catch ex As Exception

        Finally
            If objSubKey IsNot Nothing Then objSubKey.Close()
        End Try

    End Function

    Private Function GetString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal SubKey As String, ByVal Value As String) As String

        Dim objSubkey As RegistryKey
        Dim strValue As String = ""

        Try
            objSubkey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer).OpenSubKey(SubKey, False)
            If objSubkey IsNot Nothing Then

                ' ProxyEnable is normally a DWORD, so the Integer returned here is converted to
                ' text (1 becomes "1"); a missing value gives the "" default.
                strValue = objSubkey.GetValue(Value, "")
                objSubkey.Close()
                Return strValue

            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try

    End Function

End Module
