Imports System.Data.SqlClient
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

Public Class ScanLogViewerTests

    Private Const ConnectString As String = "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;"
    Private ReadOnly Computer As String = "LOGVIEW-" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB")
        Key.SetValue("DBServer", "127.0.0.1")
        Key.SetValue("ConnectStringType", "SQL Authenication")
        Key.SetValue("SQLUserName", "sa")
        Key.SetValue("SQLPassword", "AssetDB1!")
        Key.Close()
    End Sub

    ' Rows as 011/010 write them: the time keeps its milliseconds.
    Private Sub AddRow(ByVal Category As String, ByVal Description As String, ByVal Parameters As String)
        Using Conn As New SqlConnection(ConnectString)
            Conn.Open()
            Dim Cmd As New SqlCommand("INSERT INTO ErrorLog (Time, Computer, IPAddress, Error, Description, Parameters) VALUES (@Time, @Computer, @IP, @Error, @Description, @Parameters)", Conn)
            Cmd.Parameters.AddWithValue("@Time", New Date(2026, 3, 4, 10, 20, 30, 456))
            Cmd.Parameters.AddWithValue("@Computer", Computer)
            Cmd.Parameters.AddWithValue("@IP", "127.0.0.1")
            Cmd.Parameters.AddWithValue("@Error", Category)
            Cmd.Parameters.AddWithValue("@Description", Description)
            Cmd.Parameters.AddWithValue("@Parameters", Parameters)
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function RowsLeft() As String()
        Dim Left As New List(Of String)
        Using Conn As New SqlConnection(ConnectString)
            Conn.Open()
            Dim Cmd As New SqlCommand("SELECT Description FROM ErrorLog WHERE Computer = @Computer", Conn)
            Cmd.Parameters.AddWithValue("@Computer", Computer)
            Using Reader = Cmd.ExecuteReader()
                While Reader.Read()
                    Left.Add(Reader.GetString(0))
                End While
            End Using
        End Using
        Return Left.ToArray
    End Function

    Private Function OurItems(ByVal Form As Form) As ListViewItem()
        Dim List As ListView = CType(Form.Controls.Find("lvwErrors", True)(0), ListView)
        Return List.Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(1).Text = Computer).ToArray
    End Function

    <Fact>
    Public Sub ListShowsTheRowsColouredAndDeleteGreenRemovesEveryGreenRow()
        AddRow("Package Deployment", "Software Deployment - Package Started", "one")
        AddRow("Package Deployment", "Software Deployment - Package Started", "two")
        AddRow("Scan", "The network path was not found.", "three")
        Dim Form As New Global.AssetDB_Scan_Log_Viewer.frmScanLogViewer
        Form.Show()

        Dim Items = OurItems(Form)
        Assert.Equal({"Aquamarine", "Aquamarine", "LightSalmon"}, Items.Select(Function(i) i.BackColor.Name).OrderBy(Function(n) n).ToArray)

        GetType(Global.AssetDB_Scan_Log_Viewer.frmScanLogViewer).GetMethod("ClearGREENEntriesToolStripMenuItem_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Form, {Nothing, EventArgs.Empty})

        Assert.Equal({"LightSalmon"}, OurItems(Form).Select(Function(i) i.BackColor.Name).ToArray)
        Assert.Equal({"The network path was not found."}, RowsLeft())
        Form.Close()
    End Sub

    ' Rows added after the first load all reach the list on a reload that the timer ticks through.
    <Fact>
    Public Sub ReloadShowsEveryNewRowWhileTheTimerTicks()
        AddRow("Scan", "The network path was not found.", "first")
        Dim Form As New Global.AssetDB_Scan_Log_Viewer.frmScanLogViewer
        Form.Show()
        For i As Integer = 1 To 30
            AddRow("Scan", "The network path was not found.", "row " & i)
        Next
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        CType(GetType(Global.AssetDB_Scan_Log_Viewer.frmScanLogViewer).GetProperty("Timer1", Flags).GetValue(Form), Timer).Interval = 1

        GetType(Global.AssetDB_Scan_Log_Viewer.frmScanLogViewer).GetMethod("GetSQLEntries", Flags).Invoke(Form, Nothing)

        Assert.Equal(31, OurItems(Form).Length)
        Form.Close()
    End Sub

End Class
