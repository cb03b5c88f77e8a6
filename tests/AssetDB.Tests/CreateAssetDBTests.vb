Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The database wizard: a wrong password against the test server (127.0.0.1), and the whole path against a second
' SQL Server stand-in with an empty data folder.
<Collection("AssetDB database")>
Public Class CreateAssetDBTests

    Private Const Settings As String = "Software\Compulsion\AssetDB"

    Private Shared Function RunWizard(ByVal Server As String, ByVal Password As String) As frmCreateAssetDB
        Dim Wizard As frmCreateAssetDB = Global.AssetDB.My.MyProject.Forms.frmCreateAssetDB
        Wizard.Show()
        Wizard.cmbServer.Text = Server
        Wizard.optSQL.Checked = True
        Wizard.txtUserName.Text = "sa"
        Wizard.txtPassword.Text = Password
        Wizard.cmdCreate.PerformClick()
        Return Wizard
    End Function

    <Fact>
    Public Sub WrongPasswordIsReportedInTheStatusLine()
        Dim Wizard As frmCreateAssetDB = RunWizard("127.0.0.1", "not the password")

        Assert.StartsWith("Login failed for user 'sa'", Wizard.ToolStripStatusLabel1.Text)
        Assert.Equal(Color.Red, Wizard.ToolStripStatusLabel1.ForeColor)
        Wizard.Close()
    End Sub

    <Fact>
    Public Sub WizardCreatesTheDatabaseAndRecordsTheSettings()
        Dim Root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "AssetDB.sln"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        Dim Data As String = Path.Combine(Path.GetTempPath(), "wizard-" & Guid.NewGuid().ToString("N"))
        Dim Start As New ProcessStartInfo("dotnet", Path.Combine(Root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll") & " --user sa --password AssetDB1! --port 14339 --data " & Data)
        Start.UseShellExecute = False
        Start.RedirectStandardOutput = True
        Dim Before() As Object = {Registry.CurrentUser.OpenSubKey(Settings).GetValue("DBServer"), Registry.LocalMachine.CreateSubKey(Settings).GetValue("DBServer")}
        Dim Server As Process = Process.Start(Start)
        Try
            Server.StandardOutput.ReadLine()

            RunWizard("127.0.0.1,14339", "AssetDB1!")

            Assert.True(DBExist)
            Assert.False(CancelSetup)
            Assert.Equal("127.0.0.1,14339", Registry.CurrentUser.OpenSubKey(Settings).GetValue("DBServer"))
            Assert.Equal("SQL Authenication", Registry.CurrentUser.OpenSubKey(Settings).GetValue("ConnectStringType"))
            Assert.Equal("AssetDB1!", Registry.CurrentUser.OpenSubKey(Settings).GetValue("SQLPassword"))
            Assert.Equal("127.0.0.1,14339", Registry.LocalMachine.OpenSubKey(Settings).GetValue("DBServer"))
            Assert.Equal("0", GetSQLField("SELECT COUNT(*) FROM SoftwareDeployment"))
        Finally
            Server.Kill()
            Server.WaitForExit()
            Directory.Delete(Data, True)
            Registry.CurrentUser.CreateSubKey(Settings).SetValue("DBServer", If(Before(0), "127.0.0.1"))
            Registry.LocalMachine.CreateSubKey(Settings).SetValue("DBServer", If(Before(1), "127.0.0.1"))
            GetConnectionString()
        End Try
    End Sub

End Class
