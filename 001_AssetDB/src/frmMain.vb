Imports System.Data.SqlClient

''' <summary>
''' The main window (Formx): the computer list at the left, the selected computer's panes at the
''' right, and the menus that start the program's jobs.
''' </summary>
Public Class frmMain

    ''' <summary>MachineInfo processes started from this window, counted by the scan throttle.</summary>
    Public ScanProcesses As New List(Of Process)
    ''' <summary>The scans of this window by computer number, the number MachineInfo reports its progress with.</summary>
    Friend Scans As New Dictionary(Of Integer, xScanDetails)
    ''' <summary>The service row an action waits on; tmrServiceTimer polls its status.</summary>
    Private ServiceItem As ListViewItem

    Public Sub New()
        Formx = Me
        InitializeComponent()
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartUp()
    End Sub

    ''' <summary>
    ''' Settings, database (the wizard when it can't be opened), licence line, tools, sorters, and
    ''' the computer list.
    ''' </summary>
    Public Sub StartUp()
        GetConnectionString()
        If CheckIfDatabaseExists() = False Then
            frmCreateAssetDB.ShowDialog()
            ' Without a database the program has nothing to show.
            If CancelSetup Then End
            GetConnectionString()
        End If
        Try
            ' As frmAbout: the expiry shows only for a key the licence check accepts.
            Dim LicenceCheck As New AssetDBDLL.AssetDBDLL
            Dim RegistrationKey As String = GetSQLField("Select RegistrationKey from RegistrationDetails")
            If Val(LicenceCheck.GetLicenceCount(GetSQLField("Select RegisteredOwner from RegistrationDetails"), RegistrationKey)) > 0 Then
                TSLicence.Text = "Licence Expiry Date: " & LicenceCheck.GetExpiryDate(RegistrationKey)
                TSLicence.Visible = Not RegistrationKey.StartsWith("AVAS")
            End If
        Catch ex As Exception
        End Try
        GetToolCommands()
        ' The lists keep the order the SELECT gives until a header is clicked (SortList attaches the sorter).
        lvwComputersSorter = New ListViewColumnSorter
        lvwPrintersSorter = New ListViewColumnSorter
        ' As CSMonitor: MaxSimultaneousScans, 10 when unset.
        MaxScanCount = CInt(Val(GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "MaxSimultaneousScans", False)))
        If MaxScanCount < 1 Then MaxScanCount = 10
        ListComputers()
    End Sub

#Region "Computer list"

    ''' <summary>Asset rows not archived whose Computer, [IP Address] or LoggedOn begins with txtFilter.</summary>
    Public Sub ListComputers()
        Dim Field As String = "Computer"
        If optIPAddress.Checked Then Field = "[IP Address]"
        If optUser.Checked Then Field = "LoggedOn"
        lvwComputers.BeginUpdate()
        lvwComputers.Items.Clear()
        Try
            Using Conn As New SqlConnection(ConnectString), Cmd As New SqlCommand("SELECT Computer, LoggedOn, [IP Address], Updated FROM Asset WHERE (archived = 0 OR archived IS NULL) AND " & Field & " LIKE @Filter ORDER BY Computer", Conn)
                Cmd.Parameters.AddWithValue("@Filter", txtFilter.Text & "%")
                Conn.Open()
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    While Reader.Read
                        With lvwComputers.Items.Add(SafeDataItem(Reader, "Computer"))
                            .SubItems.Add(SafeDataItem(Reader, "LoggedOn"))
                            .SubItems.Add(SafeDataItem(Reader, "IP Address"))
                            .SubItems.Add(SafeDataItem(Reader, "Updated"))
                        End With
                    End While
                End Using
            End Using
        Catch ex As Exception
            ReportProgress(ex.Message, Color.Red)
        End Try
        lvwComputers.EndUpdate()
        lblComputerCount.Text = lvwComputers.Items.Count & " Node(s)"
    End Sub

    Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        ListComputers()
    End Sub

    Private Sub opt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optComputer.CheckedChanged, optIPAddress.CheckedChanged, optUser.CheckedChanged
        If CType(sender, RadioButton).Checked Then ListComputers()
    End Sub

    Private Sub lvwComputers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwComputers.SelectedIndexChanged
        If lvwComputers.SelectedItems.Count <> 1 Then Exit Sub
        txtComputer.Text = lvwComputers.SelectedItems(0).Text
        ShowComputer(txtComputer.Text)
    End Sub

    Private Sub lvwComputers_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvwComputers.ColumnClick
        SortList(lvwComputers, lvwComputersSorter, e.Column)
    End Sub

    Private Sub lvwPrinters_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvwPrinters.ColumnClick
        SortList(lvwPrinters, lvwPrintersSorter, e.Column)
    End Sub

    Private Sub SortList(ByVal LV As ListView, ByVal Sorter As ListViewColumnSorter, ByVal Column As Integer)
        If Column = Sorter.SortColumn AndAlso Sorter.Order = Windows.Forms.SortOrder.Ascending Then
            Sorter.Order = Windows.Forms.SortOrder.Descending
        Else
            Sorter.SortColumn = Column
            Sorter.Order = Windows.Forms.SortOrder.Ascending
        End If
        LV.ListViewItemSorter = Sorter
        LV.Sort()
    End Sub

    ''' <summary>The selected computers, or every computer in the list when none is selected.</summary>
    Private Function ChosenItems() As ArrayList
        If lvwComputers.SelectedItems.Count > 0 Then Return New ArrayList(lvwComputers.SelectedItems)
        Return New ArrayList(lvwComputers.Items)
    End Function

    ''' <summary>The computer names of the items.</summary>
    Private Function ComputerNames(ByVal Items As IEnumerable) As List(Of String)
        ComputerNames = New List(Of String)
        For Each Item As ListViewItem In Items
            ComputerNames.Add(Item.Text)
        Next
    End Function

