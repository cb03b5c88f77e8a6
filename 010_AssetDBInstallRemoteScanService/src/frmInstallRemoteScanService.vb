Imports Microsoft.Win32
Imports System.Net.NetworkInformation
Imports System.ServiceProcess

''' <summary>
''' Hidden form started by 001 frmDeployRemoteScanService with "hwnd,Computer,UserName,Password". It
''' installs the service "AssetDB Service" on the computer, reports each step to the window hwnd and
''' always ends with "Complete", the text that frees the caller's slot.
''' </summary>
Public Class frmInstallRemoteScanService

    Private Const ServiceName As String = "AssetDB Service"

    Private Sub frmInstallRemoteScanService_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Visible = False
            ' The fourth part keeps any comma of the password.
            Dim Commands() As String = Split(Command(), ",", 4)
            If Commands.Length = 4 Then
                ListWindows = CInt(Commands(0))
                SetConnectString()
                InstallRemoteScanService(Commands(1), Commands(2), Commands(3))
            End If
        Catch ex As Exception
        Finally
            ' Closed once the message loop runs: Close inside Load is refused.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub

    ''' <summary>
    ''' DBServer and ConnectStringType from HKCU, then HKLM; SQL login from HKCU.
    ''' </summary>
    Private Sub SetConnectString()
        Dim SQLServer As String = GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer", False)
        If SQLServer.Length = 0 Then SQLServer = GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", False)
        Dim ConnectStringType As String = GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", False)
        If ConnectStringType.Length = 0 Then ConnectStringType = GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", False)
        If ConnectStringType <> "SQL Authenication" Then
            ConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes"
        Else
            ConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;User Id=" & GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", False) & ";Password=" & GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", False) & ";"
        End If
    End Sub

    Private Sub InstallRemoteScanService(ByVal Computer As String, ByVal UserName As String, ByVal Password As String)
        Dim IPAddress As String = ""
        Try
            IPAddress = Net.Dns.GetHostEntry(Computer).AddressList(0).ToString

            ProgRep(ListWindows, Computer, "Pinging Computer", Color.LightBlue)
            Dim Reply As PingReply = New Ping().Send(IPAddress, 2000)
            If Reply.Status <> IPStatus.Success Then Throw New Exception("Ping failed : " & Reply.Status.ToString)

            ProgRep(ListWindows, Computer, "Checking for Install of DotNET2", Color.LightBlue)
            If Not CheckRegistryAccess(Computer) Then Throw New Exception("Unable to access registry")
            If CStr(GetString(Computer, RegistryHive.LocalMachine, "SOFTWARE\Microsoft\NET Framework Setup\NDP\v2.0.50727", "Install", True)) <> "1" Then Throw New Exception("DotNET2 is not installed")

            ' UninstallService stops the service, then deletes it.
            ProgRep(ListWindows, Computer, "Stopping Service", Color.LightBlue)
            ProgRep(ListWindows, Computer, "Deleting Service", Color.LightBlue)
            UninstallService(Computer, IPAddress, ServiceName)

            ' The service starts MachineInfo.exe from its own folder, the admin$ share (%SystemRoot%); the dlls are theirs.
            For Each FileName As String In New String() {"AssetDB.Service.exe", "MachineInfo.exe", "AssetDBDLL.dll", "WindowsHost.dll"}
                FileCopy(Application.StartupPath & "\" & FileName, "\\" & Computer & "\admin$\" & FileName)
                ProgRep(ListWindows, Computer, FileName & " Copied", Color.LightBlue)
            Next

            ProgRep(ListWindows, Computer, "Creating Service", Color.LightBlue)
            If Not InstallService(Computer, ServiceName, ServiceName, UserName, Password, IPAddress) Then Throw New Exception("Unable to create service")
            SaveString(Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters", "ConnectString", ConnectString)

            ProgRep(ListWindows, Computer, "Starting Service", Color.LightBlue)
            Dim Service As New RemoteServiceController(ServiceName, Computer)
            Service.Start()
            Service.Dispose()
            ProgRep(ListWindows, Computer, "Service Started", Color.LightGreen)

        Catch ex As Exception
            ReportScanError(Computer, IPAddress, "Error installing remote scan service", ex.Message, "")
            ProgRep(ListWindows, Computer, ex.Message, Color.LightSalmon)
        End Try
        ProgRep(ListWindows, Computer, "Complete", Color.LightGreen)
    End Sub

End Class
