''' <summary>
''' Lists and controls Windows services on a named computer, showing them in a ten-column ListView
''' and reporting progress through ReportProgress and the form's status label. ListServices fills
''' each row with the service name, display name, status and the pause and stop flags.
''' GetServiceStartInfo then matches WMI Win32_Service instances to those rows by name to add start
''' mode, account, process id, type and path, so it only has rows to fill after ListServices has
''' run. The start, pause, resume and stop routines set the shared ServiceWhat to the status they
''' expect and enable Formx.tmrServiceTimer, and UpdateServiceStatus turns that timer off once a
''' row's status text equals ServiceWhat. RemoveService stops and deletes a service through a WMI
''' moniker and reports its numeric result.
''' </summary>
Module modServices
    ''' <summary>
    ''' Target status text set by each control routine and compared by UpdateServiceStatus against
    ''' column 2, so it must be one of the exact strings written there, such as "Running", "Paused"
    ''' or "Stopped".
    ''' </summary>
    Public ServiceWhat As String
    ''' <summary>
    ''' Column layout built here: 0 service name, 1 display name, 2 status, 5 CanPauseAndContinue, 6
    ''' CanStop; columns 3, 4 and 7 to 9 stay empty for GetServiceStartInfo to fill.
    ''' </summary>
    Public Sub ListServices(ByVal Computer As String, ByVal LV As ListView)
        Dim lvw As ListViewItem
        Dim Row, Col As Integer
        Dim sc() As System.ServiceProcess.RemoteServiceController
        Dim DllErrNum As Integer

        Try
            ' The form is disabled and the list hidden while loading; the Finally block undoes all
            ' of this, including after the early Exit Sub below.
            Call EnableFormx(False)
            Row = 0
            Col = 0
            Application.DoEvents()
            Formx.Cursor = Cursors.WaitCursor
            LV.Visible = False
            LV.Items.Clear()
            ' Dropping the sorter first means items added during the load are not run through the
            ' old sorter one by one; a new sorter is installed at the end.
            LV.ListViewItemSorter = Nothing
            Call ReportProgress("Connecting to service manager", Color.Black)

            Try
                ' One controller per service on the computer; a connection failure surfaces here,
                ' before any row is added.
                sc = System.ServiceProcess.RemoteServiceController.GetServices(Computer)
            Catch srvEx As Exception
                ' The Win32 error code is read from the inner exception.
                ' 1722 gets its own message.
                If TypeOf srvEx.InnerException Is System.ComponentModel.Win32Exception Then DllErrNum = DirectCast(srvEx.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode
                If DllErrNum = 1722 Then
                    Call ReportProgress("The RPC server is unavailable.", System.Drawing.Color.Red)
                Else
                    Call ReportProgress("Error: " & srvEx.Message, Color.Red)
                End If
                Formx.Cursor = Cursors.Default
                Call EnableFormx(True)
                ' Exit Sub inside the outer Try still runs its Finally, which shows the list again
                ' and leaves the red message in place because Ready is skipped while the label is
                ' red.
                Exit Sub
            End Try

            Call ReportProgress("Enumerating services.", Color.Black)
            LV.BeginUpdate()

            ' For an empty array LBound is 0 and UBound is -1, so no rows are added.
            For Row = LBound(sc) To UBound(sc)
                ' Each pass moves the status text one step along ".", "..", "...", and back to
                ' "."; any other text matches no case and is left alone.
                Select Case Formx.ToolStripStatusLabel1.Text
                    Case "Enumerating services."
                        Call ReportProgress("Enumerating services..", Color.Black)
                    Case "Enumerating services.."
                        Call ReportProgress("Enumerating services...", Color.Black)
                    Case "Enumerating services..."
                        Call ReportProgress("Enumerating services.", Color.Black)
                End Select
                lvw = LV.Items.Add(sc(Row).ServiceName)
                ' Nine blank subitems give each row ten cells, indexes 0 to 9, so the SubItems(n)
                ' writes here and in GetServiceStartInfo stay in range.
                For Col = 1 To 9
                    lvw.SubItems.Add("")
                Next Col
                lvw.SubItems(1).Text = sc(Row).DisplayName
                ' The status enum becomes the same strings UpdateServiceStatus writes and
                ' ServiceWhat holds, which keeps the polling comparison working.
                Select Case sc(Row).Status
                    Case ServiceProcess.ServiceControllerStatus.ContinuePending
                        lvw.SubItems(2).Text = "Continue Pending"
                    Case ServiceProcess.ServiceControllerStatus.Paused
                        lvw.SubItems(2).Text = "Paused"
                    Case ServiceProcess.ServiceControllerStatus.PausePending
                        lvw.SubItems(2).Text = "Pause Pending"
                    Case ServiceProcess.ServiceControllerStatus.Running
                        lvw.SubItems(2).Text = "Running"
                    Case ServiceProcess.ServiceControllerStatus.StartPending
                        lvw.SubItems(2).Text = "Start Pending"
                    Case ServiceProcess.ServiceControllerStatus.Stopped
                        lvw.SubItems(2).Text = "Stopped"
                    Case ServiceProcess.ServiceControllerStatus.StopPending
                        lvw.SubItems(2).Text = "Stop Pending"
                End Select
                ' The Booleans are stored as "True" or "False" text in columns that are hidden
                ' below.
                lvw.SubItems(5).Text = sc(Row).CanPauseAndContinue
                lvw.SubItems(6).Text = sc(Row).CanStop
            Next Row
            Call EnableFormx(True)

            LV.EndUpdate()

            LV.Sort()
            ' AutoResizeColumns widens every column to its content, so columns 0, 5 and 6 have to
            ' be zeroed after it, not before.
            LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            LV.Columns(0).Width = 0
            LV.Columns(5).Width = 0
            LV.Columns(6).Width = 0

            LV.Sort()
            ' Installs a sorter on column 1, the display name, in ascending string order.
            LV.ListViewItemSorter = New ListViewSorter(1, SortOrder.Ascending, "String")

        Catch ex As Exception
            Call ReportProgress("Error: " & ex.Message, Color.Red)
        Finally
            LV.Visible = True
            Formx.Cursor = Cursors.Default
            Call EnableFormx(True)
            ' Ready is shown only when no step has left a red error in the status label.
            If Formx.ToolStripStatusLabel1.ForeColor <> Color.Red Then Call ReportProgress("Ready", Color.Green)
        End Try
    End Sub

    ''' <summary>
    ''' Adds WMI start data to rows already in LV; a service with no row of the same name is
    ''' skipped, so an empty list stays empty. Each instance scans the rows one by one, so 200
    ''' services against 200 rows costs up to 40,000 name comparisons.
    ''' </summary>
    Public Sub GetServiceStartInfo(ByVal Computer As String, ByVal LV As ListView)
        Dim oService As System.Management.ManagementObject = Nothing
        Call ReportProgress("Connecting to WMI processes", Color.Black)
        ' Path to the Win32_Service class in root\cimv2 on the target computer; the object is
        ' built outside the Try, and its instances are enumerated inside it.
        Dim oServiceClass As New System.Management.ManagementClass("\\" & Computer & "\root\cimv2:Win32_Service")
        Dim lvw As ListViewItem
        Call ReportProgress("Listing Services.", Color.Black)

        Call EnableFormx(False)
        Formx.Cursor = Cursors.WaitCursor
        LV.BeginUpdate()
        Try

            For Each oService In oServiceClass.GetInstances()
                Select Case Formx.ToolStripStatusLabel1.Text
                    Case "Listing Services."
                        Call ReportProgress("Listing Services..", Color.Black)
                    Case "Listing Services.."
                        Call ReportProgress("Listing Services...", Color.Black)
                    Case "Listing Services..."
                        Call ReportProgress("Listing Services.", Color.Black)
                End Select
                For Each lvw In LV.Items
                    ' Column 0 holds the ServiceName written by ListServices, which is compared
                    ' with WMI's name property; Exit For stops at the first match.
                    If lvw.Text = oService("name") Then
                        lvw.SubItems(3).Text = CStr(oService("Startmode"))
                        lvw.SubItems(4).Text = CStr(oService("startname"))
                        lvw.SubItems(7).Text = CStr(oService("processid"))
                        lvw.SubItems(8).Text = CStr(oService("ServiceType"))
                        lvw.SubItems(9).Text = CStr(oService("Pathname"))
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            Call ReportProgress("Error: " & ex.Message, Color.Red)
        Finally
            ' Ready is reported before EndUpdate, and only if no error has turned the label red.
            If Formx.ToolStripStatusLabel1.ForeColor <> Color.Red Then Call ReportProgress("Ready", Color.Green)
            LV.EndUpdate()
            LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            ' The hidden columns are zeroed again because the resize above widens them.
            LV.Columns(0).Width = 0
            LV.Columns(5).Width = 0
            LV.Columns(6).Width = 0
            Call EnableFormx(True)
            Formx.Cursor = Cursors.Default
            If Not oServiceClass Is Nothing Then oServiceClass.Dispose()
        End Try
    End Sub


    '' You can use Service.ServiceName or Service.DisplayName for the Service string
    Public Sub subStartService(ByVal Computer As String, ByVal Service As String)
        ' Any failure, in the constructor or in Start, jumps to PROC_ERR, which shows a message
        ' box rather than a status-label message.
        On Error GoTo PROC_ERR
        Dim s As System.ServiceProcess.RemoteServiceController
        ' Set first so that polling waits for "Running".
        ServiceWhat = "Running"
        Call ReportProgress("Connecting to service manager", Color.Black)
        s = New System.ServiceProcess.RemoteServiceController(Service, Computer)
        Call ReportProgress("Sending service start control", Color.Black)
        s.Start()
        ' Reached only when Start returned without error; UpdateServiceStatus turns the timer off
        ' once the row reads "Running".
        Formx.tmrServiceTimer.Enabled = True
        If Not s Is Nothing Then s.Dispose()
        s = Nothing
        Exit Sub
PROC_ERR:
        ' The title names the service and computer, and the inner exception's message follows
        ' after a blank line when there is one.
        MsgBox(Err.Description & If(Err.GetException.InnerException Is Nothing, "", vbNewLine & vbNewLine & Err.GetException.InnerException.Message), MsgBoxStyle.Exclamation, "Error Starting Service : " & Service & " on Computer : " & Computer)
        ' s is still Nothing if the constructor failed, hence the check before Dispose.
        If Not s Is Nothing Then s.Dispose()
        s = Nothing
    End Sub

    ''' <summary>
    ''' A failed Pause is reported, and only a successful one enables the timer, polling for
    ''' "Paused".
    ''' </summary>
    Public Sub PauseService(ByVal Computer As String, ByVal Service As String)
        ' With errors resumed, a failure at any step leaves Err set, and the single Err.Number
        ' test after Pause decides between polling and a red error.
        On Error Resume Next
        Dim s As System.ServiceProcess.RemoteServiceController
        ServiceWhat = "Paused"
        Call ReportProgress("Connecting to service manager", Color.Black)
        s = New System.ServiceProcess.RemoteServiceController(Service, Computer)
        Call ReportProgress("Sending service start control", Color.Black)
        s.Pause()
        If Err.Number = 0 Then Formx.tmrServiceTimer.Enabled = True Else Call ReportProgress("Error: " & Err.Description, Color.Red)
        If Not s Is Nothing Then s.Dispose()
        s = Nothing
    End Sub

    Public Sub ResumeService(ByVal Computer As String, ByVal Service As String)
        On Error Resume Next
        Dim s As System.ServiceProcess.RemoteServiceController
        ' Resuming polls for the same "Running" target that a start uses.
        ServiceWhat = "Running"
        Call ReportProgress("Connecting to service manager", Color.Black)
        s = New System.ServiceProcess.RemoteServiceController(Service, Computer)
        Call ReportProgress("Sending service start control", Color.Black)
        s.Continue()
        Formx.tmrServiceTimer.Enabled = True
        If Not s Is Nothing Then s.Dispose()
        s = Nothing
    End Sub

    ''' <summary>
    ''' Stops and then deletes a service through a WMI object bound by a winmgmts moniker with
    ''' impersonation; the outcome goes only to the status label.
    ''' </summary>
    Sub RemoveService(ByVal Computer As String, ByVal Service As String)
        On Error Resume Next
        Dim retVal
        Call ReportProgress("Connecting to service", Color.Black)
        ' The service name is put in double quotes as the Win32_Service key; if binding fails, the
        ' calls below raise errors that are resumed until Delete, which is then reported as a
        ' failed delete.
        Dim oService As Object = GetObject("winmgmts:{impersonationLevel=impersonate}//" & Computer & "/root/cimv2:Win32_Service=""" & Service & """")

        Call ReportProgress("Sending service stop control", Color.Black)
        ' The StopService return value is not checked, and Delete is attempted whatever it
        ' returned.
        oService.StopService()

        Call ReportProgress("Sending delete command", Color.Black)
        ' Clears errors left by the bind or the stop so the test below reflects Delete alone.
        Err.Clear()
        retVal = oService.Delete()
        If Err.Number <> 0 Then
            Call ReportProgress("Service delete failed: " & Err.Description, Color.Red)
        ElseIf retVal = 0 Then
            Call ReportProgress("Service deleted successfully", Color.Black)
        Else
            Call ReportProgress("Service delete failed", Color.Red)
            Select Case retVal
                Case 1
                    Call ReportProgress("Not Supported", Color.Red)
                Case 2
                    Call ReportProgress("Access Denied", Color.Red)
                Case 3
                    Call ReportProgress("Dependent Services Running", Color.Red)
                Case 4
                    Call ReportProgress("Invalid Service Control", Color.Red)
                Case 5
                    Call ReportProgress("Service Cannot Accept Control", Color.Red)
                Case 6
                    Call ReportProgress("Service Not Active", Color.Red)
                Case 7
                    Call ReportProgress("Service Request Timeout", Color.Red)
                Case 8
                    Call ReportProgress("Unknown Failure", Color.Red)
                Case 9
                    Call ReportProgress("Path Not Found", Color.Red)
                Case 10
                    Call ReportProgress("Service Already Running", Color.Red)
                Case 11
                    Call ReportProgress("Service Database Locked", Color.Red)
                Case 12
                    Call ReportProgress("Service Dependency Deleted", Color.Red)
                Case 13
                    Call ReportProgress("Service Dependency Failure", Color.Red)
                Case 14
                    Call ReportProgress("Service Disabled", Color.Red)
                Case 15
                    Call ReportProgress("Service Logon Failure", Color.Red)
                Case 16
                    Call ReportProgress("Service Marked For Deletion", Color.Red)
                Case 17
                    Call ReportProgress("Service No Thread", Color.Red)
                Case 18
                    Call ReportProgress("Status Circular Dependency", Color.Red)
                Case 19
                    Call ReportProgress("Status Duplicate Name", Color.Red)
                Case 20
                    Call ReportProgress("Status Invalid Name", Color.Red)
                Case 21
                    Call ReportProgress("Status Invalid Parameter", Color.Red)
                Case 22
                    Call ReportProgress("Status Invalid Service Account", Color.Red)
                Case 23
                    Call ReportProgress("Status Service Exists", Color.Red)
                Case 24
                    Call ReportProgress("Service Paused", Color.Red)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Refuses to stop a service while any service that depends on it is not stopped, listing their
    ''' display names in a message box; otherwise it sends Stop and polls for "Stopped".
    ''' </summary>
    Public Sub StopService(ByVal Computer As String, ByVal Service As String)
        On Error Resume Next
        Dim objService As System.ServiceProcess.RemoteServiceController
        Dim dependsOn() As System.ServiceProcess.RemoteServiceController
        Dim DependentRunning As Boolean
        Dim strList As String
        ServiceWhat = "Stopped"
        Call ReportProgress("Connecting to service manager", Color.Black)
        objService = New System.ServiceProcess.RemoteServiceController(Service, Computer)

        ' DependentServices returns the services that need this one; an empty array has UBound -1,
        ' which skips the check.
        dependsOn = objService.DependentServices

        'Check if any services depend on the service to stop
        If UBound(dependsOn) > -1 Then
            'There are dependent services
            'Loop through all dependent services
            'Add the name of the dependent service to strList
            strList = "The following service(s) are dependent on the service selected: " & vbCrLf & vbCrLf
            For i As Integer = 0 To UBound(dependsOn)
                ' A fresh controller for each dependent, opened by name on the same computer,
                ' reads that dependent's current status.
                Dim objDependent As System.ServiceProcess.RemoteServiceController = New System.ServiceProcess.RemoteServiceController(dependsOn(i).ServiceName, Computer)
                'Check if the dependent service is stopped already
                If objDependent.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                    'The dependent service is not stopped
                    DependentRunning = True
                    'Add name to list of running dependent services
                    strList = strList & dependsOn(i).DisplayName.ToString & vbCrLf
                End If
                If Not objDependent Is Nothing Then objDependent.Dispose()
            Next
            'All dependent services have been checked

            'Add the possible solution to strList
            strList = strList & vbCrLf & "Please stop those services first"
            'If any of the dependent services are not stopped, cancel stopping service
            If DependentRunning = True Then
                ' Example: with two dependents, one Running and one Stopped, only the running
                ' one's display name is listed and the stop is cancelled.
                MsgBox(strList, MsgBoxStyle.Exclamation, "Unable to Stop Selected Service")
                If Not objService Is Nothing Then objService.Dispose()
                objService = Nothing
                Exit Sub
            End If
        End If
        Call ReportProgress("Sending service stop control", Color.Black)
        ' Clears errors resumed during the dependency check, so only a failure of Stop is
        ' reported.
        Err.Clear()
        objService.Stop()
        If Err.Number = 0 Then Formx.tmrServiceTimer.Enabled = True Else Call ReportProgress("Error: " & Err.Description, Color.Red)
        If Not objService Is Nothing Then objService.Dispose()
        objService = Nothing
    End Sub

    ''' <summary>
    ''' Re-reads one service's status into column 2 of Item, and once that text equals ServiceWhat
    ''' it refreshes the hidden flag columns, shows Ready and disables the timer. Example: after
    ''' StopService, a call that sees "Stop Pending" changes only column 2, and the first call that
    ''' sees "Stopped" ends polling.
    ''' </summary>
    Public Sub UpdateServiceStatus(ByVal Computer As String, ByVal Service As String, ByVal Item As ListViewItem)
        On Error Resume Next
        Dim s As System.ServiceProcess.RemoteServiceController
        s = New System.ServiceProcess.RemoteServiceController(Service, Computer)
        Select Case s.Status
            Case ServiceProcess.ServiceControllerStatus.ContinuePending
                Item.SubItems(2).Text = "Continue Pending"
            Case ServiceProcess.ServiceControllerStatus.Paused
                Item.SubItems(2).Text = "Paused"
            Case ServiceProcess.ServiceControllerStatus.PausePending
                Item.SubItems(2).Text = "Pause Pending"
            Case ServiceProcess.ServiceControllerStatus.Running
                Item.SubItems(2).Text = "Running"
            Case ServiceProcess.ServiceControllerStatus.StartPending
                Item.SubItems(2).Text = "Start Pending"
            Case ServiceProcess.ServiceControllerStatus.Stopped
                Item.SubItems(2).Text = "Stopped"
            Case ServiceProcess.ServiceControllerStatus.StopPending
                Item.SubItems(2).Text = "Stop Pending"
        End Select
        If Item.SubItems(2).Text = ServiceWhat Then
            ' The flags are refreshed here because they change with the service's state; for
            ' example, CanStop is False once the service has stopped.
            Item.SubItems(5).Text = s.CanPauseAndContinue
            Item.SubItems(6).Text = s.CanStop
            Call ReportProgress("Ready", Color.Green)
            Formx.tmrServiceTimer.Enabled = False
        End If
        If Not s Is Nothing Then s.Dispose()
        s = Nothing
    End Sub
End Module
