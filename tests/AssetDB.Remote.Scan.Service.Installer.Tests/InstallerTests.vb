Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class InstallerTests

    ' "hwnd,Computer,user,password" as 001 passes it: a computer that can't be reached ends in one ErrorLog row
    ' under its name (the second field), and the program still ends.
    <Fact>
    Public Sub UnreachableComputerIsRecordedInErrorLog()
        Dim Settings As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB")
        Settings.SetValue("DBServer", "127.0.0.1")
        Settings.SetValue("ConnectStringType", "SQL Authenication")
        Settings.SetValue("SQLUserName", "sa")
        Settings.SetValue("SQLPassword", "AssetDB1!")
        ' Closing the key writes it to disk for the installer's own process
        Settings.Close()
        Dim Computer As String = "installer-test-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".invalid"
        Dim Installer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AssetDB.Remote.Scan.Service.Installer.exe")

        Assert.True(Process.Start(Installer, "0," & Computer & ",user,pass").WaitForExit(120000))

        Using Cn As New SqlConnection("Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;")
            Cn.Open()
            Dim Cmd As New SqlCommand("Select [Error] from ErrorLog where Computer = @Computer", Cn)
            Cmd.Parameters.AddWithValue("@Computer", Computer)
            Assert.Equal("Error installing remote scan service", CStr(Cmd.ExecuteScalar()))
        End Using
    End Sub

End Class
