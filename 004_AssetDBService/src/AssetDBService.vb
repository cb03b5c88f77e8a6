Imports System.Timers
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs on each scanned computer. The connect string comes from the service's Parameters key;
''' ScanNow = "1" there starts MachineInfo.exe for this computer, and the logged on user is kept
''' in Asset.LoggedOn.
''' </summary>
Public Class AssetDBService
    Inherits System.ServiceProcess.ServiceBase

    Private Const ParametersKey As String = "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters"
    Private Timer As New Timer
    Private LoggedOn As String

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New AssetDBService})
    End Sub

    Public Sub New()
        Me.ServiceName = "AssetDB Service"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        On Error Resume Next

        modSQL.ConnectString = modRegistry.GetString("", RegistryHive.LocalMachine, ParametersKey, "ConnectString", False, "")

        ' The programs this service starts are brought up to date from the server's ClientFiles.
        SaveSQLFile(Path.Combine(ApplicationPath, "MachineInfo.exe"), "MachineInfo.exe")
        SaveSQLFile(Path.Combine(ApplicationPath, "AssetDB.Remote.Installer.exe"), "AssetDB.Remote.Installer.exe")

        Timer.Interval = 5000
        AddHandler Timer.Elapsed, AddressOf TimerTick
        Timer.Enabled = True

    End Sub

    Protected Overrides Sub OnStop()
        Timer.Enabled = False
    End Sub

    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)

        On Error Resume Next

        If modRegistry.GetString("", RegistryHive.LocalMachine, ParametersKey, "ScanNow", False, "") = "1" Then
            modRegistry.SaveString("", RegistryHive.LocalMachine, ParametersKey, "ScanNow", "0")
            ScanComputer(Environ("COMPUTERNAME"))
        End If

        ' Only a change of user is written.
        Dim UserName As String = GetUserName("", "")
        If UserName <> LoggedOn Then
            AssetCommand("Update Asset Set LoggedOn = @p0 Where PreDomainName = @p1", UserName, Environ("COMPUTERNAME"))
            LoggedOn = UserName
        End If

    End Sub

    Private Sub ScanComputer(ByVal Computer As String)

        Dim StartInfo As New ProcessStartInfo()
        StartInfo.CreateNoWindow = True
        StartInfo.Arguments = "0," & Computer & "," & modSQL.ConnectString & ",,0"
        StartInfo.FileName = Path.Combine(ApplicationPath, "MachineInfo.exe")
        StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        StartInfo.WorkingDirectory = ApplicationPath
        Process.Start(StartInfo)

    End Sub

    ' The folder of this service's own exe (mono-service is the entry assembly under Mono).
    Private Function ApplicationPath() As String
        Return Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
    End Function

End Class
