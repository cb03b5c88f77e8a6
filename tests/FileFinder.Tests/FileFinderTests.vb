Imports System.IO
Imports Xunit

<Collection("FileFinder")>
Public Class FileFinderTests

    ' A start folder with a match at its top, one two levels down and a file that matches no pattern.
    Private Function MakeFolder() As String
        Dim Root As String = Path.Combine(Path.GetTempPath(), "ff-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Root, "sub", "deep"))
        File.WriteAllText(Path.Combine(Root, "top.txt"), "a")
        File.WriteAllText(Path.Combine(Root, "sub", "deep", "low.doc"), "b")
        File.WriteAllText(Path.Combine(Root, "sub", "other.log"), "c")
        Directory.CreateDirectory(Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "CSAssetDB"))
        Return Root
    End Function

    ' Fills in the window as a user does, presses Search and waits for "Complete".
    Private Function Search(ByVal Root As String, ByVal ExcelMode As Boolean) As Global.FileFinder.frmFileScanner
        Dim Form As New Global.FileFinder.frmFileScanner
        Form.Show()
        Form.Controls.Find("txtStartPath", True)(0).Text = Root
        Form.Controls.Find("TextBox1", True)(0).Text = "*.txt;*.doc"
        CType(Form.Controls.Find("RadioButton1", True)(0), RadioButton).Checked = ExcelMode
        CType(Form.Controls.Find("Button1", True)(0), Button).PerformClick()
        Dim Status As ToolStripItem = CType(Form.Controls.Find("StatusStrip1", True)(0), StatusStrip).Items(0)
        Dim Until As Date = Now.AddSeconds(30)
        While Status.Text <> "Complete" AndAlso Now < Until
            Application.DoEvents()
        End While
        Assert.Equal("Complete", Status.Text)
        Return Form
    End Function

    Private Function ReportName(ByVal Root As String, ByVal Extension As String) As String
        Return Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "CSAssetDB", Root.Replace("/", "_") & Extension)
    End Function

    <Fact>
    Public Sub SearchFindsTheMatchesAtTheTopAndBelowAndWritesOneReportRowEach()
        Dim Root As String = MakeFolder()
        ' The first search on this machine: the reports' folder is not there yet.
        Directory.Delete(Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "CSAssetDB"), True)
        Dim Form = Search(Root, False)

        Dim Tree As TreeView = CType(Form.Controls.Find("TreeView1", True)(0), TreeView)
        Assert.Contains(Tree.Nodes(0).Nodes.Cast(Of TreeNode), Function(n) n.Text = Path.Combine(Root, "top.txt"))
        Dim Report As String = File.ReadAllText(ReportName(Root, ".html"))
        Assert.Contains("<td>Directory Name</td>", Report)
        Assert.Contains("<td>" & Root & "</td>" & vbCrLf & "<td>top.txt</td>", Report)
        Assert.Contains("<td>" & Path.Combine(Root, "sub", "deep") & "</td>" & vbCrLf & "<td>low.doc</td>", Report)
        Assert.DoesNotContain("other.log", Report)
        Assert.Equal(3, Report.Split({"<tr>"}, StringSplitOptions.None).Length - 1)
        Form.Close()
    End Sub

    <Fact>
    Public Sub ExcelModeWritesTheRowsToTheSavedWorkbook()
        Dim Root As String = MakeFolder()
        Dim Form = Search(Root, True)

        Dim Book As String = ReportName(Root, ".xls")
        Dim Until As Date = Now.AddSeconds(10)
        ' The workbook is written after "Complete" is shown; wait until its last line is there.
        While Not (File.Exists(Book) AndAlso File.ReadAllText(Book).Contains("</html>")) AndAlso Now < Until
            Application.DoEvents()
        End While
        Dim Rows As String() = File.ReadAllLines(Book).Where(Function(l) l.StartsWith("<tr>")).ToArray
        Assert.Equal(3, Rows.Length)
        Assert.StartsWith("<tr><td>Directory Name</td><td>FileName</td><td>Size</td>", Rows(0))
        Assert.StartsWith("<tr><td>" & Root & "</td><td>top.txt</td><td>1</td>", Rows(1))
        Assert.StartsWith("<tr><td>" & Path.Combine(Root, "sub", "deep") & "</td><td>low.doc</td><td>1</td>", Rows(2))
        Form.Close()

        ' A workbook that can't be saved (its file immutable here) is shown in Excel instead of being lost with it.
        Dim Shown As String() = Directory.GetFiles(Environment.GetEnvironmentVariable("TEMP"), "Excel-*.csv")
        Process.Start("chattr", "+i " & Book).WaitForExit()
        Dim NewlyShown As String() = {}
        Try
            Form = Search(Root, True)
            Until = Now.AddSeconds(10)
            While NewlyShown.Length = 0 AndAlso Now < Until
                Application.DoEvents()
                NewlyShown = Directory.GetFiles(Environment.GetEnvironmentVariable("TEMP"), "Excel-*.csv").Except(Shown).ToArray
            End While
        Finally
            Process.Start("chattr", "-i " & Book).WaitForExit()
        End Try
        Assert.Single(NewlyShown)
        Assert.Contains("top.txt", File.ReadAllText(NewlyShown(0)))
        Form.Close()
    End Sub

End Class