#End Region

#Region "Selected computer"

    ''' <summary>Fills every pane for the computer; an offline one (lblIPAddress red) shows its database values.</summary>
    Public Sub ShowComputer(ByVal Computer As String)
        Me.Cursor = Cursors.WaitCursor
        ReportProgress("Loading " & Computer, Color.Black)
        For Each LV As ListView In {lvwHistory, lvwSoftware, lvwServices, lvwPrinters, lvwShares, lvwMappedDrives, lvwOpenFiles, lvwSNMPInterfaces}
            LV.Items.Clear()
        Next
        ClearUserLabels()
        Dim Fields As Object(,) = {{lblManufacturer, "Manufacturer"}, {lblModel, "Model"}, {lblDomain, "Domain"}, {lblBootDevice, "Boot Device"}, _
            {lblDescription, "Description"}, {lblOperatingSystem, "OS"}, {lblServicePack, "Service Pack"}, {lblOSVersion, "OS Version"}, _
            {lblOSSerial, "OSSerial"}, {lblProcessors, "Processor1"}, {lblProcessorSpeed, "Proc1 Speed"}, {lblCoreCount, "CoreCount"}, _
            {lblBIOS, "BIOS"}, {lblBIOSVersion, "Version"}, {lblSerialNumber, "SerialNum"}, {lblPhysicalMemory, "Physical Memory"}, _
            {lblFreePhysicalMemory, "Free Physical Mem"}, {lblFreeSpaceinPagingFiles, "Free Paging Space"}, {lblVirtualMemory, "Free Virtual Memory"}, _
            {lblCountryCode, "Country Code"}, {lblWindowsDirectory, "Windows Directory"}, {lblCurrentUser, "LoggedOn"}, {lblIPAddress, "IP Address"}, _
            {lblMacAddress, "NetMac"}, {lblSoundCard, "SoundCard"}, {lblVideoCard, "VideoCard"}, {lblMonitor, "Monitor"}, {lblLastUpdate, "Updated"}}
        Try
            Using Conn As New SqlConnection(ConnectString), Cmd As New SqlCommand("SELECT * FROM Asset WHERE Computer = @Computer", Conn)
                Cmd.Parameters.AddWithValue("@Computer", Computer)
                Conn.Open()
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    Reader.Read()
                    For i As Integer = 0 To Fields.GetUpperBound(0)
                        CType(Fields(i, 0), Label).Text = SafeDataItem(Reader, CStr(Fields(i, 1)))
                    Next
                    ' History is "date~action^".
                    For Each Entry As String In Split(SafeDataItem(Reader, "History"), "^")
                        If Entry <> "" Then lvwHistory.Items.Add(Split(Entry, "~")(0)).SubItems.Add(Mid(Entry, InStr(Entry, "~") + 1))
                    Next
                End Using
                Cmd.CommandText = "SELECT Software FROM Software WHERE SoftComputer = @Computer"
                SplitSoftware(lvwSoftware, Convert.ToString(Cmd.ExecuteScalar()))
            End Using
        Catch ex As Exception
            ReportProgress(ex.Message, Color.Red)
        End Try
        If lvwHistory.Items.Count > 0 Then lvwHistory.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        lblIPAddress.ForeColor = If(Answers(Computer), Color.Black, Color.Red)
        GetDriveInfo(Computer, lvwDisks)
        picDrive.Image = Nothing
        If CheckLive() Then
            Dim User As String = modGetUser.GetUserName(Computer, lblIPAddress.Text)
            If User <> "" Then lblCurrentUser.Text = User
            ListServices(Computer, lvwServices)
            GetServiceStartInfo(Computer, lvwServices)
            GetShares(Computer)
        End If
        GetPrinters(Computer)
        NetAdapters(Computer)
        If lblCurrentUser.Text <> "" Then UserInfo(lblCurrentUser.Text)
        Me.Cursor = Cursors.Default
    End Sub

    Private Function Answers(ByVal Computer As String) As Boolean
        Try
            Using P As New Net.NetworkInformation.Ping
                Return P.Send(Computer, 1000).Status = Net.NetworkInformation.IPStatus.Success
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub cmbNetAdapt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNetAdapt.SelectedIndexChanged
        If cmbNetAdapt.SelectedIndex < 0 Then Exit Sub
        With netarray(cmbNetAdapt.SelectedIndex)
            txtNetAdapter.Text = "Host Name : " & .netHostname & vbCrLf & "DNS Domain : " & .netDNS & vbCrLf & "MAC Address : " & .netMAC & vbCrLf & _
                "DHCP Enabled : " & .netDHCP & vbCrLf & "DHCP Server : " & .netDHCPServer & vbCrLf & "IP Address : " & .netIP & vbCrLf & _
                "Subnet Mask : " & .netSubnet & vbCrLf & "Gateway : " & .netGateway & vbCrLf & "DNS Servers : " & .netDNSServer & vbCrLf & _
                "WINS : " & .netWINS1 & " " & .netWINS2 & vbCrLf & "Switch : " & .NetSwitchName & " " & .NetSwitchIP & " port " & .NetSwitchPort & " VLAN " & .VLAN
        End With
    End Sub

    ''' <summary>Draws the drive's DriveHistory.History ("yyyy/MM/dd,free^...") into picDrive.</summary>
    Public Sub DoADrive(ByVal Computer As String, ByVal Drive As String, ByVal Size As Double)
        Dim Entries As New List(Of modDriveGraph.TypeGraphEntry)
        Try
            Using Conn As New SqlConnection(ConnectString), Cmd As New SqlCommand("SELECT History FROM DriveHistory WHERE DiskComputer = @Disk", Conn)
                Cmd.Parameters.AddWithValue("@Disk", Computer & "~" & Microsoft.VisualBasic.Left(Drive, 1))
                Conn.Open()
                For Each Entry As String In Split(Convert.ToString(Cmd.ExecuteScalar()), "^")
                    Dim Parts() As String = Split(Entry, ",")
                    If UBound(Parts) = 1 AndAlso IsDate(Parts(0)) Then
                        Dim Point As modDriveGraph.TypeGraphEntry
                        Point.xDate = CDate(Parts(0))
                        Point.ConvertedDate = Point.xDate.ToOADate
                        Point.Space = Val(Parts(1))
                        Entries.Add(Point)
                    End If
                Next
            End Using
        Catch ex As Exception
            ReportProgress(ex.Message, Color.Red)
        End Try
        GraphEntry = Entries.ToArray
        CreateDriveGraph(Computer, Drive, picDrive, Size)
    End Sub

    Private Sub lvwDisks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDisks.SelectedIndexChanged
        If lvwDisks.SelectedItems.Count <> 1 Then Exit Sub
        DoADrive(txtComputer.Text, lvwDisks.SelectedItems(0).Text, Val(lvwDisks.SelectedItems(0).SubItems(2).Text))
    End Sub

    Private Sub cmUpdateDrives_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmUpdateDrives.Click
        UpdateWMIDriveInfo(txtComputer.Text)
        GetDriveInfo(txtComputer.Text, lvwDisks)
    End Sub

    Private Sub DiskHistoryExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmDiskHistoryExcel.Click, mnuDiskHistoryExcel.Click
        If lvwDisks.SelectedItems.Count <> 1 Then Exit Sub
        ReportDiskHist(txtComputer.Text, lvwDisks.SelectedItems(0).Text, lvwDisks.SelectedItems(0).SubItems(2).Text)
    End Sub

    Private Sub cmDeletePrinter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmDeletePrinter.Click
        If lvwPrinters.SelectedItems.Count = 1 Then DeletePrinter(txtComputer.Text, lvwPrinters.SelectedItems(0).Text)
    End Sub

