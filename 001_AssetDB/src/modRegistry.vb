Option Explicit On
Imports Microsoft.Win32

''' <summary>
''' Reads and writes registry values on a possibly remote computer and records failures in the
''' ErrorLog table. GetString, SaveString, SaveDWord and CheckRegistryAccess each open the remote
''' base key through RemoteRegistryKey, then a subkey. Errors are caught and written through
''' ReportScanError, which trims each field to a length limit and inserts a row with a millisecond
''' timestamp through SingleCommand.
''' </summary>
Module modRegistry
    ''' <summary>
    ''' No return type is declared, so the function returns Object. That is the stored value when
    ''' the subkey exists, or an empty string when the subkey or value is missing or an error
    ''' occurs.
    ''' </summary>
    Function GetString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal SubKey As String, ByVal Value As String, ByVal Scanning As Boolean)
        Dim Temp As Object
        Try

            Dim BaseKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            Dim KeyRef As RegistryKey
            KeyRef = BaseKey.OpenSubKey(SubKey, False)

            If Not KeyRef Is Nothing Then
                Temp = KeyRef.GetValue(Value, "")
                KeyRef.Close()
            Else
                Temp = ""
            End If

        Catch ex As Exception

            If Not Scanning Then
                ReportProgress("Unable to connected to registry on " & Computer & " : " & Err.Description, Color.Red)
                Temp = ""
            Else
                ' While scanning, null reference failures are recognized by their exact message
                ' text and are not logged. Every other error goes to ErrorLog, with the hive,
                ' subkey and value name as parameters.
                If Not Err.Description = "Object reference not set to an instance of an object." Then
                    ReportScanError("", Computer, "Registry Key Error", Err.Description, Hive.ToString & "\" & SubKey & ":" & Value)
                End If
                Temp = ""
            End If

        End Try
        Return Temp
    End Function

    Public Sub ReportScanError(ByVal Computer As String, ByVal IPAddress As String, ByVal Description As String, ByVal ErrorString As String, ByVal Parameters As String)
        On Error Resume Next
        ErrorString = RemoveLineFeed(ErrorString)
        ' Each field is cut below its limit. A 350-character computer name keeps its first 299
        ' characters, and over-long description, error or parameter text keeps its first 1999.
        If Computer.Length > 300 Then Computer = Computer.Substring(0, 299)
        If IPAddress.Length > 50 Then IPAddress = IPAddress.Substring(0, 49)
        If Description.Length > 2000 Then Description = Description.Substring(0, 1999)
        If ErrorString.Length > 2000 Then ErrorString = ErrorString.Substring(0, 1999)
        If Parameters.Length > 2000 Then Parameters = Parameters.Substring(0, 1999)

        SingleCommand("Insert into ErrorLog ([Time],[Computer],[IPAddress],[Error],[Description],[Parameters]) VALUES ('" & Format(Now, "yyyyMMdd HH:mm:ss:fff") & "','" & DoubleQuoteIt(Computer) & "','" & DoubleQuoteIt(IPAddress) & "','" & DoubleQuoteIt(Description) & "','" & DoubleQuoteIt(ErrorString) & "','" & DoubleQuoteIt(Parameters) & "')")
    End Sub

    Private Function RemoveLineFeed(ByVal Inny As String) As String
        On Error Resume Next
        ' Only CR LF pairs are removed; a lone line feed or carriage return stays in the text.
        RemoveLineFeed = Replace(Inny, vbCrLf, "")
    End Function

    Sub SaveString(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal Subkey As String, ByVal KeyName As String, ByVal Value As String)

        Try

            Dim BaseKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            Dim ObjRef As RegistryKey = BaseKey.CreateSubKey(Subkey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            ObjRef.SetValue(KeyName, Value)

        Catch

            ReportScanError("", "", "Error saving registry key", Err.Description, Hive.ToString & "\" & Subkey & ":" & KeyName)

        End Try

    End Sub

    Sub SaveDWord(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal Subkey As String, ByVal KeyName As String, ByVal Value As String)

        Try

            Dim BaseKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            Dim ObjRef As RegistryKey = BaseKey.CreateSubKey(Subkey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            ' For a DWORD, SetValue converts the string to a 32-bit integer. "42" is stored as 42,
            ' while text that is not a number throws and is logged instead.
            ObjRef.SetValue(KeyName, Value, RegistryValueKind.DWord)

        Catch

            ReportScanError("", "", "Error saving registry key", Err.Description, Hive.ToString & "\" & Subkey & ":" & KeyName)

        End Try

    End Sub

    Function CheckRegistryAccess(ByVal Computer As String) As Boolean
        Dim Key As String = "Software\Microsoft\Windows NT\CurrentVersion"
        Dim ObjKey As RegistryKey = Nothing
        Try

            ' The subkey is opened for writing, so success means the caller can write there, not
            ' only read. A missing key returns False without logging, while an exception such as
            ' denied access is logged.
            ObjKey = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Computer).OpenSubKey(Key, True)
            If ObjKey Is Nothing Then
                'registry access endabled = false
                Return False
            End If

            'registry access enabled = true
            Return True

        Catch ex As Exception
            'registry access endabled = false
            CheckRegistryAccess = False
            ReportScanError(Computer, "", "Unable to access registry", Err.Description, "")
        End Try
    End Function
End Module
