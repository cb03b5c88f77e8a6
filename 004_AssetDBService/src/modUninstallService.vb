' Installs and uninstalls a Windows service on a machine named by IP address, by calling the
' Service Control Manager through advapi32 declarations. Both public routines first call
' ServiceInstalled, which lists that machine's services by name, and they skip the work if the
' service is already present (install) or absent (uninstall). Uninstall stops the service before
' opening the manager and deleting the service. Every handle opened is closed on every exit path
' after it was obtained, the service handle before the manager handle.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess


Module modUninstallService
    Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Private Const SC_MANAGER_CONNECT As Integer = &H1
    Private Const SC_MANAGER_CREATE_SERVICE As Integer = &H2
    Private Const SC_MANAGER_ENUMERATE_SERVICE As Integer = &H4
    Private Const SC_MANAGER_LOCK As Integer = &H8
    Private Const SC_MANAGER_QUERY_LOCK_STATUS As Integer = &H10
    Private Const SC_MANAGER_MODIFY_BOOT_CONFIG As Integer = &H20
    ''' <summary>
    ''' &amp;HF003F is STANDARD_RIGHTS_REQUIRED (&amp;HF0000) plus the six manager rights above,
    ''' which add up to &amp;H3F.
    ''' </summary>
    Private Const SC_MANAGER_ALL_ACCESS As Integer = &HF003F ' (STANDARD_RIGHTS_REQUIRED Or SC_MANAGER_CONNECT _ Or SC_MANAGER_CREATE_SERVICE _ Or SC_MANAGER_ENUMERATE_SERVICE _ Or SC_MANAGER_LOCK _ Or SC_MANAGER_QUERY_LOCK_STATUS _ Or SC_MANAGER_MODIFY_BOOT_CONFIG)
    Private Const SERVICE_QUERY_CONFIG As Integer = &H1
    Private Const SERVICE_CHANGE_CONFIG As Integer = &H2
    Private Const SERVICE_QUERY_STATUS As Integer = &H4
    Private Const SERVICE_ENUMERATE_DEPENDENTS As Integer = &H8
    Private Const SERVICE_START As Integer = &H10
    Private Const SERVICE_STOP As Integer = &H20
    Private Const SERVICE_PAUSE_CONTINUE As Integer = &H40
    Private Const SERVICE_INTERROGATE As Integer = &H80
    Private Const SERVICE_USER_DEFINED_CONTROL As Integer = &H100
    ''' <summary>
    ''' &amp;HF01FF is &amp;HF0000 plus the nine service rights above, which add up to &amp;H1FF.
    ''' </summary>
    Private Const SERVICE_ALL_ACCESS As Integer = &HF01FF ' (STANDARD_RIGHTS_REQUIRED Or SERVICE_QUERY_CONFIG _ Or SERVICE_CHANGE_CONFIG _ Or SERVICE_QUERY_STATUS _ Or SERVICE_ENUMERATE_DEPENDENTS _ Or SERVICE_START _ Or SERVICE_STOP _ Or SERVICE_PAUSE_CONTINUE _ Or SERVICE_INTERROGATE _ Or SERVICE_USER_DEFINED_CONTROL)

    ''' <summary>
    ''' These three values go to CreateService as its type, start mode and error control, so the
    ''' installed service runs in its own process and starts automatically.
    ''' </summary>
    Private Const SERVICE_WIN32_OWN_PROCESS As Integer = &H10
    Private Const SERVICE_AUTO_START As Integer = &H2
    Private Const SERVICE_ERROR_NORMAL As Integer = &H1


    Declare Auto Function OpenSCManager Lib "advapi32.dll" (ByVal sMachName As String, ByVal sDbName As String, ByVal iAccess As Integer) As Integer
    Declare Auto Function CloseServiceHandle Lib "advapi32.dll" (ByVal sHandle As Integer) As Integer
    Declare Auto Function CreateService Lib "advapi32.dll" (ByVal hSCM As Integer, ByVal sName As String, ByVal sDisplay As String, _
                                                              ByVal iAccess As Integer, ByVal iSvcType As Integer, ByVal iStartType As Integer, _
                                                              ByVal iError As Integer, ByVal sPath As String, ByVal sGroup As String, _
                                                              ByVal iTag As Integer, ByVal sDepends As String, ByVal sUser As String, _
                                                              ByVal sPass As String) As Integer
    Declare Auto Function OpenService Lib "advapi32.dll" (ByVal hSCManager As Int32, ByVal lpServiceName As String, ByVal dwDesiredAccess As Int32) As Int32
    Declare Auto Function DeleteService Lib "advapi32.dll" (ByVal hSvc As Int32) As [Boolean]


    Declare Auto Function GetLastError Lib "KERNEL32" () As Integer



    ''' <summary>
    ''' Any exception from creating or stopping the controller is swallowed, and Finally disposes
    ''' the controller whether or not the stop worked.
    ''' </summary>
    Private Function StopService(ByVal Computer As String, ByVal IPAddress As String, ByVal ServiceName As String) As Boolean
        Dim sc As New RemoteServiceController
        Try
            sc = New RemoteServiceController(ServiceName, IPAddress)
            ' Stop is only requested when the status is something other than Stopped.
            If Not sc.Status = ServiceControllerStatus.Stopped Then
                sc.Stop()
            End If
        Catch ex As Exception
        Finally
            If Not sc Is Nothing Then sc.Dispose()
        End Try
    End Function

    Public Sub UninstallService(ByVal Computer As String, ByVal IPAddress As String, ByVal ServiceName As String)

        ' Any runtime error resumes at the next statement, so a failure anywhere in this routine
        ' never reaches the caller.
        On Error Resume Next

        If Not ServiceInstalled(Computer, IPAddress, ServiceName) Then
            Exit Sub
        End If

        ' The service is stopped before it is deleted.
        StopService(Computer, IPAddress, ServiceName)

        Dim shSCManager As Int32
        Dim shService As Int32
        Dim DatabaseName As String = Nothing

        ' IPAddress is the target machine, and a Nothing database name selects that machine's
        ' default service database. A zero handle means the connection failed.
        shSCManager = OpenSCManager(IPAddress, DatabaseName, SC_MANAGER_ALL_ACCESS)

        If shSCManager = 0 Then
            Exit Sub
        End If

        shService = OpenService(shSCManager, ServiceName, SERVICE_ALL_ACCESS)

        If shService = 0 Then
            CloseServiceHandle(shSCManager)
            Exit Sub
        End If

        ' On failure the service handle and then the manager handle are closed before leaving.
        If Not DeleteService(shService) Then
            CloseServiceHandle(shService)
            CloseServiceHandle(shSCManager)
            Exit Sub
        End If

        CloseServiceHandle(shService)
        CloseServiceHandle(shSCManager)


    End Sub


    ''' <summary>
    ''' Returns True only when a listed service's name equals ServiceName exactly. If listing
    ''' throws, the exception is swallowed and the default False is returned, so an unreachable
    ''' machine reads as not installed.
    ''' </summary>
    Private Function ServiceInstalled(ByVal Computer As String, ByVal IPAddress As String, ByVal ServiceName As String) As Boolean

        Try

            Dim servicesToList As RemoteServiceController()
            Dim service As RemoteServiceController

            Try

                servicesToList = RemoteServiceController.GetServices(IPAddress)


                For Each service In servicesToList

                    If service.ServiceName = ServiceName Then
                        ServiceInstalled = True
                        Exit Function
                    End If

                Next

            Catch ex As Exception

            End Try

        Finally

        End Try

    End Function



    ''' <summary>
    ''' Returns True only after CreateService hands back a non-zero handle. It returns False when
    ''' the service already exists, when the manager cannot be opened or when creation fails.
    ''' </summary>
    Public Function InstallService(ByVal Computer As String, ByVal ServiceName As String, ByVal DisplayName As String, ByVal Username As String, ByVal Password As String, ByVal IPAddress As String) As Boolean

        If ServiceInstalled(Computer, IPAddress, ServiceName) Then
            Exit Function
        End If


        Dim shSCManager As Integer
        Dim shService As Integer
        Dim DatabaseName As String = Nothing

        Dim Path As String

        shSCManager = OpenSCManager(IPAddress, DatabaseName, SC_MANAGER_ALL_ACCESS)

        If shSCManager = 0 Then
            Exit Function
        End If

        ' This path is stored as the service's executable, with the %SystemRoot% variable left in
        ' the text.
        Path = "%SystemRoot%\AssetDB.Service.exe"


        ' The call passes no load-order group, a tag of 0 and no dependencies, and runs the
        ' service under the given Username and Password.
        shService = CreateService(shSCManager, ServiceName, DisplayName, SERVICE_ALL_ACCESS, SERVICE_WIN32_OWN_PROCESS, SERVICE_AUTO_START, SERVICE_ERROR_NORMAL, Path, Nothing, 0, Nothing, Username, Password)

        If shService = 0 Then
            CloseServiceHandle(shSCManager)
            Exit Function
        End If

        InstallService = True

        CloseServiceHandle(shService)
        CloseServiceHandle(shSCManager)

    End Function


End Module
