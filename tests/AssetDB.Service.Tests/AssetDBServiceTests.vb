Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

Public Class AssetDBServiceTests

    Private Class StartableService
        Inherits Global.AssetDB.Service.AssetDBService
        Public Sub StartNow()
            OnStart(Nothing)
        End Sub
        Public Sub StopNow()
            OnStop()
        End Sub
    End Class

    ' ScanNow = "1" is reset and MachineInfo.exe beside the service is started for this computer with the
    ' service's connect string. The MachineInfo.exe here is a script that records its arguments.
    <Fact>
    Public Sub ScanNowStartsMachineInfoForThisComputerAndIsReset()
        Dim Folder As String = Path.GetDirectoryName(GetType(Global.AssetDB.Service.AssetDBService).Assembly.Location)
        Dim ArgsFile As String = Path.Combine(Path.GetTempPath(), "assetdb-service-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(Path.Combine(Folder, "MachineInfo.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > " & ArgsFile & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(Folder, "MachineInfo.exe") & """").WaitForExit()
        Dim ConnectString As String = "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;"
        Dim Parameters As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters")
        Parameters.SetValue("ConnectString", ConnectString)
        Parameters.SetValue("ScanNow", "1")

        Dim Service As New StartableService
        Service.StartNow()
        Dim Waited As Integer = 0
        While Not File.Exists(ArgsFile) AndAlso Waited < 60000
            Thread.Sleep(250)
            Waited += 250
        End While
        Service.StopNow()

        Assert.Equal("0," & Environment.GetEnvironmentVariable("COMPUTERNAME") & "," & ConnectString & ",,0", File.ReadAllText(ArgsFile).Trim())
        Assert.Equal("0", CStr(Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters").GetValue("ScanNow")))
    End Sub

    ' The logged on user is written by AssetCommand, which first checks the server of the connect string. A server
    ' entry that comes second and names its port is still that server.
    <Fact>
    Public Sub LoggedOnIsWrittenWhenTheServerEntryNamesAPort()
        Dim Computer As String = "SVC-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ConnectString As String = "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;"
        Using Cn As New Data.SqlClient.SqlConnection(ConnectString)
            Cn.Open()
            Call New Data.SqlClient.SqlCommand("Insert into Asset (Computer, PreDomainName) values ('" & Computer & "', '" & Computer & "')", Cn).ExecuteNonQuery()
        End Using
        Dim ModSQL As Type = GetType(Global.AssetDB.Service.AssetDBService).Assembly.GetType("AssetDB.Service.modSQL")
        ModSQL.GetField("ConnectString").SetValue(Nothing, "Initial Catalog=CompulsionAsset;Server=127.0.0.1,1433;User Id=sa;Password=AssetDB1!;")

        ModSQL.GetMethod("AssetCommand").Invoke(Nothing, {"Update Asset Set LoggedOn = @p0 Where PreDomainName = @p1", New Object() {"DOMAIN\user", Computer}})

        Using Cn As New Data.SqlClient.SqlConnection(ConnectString)
            Cn.Open()
            Assert.Equal("DOMAIN\user", New Data.SqlClient.SqlCommand("Select LoggedOn from Asset where Computer = '" & Computer & "'", Cn).ExecuteScalar())
        End Using
    End Sub

End Class
