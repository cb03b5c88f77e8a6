Imports System.ServiceProcess

''' <summary>
''' The remote scan service on a scanned computer: stop, start, and deployment through
''' AssetDB.Remote.Scan.Service.Installer.exe. "" is this computer. Errors are ignored.
''' </summary>
Module modRemoteService

    Public Sub StopService(ByVal Computer As String, ByVal ServiceName As String, ByVal WaitForStop As Boolean)
        On Error Resume Next
        Dim s As New RemoteServiceController(ServiceName, If(Computer = "", ".", Computer))
        If s.Status <> ServiceControllerStatus.Stopped Then s.Stop()
        If WaitForStop = True Then s.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
        s.Dispose()
    End Sub

    Public Sub StartService(ByVal Computer As String, ByVal ServiceName As String, ByVal Args() As String)
        On Error Resume Next
        Dim s As New RemoteServiceController(ServiceName, If(Computer = "", ".", Computer))
        If s.Status <> ServiceControllerStatus.Running Then
            If Args Is Nothing Then s.Start() Else s.Start(Args)
        End If
        s.Dispose()
    End Sub

    ''' <summary>
    ''' Starts the installer for one computer with the remote scanning account from Parameters,
    ''' as the main program's deployment window does (no window handle to report to).
    ''' </summary>
    Public Sub DeployRemoteScanService(ByVal Computer As String, ByVal IPAddress As String)
        Try
            Dim OpenInfo As New ProcessStartInfo
            OpenInfo.Arguments = "0," & Computer & "," & GetSQLField(Computer, "Select Value from [Parameters] where xsetting ='RemoteScanningUsername'") & "," & _
                DecryptPassword(GetSQLField(Computer, "Select Value from [Parameters] where xsetting ='RemoteScanningPassword'"))
            OpenInfo.FileName = IO.Path.Combine(Application.StartupPath, "AssetDB.Remote.Scan.Service.Installer.exe")
            Process.Start(OpenInfo)
        Catch ex As Exception
            If DebugMI = True Then DebugOut(Computer, "Error in DeployRemoteScanService : " & ex.Message)
        End Try
    End Sub

End Module
