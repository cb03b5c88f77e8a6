<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrServiceTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tmrNetworkMonitor = New System.Windows.Forms.Timer(Me.components)
        Me.tmrServiceTimer.Interval = 1000
        Me.tmrNetworkMonitor.Interval = 1000

        ' Menus
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New ToolStripMenuItem("&File")
        Me.mnuDatabaseSetup = New ToolStripMenuItem("&Database Setup...")
        Me.mnuUploadClientFile = New ToolStripMenuItem("&Upload Client File...")
        Me.mnuExit = New ToolStripMenuItem("E&xit")
        Me.mnuFile.DropDownItems.AddRange(New ToolStripItem() {Me.mnuDatabaseSetup, Me.mnuUploadClientFile, New ToolStripSeparator, Me.mnuExit})
        Me.mnuScan = New ToolStripMenuItem("&Scan")
        Me.mnuScanSelected = New ToolStripMenuItem("Scan &Selected")
        Me.mnuScanSelectedUser = New ToolStripMenuItem("Scan Selected (&User Only)")
        Me.mnuScanAll = New ToolStripMenuItem("Scan &All in List")
        Me.mnuStopScan = New ToolStripMenuItem("S&top Scanning")
        Me.mnuFindUsers = New ToolStripMenuItem("Find &Logged On Users")
        Me.mnuCheckNames = New ToolStripMenuItem("&Check Computer Names")
        Me.mnuRemoteScanService = New ToolStripMenuItem("&Remote Scan Service Settings...")
        Me.mnuDeployRemoteScanService = New ToolStripMenuItem("&Deploy Remote Scan Service to Selected")
        Me.mnuPushConnectString = New ToolStripMenuItem("&Push Database Settings to Selected")
        Me.mnuScanNow = New ToolStripMenuItem("Remote Scan &Now on Selected")
        Me.mnuScan.DropDownItems.AddRange(New ToolStripItem() {Me.mnuScanSelected, Me.mnuScanSelectedUser, Me.mnuScanAll, Me.mnuStopScan, New ToolStripSeparator, Me.mnuFindUsers, Me.mnuCheckNames, New ToolStripSeparator, Me.mnuRemoteScanService, Me.mnuDeployRemoteScanService, Me.mnuPushConnectString, Me.mnuScanNow})
        Me.mnuComputer = New ToolStripMenuItem("&Computer")
        Me.mnuRefreshList = New ToolStripMenuItem("&Refresh List")
        Me.mnuComputerReport = New ToolStripMenuItem("Computer &Report...")
        Me.mnuMemoryConfig = New ToolStripMenuItem("&Memory Configuration...")
        Me.mnuDiskHistoryExcel = New ToolStripMenuItem("Disk &History to Excel")
        Me.mnuWakeOnLAN = New ToolStripMenuItem("&Wake on LAN")
        Me.mnuNetworkMonitor = New ToolStripMenuItem("Network M&onitor")
        Me.mnuTraceRoute = New ToolStripMenuItem("&Trace Route")
        Me.mnuSNMPDetails = New ToolStripMenuItem("S&NMP Details")
        Me.mnuHTTPDescription = New ToolStripMenuItem("HTTP &Description")
        Me.mnuAddDevice = New ToolStripMenuItem("&Add SNMP / Web Device")
        Me.mnuNetSend = New ToolStripMenuItem("Net &Send...")
        Me.mnuOpenFiles = New ToolStripMenuItem("Open &Files")
        Me.mnuDotNet2 = New ToolStripMenuItem("Check .NET &2")
        Me.mnuComputerLocation = New ToolStripMenuItem("&Location")
        Me.mnuReboot = New ToolStripMenuItem("Re&boot")
        Me.mnuDeleteComputer = New ToolStripMenuItem("D&elete Computer")
        Me.mnuComputer.DropDownItems.AddRange(New ToolStripItem() {Me.mnuRefreshList, Me.mnuComputerReport, Me.mnuMemoryConfig, Me.mnuDiskHistoryExcel, New ToolStripSeparator, Me.mnuWakeOnLAN, Me.mnuNetworkMonitor, Me.mnuTraceRoute, Me.mnuSNMPDetails, Me.mnuHTTPDescription, Me.mnuAddDevice, Me.mnuNetSend, Me.mnuOpenFiles, Me.mnuDotNet2, Me.mnuComputerLocation, New ToolStripSeparator, Me.mnuReboot, Me.mnuDeleteComputer})
        Me.mnuUser = New ToolStripMenuItem("&User")
        Me.mnuUserDetails = New ToolStripMenuItem("User &Details")
        Me.mnuGroups = New ToolStripMenuItem("&Groups...")
        Me.mnuResetPassword = New ToolStripMenuItem("&Reset Password")
        Me.mnuEnableAccount = New ToolStripMenuItem("&Enable Account")
        Me.mnuUnlockAccount = New ToolStripMenuItem("&Unlock Account")
        Me.mnuUnlockAD = New ToolStripMenuItem("Unlock Account (&Active Directory)")
        Me.mnuUserDepartment = New ToolStripMenuItem("D&epartment")
        Me.mnuUser.DropDownItems.AddRange(New ToolStripItem() {Me.mnuUserDetails, Me.mnuGroups, Me.mnuResetPassword, Me.mnuEnableAccount, Me.mnuUnlockAccount, Me.mnuUnlockAD, Me.mnuUserDepartment})
        Me.mnuReports = New ToolStripMenuItem("&Reports")
        Me.mnuSoftwareReport = New ToolStripMenuItem("&Software Report...")
        Me.mnuLicences = New ToolStripMenuItem("&Licences...")
        Me.mnuSDReport = New ToolStripMenuItem("Software &Deployment Report...")
        Me.mnuSytavio = New ToolStripMenuItem("&Users, Computers and Software to Excel")
        Me.mnuReports.DropDownItems.AddRange(New ToolStripItem() {Me.mnuSoftwareReport, Me.mnuLicences, Me.mnuSDReport, Me.mnuSytavio})
        Me.mnuDatabase = New ToolStripMenuItem("&Database")
        Me.mnuArchiveOld = New ToolStripMenuItem("&Archive Old Records...")
        Me.mnuDeleteOld = New ToolStripMenuItem("&Delete Old Records...")
        Me.mnuDeleteDuplicates = New ToolStripMenuItem("Delete Duplicate &Serial Numbers...")
        Me.mnuRemoveOldSoftware = New ToolStripMenuItem("&Remove Old Software Entries")
        Me.mnuDatabase.DropDownItems.AddRange(New ToolStripItem() {Me.mnuArchiveOld, Me.mnuDeleteOld, Me.mnuDeleteDuplicates, Me.mnuRemoveOldSoftware})
        Me.mnuTools = New ToolStripMenuItem("&Tools")
        Me.Tool1ToolStripMenuItem = New ToolStripMenuItem("Tool 1")
        Me.Tool2ToolStripMenuItem = New ToolStripMenuItem("Tool 2")
        Me.Tool3ToolStripMenuItem = New ToolStripMenuItem("Tool 3")
        Me.Tool4ToolStripMenuItem = New ToolStripMenuItem("Tool 4")
        Me.Tool5ToolStripMenuItem = New ToolStripMenuItem("Tool 5")
        Me.Tool6ToolStripMenuItem = New ToolStripMenuItem("Tool 6")
        Me.Tool7ToolStripMenuItem = New ToolStripMenuItem("Tool 7")
        Me.Tool8ToolStripMenuItem = New ToolStripMenuItem("Tool 8")
        Me.Tool9ToolStripMenuItem = New ToolStripMenuItem("Tool 9")
        Me.Tool10ToolStripMenuItem = New ToolStripMenuItem("Tool 10")
        Me.Tool11ToolStripMenuItem = New ToolStripMenuItem("Tool 11")
        Me.mnuEditCommands = New ToolStripMenuItem("&Edit Commands...")
        Me.mnuPingGraph = New ToolStripMenuItem("Ping &Graph...")
        Me.mnuPingMonitor = New ToolStripMenuItem("Ping &Monitor...")
        Me.mnuTrace = New ToolStripMenuItem("&Trace...")
        Me.mnuNCheckRange = New ToolStripMenuItem("Check &Range...")
        Me.mnuFindWindows9x = New ToolStripMenuItem("Find Windows &9x...")
        Me.mnuSizeCalculator = New ToolStripMenuItem("&Size Calculator...")
        Me.mnuSNMPCommunities = New ToolStripMenuItem("SNMP &Communities...")
        Me.mnuSoftwareDeployment = New ToolStripMenuItem("Software &Deployment...")
        Me.mnuTools.DropDownItems.AddRange(New ToolStripItem() {Me.Tool1ToolStripMenuItem, Me.Tool2ToolStripMenuItem, Me.Tool3ToolStripMenuItem, Me.Tool4ToolStripMenuItem, Me.Tool5ToolStripMenuItem, Me.Tool6ToolStripMenuItem, Me.Tool7ToolStripMenuItem, Me.Tool8ToolStripMenuItem, Me.Tool9ToolStripMenuItem, Me.Tool10ToolStripMenuItem, Me.Tool11ToolStripMenuItem, New ToolStripSeparator, Me.mnuEditCommands, New ToolStripSeparator, Me.mnuPingGraph, Me.mnuPingMonitor, Me.mnuTrace, Me.mnuNCheckRange, Me.mnuFindWindows9x, Me.mnuSizeCalculator, Me.mnuSNMPCommunities, Me.mnuSoftwareDeployment})
        Me.mnuHelp = New ToolStripMenuItem("&Help")
        Me.mnuAbout = New ToolStripMenuItem("&About...")
        Me.mnuHelp.DropDownItems.Add(Me.mnuAbout)
        Me.MenuStrip1.Items.AddRange(New ToolStripItem() {Me.mnuFile, Me.mnuScan, Me.mnuComputer, Me.mnuUser, Me.mnuReports, Me.mnuDatabase, Me.mnuTools, Me.mnuHelp})

        ' Context menus
        Me.cmsComputers = New ContextMenuStrip(Me.components)
        Me.CMTool1 = New ToolStripMenuItem("Tool 1")
        Me.CMTool2 = New ToolStripMenuItem("Tool 2")
        Me.CMTool3 = New ToolStripMenuItem("Tool 3")
        Me.CMTool4 = New ToolStripMenuItem("Tool 4")
        Me.CMTool5 = New ToolStripMenuItem("Tool 5")
        Me.CMTool6 = New ToolStripMenuItem("Tool 6")
        Me.CMTool7 = New ToolStripMenuItem("Tool 7")
        Me.CMTool8 = New ToolStripMenuItem("Tool 8")
        Me.CMTool9 = New ToolStripMenuItem("Tool 9")
        Me.CMTool10 = New ToolStripMenuItem("Tool 10")
        Me.CMTool11 = New ToolStripMenuItem("Tool 11")
        Me.cmsComputers.Items.AddRange(New ToolStripItem() {Me.CMTool1, Me.CMTool2, Me.CMTool3, Me.CMTool4, Me.CMTool5, Me.CMTool6, Me.CMTool7, Me.CMTool8, Me.CMTool9, Me.CMTool10, Me.CMTool11})
        Me.cmsServices = New ContextMenuStrip(Me.components)
        Me.cmStartService = New ToolStripMenuItem("&Start")
        Me.cmStopService = New ToolStripMenuItem("S&top")
        Me.cmPauseService = New ToolStripMenuItem("&Pause")
        Me.cmResumeService = New ToolStripMenuItem("&Resume")
        Me.cmRemoveService = New ToolStripMenuItem("Re&move")
        Me.cmStartType = New ToolStripMenuItem("Start &Type")
        Me.cmAutomatic = New ToolStripMenuItem("&Automatic")
        Me.cmManual = New ToolStripMenuItem("&Manual")
        Me.cmDisabled = New ToolStripMenuItem("&Disabled")
        Me.cmStartType.DropDownItems.AddRange(New ToolStripItem() {Me.cmAutomatic, Me.cmManual, Me.cmDisabled})
        Me.cmServiceConfig = New ToolStripMenuItem("&Configuration")
        Me.cmsServices.Items.AddRange(New ToolStripItem() {Me.cmStartService, Me.cmStopService, Me.cmPauseService, Me.cmResumeService, Me.cmRemoveService, Me.cmStartType, Me.cmServiceConfig})
        Me.cmsPrinters = New ContextMenuStrip(Me.components)
        Me.cmDeletePrinter = New ToolStripMenuItem("&Delete Printer")
        Me.cmsPrinters.Items.Add(Me.cmDeletePrinter)
        Me.cmsDisks = New ContextMenuStrip(Me.components)
        Me.cmUpdateDrives = New ToolStripMenuItem("&Update from Computer")
        Me.cmDiskHistoryExcel = New ToolStripMenuItem("Disk &History to Excel")
        Me.cmsDisks.Items.AddRange(New ToolStripItem() {Me.cmUpdateDrives, Me.cmDiskHistoryExcel})
        Me.cmsOpenFiles = New ContextMenuStrip(Me.components)
        Me.cmCloseFile = New ToolStripMenuItem("&Close File")
        Me.cmFileProperties = New ToolStripMenuItem("&Properties")
        Me.cmsOpenFiles.Items.AddRange(New ToolStripItem() {Me.cmCloseFile, Me.cmFileProperties})

        ' Status bar
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New ToolStripStatusLabel("Ready")
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft
        Me.TSLicence = New ToolStripStatusLabel
        Me.TSLicence.Visible = False
        Me.StatusStrip1.Items.AddRange(New ToolStripItem() {Me.ToolStripStatusLabel1, Me.TSLicence})

        ' Computer list
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.Text = "Computers"
        Me.GroupBox1.Dock = DockStyle.Left
        Me.GroupBox1.Width = 300
        Me.lvwComputers = NewList("Computer", "User", "IP Address", "Updated")
        Me.lvwComputers.Columns(3).Width = 0
        Me.lvwComputers.ContextMenuStrip = Me.cmsComputers
        Me.txtFilter = New TextBox
        Me.txtFilter.Dock = DockStyle.Top
        Me.ToolTip.SetToolTip(Me.txtFilter, "Show the computers whose chosen field begins with this text")
        Me.optComputer = New RadioButton With {.Text = "Computer", .Checked = True, .AutoSize = True}
        Me.optIPAddress = New RadioButton With {.Text = "IP Address", .AutoSize = True}
        Me.optUser = New RadioButton With {.Text = "User", .AutoSize = True}
        Me.lblComputerCount = New Label With {.AutoSize = True, .Padding = New Padding(0, 5, 0, 0)}
        Me.flpFilter = New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Me.flpFilter.Controls.AddRange(New Control() {Me.optComputer, Me.optIPAddress, Me.optUser, Me.lblComputerCount})
        Me.GroupBox1.Controls.AddRange(New Control() {Me.lvwComputers, Me.flpFilter, Me.txtFilter})

        ' Selected computer and its panes
        Me.txtComputer = New TextBox With {.Dock = DockStyle.Top, .ReadOnly = True}
        Me.TabControl1 = New TabControl With {.Dock = DockStyle.Fill}

        Me.lblManufacturer = New Label : Me.lblModel = New Label : Me.lblDomain = New Label : Me.lblBootDevice = New Label
        Me.lblDescription = New Label : Me.lblOperatingSystem = New Label : Me.lblServicePack = New Label : Me.lblOSVersion = New Label
        Me.lblOSSerial = New Label : Me.lblProcessors = New Label : Me.lblProcessorSpeed = New Label : Me.lblCoreCount = New Label
        Me.lblBIOS = New Label : Me.lblBIOSVersion = New Label : Me.lblSerialNumber = New Label : Me.lblPhysicalMemory = New Label
        Me.lblFreePhysicalMemory = New Label : Me.lblFreeSpaceinPagingFiles = New Label : Me.lblVirtualMemory = New Label
        Me.lblCountryCode = New Label : Me.lblWindowsDirectory = New Label : Me.lblPurchaseDate = New Label : Me.lblDisposalDate = New Label
        Me.lblCurrentUser = New Label : Me.lblIPAddress = New Label : Me.lblMacAddress = New Label : Me.lblSoundCard = New Label
        Me.lblVideoCard = New Label : Me.lblMonitor = New Label : Me.lblLastUpdate = New Label
        Me.txtComments = New TextBox With {.Multiline = True, .Dock = DockStyle.Top, .Height = 50}
        Me.lvwHistory = NewList("Date", "Action")
        Me.tabDetails = NewPage("Details", Me.lvwHistory, Me.txtComments, NewTable( _
            "Manufacturer", Me.lblManufacturer, "Physical Memory", Me.lblPhysicalMemory, "Model", Me.lblModel, "Free Physical Memory", Me.lblFreePhysicalMemory, _
            "Domain", Me.lblDomain, "Free Space in Paging Files", Me.lblFreeSpaceinPagingFiles, "Boot Device", Me.lblBootDevice, "Free Virtual Memory", Me.lblVirtualMemory, _
            "Description", Me.lblDescription, "Country Code", Me.lblCountryCode, "Operating System", Me.lblOperatingSystem, "Windows Directory", Me.lblWindowsDirectory, _
            "Service Pack", Me.lblServicePack, "Purchase Date", Me.lblPurchaseDate, "Version", Me.lblOSVersion, "Disposal Date", Me.lblDisposalDate, _
            "OS Serial No.", Me.lblOSSerial, "Last User", Me.lblCurrentUser, "Processor(s)", Me.lblProcessors, "BIOS", Me.lblBIOS, _
            "Processor Speed", Me.lblProcessorSpeed, "BIOS Version", Me.lblBIOSVersion, "Core Count", Me.lblCoreCount, "BIOS Serial No.", Me.lblSerialNumber, _
            "IP Address", Me.lblIPAddress, "MAC Address", Me.lblMacAddress, "Sound Card", Me.lblSoundCard, "Video Card", Me.lblVideoCard, _
            "Monitor", Me.lblMonitor, "Last Update", Me.lblLastUpdate))

        Me.lblLoginName = New Label : Me.lblFirstName = New Label : Me.lblLastName = New Label : Me.lblDisplayName = New Label
        Me.lblJobTitle = New Label : Me.lblDivision = New Label : Me.lblDepartment = New Label : Me.lblManager = New Label
        Me.lblPhoneNumber = New Label : Me.lblMobilePhoneNumber = New Label : Me.lblEmailAddress = New Label : Me.lblLastLogon = New Label
        Me.lblAccountLocked = New Label : Me.lblAccountDisabled = New Label : Me.lblLogonServer = New Label
        Me.lblProxyServer = New Label : Me.lblProxyEnabled = New Label : Me.lblProxyBypass = New Label
        Me.lvwMappedDrives = NewList("Drive", "Path")
        Me.tabUser = NewPage("User", Me.lvwMappedDrives, NewTable( _
            "Login Name", Me.lblLoginName, "Email Address", Me.lblEmailAddress, "First Name", Me.lblFirstName, "Last Name", Me.lblLastName, _
            "Display Name", Me.lblDisplayName, "Job Title", Me.lblJobTitle, "Division", Me.lblDivision, "Department", Me.lblDepartment, _
            "Manager", Me.lblManager, "Phone Number", Me.lblPhoneNumber, "Mobile Phone", Me.lblMobilePhoneNumber, "Last Logon", Me.lblLastLogon, _
            "Account Locked", Me.lblAccountLocked, "Account Disabled", Me.lblAccountDisabled, "Logon Server", Me.lblLogonServer, "Proxy Server", Me.lblProxyServer, _
            "Proxy Enabled", Me.lblProxyEnabled, "Proxy Bypass", Me.lblProxyBypass))

        Me.picDrive = New PictureBox With {.Dock = DockStyle.Fill}
        Me.lvwDisks = NewList("Drive", "Description", "Size (MB)", "Free (MB)", "Volume Name", "File System", "Serial No.", "BitLocker")
        Me.lvwDisks.Dock = DockStyle.Top
        Me.lvwDisks.Height = 130
        Me.lvwDisks.ContextMenuStrip = Me.cmsDisks
        Me.tabDisks = NewPage("Disks", Me.picDrive, Me.lvwDisks)
        Me.lvwSoftware = NewList("Program", "Version", "Location", "Serial Number", "Registered Company", "Registered User")
        Me.tabSoftware = NewPage("Software", Me.lvwSoftware)
        Me.lvwServices = NewList("Name", "Display Name", "Status", "Start Mode", "Account", "Can Pause", "Can Stop", "PID", "Type", "Path")
        Me.lvwServices.ContextMenuStrip = Me.cmsServices
        Me.tabServices = NewPage("Services", Me.lvwServices)
        Me.lvwPrinters = NewList("Printer", "Driver", "Description", "Location", "Port", "Horizontal Resolution", "Vertical Resolution")
        Me.lvwPrinters.ContextMenuStrip = Me.cmsPrinters
        Me.tabPrinters = NewPage("Printers", Me.lvwPrinters)
        Me.lvwShares = NewList("Share", "Path", "Users")
        Me.tabShares = NewPage("Shares", Me.lvwShares)

        Me.cmbNetAdapt = New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.txtNetAdapter = New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .ReadOnly = True, .Height = 150, .ScrollBars = ScrollBars.Vertical}
        Me.picNetwork = New PictureBox With {.Dock = DockStyle.Top, .Height = 120}
        Me.lvwTrace = NewList("Hop", "IP Address", "ms", "Name")
        Me.tabNetwork = NewPage("Network", Me.lvwTrace, Me.picNetwork, Me.txtNetAdapter, Me.cmbNetAdapt)
        Me.lvwOpenFiles = NewList("ID", "Locks", "User", "Permission", "Path")
        Me.lvwOpenFiles.ContextMenuStrip = Me.cmsOpenFiles
        Me.tabOpenFiles = NewPage("Open Files", Me.lvwOpenFiles)
        Me.txtSNMP = New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .ReadOnly = True, .Height = 110, .ScrollBars = ScrollBars.Vertical}
        Me.picSNMP = New PictureBox With {.Dock = DockStyle.Top, .Height = 0}
        Me.lvwSNMPInterfaces = NewList("Interface", "Admin Status", "Oper Status", "Description", "IP Address", "Type", "Speed", "Physical Address", "", "", "")
        Me.tabSNMP = NewPage("SNMP", Me.lvwSNMPInterfaces, Me.picSNMP, Me.txtSNMP)
        Me.flpScans = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        Me.txtScanProgress = New TextBox With {.Visible = False}
        Me.tabScans = NewPage("Scans", Me.flpScans, Me.txtScanProgress)
        Me.TabControl1.TabPages.AddRange(New TabPage() {Me.tabDetails, Me.tabUser, Me.tabDisks, Me.tabSoftware, Me.tabServices, Me.tabPrinters, Me.tabShares, Me.tabNetwork, Me.tabOpenFiles, Me.tabSNMP, Me.tabScans})

        Me.pnlComputer = New Panel With {.Dock = DockStyle.Fill}
        Me.pnlComputer.Controls.AddRange(New Control() {Me.TabControl1, Me.txtComputer})

        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.AddRange(New Control() {Me.pnlComputer, Me.GroupBox1, Me.StatusStrip1, Me.MenuStrip1})
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "AssetDB"
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Function NewList(ByVal ParamArray Columns() As String) As ListView
        Dim LV As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
        For Each Column As String In Columns
            LV.Columns.Add(Column, 100)
        Next
        Return LV
    End Function

    ''' <summary>Caption and value labels in pairs, two pairs a row.</summary>
    Private Function NewTable(ByVal ParamArray Pairs() As Object) As TableLayoutPanel
        Dim Table As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 4}
        For i As Integer = 0 To UBound(Pairs) Step 2
            Table.Controls.Add(New Label With {.Text = CStr(Pairs(i)), .AutoSize = True, .Font = New Font(Me.Font, FontStyle.Bold)})
            CType(Pairs(i + 1), Label).AutoSize = True
            CType(Pairs(i + 1), Label).MinimumSize = New Size(170, 0)
            Table.Controls.Add(CType(Pairs(i + 1), Label))
        Next
        Return Table
    End Function

    Private Function NewPage(ByVal Text As String, ByVal ParamArray Controls() As Control) As TabPage
        Dim Page As New TabPage(Text)
        Page.Controls.AddRange(Controls)
        Return Page
    End Function

    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents tmrServiceTimer, tmrNetworkMonitor As System.Windows.Forms.Timer
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1, TSLicence As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuFile, mnuDatabaseSetup, mnuUploadClientFile, mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuScan, mnuScanSelected, mnuScanSelectedUser, mnuScanAll, mnuStopScan, mnuFindUsers, mnuCheckNames, mnuRemoteScanService, mnuDeployRemoteScanService, mnuPushConnectString, mnuScanNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuComputer, mnuRefreshList, mnuComputerReport, mnuMemoryConfig, mnuDiskHistoryExcel, mnuWakeOnLAN, mnuNetworkMonitor, mnuTraceRoute, mnuSNMPDetails, mnuHTTPDescription, mnuAddDevice, mnuNetSend, mnuOpenFiles, mnuDotNet2, mnuComputerLocation, mnuReboot, mnuDeleteComputer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUser, mnuUserDetails, mnuGroups, mnuResetPassword, mnuEnableAccount, mnuUnlockAccount, mnuUnlockAD, mnuUserDepartment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReports, mnuSoftwareReport, mnuLicences, mnuSDReport, mnuSytavio, mnuDatabase, mnuArchiveOld, mnuDeleteOld, mnuDeleteDuplicates, mnuRemoveOldSoftware As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools, mnuEditCommands, mnuPingGraph, mnuPingMonitor, mnuTrace, mnuNCheckRange, mnuFindWindows9x, mnuSizeCalculator, mnuSNMPCommunities, mnuSoftwareDeployment, mnuHelp, mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool1ToolStripMenuItem, Tool2ToolStripMenuItem, Tool3ToolStripMenuItem, Tool4ToolStripMenuItem, Tool5ToolStripMenuItem, Tool6ToolStripMenuItem, Tool7ToolStripMenuItem, Tool8ToolStripMenuItem, Tool9ToolStripMenuItem, Tool10ToolStripMenuItem, Tool11ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsComputers, cmsServices, cmsPrinters, cmsDisks, cmsOpenFiles As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CMTool1, CMTool2, CMTool3, CMTool4, CMTool5, CMTool6, CMTool7, CMTool8, CMTool9, CMTool10, CMTool11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmStartService, cmStopService, cmPauseService, cmResumeService, cmRemoveService, cmStartType, cmAutomatic, cmManual, cmDisabled, cmServiceConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmDeletePrinter, cmUpdateDrives, cmDiskHistoryExcel, cmCloseFile, cmFileProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents flpFilter, flpScans As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents pnlComputer As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabDetails, tabUser, tabDisks, tabSoftware, tabServices, tabPrinters, tabShares, tabNetwork, tabOpenFiles, tabSNMP, tabScans As System.Windows.Forms.TabPage
    Friend WithEvents txtFilter, txtComputer, txtComments, txtNetAdapter, txtSNMP, txtScanProgress As System.Windows.Forms.TextBox
    Friend WithEvents optComputer, optIPAddress, optUser As System.Windows.Forms.RadioButton
    Friend WithEvents cmbNetAdapt As System.Windows.Forms.ComboBox
    Friend WithEvents picDrive, picNetwork, picSNMP As System.Windows.Forms.PictureBox
    Friend WithEvents lvwComputers, lvwHistory, lvwMappedDrives, lvwDisks, lvwSoftware, lvwServices, lvwPrinters, lvwShares, lvwTrace, lvwOpenFiles, lvwSNMPInterfaces As System.Windows.Forms.ListView
    Friend WithEvents lblComputerCount As System.Windows.Forms.Label
    Friend WithEvents lblManufacturer, lblModel, lblDomain, lblBootDevice, lblDescription, lblOperatingSystem, lblServicePack, lblOSVersion, lblOSSerial, lblProcessors, lblProcessorSpeed, lblCoreCount As System.Windows.Forms.Label
    Friend WithEvents lblBIOS, lblBIOSVersion, lblSerialNumber, lblPhysicalMemory, lblFreePhysicalMemory, lblFreeSpaceinPagingFiles, lblVirtualMemory, lblCountryCode, lblWindowsDirectory, lblPurchaseDate, lblDisposalDate As System.Windows.Forms.Label
    Friend WithEvents lblCurrentUser, lblIPAddress, lblMacAddress, lblSoundCard, lblVideoCard, lblMonitor, lblLastUpdate As System.Windows.Forms.Label
    Friend WithEvents lblLoginName, lblFirstName, lblLastName, lblDisplayName, lblJobTitle, lblDivision, lblDepartment, lblManager, lblPhoneNumber, lblMobilePhoneNumber, lblEmailAddress, lblLastLogon As System.Windows.Forms.Label
    Friend WithEvents lblAccountLocked, lblAccountDisabled, lblLogonServer, lblProxyServer, lblProxyEnabled, lblProxyBypass As System.Windows.Forms.Label
End Class
