Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.IO
Imports System.Text

Module modFileFinder

    'Copies a Files details (eg size) to an Excel or Web (HTML) file
    'and populates the supplied TreeView Node
    '*********************************************************************************************
    Public Delegate Sub ChangeNodeControlDelegate(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal NodeText As String, ByVal FileMatch As String)
    Public Delegate Sub SetNodeFileDelegate(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal NodeText As String, ByVal FileMatch As String)
    Private Delegate Sub StartFileScan(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal First As Boolean, ByVal FileMatch As String)

    Private Class FileScanParameters
        Public Drive As String
        Public Node As TreeNode
        Public TreeView As TreeView
        Public FileMatch As String

        Public startDelegate As StartFileScan

        Public Sub StartScanning()
            startDelegate(Drive, Node, TreeView, True, FileMatch)
        End Sub
    End Class

    'Used to run the actual scan in a Thread so that the user can still interact with the
    'User Interface
    Public Sub ScanFilesNewThread(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal NodeText As String, ByVal FileMatch As String)
        ' Running is set here, before the thread starts, so it already reads True when this call
        ' returns.
        On Error Resume Next
        Running = True
        Dim fsp As New FileScanParameters
        fsp.Drive = Drive
        fsp.Node = Node
        fsp.TreeView = TreeView
        fsp.FileMatch = FileMatch
        fsp.startDelegate = New StartFileScan(AddressOf ScanFiles)
        ' The thread keeps its own reference to fsp through this delegate, so clearing fsp and
        ' TheThread below does not stop or release the scan.
        Dim TheThread As New Thread(AddressOf fsp.StartScanning)
        'Make the thread a background thread.
        TheThread.IsBackground = True
        'Run the thread
        TheThread.Start()
        fsp = Nothing
        TheThread = Nothing
    End Sub

    'Scans every directory under Drive
    'and makes a call to add the file details to
    'Excel or Web
    '*********************************************
    Private Sub ScanFiles(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal First As Boolean, ByVal FileMatch As String)
        ' ScanFiles calls itself through SetNodeText for every subfolder. Only the outer call
        ' passes First = True.
        On Error Resume Next
        TreeView.Invoke(New Action(Of TreeView, String)(AddressOf SetStatus), TreeView, "Scanning " & Drive)
        Dim Dirs As Array = Directory.GetDirectories(Drive, "*.*", SearchOption.TopDirectoryOnly)
        Dim I As Integer

        ' The start folder's own files are examined before its subfolders.
        If First Then
            For Each Pattern As String In Split(FileMatch, ";")
                If Pattern.Length > 0 Then TestForFiles(Drive, Node, TreeView, Pattern)
            Next
        End If

        For I = 0 To Dirs.Length - 1
            ' Leaving the loop does not skip the First block below, so a stopped scan still saves
            ' the workbook.
            If StopSearch = True Then Exit For
            Application.DoEvents()

            ' Once SetNodeText is invoked on the UI thread, the rest of that subtree is scanned
            ' there too. The DoEvents calls keep the form responsive while it runs.
            If TreeView.InvokeRequired Then
                'Update the node using the delegate
                TreeView.Invoke(New ChangeNodeControlDelegate(AddressOf SetNodeText), Drive, Node, TreeView, Dirs.GetValue(I).ToString, FileMatch)
            Else
                'Update the node 
                SetNodeText(Drive, Node, TreeView, Dirs.GetValue(I).ToString, FileMatch)
            End If

        Next I

        ' Only the outermost call gets here with First True, after every subfolder has been
        ' walked. Excel is saved and closed, or shown, exactly once per scan.
        If First Then
            'Reset for next run
            Running = False

            TreeView.Invoke(New Action(Of TreeView, String)(AddressOf SetStatus), TreeView, "Complete")

            oXL.displayalerts = False
            ' Saves to %TEMP%\CSAssetDB\<SaveFileName>.xls. A workbook that can't be saved is
            ' shown in Excel instead of being closed.
            Err.Clear()
            oBook.SaveAs((Environment.GetEnvironmentVariable("TEMP") + "\CSAssetDB\" + SaveFileName + ".xls"))
            If Err.Number = 0 Then oXL.Quit() Else oXL.Visible = True

            oXL = Nothing
            oBook = Nothing
            oSheet = Nothing

        End If

    End Sub

    ''' <summary>
    ''' FileMatch is a single pattern here. A file that matches two patterns is recorded twice.
    ''' </summary>
    Private Sub TestForFiles(ByVal Directory As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal FileMatch As String)
        On Error Resume Next
        Dim fi As FileInfo
        Dim vi As FileVersionInfo


        'Append the WebString and write it out for each file found
        Dim sbWebString As New StringBuilder
        Dim Files As Array = System.IO.Directory.GetFiles(Directory, FileMatch, SearchOption.TopDirectoryOnly)

        Dim p As Integer
        Dim FileStreamWriter As StreamWriter

        With CType(TreeView.FindForm, frmFileScanner)

            For p = 0 To Files.Length - 1

                Application.DoEvents()
                If StopSearch = True Then Exit Sub

                fi = New FileInfo(Files.GetValue(p).ToString)
                vi = System.Diagnostics.FileVersionInfo.GetVersionInfo(Files.GetValue(p).ToString)

                ' RadioButton1 selects Excel output. Otherwise rows are written as HTML. Both use
                ' the same nine columns in the same order.
                If .RadioButton1.Checked = True Then
                    'Write to the Excel Spreadsheet
                    'DirectoryName, Size, Filename, FileDate
                    'Write Directory
                    oSheet.cells(ExcelRow, 1).Value = fi.DirectoryName
                    'Write Filename
                    oSheet.cells(ExcelRow, 2).Value = fi.Name
                    'Write file Size
                    oSheet.cells(ExcelRow, 3).Value = fi.Length
                    'Write File DEscription
                    oSheet.cells(ExcelRow, 4).Value = vi.FileDescription
                    'Write File Version
                    oSheet.cells(ExcelRow, 5).Value = vi.FileVersion
                    'Write File Company Name
                    oSheet.cells(ExcelRow, 6).Value = vi.CompanyName
                    'Write file Copyright
                    oSheet.cells(ExcelRow, 7).Value = vi.LegalCopyright
                    'Write File Creation Date
                    oSheet.cells(ExcelRow, 8).Value = fi.CreationTime
                    'Write last File Modification
                    oSheet.cells(ExcelRow, 9).Value = fi.LastWriteTime

                    oSheet.Columns.autofit()

                    ' Each matched file takes one row, so the next file goes on the line below.
                    ExcelRow += 1
                Else
                    ' Clears the builder so that only this file's row is appended below.
                    sbWebString.Length = 0
                    'Write to the Web sheet
                    sbWebString.Append("<tr>" & vbCrLf)
                    sbWebString.Append("<td>" & fi.DirectoryName & "</td>" & vbCrLf)
                    sbWebString.Append("<td>" & fi.Name & "</td>" & vbCrLf)
                    sbWebString.Append("<td>" & fi.Length & "</td>" & vbCrLf)
                    'Write File Description
                    sbWebString.Append("<td>" & vi.FileDescription & "</td>" & vbCrLf)
                    'Version
                    sbWebString.Append("<td>" & vi.FileVersion & "</td>" & vbCrLf)
                    'Company Name
                    sbWebString.Append("<td>" & vi.CompanyName & "</td>" & vbCrLf)
                    'Copyright
                    sbWebString.Append("<td>" & vi.LegalCopyright & "</td>" & vbCrLf)
                    'Creation Date
                    sbWebString.Append("<td>" & fi.CreationTime & "</td>" & vbCrLf)
                    'Last Modified
                    sbWebString.Append("<td>" & fi.LastWriteTime & "</td>" & vbCrLf)
                    'Close row
                    sbWebString.Append("</tr>" & vbCrLf)

                    ' Opens in append mode for every file and closes again. Each row lands at the
                    ' end of %TEMP%\CSAssetDB\<SaveFileName>.html.
                    FileStreamWriter = New StreamWriter((Environment.GetEnvironmentVariable("TEMP") + "\CSAssetDB\" + SaveFileName + ".html"), True)
                    FileStreamWriter.Write(sbWebString.ToString)
                    FileStreamWriter.Close()
                    FileStreamWriter.Dispose()

                End If

                If TreeView.InvokeRequired Then
                    'Update the node using the delegate
                    TreeView.Invoke(New SetNodeFileDelegate(AddressOf SetNodeFile), Directory, Node, TreeView, Files.GetValue(p).ToString, FileMatch)
                Else
                    'Update the node 
                    SetNodeFile(Directory, Node, TreeView, Files.GetValue(p).ToString, FileMatch)

                End If
            Next p
        End With
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash, e.g. "C:\Windows\System32" gives "System32".
    ''' Without a backslash, LastIndexOf gives -1 and the whole string is returned.
    ''' </summary>
    Private Function RemoveDirectoryPart(ByVal Inny As String) As String
        On Error Resume Next
        Dim x As Integer
        x = Inny.LastIndexOf("\")
        Return Inny.Substring(x + 1)
    End Function

    'Sets the next Node
    Private Sub SetNodeText(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal NodeText As String, ByVal FileMatch As String)
        On Error Resume Next
        Dim NewNode As TreeNode = Node.Nodes.Add(RemoveDirectoryPart(NodeText))
        Dim StringArray() As String
        ' "*.exe;*.dll" gives two patterns. Empty entries, such as the one after a trailing ";",
        ' are skipped.
        StringArray = Split(FileMatch, ";")
        Dim Index As Integer
        If StringArray.Length > 0 Then
            For Index = 0 To StringArray.Length - 1
                Application.DoEvents()
                If StringArray(Index).Length > 0 Then
                    ' A folder's matching files are added under its node before its subfolders are
                    ' scanned.
                    TestForFiles(NodeText, NewNode, TreeView, StringArray(Index))
                End If
            Next Index
        End If

        ScanFiles(NodeText, NewNode, TreeView, False, FileMatch)

    End Sub

    'Sets the status text on the form that shows the TreeView
    Private Sub SetStatus(ByVal TreeView As TreeView, ByVal Text As String)
        CType(TreeView.FindForm, frmFileScanner).ToolStripStatusLabel1.Text = Text
    End Sub

    'Sets the next Node File
    Private Sub SetNodeFile(ByVal Drive As String, ByVal Node As TreeNode, ByVal TreeView As TreeView, ByVal NodeText As String, ByVal FileMatch As String)
        On Error Resume Next
        ' NodeText is the full path returned by GetFiles, so file nodes show the whole path.
        Dim NewNode As TreeNode = Node.Nodes.Add((NodeText))

        ' Dark red marks file nodes apart from folder nodes.
        NewNode.ForeColor = Color.DarkRed
        ' Expands the parent nodes and scrolls, so every new match is shown as it is found.
        NewNode.EnsureVisible()
        Application.DoEvents()

    End Sub

End Module