#End Region

#Region "Services"

    Private Function ChosenService() As Boolean
        If lvwServices.SelectedItems.Count <> 1 Then Return False
        ServiceItem = lvwServices.SelectedItems(0)
        Return True
    End Function

    Private Sub cmStartService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmStartService.Click
        If ChosenService() Then subStartService(txtComputer.Text, ServiceItem.Text)
    End Sub

    Private Sub cmStopService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmStopService.Click
        If ChosenService() Then StopService(txtComputer.Text, ServiceItem.Text)
    End Sub

    Private Sub cmPauseService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmPauseService.Click
        If ChosenService() Then PauseService(txtComputer.Text, ServiceItem.Text)
    End Sub

    Private Sub cmResumeService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmResumeService.Click
        If ChosenService() Then ResumeService(txtComputer.Text, ServiceItem.Text)
    End Sub

    Private Sub cmRemoveService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmRemoveService.Click
        If Not ChosenService() Then Exit Sub
        If MsgBox("Remove the service " & ServiceItem.SubItems(1).Text & " from " & txtComputer.Text & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation) <> MsgBoxResult.Yes Then Exit Sub
        RemoveService(txtComputer.Text, ServiceItem.Text)
        ListServices(txtComputer.Text, lvwServices)
        GetServiceStartInfo(txtComputer.Text, lvwServices)
    End Sub

    Private Sub cmStartType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmAutomatic.Click, cmManual.Click, cmDisabled.Click
        If Not ChosenService() Then Exit Sub
        ' Service start types: 2 automatic, 3 manual, 4 disabled.
        Dim StartType As Integer = Array.IndexOf(New Object() {cmAutomatic, cmManual, cmDisabled}, sender)
        If SetServiceStartType(txtComputer.Text, ServiceItem.Text, StartType + 2) Then ServiceItem.SubItems(3).Text = {"Auto", "Manual", "Disabled"}(StartType)
    End Sub

    Private Sub cmServiceConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmServiceConfig.Click
        If Not ChosenService() Then Exit Sub
        Dim Config As QUERY_SERVICE_CONFIG = GetServiceConfig(txtComputer.Text, ServiceItem.Text)
        MsgBox("Path : " & Config.pBinaryPathName & vbCrLf & "Account : " & Config.pServiceStartName & vbCrLf & "Start Type : " & Config.dwStartType & vbCrLf & "Dependencies : " & Config.pDependencies, MsgBoxStyle.Information, ServiceItem.SubItems(1).Text)
    End Sub

    Private Sub tmrServiceTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrServiceTimer.Tick
        UpdateServiceStatus(txtComputer.Text, ServiceItem.Text, ServiceItem)
    End Sub

