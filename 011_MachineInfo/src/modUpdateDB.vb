' Writes one machine scan into the Asset table, keyed by the Computer column. UpdateDB first runs
' CheckLengths, which replaces Nothing fields with empty strings and cuts each one to a fixed
' width. It then runs CheckAllChanged, which reads the stored row and appends a dated note to the
' History column for each compared field whose value differs, and only then overwrites the row
' with one UPDATE. Each History note is sent through AssetCommand as a full replacement of
' History, built on the value AssetHistory reads back at that moment. Option Strict Off allows the
' implicit conversions used below, such as concatenating the ExecuteScalar result.
Option Strict Off
Option Explicit On

Module modUpdateDB

#Region "Check for difference from scan to SQL"
    ''' <summary>
    ''' Compares fifteen stored columns with the scan. Processor2 to 4, UserName, IP Address, the
    ''' free-memory figures and the other columns are overwritten by UpdateDB without any History
    ''' note. Only the first row read is used. Any exception, including one from a single field
    ''' check, is swallowed and ends the remaining checks, and Finally still closes the reader.
    ''' </summary>
    Private Sub CheckAllChanged(ByVal Scan As ScanDetails)
        Dim rsDB As SqlClient.SqlDataReader = Nothing
        Try
            rsDB = GetSQLDataReader("Select * from Asset where Computer='" & DoubleQuoteIt(Scan.Computer) & "'")
            ' The checks run only when SafeDataReader accepts the reader; otherwise no note is
            ' written.
            If SafeDataReader(rsDB) Then
                rsDB.Read()
                CheckChangedString(SafeDataItem(rsDB, "Manufacturer"), Scan.Manufacturer, "Manufacturer changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Model"), Scan.Model, "Model changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Domain"), Scan.Domain, "Domain changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Boot Device"), Scan.BootDevice, "Boot Device changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Description"), Scan.Description, "Description changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "OS"), Scan.OperatingSystem, "Operating System changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Service Pack"), Scan.ServicePack, "Service Pack changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "OS Version"), Scan.OSVersion, "OS Version changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Processor1"), Scan.Processor1, "Processor changed ", Scan)
                ' Physical Memory is compared as text, so the stored value must equal CStr of the
                ' number exactly, e.g. "4096" against 4096, or a change is logged.
                CheckChangedString(SafeDataItem(rsDB, "Physical Memory"), CStr(Scan.PhysicalMemory), "Physical Memory changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Country Code"), Scan.CountryCode, "Country Code changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Windows Directory"), Scan.WindowsDirectory, "Windows Directory changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "BIOS"), Scan.BIOS, "BIOS changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "Version"), Scan.BIOSVersion, "BIOS Version changed ", Scan)
                CheckChangedString(SafeDataItem(rsDB, "SerialNum"), Scan.BIOSSerialNumber, "BIOS Serial Number changed ", Scan)
            End If
        Catch ex As Exception
        Finally
            If Not rsDB Is Nothing Then rsDB.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Numeric counterpart of CheckChangedString: equal values write nothing, a Current of 0 is
    ''' recorded as "To nothing", and otherwise the note reads from the stored value To the new one.
    ''' Str formats DB with a leading space for non-negative numbers, while Current is concatenated
    ''' in its default string form.
    ''' </summary>
    Private Sub CheckChangedNumber(ByVal DB As Double, ByVal Current As Double, ByVal WhatItIs As String, ByVal Scan As ScanDetails)
        Dim s As String
        If DB = Current Then Exit Sub
        If DB = "" Then
            s = "Update Asset Set History ='" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from nothing to " & Current & "^") & "' WHERE Computer='" & DoubleQuoteIt(Scan.Computer) & "'"
        ElseIf Current = 0 Then
            s = "Update Asset Set History ='" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from " & Str(DB) & " To nothing^") & "' WHERE Computer='" & DoubleQuoteIt(Scan.Computer) & "'"
        Else
            s = "Update Asset Set History ='" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from " & Str(DB) & " To " & Current & "^") & "' WHERE Computer='" & DoubleQuoteIt(Scan.Computer) & "'"
        End If
        AssetCommand(s, Scan)
    End Sub

    Private Sub CheckChangedString(ByVal DB As String, ByVal Current As String, ByVal WhatItIs As String, ByVal Scan As ScanDetails)
        Dim s As String
        ' A stored value starting with "^" turns off history for that field, because the check
        ' exits before comparing. Testing Length first keeps Substring from throwing on an empty
        ' string. DB must not be Nothing, or Length throws and the caller's Catch ends its checks.
        If DB.Length > 0 AndAlso DB.Substring(0, 1) = "^" Then Exit Sub
        ' Two empty strings return here, so the branches below always see at most one empty side.
        If DB = Current Then Exit Sub
        ' Debug.Print is compiled only into builds with DEBUG defined, so release builds skip this
        ' output.
        Debug.Print(DB)
        If DB.Length = 0 Then
            ' The new History is AssetHistory(Scan) with one entry appended, shaped
            ' "yyyy-MM-dd~Model changed from nothing To X^". WhatItIs ends in a space so the words
            ' join, and "^" closes each entry.
            s = "Update Asset Set History = '" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from nothing To " & Current & "^") & "' where computer ='" & DoubleQuoteIt(Scan.Computer) & "'"
        ElseIf Current = "" Then
            ' Current is empty while DB is not, e.g. a Domain of "A1" now blank appends
            ' "yyyy-MM-dd~Domain changed from A1 To nothing^".
            s = "Update Asset Set History ='" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from " & DB & " To nothing^") & "' where computer ='" & DoubleQuoteIt(Scan.Computer) & "'"
        Else
            ' Both sides hold text and differ, e.g. DB "A1" and Current "B2" for Model append
            ' "yyyy-MM-dd~Model changed from A1 To B2^" after the existing History.
            s = "Update Asset Set History ='" & DoubleQuoteIt(AssetHistory(Scan) & Format(Now, "yyyy-MM-dd") & "~" & WhatItIs & "from " & DB & " To " & Current & "^") & "' where computer ='" & DoubleQuoteIt(Scan.Computer) & "'"
        End If
        ' The next field's call reads History afresh through AssetHistory rather than reusing this
        ' string.
        AssetCommand(s, Scan)
    End Sub

    ''' <summary>
    ''' The History stored now, so each note is appended to the notes written before it.
    ''' </summary>
    Private Function AssetHistory(ByVal Scan As ScanDetails) As String
        ' Opens its own connection on each call; Using disposes both the command and the
        ' connection even when ExecuteScalar throws.
        Using Conn As SqlClient.SqlConnection = OpenDatabaseConnection(), Cmd As New SqlClient.SqlCommand("Select History from Asset where Computer = @Computer", Conn)
            Cmd.Parameters.AddWithValue("@Computer", Scan.Computer)
            ' ExecuteScalar gives Nothing when no row matches, and a null column comes back as
            ' DBNull; appending an empty string turns either into an empty string, so the caller
            ' starts a fresh History.
            Return Cmd.ExecuteScalar() & ""
        End Using
    End Function

#End Region
#Region "Update DB Routines"

    ''' <summary>
    ''' Nothing fields must be replaced before the truncation block, because Length on Nothing would
    ''' throw. Widths differ per field: 5 for CountryCode, 30 for WindowsDirectory, OSSerial and
    ''' NetMac, 80 for OperatingSystem and the three card fields, 100 for the processors, and 50 for
    ''' the rest. Computer and Printers are neither defaulted nor cut. Callers must use the returned
    ''' value.
    ''' </summary>
    Public Function CheckLengths(ByVal Scan As ScanDetails) As ScanDetails
        ' On Error Resume Next skips any failing line so the remaining fields are still processed.
        On Error Resume Next
        If Scan.Manufacturer Is Nothing Then Scan.Manufacturer = ""
        If Scan.Model Is Nothing Then Scan.Model = ""
        If Scan.Domain Is Nothing Then Scan.Domain = ""
        If Scan.BootDevice Is Nothing Then Scan.BootDevice = ""
        If Scan.Description Is Nothing Then Scan.Description = ""
        If Scan.OperatingSystem Is Nothing Then Scan.OperatingSystem = ""
        If Scan.ServicePack Is Nothing Then Scan.ServicePack = ""
        If Scan.OSVersion Is Nothing Then Scan.OSVersion = ""
        If Scan.Processor1 Is Nothing Then Scan.Processor1 = ""
        If Scan.Processor2 Is Nothing Then Scan.Processor2 = ""
        If Scan.Processor3 Is Nothing Then Scan.Processor3 = ""
        If Scan.Processor4 Is Nothing Then Scan.Processor4 = ""
        If Scan.CountryCode Is Nothing Then Scan.CountryCode = ""
        If Scan.WindowsDirectory Is Nothing Then Scan.WindowsDirectory = ""
        If Scan.BIOS Is Nothing Then Scan.BIOS = ""
        If Scan.BIOSVersion Is Nothing Then Scan.BIOSVersion = ""
        If Scan.BIOSSerialNumber Is Nothing Then Scan.BIOSSerialNumber = ""
        If Scan.UserName Is Nothing Then Scan.UserName = ""
        If Scan.IPAddress Is Nothing Then Scan.IPAddress = ""
        If Scan.OSSerial Is Nothing Then Scan.OSSerial = ""
        If Scan.NetMac Is Nothing Then Scan.NetMac = ""
        If Scan.SoundCard Is Nothing Then Scan.SoundCard = ""
        If Scan.VideoCard Is Nothing Then Scan.VideoCard = ""
        If Scan.Monitor Is Nothing Then Scan.Monitor = ""
        If Scan.NetCard Is Nothing Then Scan.NetCard = ""
        If Scan.Manufacturer.Length > 50 Then Scan.Manufacturer = Scan.Manufacturer.Substring(0, 50)
        ' Example: a 60-character Model keeps its first 50 characters; a value of exactly 50 is
        ' left as it is.
        If Scan.Model.Length > 50 Then Scan.Model = Scan.Model.Substring(0, 50)
        If Scan.Domain.Length > 50 Then Scan.Domain = Scan.Domain.Substring(0, 50)
        If Scan.BootDevice.Length > 50 Then Scan.BootDevice = Scan.BootDevice.Substring(0, 50)
        If Scan.Description.Length > 50 Then Scan.Description = Scan.Description.Substring(0, 50)
        If Scan.OperatingSystem.Length > 80 Then Scan.OperatingSystem = Scan.OperatingSystem.Substring(0, 80)
        If Scan.ServicePack.Length > 50 Then Scan.ServicePack = Scan.ServicePack.Substring(0, 50)
        If Scan.OSVersion.Length > 50 Then Scan.OSVersion = Scan.OSVersion.Substring(0, 50)
        If Scan.Processor1.Length > 100 Then Scan.Processor1 = Scan.Processor1.Substring(0, 100)
        If Scan.Processor2.Length > 100 Then Scan.Processor2 = Scan.Processor2.Substring(0, 100)
        If Scan.Processor3.Length > 100 Then Scan.Processor3 = Scan.Processor3.Substring(0, 100)
        If Scan.Processor4.Length > 100 Then Scan.Processor4 = Scan.Processor4.Substring(0, 100)
        If Scan.CountryCode.Length > 5 Then Scan.CountryCode = Scan.CountryCode.Substring(0, 5)
        If Scan.WindowsDirectory.Length > 30 Then Scan.WindowsDirectory = Scan.WindowsDirectory.Substring(0, 30)
        If Scan.BIOS.Length > 50 Then Scan.BIOS = Scan.BIOS.Substring(0, 50)
        If Scan.BIOSVersion.Length > 50 Then Scan.BIOSVersion = Scan.BIOSVersion.Substring(0, 50)
        If Scan.BIOSSerialNumber.Length > 50 Then Scan.BIOSSerialNumber = Scan.BIOSSerialNumber.Substring(0, 50)
        If Scan.UserName.Length > 50 Then Scan.UserName = Scan.UserName.Substring(0, 50)
        If Scan.IPAddress.Length > 50 Then Scan.IPAddress = Scan.IPAddress.Substring(0, 50)
        If Scan.OSSerial.Length > 30 Then Scan.OSSerial = Scan.OSSerial.Substring(0, 30)
        If Scan.NetMac.Length > 30 Then Scan.NetMac = Scan.NetMac.Substring(0, 30)
        If Scan.SoundCard.Length > 80 Then Scan.SoundCard = Scan.SoundCard.Substring(0, 80)
        If Scan.VideoCard.Length > 80 Then Scan.VideoCard = Scan.VideoCard.Substring(0, 80)
        If Scan.Monitor.Length > 50 Then Scan.Monitor = Scan.Monitor.Substring(0, 50)
        If Scan.NetCard.Length > 80 Then Scan.NetCard = Scan.NetCard.Substring(0, 80)
        Return Scan
    End Function

    ''' <summary>
    ''' Writes one scan: cleans the values, logs History notes against the row as it is stored now,
    ''' then overwrites the row.
    ''' </summary>
    Public Sub UpdateDB(ByVal Scan As ScanDetails)
        On Error Resume Next
        Dim WorkingString As New Text.StringBuilder
        ' Truncating before CheckAllChanged makes the comparison use the same cut values that this
        ' UPDATE stores, so an over-long field does not differ from its stored copy on every scan.
        Scan = CheckLengths(Scan)
        ' Must run before the UPDATE below, while the row still holds the previous values;
        ' afterward every field would match and no note would be written.
        CheckAllChanged(Scan)
        WorkingString.Append("Update Asset Set ")
        WorkingString.Append("[Manufacturer] ='" & DoubleQuoteIt(Scan.Manufacturer) & "',")
        WorkingString.Append("[Model] ='" & DoubleQuoteIt(Scan.Model) & "',")
        WorkingString.Append("[Domain] ='" & DoubleQuoteIt(Scan.Domain) & "',")
        WorkingString.Append("[Boot Device] ='" & DoubleQuoteIt(Scan.BootDevice) & "',")
        WorkingString.Append("[Description] ='" & DoubleQuoteIt(Scan.Description) & "',")
        WorkingString.Append("[OS] ='" & DoubleQuoteIt(Scan.OperatingSystem) & "',")
        WorkingString.Append("[Service Pack] ='" & DoubleQuoteIt(Scan.ServicePack) & "',")
        WorkingString.Append("[OS Version] ='" & DoubleQuoteIt(Scan.OSVersion) & "',")
        WorkingString.Append("[Processor1] ='" & DoubleQuoteIt(Scan.Processor1) & "',")
        ' Numeric values are converted with CStr and sent as quoted text, like the string columns.
        WorkingString.Append("[Proc1 Speed] ='" & DoubleQuoteIt(CStr(Scan.Processor1Speed)) & "',")
        WorkingString.Append("[CoreCount] ='" & DoubleQuoteIt(CStr(Scan.CoreCount)) & "',")
        WorkingString.Append("[Physical Memory] ='" & DoubleQuoteIt(CStr(Scan.PhysicalMemory)) & "',")
        WorkingString.Append("[Free Physical Mem] ='" & DoubleQuoteIt(CStr(Scan.FreePhysicalMemory)) & "',")
        WorkingString.Append("[Free Paging Space] ='" & DoubleQuoteIt(CStr(Scan.FreeSpaceInPagingFiles)) & "',")
        WorkingString.Append("[Free Virtual Memory] ='" & DoubleQuoteIt(CStr(Scan.FreeVirtualMemory)) & "',")
        WorkingString.Append("[Country Code] ='" & DoubleQuoteIt(Scan.CountryCode) & "',")
        WorkingString.Append("[Windows Directory] ='" & DoubleQuoteIt(Scan.WindowsDirectory) & "',")
        WorkingString.Append("[BIOS] ='" & DoubleQuoteIt(Scan.BIOS) & "',")
        WorkingString.Append("[Version] ='" & DoubleQuoteIt(Scan.BIOSVersion) & "',")
        WorkingString.Append("[SerialNum] ='" & DoubleQuoteIt(Scan.BIOSSerialNumber) & "',")
        ' Updated gets the local time in "yyyyMMdd HH:mm:ss" form, with no separators in the date
        ' part.
        WorkingString.Append("[Updated] ='" & Format(Now, "yyyyMMdd HH:mm:ss") & "',")
        WorkingString.Append("[LoggedOn] ='" & DoubleQuoteIt(Scan.UserName) & "',")
        WorkingString.Append("[IP Address] ='" & DoubleQuoteIt(Scan.IPAddress) & "',")
        WorkingString.Append("[OSSerial] ='" & DoubleQuoteIt(Scan.OSSerial) & "',")
        WorkingString.Append("[NetMac] ='" & DoubleQuoteIt(Scan.NetMac) & "',")
        WorkingString.Append("[Printers] ='" & DoubleQuoteIt(Scan.Printers) & "',")
        WorkingString.Append("[SoundCard] ='" & DoubleQuoteIt(Scan.SoundCard) & "',")
        WorkingString.Append("[VideoCard] ='" & DoubleQuoteIt(Scan.VideoCard) & "',")
        WorkingString.Append("[Monitor] ='" & DoubleQuoteIt(Scan.Monitor) & "',")
        ' The last column ends with a space instead of a comma so the WHERE clause follows valid
        ' SET syntax.
        WorkingString.Append("[NetCard] ='" & DoubleQuoteIt(Scan.NetCard) & "' ")
        WorkingString.Append("WHERE Computer ='" & DoubleQuoteIt(Scan.Computer) & "'")

        ' Under On Error Resume Next, an error raised here is skipped, and History notes already
        ' sent by CheckAllChanged stay in place.
        AssetCommand(WorkingString.ToString, Scan)
        WorkingString.Length = 0
        WorkingString = Nothing
    End Sub
#End Region

End Module
