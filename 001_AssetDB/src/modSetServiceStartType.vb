''' <summary>
''' Sets the start type of a service on a given computer through the Win32 service control manager,
''' returning True only when the change succeeds. It opens the manager with connect access, then
''' opens the service with change-configuration access, then calls ChangeServiceConfig with every
''' setting except the start type left unchanged. At each failing step the Win32 error from
''' Err.LastDllError is reported in red, with 1722 given the RPC message, and the function returns
''' False. The service handle is closed before the manager handle, ahead of the final status update.
''' </summary>
Module modSetServiceStartType
    ''' <summary>
    ''' Passing -1 for service type and error control, and null strings for path, group,
    ''' dependencies, account, password and display name, tells ChangeServiceConfig to keep those
    ''' settings as they are.
    ''' </summary>
    Private Const SERVICE_NO_CHANGE As Integer = -1
    Private Const SERVICE_CHANGE_CONFIG As Integer = &H2
    Private Const SC_MANAGER_CONNECT As Integer = &H1

    Private Declare Function ChangeServiceConfig Lib "advapi32.dll" Alias "ChangeServiceConfigW" (ByVal hService As Integer, ByVal dwServiceType As Integer, ByVal dwStartType As Integer, ByVal dwErrorControl As Integer, ByVal lpBinaryPathName As String, ByVal lpLoadOrderGroup As String, ByVal lpdwTagId As Integer, ByVal lpDependencies As String, ByVal lpServiceStartName As String, ByVal lpPassword As String, ByVal lpDisplayName As String) As Integer
    Private Declare Function OpenSCManager Lib "Advapi32" Alias "OpenSCManagerA" (ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As Integer) As Integer
    Private Declare Function CloseServiceHandle Lib "Advapi32" (ByVal hSCObject As Integer) As Integer
    Private Declare Function OpenService Lib "Advapi32" Alias "OpenServiceA" (ByVal hSCManager As Integer, ByVal lpServiceName As String, ByVal dwDesiredAccess As Integer) As Integer

    ''' <summary>
    ''' StartType is passed straight through as the Win32 start-type value, and the ByRef strings
    ''' are only read.
    ''' </summary>
    Public Function SetServiceStartType(ByRef Computer As String, ByRef ServiceName As String, ByVal StartType As Integer) As Boolean
        On Error Resume Next
        Dim lHSCManager As Integer
        Dim lhService As Integer
        Dim lRV As Integer

        Call ReportProgress("Connecting to service manager", Color.Black)
        ' vbNullString as the database name opens the default services database; a zero handle
        ' means failure.
        lHSCManager = OpenSCManager(Computer, vbNullString, SC_MANAGER_CONNECT)

        If lHSCManager Then
            Call ReportProgress("Connecting to service", Color.Black)
            lhService = OpenService(lHSCManager, ServiceName, SERVICE_CHANGE_CONFIG)
            If lhService Then
                Call ReportProgress("Setting service start type", Color.Black)
                lRV = ChangeServiceConfig(lhService, SERVICE_NO_CHANGE, StartType, SERVICE_NO_CHANGE, vbNullString, vbNullString, 0, vbNullString, vbNullString, vbNullString, vbNullString)
                ' Zero is failure; Declare marshaling records the last Win32 error, which
                ' Err.LastDllError reads here before another API call can replace it.
                If lRV = 0 Then
                    SetServiceStartType = False
                    Select Case Err.LastDllError
                        Case 1722
                            Call ReportProgress("The RPC server is unavailable.", Color.Red)
                        Case Else
                            Call ReportProgress("Error: " & Err.LastDllError, Color.Red)
                    End Select
                Else
                    SetServiceStartType = True
                End If
                Call CloseServiceHandle(lhService)
            Else
                SetServiceStartType = False
                Select Case Err.LastDllError
                    Case 1722
                        Call ReportProgress("The RPC server is unavailable.", Color.Red)
                    Case Else
                        Call ReportProgress("Error: " & Err.LastDllError, Color.Red)
                End Select
                Call CloseServiceHandle(lhService)
            End If
            Call CloseServiceHandle(lHSCManager)
        Else
            SetServiceStartType = False
            Select Case Err.LastDllError
                Case 1722
                    Call ReportProgress("The RPC server is unavailable.", Color.Red)
                Case Else
                    Call ReportProgress("Error: " & Err.LastDllError, Color.Red)
            End Select
        End If

        ' Ready is reported only while the status text is still black, so a red error message
        ' stays visible.
        If Formx.ToolStripStatusLabel1.ForeColor = System.Drawing.Color.Black Then Call ReportProgress("Ready", Color.Green)
    End Function
End Module
