Option Strict Off

Imports System.IO
Imports System.Text

Public Class frmFileScanner

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        '//	Purpose:		Main form
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        If RadioButton1.Checked = True Then
            ' Export to excel has been selected
            ScanOne(txtStartPath.Text, TextBox1.Text, True)
        Else
            ' result will be exported to html
            ScanOne(txtStartPath.Text, TextBox1.Text, False)
        End If

    End Sub


    Private Sub ScanOne(ByVal Path As String, ByVal SearchPattern As String, ByVal UseExcel As Boolean)

        '//	Purpose:	Scans the file(s)
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ' Process the path string to remove all special characters
        SaveFileName = FixFile(Path)

        ' Initialise the stop search to false
        StopSearch = False

        Dim newTN As TreeNode
        Dim sb As StringBuilder
        Dim sw As StreamWriter

        ' Process the events in the queue
        System.Windows.Forms.Application.DoEvents()
        TreeView1.Nodes.Clear()
        ' Both reports are written to %TEMP%\CSAssetDB, made here when it is missing.
        Directory.CreateDirectory(Environment.GetEnvironmentVariable("TEMP") & "\CSAssetDB")

        If UseExcel Then
            ' The use excel has been selected.
            ' Therefore load excel so that we can create the spreadsheet 
            Excel = True

            ' Excel is late bound under Option Strict Off. Because of On Error Resume Next, a
            ' failure to create it does not stop the scan from starting.
            oXL = CreateObject("Excel.application")
            oBook = oXL.Workbooks.Add
            oSheet = oBook.Worksheets.Item(1)

            ' Put the headers in
            oSheet.cells(1, 1).Value = "Directory Name"
            oSheet.cells(1, 2).Value = "FileName"
            oSheet.cells(1, 3).Value = "Size"
            oSheet.cells(1, 4).Value = "Description"
            oSheet.cells(1, 5).Value = "Version"
            oSheet.cells(1, 6).Value = "Company Name"
            oSheet.cells(1, 7).Value = "Copyright"
            oSheet.cells(1, 8).Value = "Creation Time"
            oSheet.cells(1, 9).Value = "Last Write Time"
            ExcelRow = 2

        Else
            ' Excel won't be used.
            ' Therefore create the HTML file.
            Excel = False
            sb = New StringBuilder
            ' The report goes to %TEMP%\CSAssetDB\ under the converted start path with .html. Append
            ' is False, so an earlier report for the same path is overwritten.
            sw = New StreamWriter(Environment.GetEnvironmentVariable("TEMP") & "\CSAssetDB\" & SaveFileName & ".html", False)
            sb.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf)
            sb.Append("<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            sb.Append("<head>" & vbCrLf)
            sb.Append("<title>Untitled Page</title>" & vbCrLf)
            sb.Append("</head>" & vbCrLf)
            sb.Append("<body style=""font-size: small; font-family: Verdana; background-color: aliceblue"">" & vbCrLf)
            sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf)
            sb.Append("<tr>" & vbCrLf)
            sb.Append("<td>Directory Name</td>" & vbCrLf)
            sb.Append("<td>FileName</td>" & vbCrLf)
            sb.Append("<td>Size</td>" & vbCrLf)
            sb.Append("<td>Description</td>" & vbCrLf)
            sb.Append("<td>Version</td>" & vbCrLf)
            sb.Append("<td>Company Name</td>" & vbCrLf)
            sb.Append("<td>Copyright</td>" & vbCrLf)
            sb.Append("<td>Creation Time</td>" & vbCrLf)
            sb.Append("<td>Last Write Time</td>" & vbCrLf)
            sb.Append("</tr>" & vbCrLf)
            ' Only the header row is written here, and the file is closed straight away. No result
            ' rows or closing tags are added in this routine.
            sw.Write(sb.ToString)
            sw.WriteLine()
            sw.Close()
            sw.Dispose()
            sb.Length = 0
        End If

        ' The root node text is the start path, and the scan hangs its results under this node.
        newTN = TreeView1.Nodes.Add(Path)

        ' Start scanning a new thread
        ScanFilesNewThread(Path, newTN, TreeView1, Path, SearchPattern)

    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        '//	Purpose:	Stops the search
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ' This only sets the flag. Nothing is interrupted here.
        StopSearch = True

    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        '//	Purpose:	Enables/Disables the buttons
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ' Timer1 polls Running to lock the inputs during a scan. Stop is enabled only while a scan
        ' runs.
        If Running = True Then
            Button1.Enabled = False
            Button3.Enabled = False
            Button2.Enabled = True
            RadioButton1.Enabled = False
            RadioButton2.Enabled = False
        Else
            Button1.Enabled = True
            Button2.Enabled = False
            RadioButton1.Enabled = True
            RadioButton2.Enabled = True
            Button3.Enabled = True
        End If

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        '//	Purpose:	Ensures that the scan stops when the form is closed
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        StopSearch = True

    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '//	Purpose:	Loads the command line settings and sets the tooltips
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        Dim cl() As String

        If Command.Length > 0 Then
            ' The command line variables are set
            ' Therefore load them in
            cl = Split(Command, ",")
            ' The scan starts from the command line only when the text splits into exactly three
            ' fields. Anything else leaves the form idle.
            If UBound(cl) = 2 Then
                ' The command line contains 3 variables 
                txtStartPath.Text = cl(0)
                TextBox1.Text = cl(1)
                ' The match ignores case, and any value other than EXCEL means HTML.
                If UCase(cl(2)) = "EXCEL" Then
                    RadioButton1.Checked = True
                    Excel = True
                Else
                    RadioButton2.Checked = True
                    Excel = False
                End If
                ' The scan begins during Load, before the form is shown.
                Button1_Click(sender, e)
            End If
        End If

        ToolTip1.SetToolTip(RadioButton2, "File will be created as : " & Environment.GetEnvironmentVariable("TEMP") & "\JaltaTia\FileResult.html")
        ToolStripStatusLabel1.Text = "Ready"

        ToolTip1.SetToolTip(Button3, "Select the file containing in the details." & vbCrLf & "This needs to be in the format %PATH%,%SEARCHPATTERN%,EXCEL/HTML" & vbCrLf & vbCrLf & "e.g. \\COMPUTER1\C$,*.DOC,EXCEL")

    End Sub


    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged

        '//	Purpose:	HTML has been selected
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ' Excel is cleared only when HTML becomes checked. It is set to True in ScanOne.
        If RadioButton2.Checked = True Then
            Excel = False
        End If

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        '//	Purpose:	Import the list of workstations to scan
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        Dim sr As StreamReader
        Dim line As String
        Dim v() As String
        Dim os As OneScan

        ' Show the file dialogue
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName.Length > 0 Then
            ' A file was selected. Therefore open it in readonly mode
            If System.IO.File.Exists(OpenFileDialog1.FileName) Then
                ' The file exists
                sr = New StreamReader(OpenFileDialog1.FileName)
                While sr.EndOfStream = False
                    line = sr.ReadLine
                    v = Split(line, ",")
                    ' Only lines with exactly three comma-separated fields are queued. Other lines
                    ' are skipped without notice.
                    If UBound(v) = 2 Then
                        os.Path = v(0)
                        os.SearchPattern = v(1)
                        os.Excel = v(2)
                        ListToScan.Add(os)
                    End If
                End While
                sr.Close()
                sr.Dispose()
                ' Timer2 switches itself off when the list empties, so it must be re-enabled for a
                ' new import.
                Timer2.Enabled = True
            End If
        End If

    End Sub


    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        '//	Purpose:	Checks to see if anything needs to be scanned
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        If ListToScan.Count > 0 Then
            If Running = False Then
                ' Scan is not yet running. Lets start another one
                txtStartPath.Text = ListToScan(0).Path
                TextBox1.Text = ListToScan(0).SearchPattern
                If UCase(ListToScan(0).Excel) = "EXCEL" Then
                    ' Set radio1 to true
                    RadioButton1.Checked = True
                    ScanOne(txtStartPath.Text, TextBox1.Text, True)
                Else
                    RadioButton1.Checked = False
                    ScanOne(txtStartPath.Text, TextBox1.Text, False)
                End If
                ' The entry is removed only after ScanOne returns. Timer2 starts nothing while
                ' Running is True, so one batch entry runs at a time in list order.
                If ListToScan.Count > 0 Then
                    ListToScan.Remove(ListToScan(0))
                End If
            End If

        Else
            ' Nothing left to scan
            Timer2.Enabled = False
        End If

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged, txtStartPath.TextChanged

        '//	Purpose:	Displays the file name that results will be stored in
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ToolTip1.SetToolTip(txtStartPath, "File will be saved as " & FixFile(txtStartPath.Text))

    End Sub

    Private Function FixFile(ByVal InFileName As String) As String

        '//	Purpose:	Removes any special characters
        '// -----------------------------------------------------------------------------------------------

        On Error Resume Next

        ' FixFile also assigns the shared SaveFileName, so even a tooltip refresh changes the name
        ' the next report uses. For example, C:\Data gives C!_Data and \\server\share gives
        ' __server_share.
        SaveFileName = Replace(InFileName, "\", "_")
        SaveFileName = Replace(SaveFileName, ":", "!")
        SaveFileName = Replace(SaveFileName, "/", "_")
        Return SaveFileName

    End Function


End Class
