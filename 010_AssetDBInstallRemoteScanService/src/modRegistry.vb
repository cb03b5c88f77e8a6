' Reads and writes string and DWORD values in the registry of a named remote computer, and checks
' whether the remote registry can be opened for writing. Failures are turned into rows of an
' ErrorLog table through ReportScanError. That routine builds an INSERT whose text values pass
' through DoubleQuoteIt and runs it with SingleCommand from modSQL. Reads return "" instead of
' failing.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports LVB = AssetDB___Install_Remote_Scan_Service.My.MySettings

Module modRegistry

    ''' <summary>
    ''' Has no declared return type, so it returns Object. It yields "" when the subkey is missing,
    ''' when the value is missing, or on any exception.
    ''' </summary>
    Public Function GetString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal SubKey As String, ByVal Value As String, ByVal Scanning As Boolean)

        Try

            Dim Result, Registry As Microsoft.Win32.RegistryKey

            Registry = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)

            ' This is a read-only open, and it returns Nothing rather than throwing when the
            ' subkey does not exist.
            Result = Registry.OpenSubKey(SubKey, False)

            If Not Result Is Nothing Then
                ' The "" default covers a subkey that exists without the named value.
                GetString = Result.GetValue(Value, "")
                Result.Close()
            Else
                GetString = ""
            End If

        Catch ex As Exception
            Debug.Print(Err.Description)
            ' Scanning decides only whether the failure is logged; either way the result is "".
            If Scanning = False Then
                GetString = ""
            Else
                ' Null-reference errors are never logged.
                If Not Err.Description = "Object reference not set to an instance of an object." Then
                    ' The logged parameters read like "LocalMachine\Software\X:Version", because
                    ' Hive.ToString gives the enum name.
                    Call ReportScanError(Computer, "", "Registry Key Error", Err.Description, Hive.ToString & "\" & SubKey & ":" & Value)
                End If
                GetString = ""
            End If
        End Try

    End Function
    ''' <summary>
    ''' Errors inside are ignored, so logging never throws back to the caller. Over-long fields are
    ''' cut to the limit of their column.
    ''' </summary>
    Public Sub ReportScanError(ByVal Computer As String, ByVal IPAddress As String, ByVal Description As String, ByVal ErrorString As String, ByVal Parameters As String)
        On Error Resume Next
        ' Only CR+LF pairs are removed, so a lone LF or CR stays in the stored message.
        ErrorString = RemoveLineFeed(ErrorString)
        ' For example, a 350-character computer name is stored as its first 300 characters, and an
        ' empty string passes through unchanged.
        If Computer.Length > 300 Then Computer = Computer.Substring(0, 300)
        If IPAddress.Length > 50 Then IPAddress = IPAddress.Substring(0, 50)
        If Description.Length > 2000 Then Description = Description.Substring(0, 2000)
        If ErrorString.Length > 2000 Then ErrorString = ErrorString.Substring(0, 2000)
        If Parameters.Length > 2000 Then Parameters = Parameters.Substring(0, 2000)
        ' The Description argument goes to the [Error] column and ErrorString goes to
        ' [Description]. Time carries milliseconds, as in "20240101 13:05:09:123". The string
        ' SingleCommand returns is discarded.
        Call SingleCommand("Insert into ErrorLog ([Time],[Computer],[IPAddress],[Error],[Description],[Parameters]) VALUES ('" & Format(Now, "yyyyMMdd HH:mm:ss:fff") & "','" & DoubleQuoteIt(Computer) & "','" & DoubleQuoteIt(IPAddress) & "','" & DoubleQuoteIt(Description) & "','" & DoubleQuoteIt(ErrorString) & "','" & DoubleQuoteIt(Parameters) & "')")
    End Sub
    ''' <summary>
    ''' Used only to keep an error message on one line before it is stored.
    ''' </summary>
    Private Function RemoveLineFeed(ByVal Inny As String) As String
        On Error Resume Next
        RemoveLineFeed = Replace(Inny, vbCrLf, "")
    End Function

    ''' <summary>
    ''' CreateSubKey opens the subkey if it exists and creates it if not, so the value is written
    ''' either way, as a string kind. Failures are logged with an empty computer name.
    ''' </summary>
    Public Sub SaveString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal Subkey As String, ByVal KeyName As String, ByVal Value As String)

        Try
            Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            regkey = regkey.CreateSubKey(Subkey, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            regkey.SetValue(KeyName, Value)
        Catch ex As Exception
            Call ReportScanError("", "", "Error saving registry key", Err.Description, Hive.ToString & "\" & Subkey & ":" & KeyName)
        End Try

    End Sub

    ''' <summary>
    ''' Value arrives as a string and SetValue converts it to a DWORD. Text that cannot become a
    ''' 32-bit integer throws and is logged like any other failure.
    ''' </summary>
    Public Sub SaveDWord(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal Subkey As String, ByVal KeyName As String, ByVal Value As String)

        Try
            Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            regkey = regkey.CreateSubKey(Subkey, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            regkey.SetValue(KeyName, Value, Microsoft.Win32.RegistryValueKind.DWord)
        Catch ex As Exception
            Call ReportScanError("", "", "Error saving registry key", Err.Description, Hive.ToString & "\" & Subkey & ":" & KeyName)
        End Try

    End Sub

    Public Function CheckRegistryAccess(ByVal Computer As String) As Boolean

        'This routine is required and used to verify that the software can access the registry on the remote PC
        'It checks to see that the account can access the registry on the remote PC

        Dim sKeyName As String = "Software\Microsoft\Windows NT\CurrentVersion"
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing

        Try

            ' Opening the subkey writable makes an account with read-only rights fail here, either
            ' as Nothing or as an exception.
            regKey = RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Computer).OpenSubKey(sKeyName, True)
            If regKey Is Nothing Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            ' Only the exception path is logged; a Nothing result returns False silently.
            CheckRegistryAccess = False
            Call ReportScanError(Computer, "", "Unable to access registry", Err.Description, "")
        End Try

    End Function
    ''' <summary>
    ''' Doubling apostrophes keeps them inside a SQL literal, so "it's" becomes "it''s". Returns
    ''' Object.
    ''' </summary>
    Public Function DoubleQuoteIt(ByVal Inny As String)
        On Error Resume Next
        DoubleQuoteIt = Replace(Inny, "'", "''")
    End Function

End Module
