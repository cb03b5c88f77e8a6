Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The settings every part reads, and a file uploaded into ClientFiles, against the SQL Server stand-in.
<Collection("AssetDB database")>
Public Class SettingsTests

    Private Const Settings As String = "Software\Compulsion\AssetDB"

    Public Sub New()
        UseTestDatabase()
    End Sub

    ' DBServer comes from HKCU, and from HKLM when HKCU has none.
    <Fact>
    Public Sub ServerFallsBackFromCurrentUserToLocalMachine()
        Dim User As RegistryKey = Registry.CurrentUser.CreateSubKey(Settings)
        Dim Machine As RegistryKey = Registry.LocalMachine.CreateSubKey(Settings)
        Dim MachineServer As Object = Machine.GetValue("DBServer")
        Try
            User.SetValue("DBServer", "127.0.0.1")
            Machine.SetValue("DBServer", "machine-server")
            GetConnectionString()
            Assert.StartsWith("Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!", ConnectString)
            User.DeleteValue("DBServer")
            GetConnectionString()
            Assert.StartsWith("Data Source=machine-server;Initial Catalog=CompulsionAsset;", ConnectString)
        Finally
            User.SetValue("DBServer", "127.0.0.1")
            If MachineServer Is Nothing Then Machine.DeleteValue("DBServer", False) Else Machine.SetValue("DBServer", MachineServer)
            GetConnectionString()
        End Try
    End Sub

    ' With no communities set the editor lists none, so the first one added is not saved after an empty one.
    <Fact>
    Public Sub CommunityEditorListsNoEmptyCommunity()
        Registry.CurrentUser.CreateSubKey(Settings).SetValue("SNMPCommunities", "")
        Using Editor As New frmSNMPCommunities
            Editor.Show()
            Assert.Equal(0, Editor.lstCommunities.Items.Count)
        End Using
    End Sub

    ' SQLUpload stores the whole file through parameters; it reads back byte for byte.
    <Fact>
    Public Sub UploadedFileReadsBackByteForByte()
        Dim Name As String = "upload-" & Guid.NewGuid().ToString("N") & ".bin"
        Dim FilePath As String = Path.Combine(Path.GetTempPath(), Name)
        Dim Data(70000) As Byte
        Call New Random(7).NextBytes(Data)
        File.WriteAllBytes(FilePath, Data)

        Assert.True(SQLUpload(Name, FilePath, "1.2.3.4"))

        Dim Reader As SqlClient.SqlDataReader = GetSQLDataReader("Select FileData, FileSize, FileVersion from ClientFiles where Filename = '" & Name & "'")
        Assert.True(Reader.Read())
        Assert.Equal(Data, CType(Reader(0), Byte()))
        Assert.Equal(Data.Length, CInt(Reader(1)))
        Assert.Equal("1.2.3.4", CStr(Reader(2)))
        Reader.Close()
        SingleCommand("Delete from ClientFiles where Filename = '" & Name & "'")
        File.Delete(FilePath)

        ' A file that can't be read stores nothing.
        Assert.False(SQLUpload(Name, FilePath, "1.2.3.4"))
        Assert.Equal("", GetSQLField("Select FileSize from ClientFiles where Filename = '" & Name & "'"))
    End Sub

    ' A batch of the licence install counts handed a connection that has closed opens it again and runs.
    <Fact>
    Public Sub CommandOnAClosedConnectionRuns()
        SingleCommand("Delete from SoftwareList where SoftwareName = 'Closed Conn'")
        SingleCommand("Insert into SoftwareList (SoftwareName, SoftwareVersion, Approval, Licenced, LicenceCount, ShowInReport, InstallCount) values ('Closed Conn', '', 0, 0, 0, 1, 0)")

        Using Conn As New SqlClient.SqlConnection(ConnectString)
            Dim Run As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() SingleCommandOpen("Update SoftwareList SET InstallCount = 7 where SoftwareName = 'Closed Conn'", Conn))
            Assert.True(Run.Wait(10000))
        End Using

        Assert.Equal("7", GetSQLField("Select InstallCount from SoftwareList where SoftwareName = 'Closed Conn'"))
    End Sub

End Class
