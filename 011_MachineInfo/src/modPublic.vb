' Holds state and helpers shared across the scanning code: progress counters and completion flags,
' SQL quoting, name cleanup, version comparison, Active Directory lookup and per-computer debug
' logging. AddProgress updates MainProgress or SoftwareProgress and hands the figure to ProgRep,
' which sends it as comma-separated text to the window whose handle is in ListWindows.
' ListWindows, ComputerNumber and the completion flags are module-level, so they must be set
' before progress is reported. DebugOut builds one HTML file per computer under the temp folder,
' adding a table row on each call.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32

Module modPublic
    Public ProgressBar As New ProgressBar
    Public Percent As Double
    ''' <summary>
    ''' MainProgress and SoftwareProgress are percentages that AddProgress raises and caps;
    ''' MainComplete and SoftwareComplete are sent with every progress report.
    ''' </summary>
    Public MainProgress As Double
    Public SoftwareProgress As Double
    Public ListWindows As Integer
    Public ComputerNumber As Integer
    Public MainComplete As Boolean
    Public SoftwareComplete As Boolean
    Public SoftwareInstallComplete As Boolean
    ''' <summary>
    ''' The standard Windows message that sets a window's text, used here to carry progress to
    ''' another window.
    ''' </summary>
    Private Const WM_SETTEXT As Short = &HC
    Public DebugMI As Boolean
    ''' <summary>
    ''' Ten free-text fields grouped for debug output.
    ''' </summary>
    Public Structure x10FieldDebugArray
        Public Field1 As String
        Public Field2 As String
        Public Field3 As String
        Public Field4 As String
        Public Field5 As String
        Public Field6 As String
        Public Field7 As String
        Public Field8 As String
        Public Field9 As String
        Public Field10 As String
    End Structure


    Public SQLConnectString As String

    Public ConnectString As String

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal Msg As Integer, ByRef wParam As Integer, ByRef lpWindowName As String) As Integer
    ''' <summary>
    ''' The first call for a computer creates the file and writes the page head, styles and an open
    ''' table; every call, the first included, then reopens it in append mode and adds one row.
    ''' Errors are ignored, so logging never interrupts a scan.
    ''' </summary>
    Public Sub DebugOut(ByVal Computer As String, ByVal OutText As String)
        On Error Resume Next
        Dim DebugOut As IO.StreamWriter
        IO.Directory.CreateDirectory(IO.Path.GetTempPath & "\CSAssetDB")
        Dim DBPath As String = IO.Path.GetTempPath & "\CSAssetDB\"
        ' Checking for the file first means the header is written only once per computer for as
        ' long as the file remains in the temp folder.
        If IO.File.Exists(DBPath & Computer & ".html") = False Then
            DebugOut = New IO.StreamWriter(DBPath & Computer & ".html", True)
            DebugOut.Write("<HTML>")
            DebugOut.WriteLine()
            DebugOut.Write("<HEAD>")
            DebugOut.WriteLine()

            DebugOut.Write("<style type=" & Chr(34) & "text/css" & Chr(34) & ">BODY { background-color: #f2f2ff;}</style>")
            DebugOut.WriteLine()

            DebugOut.Write("<style type=" & Chr(34) & "text/css" & Chr(34) & ">TABLE{font-size: 12px;font-family: verdana;background-color: #fffff0;border-width: 2px 1px 1px 1px;border-color: #2222ff;}</style>")
            DebugOut.WriteLine()

            DebugOut.Write("<style type=" & Chr(34) & "text/css" & Chr(34) & ">TD{font-size: 12px;font-family: verdana;background-color: #fffff0;border-width: 0px 0px 1px 1px;border-color: #9999ff;}</style>")
            DebugOut.WriteLine()

            DebugOut.Write("<style type=" & Chr(34) & "text/css" & Chr(34) & "><!--" & ".th " & " {color: #006699; font-size: 12px; font-weight : bold;background-color: #E3B181;}-->" & "</style>")
            DebugOut.WriteLine()

            DebugOut.Write("<TITLE>" & "AssetDB - Debug MI" & "</TITLE></HEAD>")
            DebugOut.WriteLine()

            DebugOut.Write("</HEAD>")
            DebugOut.WriteLine()

            DebugOut.Write("<BODY>")
            DebugOut.WriteLine()

            DebugOut.Write("<Table border=1 width=99%>")
            DebugOut.WriteLine()

            DebugOut.Close()
            DebugOut.Dispose()
            DebugOut = Nothing
        End If

        DebugOut = New IO.StreamWriter(DBPath & Computer & ".html", True)
        ' OutText goes into the cell as given, so any markup in it is rendered as HTML.
        DebugOut.Write("<TR><TD>" & OutText & "</TD></TR>")
        DebugOut.WriteLine()
        DebugOut.Close()
        DebugOut.Dispose()
        DebugOut = Nothing

    End Sub
    ''' <summary>
    ''' Does nothing when ListWindows is 0, so progress is only sent once a target window handle has
    ''' been stored.
    ''' </summary>
    Public Sub ProgRep(ByRef ListWindows As Integer, ByRef Computer As String, ByRef Progress As String, ByRef ComputerNumber As Short, ByVal ScanType As Integer)
        On Error Resume Next
        If ListWindows = 0 Then Exit Sub
        Dim ret As Integer
        Dim lpWindowName As String
        Dim wParam As Integer

        wParam = ListWindows
        ret = WM_SETTEXT
        ' The message text is computer, progress, computer number, scan type and the two
        ' completion flags, for example "PC01, 45,3,1,False,False".
        lpWindowName = Computer & "," & Progress & "," & CStr(ComputerNumber) & "," & ScanType & "," & MainComplete & "," & SoftwareComplete
        SendMessage(wParam, ret, 0, lpWindowName)
    End Sub


    ''' <summary>
    ''' Searches the domain's directory for a computer object whose account name matches and returns
    ''' its Location attribute, or "" when nothing is found or the search fails.
    ''' </summary>
    Public Function GetComputerLocation(ByVal Domain As String, ByVal Computer As String) As String
        Dim ADEntry As DirectoryServices.DirectoryEntry
        Dim ADSearch As DirectoryServices.DirectorySearcher
        Dim ADResults As DirectoryServices.SearchResultCollection
        Dim ADresult As DirectoryServices.SearchResult
        Dim TempString As String = ""
        ADEntry = Nothing
        ADSearch = Nothing
        ADResults = Nothing

        ' DoEvents lets the interface keep responding around the directory query.
        Application.DoEvents()
        Try
            ADEntry = New DirectoryServices.DirectoryEntry("LDAP://" & Domain)
            ADSearch = New DirectoryServices.DirectorySearcher(ADEntry)
            ADSearch.Filter = "(&(objectCategory=computer)(objectClass=user)(sAMAccountName=" & Computer & "))"
            ADResults = ADSearch.FindAll
            If ADResults.Count = 0 Then Return TempString
            ' With several matches the last result's Location wins; a result lacking the attribute
            ' throws and ends the loop through the catch.
            For Each ADresult In ADResults

                TempString = CStr(ADresult.Properties.Item("Location").Item(0))

            Next
        Catch ex As System.Exception
            Application.DoEvents()
        Finally
            If ADEntry Is Nothing = False Then
                ADEntry.Dispose()
            End If
            If ADSearch Is Nothing = False Then
                ADSearch.Dispose()
            End If
            If ADResults Is Nothing = False Then
                ADResults.Dispose()
            End If
        End Try

        Return TempString

    End Function


    ''' <summary>
    ''' Collapses every run of spaces into one and removes a single leading and trailing space; tabs
    ''' and other whitespace are left alone.
    ''' </summary>
    Public Function StripSpaces(ByVal Inny As String) As String
        If Inny.Length = 0 Then Return ""
        Dim TempString As String = Inny
        ' The passes run from longest to shortest run: "  a    b  " becomes "  a b  " after the
        ' first loop and " a b " after the last, which the trims turn into "a b".
        Do Until InStr(TempString, "    ") = 0
            TempString = TempString.Replace("    ", " ")
        Loop
        Do Until InStr(TempString, "   ") = 0
            TempString = TempString.Replace("   ", " ")
        Loop
        Do Until InStr(TempString, "  ") = 0
            TempString = TempString.Replace("  ", " ")
        Loop
        If TempString.Substring(0, 1) = " " Then
            TempString = TempString.Substring(1)
        End If
        ' The length check covers an input of only spaces, which by this point has shrunk to "".
        If TempString.Length > 0 AndAlso TempString.Substring(TempString.Length - 1) = " " Then
            TempString = TempString.Substring(0, TempString.Length - 1)
        End If
        Inny = Nothing
        Return TempString

    End Function

    ''' <summary>
    ''' Doubles every apostrophe so a value can sit inside a single-quoted SQL literal: "O'Brien"
    ''' becomes "O''Brien".
    ''' </summary>
    Public Function DoubleQuoteIt(ByVal Inny As String) As String
        On Error Resume Next
        DoubleQuoteIt = Replace(Inny, "'", "''")

    End Function


    ''' <summary>
    ''' Type 1 raises main progress and type 2 raises software progress; any other type changes
    ''' nothing, but the completion check below still runs.
    ''' </summary>
    Public Sub AddProgress(ByVal Scan As modMachineInfo.ScanDetails, ByVal ValToAdd As Double, Optional ByVal Complete As Boolean = False, Optional ByVal Type As Integer = 2)
        On Error Resume Next

        ' A completion call reports 100 as a main-scan message and leaves both counters unchanged.
        If Complete = True Then
            ProgRep(ListWindows, Scan.Computer, "100", ComputerNumber, 1)
            Exit Sub
        End If
        Dim oldMainProgress As Double
        Dim oldSoftwareProgress As Double
        Select Case Type
            Case 1
                oldMainProgress = MainProgress
                ' A total above 100 is held at 99 so that only completion reports 100; a sum of
                ' exactly 100 is kept, and 95 plus 10 gives 99.
                If oldMainProgress + ValToAdd > 100 Then
                    MainProgress = 99
                Else
                    MainProgress = MainProgress + ValToAdd
                End If
                ' Str puts a leading space before a positive number, so the progress field reads "
                ' 45", not "45".
                ProgRep(ListWindows, Scan.Computer, Str(MainProgress), ComputerNumber, 1)

            Case 2
                oldSoftwareProgress = SoftwareProgress
                If oldSoftwareProgress + ValToAdd > 100 Then
                    SoftwareProgress = 99
                Else
                    SoftwareProgress = SoftwareProgress + ValToAdd
                End If
                ProgRep(ListWindows, Scan.Computer, Str(SoftwareProgress), ComputerNumber, 2)
        End Select

        ' Once both parts are flagged complete, every further call also sends 100.
        If MainComplete = True Then
            If SoftwareComplete = True Then
                ProgRep(ListWindows, Scan.Computer, "100", ComputerNumber, 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares major, minor, build and private version numbers in that order, and the first part
    ''' that differs decides; True only when the local file is strictly newer, so equal versions
    ''' give False.
    ''' </summary>
    Public Function FileIsNewer(ByVal LocalFile, ByVal RemoteFile) As Boolean
        On Error Resume Next
        Dim LocalFileInfo As FileVersionInfo
        Dim RemoteFileInfo As FileVersionInfo
        LocalFileInfo = FileVersionInfo.GetVersionInfo(LocalFile)
        RemoteFileInfo = FileVersionInfo.GetVersionInfo(RemoteFile)

        If LocalFileInfo.FileMajorPart > RemoteFileInfo.FileMajorPart Then
            Return True
        ElseIf LocalFileInfo.FileMajorPart < RemoteFileInfo.FileMajorPart Then
            Return False
        End If
        If LocalFileInfo.FileMinorPart > RemoteFileInfo.FileMinorPart Then
            Return True
        ElseIf LocalFileInfo.FileMinorPart < RemoteFileInfo.FileMinorPart Then
            Return False
        End If
        If LocalFileInfo.FileBuildPart > RemoteFileInfo.FileBuildPart Then
            Return True
        ElseIf LocalFileInfo.FileBuildPart < RemoteFileInfo.FileBuildPart Then
            Return False
        End If
        If LocalFileInfo.FilePrivatePart > RemoteFileInfo.FilePrivatePart Then
            Return True
        ElseIf LocalFileInfo.FilePrivatePart < RemoteFileInfo.FilePrivatePart Then
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keeps the text before the first dot: "pc01.corp.local" gives "pc01"; a name with no dot is
    ''' returned unchanged.
    ''' </summary>
    Public Function SmallComputerName(ByVal ComputerName As String) As String
        On Error Resume Next
        If InStr(ComputerName, ".") > 0 Then
            Dim nameshack() As String
            nameshack = Split(ComputerName, ".")
            Return nameshack(0)
        End If
        Return ComputerName


    End Function

    ''' <summary>
    ''' Lists the processes on the given computer and kills every one named machineinfo, compared
    ''' case-insensitively; errors such as an unreachable computer or a refused kill are ignored.
    ''' </summary>
    Public Sub ForceMIStop(ByVal Computer As String)
        On Error Resume Next
        Dim List As Object
        Dim Item As Process
        List = Process.GetProcesses(Computer)
        For Each Item In List
            If UCase(Item.ProcessName) = UCase("machineinfo") Then Item.Kill()
        Next

    End Sub

    ''' <summary>
    ''' Compares the short form of the name with the COMPUTERNAME environment variable,
    ''' case-insensitively; on no match or an error the function falls through and returns the
    ''' default False.
    ''' </summary>
    Public Function IsRunningOnLocal(ByVal Computer As String) As Boolean
        Try
            If UCase(SmallComputerName(Computer)) = UCase(Environ("COMPUTERNAME")) Then Return True
        Catch ex As System.Exception

        End Try



    End Function


End Module