#End Region

#Region "Tools"

    ''' <summary>Runs a tool's command (Tag of its Tools menu item) with the selected computer as its argument.</summary>
    Private Sub RunTool(ByVal Command As Object)
        If CStr(Command) = "" Or txtComputer.Text = "" Then Exit Sub
        Try
            Shell(CStr(Command) & " " & txtComputer.Text, AppWinStyle.NormalFocus)
        Catch ex As Exception
            ReportProgress(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub Tool_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool1ToolStripMenuItem.Click, Tool2ToolStripMenuItem.Click, Tool3ToolStripMenuItem.Click, Tool4ToolStripMenuItem.Click, Tool5ToolStripMenuItem.Click, Tool6ToolStripMenuItem.Click, Tool7ToolStripMenuItem.Click, Tool8ToolStripMenuItem.Click, Tool9ToolStripMenuItem.Click, Tool10ToolStripMenuItem.Click, Tool11ToolStripMenuItem.Click
        RunTool(CType(sender, ToolStripMenuItem).Tag)
    End Sub

    Private Sub CMTool_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMTool1.Click, CMTool2.Click, CMTool3.Click, CMTool4.Click, CMTool5.Click, CMTool6.Click, CMTool7.Click, CMTool8.Click, CMTool9.Click, CMTool10.Click, CMTool11.Click
        ' The context items carry the caption only; the command is on the menu item of the same number.
        Dim Tool As Integer = Array.IndexOf(New Object() {CMTool1, CMTool2, CMTool3, CMTool4, CMTool5, CMTool6, CMTool7, CMTool8, CMTool9, CMTool10, CMTool11}, sender)
        RunTool(New ToolStripMenuItem() {Tool1ToolStripMenuItem, Tool2ToolStripMenuItem, Tool3ToolStripMenuItem, Tool4ToolStripMenuItem, Tool5ToolStripMenuItem, Tool6ToolStripMenuItem, Tool7ToolStripMenuItem, Tool8ToolStripMenuItem, Tool9ToolStripMenuItem, Tool10ToolStripMenuItem, Tool11ToolStripMenuItem}(Tool).Tag)
    End Sub

    Private Sub mnuEditCommands_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditCommands.Click
        frmEditCommands.ShowDialog()
        GetToolCommands()
    End Sub

#End Region

#Region "Scanning"

    ''' <summary>MachineInfo's command line: "hwnd,computer,ConnectString,-u|,number"; hwnd receives its progress text.</summary>
    Public Function MachineInfoCommandLine(ByVal Computer As String, ByVal UserOnly As Boolean, ByVal Number As Integer) As String
        Return txtScanProgress.Handle.ToInt32 & "," & Computer & "," & ConnectString & "," & If(UserOnly, "-u", "") & "," & Number
    End Function

    ''' <summary>Scans still running, those started here or any MachineInfo process found.</summary>
    Public Function RunningScans() As Integer
        For Each P As Process In ScanProcesses.ToArray
            If P.HasExited Then ScanProcesses.Remove(P)
        Next
        Return Math.Max(ScanProcesses.Count, GetMIProcessCount())
    End Function

    ''' <summary>Starts MachineInfo for each computer, at most MaxScanCount at once, until StopScan.</summary>
    Public Sub ScanComputers(ByVal Computers As List(Of String), ByVal UserOnly As Boolean)
        StopScan = False
        ComputerCountToScan = Computers.Count
        TabControl1.SelectedTab = tabScans
        For Each Computer As String In Computers
            Do While RunningScans() >= MaxScanCount And Not StopScan
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            Loop
            If StopScan Then Exit For
            Dim Scan As xScanDetails
            Scan.Computer = Computer
            Scan.UserOnly = UserOnly
            Scan.ProgressBar = New CSScanProgressBar.CSProgress With {.Width = flpScans.ClientSize.Width - 25, .Height = 24, .Computer = Computer}
            flpScans.Controls.Add(Scan.ProgressBar)
            Scans(Scans.Count) = Scan
            Try
                ScanProcesses.Add(Process.Start(IO.Path.Combine(Application.StartupPath, "MachineInfo.exe"), MachineInfoCommandLine(Computer, UserOnly, Scans.Count - 1)))
            Catch ex As Exception
                ReportProgress(ex.Message, Color.Red)
            End Try
            ComputerCountToScan -= 1
            ReportProgress("Scanning " & Computer & ", " & ComputerCountToScan & " to start", Color.Black)
        Next
    End Sub

    ''' <summary>MachineInfo's progress (WM_SETTEXT): "computer,progress,number,type,MainComplete,SoftwareComplete".</summary>
    Private Sub txtScanProgress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScanProgress.TextChanged
        Dim Parts() As String = Split(txtScanProgress.Text, ",")
        If UBound(Parts) < 5 OrElse Not Scans.ContainsKey(CInt(Val(Parts(2)))) Then Exit Sub
        With Scans(CInt(Val(Parts(2)))).ProgressBar
            .MainComplete = (Parts(4) = "True")
            .SoftwareComplete = (Parts(5) = "True")
            ' Main (type 1) and software (type 2) each fill half the bar.
            If Parts(3) = "1" Then .Progress1 = Val(Parts(1)) / 2 Else .Progress2 = Val(Parts(1)) / 2
        End With
    End Sub

    Private Sub mnuScanSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanSelected.Click, mnuScanSelectedUser.Click
        ' Started after the click has returned, so the Scan menu (Stop Scanning) opens while a scan waits for a slot.
        BeginInvoke(New Action(Of List(Of String), Boolean)(AddressOf ScanComputers), ComputerNames(lvwComputers.SelectedItems), sender Is mnuScanSelectedUser)
    End Sub

    Private Sub mnuScanAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanAll.Click
        BeginInvoke(New Action(Of List(Of String), Boolean)(AddressOf ScanComputers), ComputerNames(lvwComputers.Items), False)
    End Sub

    Private Sub mnuStopScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStopScan.Click
        StopScan = True
        ' ForceMIStop throws when a MachineInfo process ends while it is listed; the scans started here still end.
        On Error Resume Next
        ForceMIStop()
        For Each P As Process In ScanProcesses
            If Not P.HasExited Then P.Kill()
        Next
        ReportProgress("Scanning stopped", Color.Black)
    End Sub

    Private Sub mnuFindUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindUsers.Click
        For Each Item As ListViewItem In ChosenItems()
            modScanForUsers.FindUserNewThread(Item.Text, ToolStripStatusLabel1, lvwComputers, Item)
        Next
    End Sub

    Private Sub mnuCheckNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckNames.Click
        For Each Item As ListViewItem In ChosenItems()
            modScanNameCheck.NameCheckNewThread(Item.Text, ToolStripStatusLabel1, lvwComputers, Item)
        Next
    End Sub

    Private Sub mnuPushConnectString_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPushConnectString.Click
        For Each Item As ListViewItem In lvwComputers.SelectedItems
            SetSQLRegNewThread(Item.Text)
        Next
    End Sub

    Private Sub mnuScanNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanNow.Click
        For Each Item As ListViewItem In lvwComputers.SelectedItems
            SetScanNowNewThread(Item.Text)
        Next
    End Sub

    Private Sub mnuDeployRemoteScanService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeployRemoteScanService.Click
        DeployRemoteScanService = ComputerNames(lvwComputers.SelectedItems).ToArray
        frmDeployRemoteScanService.Show()
    End Sub

#End Region

#Region "Computer menu"

    Private Sub mnuRefreshList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefreshList.Click
        ListComputers()
    End Sub

    ''' <summary>Wakes each adapter of the computer recorded in NetworkAdapters.</summary>
    Private Sub mnuWakeOnLAN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWakeOnLAN.Click
        Try
            Using Conn As New SqlConnection(ConnectString), Cmd As New SqlCommand("SELECT MacAddress, IPAddress, SubnetMask FROM NetworkAdapters WHERE Computer = @Computer", Conn)
                Cmd.Parameters.AddWithValue("@Computer", txtComputer.Text)
                Conn.Open()
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    While Reader.Read
                        MagicPacket(SafeDataItem(Reader, "MacAddress"), Trim(Split(SafeDataItem(Reader, "IPAddress"), ";")(0)), Trim(Split(SafeDataItem(Reader, "SubnetMask"), ";")(0)))
                    End While
                End Using
            End Using
            ReportProgress("Wake on LAN sent to " & txtComputer.Text, Color.Green)
        Catch ex As Exception
            ReportProgress(ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub mnuNetworkMonitor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNetworkMonitor.Click
        TabControl1.SelectedTab = tabNetwork
        NetGraph = New Double() {0}
        GetNetworkSpeed(txtComputer.Text, cmbNetAdapt.Text)
        NetworkCounter(txtComputer.Text, cmbNetAdapt.Text)
    End Sub

    Private Sub tmrNetworkMonitor_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrNetworkMonitor.Tick
        Try
            ReDim Preserve NetGraph(NetGraph.Length)
            NetGraph(UBound(NetGraph)) = NetworkUsage.NextValue
        Catch ex As Exception
            tmrNetworkMonitor.Enabled = False
            ReportProgress(ex.Message, Color.Red)
        End Try
        CreateNetGraph(picNetwork)
    End Sub

    Private Sub mnuTraceRoute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTraceRoute.Click
        TabControl1.SelectedTab = tabNetwork
        lvwTrace.Items.Clear()
        frmHiddenTrace.TraceRoute(txtComputer.Text, lvwTrace)
    End Sub

    ''' <summary>Contact, location, MAC, printer supplies and interfaces over SNMP, with the first community set.</summary>
    Private Sub mnuSNMPDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSNMPDetails.Click
        Dim Community As String = Split(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SNMPCommunities", False), ";")(0)
        Dim IPAddress As String = lblIPAddress.Text
        TabControl1.SelectedTab = tabSNMP
        txtSNMP.Text = "Contact : " & GetSNMPContact(IPAddress, Community) & vbCrLf & "Location : " & GetSNMPLocation(IPAddress, Community) & vbCrLf & _
            "MAC Address : " & GetSNMPMACAddress(IPAddress, Community) & vbCrLf
        CheckHPSNMP(IPAddress, Community, txtSNMP, picSNMP)
        lvwSNMPInterfaces.Items.Clear()
        GetSNMPInterfaceDetails(lvwSNMPInterfaces, IPAddress, 0, Community)
    End Sub

    Private Sub mnuHTTPDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHTTPDescription.Click
        TabControl1.SelectedTab = tabSNMP
        txtSNMP.Text = txtSNMP.Text & "HTTP : " & GetHTTPDescription(lblIPAddress.Text) & vbCrLf
    End Sub

    ''' <summary>
    ''' Records a device by address within the licensed computer count, as MachineInfo's discovery: SNMP when a
    ''' community answers with a name, else a web device when its page has a title.
    ''' </summary>
    Private Sub mnuAddDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddDevice.Click
        Dim Scan As xScanDetails
        Scan.IPAddress = InputBox("IP address of the device")
        If Scan.IPAddress = "" Then Exit Sub
        Dim LicenceCheck As New AssetDBDLL.AssetDBDLL
        If LicenceCheck.BelowComputerCount(Scan.IPAddress) = False Then
            ReportProgress("Computer count is NOT within licence limit. Computer : " & Scan.IPAddress, Color.Red)
            Exit Sub
        End If
        Scan = CheckForSNMP(Scan.IPAddress, Scan)
        ' CheckForSNMP leaves the name empty when no community recorded the device.
        If Scan.Computer = "" Then
            Scan.Model = GetHTTPDescription(Scan.IPAddress)
            If Scan.Model <> "" Then UpdateHTTPDetails(Scan.IPAddress, Scan)
        End If
        ListComputers()
    End Sub

    Private Sub mnuNetSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNetSend.Click
        Dim Message As String = InputBox("Message to " & txtComputer.Text)
        If Message <> "" Then NetSend(txtComputer.Text, Message)
    End Sub

    Private Sub mnuOpenFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenFiles.Click
        TabControl1.SelectedTab = tabOpenFiles
        EnumNetFile(txtComputer.Text, lvwOpenFiles)
    End Sub

    Private Sub cmCloseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmCloseFile.Click
        If lvwOpenFiles.SelectedItems.Count <> 1 Then Exit Sub
        CloseOpenFile(txtComputer.Text, CInt(lvwOpenFiles.SelectedItems(0).Text))
        EnumNetFile(txtComputer.Text, lvwOpenFiles)
    End Sub

    Private Sub cmFileProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmFileProperties.Click
        If lvwOpenFiles.SelectedItems.Count <> 1 Then Exit Sub
        ' The server's local path through its administrative share: C:\x becomes \\server\C$\x.
        ShowProperties("\\" & txtComputer.Text & "\" & Replace(lvwOpenFiles.SelectedItems(0).SubItems(4).Text, ":", "$", 1, 1), Me.Handle.ToInt32)
    End Sub

    Private Sub mnuDotNet2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDotNet2.Click
        MsgBox(".NET Framework 2 or later on " & txtComputer.Text & " : " & IsDotNet2Present(txtComputer.Text))
    End Sub

    Private Sub mnuComputerLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuComputerLocation.Click
        MsgBox("Location of " & txtComputer.Text & " : " & GetLocation(txtComputer.Text, lblDomain.Text, False))
    End Sub

    Private Sub mnuReboot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReboot.Click
        If MsgBox("Reboot " & txtComputer.Text & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation) = MsgBoxResult.Yes Then Reboot(txtComputer.Text)
    End Sub

    Private Sub mnuDeleteComputer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteComputer.Click
        If MsgBox("Delete " & txtComputer.Text & " from the database?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation) <> MsgBoxResult.Yes Then Exit Sub
        DeletePC(txtComputer.Text)
        ListComputers()
    End Sub

#End Region

#Region "User"

    Private Sub mnuUserDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUserDetails.Click
        UserInfo(lblCurrentUser.Text)
    End Sub

    Private Sub mnuResetPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetPassword.Click
        ResetPassword(lblLoginName.Text)
    End Sub

    Private Sub EnableAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEnableAccount.Click, lblAccountDisabled.Click
        If sender Is mnuEnableAccount Or lblAccountDisabled.Text = "True" Then EnableAccount(lblLoginName.Text)
    End Sub

    Private Sub UnlockAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUnlockAccount.Click, lblAccountLocked.Click
        If sender Is mnuUnlockAccount Or lblAccountLocked.Text = "True" Then UnlockAccount(lblLoginName.Text)
    End Sub

    Private Sub mnuUnlockAD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUnlockAD.Click
        Unlock2(lblLoginName.Text)
    End Sub

    Private Sub mnuUserDepartment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUserDepartment.Click
        Dim Login() As String = Split(lblLoginName.Text, "\")
        MsgBox("Department of " & lblLoginName.Text & " : " & GetDepartment(Login(UBound(Login)), If(UBound(Login) > 0, Login(0), ""), False))
    End Sub

    Private Sub lblEmailAddress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEmailAddress.Click
        If lblEmailAddress.Text <> "" Then Process.Start("mailto:" & lblEmailAddress.Text)
    End Sub

#End Region

#Region "Other menus"

    Private Sub mnuDatabaseSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDatabaseSetup.Click
        frmCreateAssetDB.ShowDialog()
        ListComputers()
    End Sub

    Private Sub mnuUploadClientFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUploadClientFile.Click
        Using Dialog As New OpenFileDialog
            If Dialog.ShowDialog() <> DialogResult.OK Then Exit Sub
            Try
                If SQLUpload(IO.Path.GetFileName(Dialog.FileName), Dialog.FileName, FileVersionInfo.GetVersionInfo(Dialog.FileName).FileVersion & "") Then
                    ReportProgress("Uploaded " & Dialog.FileName, Color.Green)
                Else
                    ReportProgress("Upload of " & Dialog.FileName & " failed", Color.Red)
                End If
            Catch ex As Exception
                ReportProgress("Upload of " & Dialog.FileName & " failed", Color.Red)
            End Try
        End Using
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuDeleteOld_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteOld.Click
        Dim DeleteForm As New frmArchiveOldRecords
        DeleteForm.Text = "Delete Old Records"
        DeleteForm.cmdDeleteOldComputers.Text = "Delete Old Records"
        DeleteForm.Show()
    End Sub

    Private Sub mnuRemoveOldSoftware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveOldSoftware.Click
        RemoveOldSoftwareEntriesFromDB()
    End Sub

    Private Sub mnuSytavio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSytavio.Click
        SytavioExcel()
    End Sub

    Private Sub OpenForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteDuplicates.Click, mnuSoftwareReport.Click, mnuLicences.Click, mnuSDReport.Click, mnuPingGraph.Click, mnuPingMonitor.Click, mnuTrace.Click, mnuNCheckRange.Click, mnuFindWindows9x.Click, mnuSizeCalculator.Click, mnuSNMPCommunities.Click, mnuSoftwareDeployment.Click, mnuAbout.Click, mnuRemoteScanService.Click, mnuComputerReport.Click, mnuMemoryConfig.Click, mnuGroups.Click, mnuArchiveOld.Click
        Dim ToOpen As Form = Nothing
        Select Case True
            Case sender Is mnuDeleteDuplicates : ToOpen = frmDeleteDuplicateSerialNumbers
            Case sender Is mnuSoftwareReport : ToOpen = frmSoftwareReportFilter
            Case sender Is mnuLicences : ToOpen = frmLicence
            Case sender Is mnuSDReport : ToOpen = frmSDReport
            Case sender Is mnuPingGraph : ToOpen = frmPingGraph
            Case sender Is mnuPingMonitor : ToOpen = frmPingMonitor
            Case sender Is mnuTrace : ToOpen = frmTrace
            Case sender Is mnuNCheckRange : ToOpen = frmNCheckRange
            Case sender Is mnuFindWindows9x : ToOpen = frmFindWindows9x
            Case sender Is mnuSizeCalculator : ToOpen = frmSizeCalculator
            Case sender Is mnuSNMPCommunities : ToOpen = frmSNMPCommunities
            Case sender Is mnuSoftwareDeployment : ToOpen = frmSoftwareDeployment
            Case sender Is mnuAbout : ToOpen = frmAbout
            Case sender Is mnuRemoteScanService : ToOpen = frmRemoteScanService
            Case sender Is mnuComputerReport : ToOpen = frmComputerReport
            Case sender Is mnuMemoryConfig : ToOpen = frmMemoryConfig
            Case sender Is mnuGroups : ToOpen = frmGroups
            Case sender Is mnuArchiveOld : ToOpen = frmArchiveOldRecords
        End Select
        ToOpen.Show()
        ToOpen.BringToFront()
    End Sub

#End Region

End Class
