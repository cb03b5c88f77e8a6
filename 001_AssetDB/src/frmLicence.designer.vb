<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicence
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicence))
        Me.txtLicences = New System.Windows.Forms.TextBox
        Me.rdoUnlimited = New System.Windows.Forms.RadioButton
        Me.rdoNA = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lvwSoftware = New System.Windows.Forms.ListView
        Me.ctxSoftware = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SetApprovalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopySQLFilterToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CreateUninstallPackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteEntryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetLicenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdUpdateInstallCount = New System.Windows.Forms.Button
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.cmbApproval = New System.Windows.Forms.ComboBox
        Me.lvwComputers = New System.Windows.Forms.ListView
        Me.ctxComputer = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyComputerNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeploySoftwareToListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeploySoftwareToSelectedComputerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PingListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScanAllComputersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectComputerInMainFormToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UninstallSoftwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtComments = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbLicenceState = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbApprovalUpdate = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtLicenceCount = New System.Windows.Forms.TextBox
        Me.cmbShowInSoftwareReport = New System.Windows.Forms.ComboBox
        Me.lblSoftwareCount = New System.Windows.Forms.Label
        Me.txtManufacturer = New System.Windows.Forms.TextBox
        Me.lblComputerCount = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbLicence = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtInstallCount = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblPackage = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.ctxSoftware.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ctxComputer.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtLicences
        '
        Me.txtLicences.Dock = System.Windows.Forms.DockStyle.Left
        Me.txtLicences.Location = New System.Drawing.Point(124, 0)
        Me.txtLicences.Name = "txtLicences"
        Me.txtLicences.Size = New System.Drawing.Size(100, 21)
        Me.txtLicences.TabIndex = 2
        '
        'rdoUnlimited
        '
        Me.rdoUnlimited.AutoSize = True
        Me.rdoUnlimited.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoUnlimited.Location = New System.Drawing.Point(46, 0)
        Me.rdoUnlimited.Name = "rdoUnlimited"
        Me.rdoUnlimited.Size = New System.Drawing.Size(78, 0)
        Me.rdoUnlimited.TabIndex = 1
        Me.rdoUnlimited.Text = "Unlimited"
        Me.rdoUnlimited.UseVisualStyleBackColor = True
        '
        'rdoNA
        '
        Me.rdoNA.AutoSize = True
        Me.rdoNA.Checked = True
        Me.rdoNA.Dock = System.Windows.Forms.DockStyle.Left
        Me.rdoNA.Location = New System.Drawing.Point(0, 0)
        Me.rdoNA.Name = "rdoNA"
        Me.rdoNA.Size = New System.Drawing.Size(46, 0)
        Me.rdoNA.TabIndex = 0
        Me.rdoNA.TabStop = True
        Me.rdoNA.Text = "N/A"
        Me.rdoNA.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel1.Controls.Add(Me.txtLicences)
        Me.Panel1.Controls.Add(Me.rdoUnlimited)
        Me.Panel1.Controls.Add(Me.rdoNA)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 616)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1492, 0)
        Me.Panel1.TabIndex = 7
        '
        'lvwSoftware
        '
        Me.lvwSoftware.ContextMenuStrip = Me.ctxSoftware
        Me.lvwSoftware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwSoftware.FullRowSelect = True
        Me.lvwSoftware.GridLines = True
        Me.lvwSoftware.HideSelection = False
        Me.lvwSoftware.Location = New System.Drawing.Point(3, 3)
        Me.lvwSoftware.Name = "lvwSoftware"
        Me.lvwSoftware.Size = New System.Drawing.Size(1057, 358)
        Me.lvwSoftware.TabIndex = 8
        Me.lvwSoftware.UseCompatibleStateImageBehavior = False
        Me.lvwSoftware.View = System.Windows.Forms.View.Details
        '
        'ctxSoftware
        '
        Me.ctxSoftware.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetApprovalToolStripMenuItem, Me.CopySQLFilterToClipboardToolStripMenuItem, Me.CreateUninstallPackageToolStripMenuItem, Me.DeleteEntryToolStripMenuItem, Me.SetLicenceToolStripMenuItem})
        Me.ctxSoftware.Name = "ctxSoftware"
        Me.ctxSoftware.Size = New System.Drawing.Size(225, 114)
        '
        'SetApprovalToolStripMenuItem
        '
        Me.SetApprovalToolStripMenuItem.Name = "SetApprovalToolStripMenuItem"
        Me.SetApprovalToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.SetApprovalToolStripMenuItem.Text = "Approval"
        '
        'CopySQLFilterToClipboardToolStripMenuItem
        '
        Me.CopySQLFilterToClipboardToolStripMenuItem.Name = "CopySQLFilterToClipboardToolStripMenuItem"
        Me.CopySQLFilterToClipboardToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.CopySQLFilterToClipboardToolStripMenuItem.Text = "Copy SQL Filter to Clipboard"
        '
        'CreateUninstallPackageToolStripMenuItem
        '
        Me.CreateUninstallPackageToolStripMenuItem.Name = "CreateUninstallPackageToolStripMenuItem"
        Me.CreateUninstallPackageToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.CreateUninstallPackageToolStripMenuItem.Text = "Create Uninstall Package"
        '
        'DeleteEntryToolStripMenuItem
        '
        Me.DeleteEntryToolStripMenuItem.Name = "DeleteEntryToolStripMenuItem"
        Me.DeleteEntryToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.DeleteEntryToolStripMenuItem.Text = "Delete Selected Entry"
        '
        'SetLicenceToolStripMenuItem
        '
        Me.SetLicenceToolStripMenuItem.Name = "SetLicenceToolStripMenuItem"
        Me.SetLicenceToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.SetLicenceToolStripMenuItem.Text = "Licence"
        '
        'cmdUpdateInstallCount
        '
        Me.cmdUpdateInstallCount.AutoSize = True
        Me.cmdUpdateInstallCount.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdUpdateInstallCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdUpdateInstallCount.Location = New System.Drawing.Point(1337, 3)
        Me.cmdUpdateInstallCount.Name = "cmdUpdateInstallCount"
        Me.cmdUpdateInstallCount.Size = New System.Drawing.Size(247, 23)
        Me.cmdUpdateInstallCount.TabIndex = 9
        Me.cmdUpdateInstallCount.Text = "Update Install Counts"
        Me.cmdUpdateInstallCount.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 591)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1492, 25)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 20)
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 22)
        Me.ToolStripProgressBar1.Visible = False
        '
        'txtFilter
        '
        Me.txtFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilter.Location = New System.Drawing.Point(124, 3)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(150, 21)
        Me.txtFilter.TabIndex = 11
        '
        'cmbApproval
        '
        Me.cmbApproval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbApproval.FormattingEnabled = True
        Me.cmbApproval.Location = New System.Drawing.Point(684, 3)
        Me.cmbApproval.Name = "cmbApproval"
        Me.cmbApproval.Size = New System.Drawing.Size(150, 21)
        Me.cmbApproval.TabIndex = 12
        '
        'lvwComputers
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.lvwComputers, 4)
        Me.lvwComputers.ContextMenuStrip = Me.ctxComputer
        Me.lvwComputers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwComputers.FullRowSelect = True
        Me.lvwComputers.GridLines = True
        Me.lvwComputers.HideSelection = False
        Me.lvwComputers.Location = New System.Drawing.Point(3, 23)
        Me.lvwComputers.Name = "lvwComputers"
        Me.lvwComputers.Size = New System.Drawing.Size(407, 456)
        Me.lvwComputers.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwComputers.TabIndex = 13
        Me.lvwComputers.UseCompatibleStateImageBehavior = False
        Me.lvwComputers.View = System.Windows.Forms.View.Details
        '
        'ctxComputer
        '
        Me.ctxComputer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyComputerNameToolStripMenuItem, Me.DeploySoftwareToListToolStripMenuItem, Me.DeploySoftwareToSelectedComputerToolStripMenuItem, Me.PingListToolStripMenuItem, Me.ScanAllComputersToolStripMenuItem, Me.SelectComputerInMainFormToolStripMenuItem, Me.UninstallSoftwareToolStripMenuItem})
        Me.ctxComputer.Name = "ctxComputer"
        Me.ctxComputer.Size = New System.Drawing.Size(279, 158)
        '
        'CopyComputerNameToolStripMenuItem
        '
        Me.CopyComputerNameToolStripMenuItem.Name = "CopyComputerNameToolStripMenuItem"
        Me.CopyComputerNameToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.CopyComputerNameToolStripMenuItem.Text = "Copy Computer Name"
        '
        'DeploySoftwareToListToolStripMenuItem
        '
        Me.DeploySoftwareToListToolStripMenuItem.Name = "DeploySoftwareToListToolStripMenuItem"
        Me.DeploySoftwareToListToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.DeploySoftwareToListToolStripMenuItem.Text = "Deploy Software To List"
        '
        'DeploySoftwareToSelectedComputerToolStripMenuItem
        '
        Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Name = "DeploySoftwareToSelectedComputerToolStripMenuItem"
        Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Text = "Deploy Software to Selected Computer"
        '
        'PingListToolStripMenuItem
        '
        Me.PingListToolStripMenuItem.Name = "PingListToolStripMenuItem"
        Me.PingListToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.PingListToolStripMenuItem.Text = "Ping List"
        '
        'ScanAllComputersToolStripMenuItem
        '
        Me.ScanAllComputersToolStripMenuItem.Name = "ScanAllComputersToolStripMenuItem"
        Me.ScanAllComputersToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.ScanAllComputersToolStripMenuItem.Text = "Scan All Computers"
        '
        'SelectComputerInMainFormToolStripMenuItem
        '
        Me.SelectComputerInMainFormToolStripMenuItem.Name = "SelectComputerInMainFormToolStripMenuItem"
        Me.SelectComputerInMainFormToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.SelectComputerInMainFormToolStripMenuItem.Text = "Select Computer in main form"
        '
        'UninstallSoftwareToolStripMenuItem
        '
        Me.UninstallSoftwareToolStripMenuItem.Name = "UninstallSoftwareToolStripMenuItem"
        Me.UninstallSoftwareToolStripMenuItem.Size = New System.Drawing.Size(278, 22)
        Me.UninstallSoftwareToolStripMenuItem.Text = "Uninstall Selected Software"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 404)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1069, 138)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Details"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtComments, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbLicenceState, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbApprovalUpdate, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtLicenceCount, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbShowInSoftwareReport, 3, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1063, 118)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(3, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label8.Size = New System.Drawing.Size(141, 64)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Comment:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtComments
        '
        Me.txtComments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComments.Location = New System.Drawing.Point(150, 57)
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(526, 21)
        Me.txtComments.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label9.Location = New System.Drawing.Point(12, 27)
        Me.Label9.Name = "Label9"
        Me.Label9.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label9.Size = New System.Drawing.Size(132, 27)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Update Licence State:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbLicenceState
        '
        Me.cmbLicenceState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbLicenceState.FormattingEnabled = True
        Me.cmbLicenceState.Location = New System.Drawing.Point(150, 30)
        Me.cmbLicenceState.Name = "cmbLicenceState"
        Me.cmbLicenceState.Size = New System.Drawing.Size(526, 21)
        Me.cmbLicenceState.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label4.Size = New System.Drawing.Size(141, 18)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Update Approval State:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbApprovalUpdate
        '
        Me.cmbApprovalUpdate.FormattingEnabled = True
        Me.cmbApprovalUpdate.Location = New System.Drawing.Point(150, 3)
        Me.cmbApprovalUpdate.Name = "cmbApprovalUpdate"
        Me.cmbApprovalUpdate.Size = New System.Drawing.Size(526, 21)
        Me.cmbApprovalUpdate.TabIndex = 0
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label12.Location = New System.Drawing.Point(682, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label12.Size = New System.Drawing.Size(156, 27)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Update Licence Count:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(682, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label13.Size = New System.Drawing.Size(156, 27)
        Me.Label13.TabIndex = 24
        Me.Label13.Text = "Show In Software Report:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtLicenceCount
        '
        Me.txtLicenceCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLicenceCount.Location = New System.Drawing.Point(844, 3)
        Me.txtLicenceCount.Name = "txtLicenceCount"
        Me.txtLicenceCount.Size = New System.Drawing.Size(216, 21)
        Me.txtLicenceCount.TabIndex = 25
        '
        'cmbShowInSoftwareReport
        '
        Me.cmbShowInSoftwareReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbShowInSoftwareReport.FormattingEnabled = True
        Me.cmbShowInSoftwareReport.Location = New System.Drawing.Point(844, 30)
        Me.cmbShowInSoftwareReport.Name = "cmbShowInSoftwareReport"
        Me.cmbShowInSoftwareReport.Size = New System.Drawing.Size(216, 21)
        Me.cmbShowInSoftwareReport.TabIndex = 26
        '
        'lblSoftwareCount
        '
        Me.lblSoftwareCount.AutoSize = True
        Me.lblSoftwareCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSoftwareCount.Location = New System.Drawing.Point(3, 364)
        Me.lblSoftwareCount.Name = "lblSoftwareCount"
        Me.lblSoftwareCount.Size = New System.Drawing.Size(1057, 20)
        Me.lblSoftwareCount.TabIndex = 18
        Me.lblSoftwareCount.Text = "software count"
        '
        'txtManufacturer
        '
        Me.txtManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtManufacturer.Location = New System.Drawing.Point(425, 3)
        Me.txtManufacturer.Name = "txtManufacturer"
        Me.txtManufacturer.Size = New System.Drawing.Size(150, 21)
        Me.txtManufacturer.TabIndex = 19
        '
        'lblComputerCount
        '
        Me.lblComputerCount.AutoSize = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.lblComputerCount, 4)
        Me.lblComputerCount.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblComputerCount.Location = New System.Drawing.Point(3, 509)
        Me.lblComputerCount.Name = "lblComputerCount"
        Me.lblComputerCount.Size = New System.Drawing.Size(407, 13)
        Me.lblComputerCount.TabIndex = 20
        Me.lblComputerCount.Text = "ComputerCount"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1492, 49)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Filter"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 12
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 253.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtFilter, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtManufacturer, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbApproval, 5, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label10, 7, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdUpdateInstallCount, 11, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbLicence, 8, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label11, 9, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtInstallCount, 10, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(1486, 29)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(581, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label3.Size = New System.Drawing.Size(97, 29)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Approval State:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label1.Size = New System.Drawing.Size(115, 29)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Software like (x*):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(280, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label2.Size = New System.Drawing.Size(139, 29)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Manufacturer like (x*):"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(840, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label10.Size = New System.Drawing.Size(88, 29)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "Licence State:"
        '
        'cmbLicence
        '
        Me.cmbLicence.FormattingEnabled = True
        Me.cmbLicence.Location = New System.Drawing.Point(934, 3)
        Me.cmbLicence.Name = "cmbLicence"
        Me.cmbLicence.Size = New System.Drawing.Size(150, 21)
        Me.cmbLicence.TabIndex = 22
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(1090, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label11.Size = New System.Drawing.Size(85, 18)
        Me.Label11.TabIndex = 23
        Me.Label11.Text = "Install Count:"
        '
        'txtInstallCount
        '
        Me.txtInstallCount.Location = New System.Drawing.Point(1181, 3)
        Me.txtInstallCount.Name = "txtInstallCount"
        Me.txtInstallCount.Size = New System.Drawing.Size(150, 21)
        Me.txtInstallCount.TabIndex = 24
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1069, 404)
        Me.GroupBox3.TabIndex = 22
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Software"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel3.Controls.Add(Me.lvwSoftware, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblSoftwareCount, 0, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(1063, 384)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox4)
        Me.SplitContainer1.Size = New System.Drawing.Size(1492, 542)
        Me.SplitContainer1.SplitterDistance = 1069
        Me.SplitContainer1.TabIndex = 24
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TableLayoutPanel4)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(419, 542)
        Me.GroupBox4.TabIndex = 25
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Computers"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 4
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel4.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lvwComputers, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.lblComputerCount, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Label5, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblPackage, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Label7, 2, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblVersion, 3, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(413, 522)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 482)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Package:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Package:"
        '
        'lblPackage
        '
        Me.lblPackage.AutoSize = True
        Me.lblPackage.Location = New System.Drawing.Point(69, 0)
        Me.lblPackage.Name = "lblPackage"
        Me.lblPackage.Size = New System.Drawing.Size(0, 13)
        Me.lblPackage.TabIndex = 23
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(75, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "Version:"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(136, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(0, 13)
        Me.lblVersion.TabIndex = 25
        '
        'frmLicence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1492, 616)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLicence"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AssetDB - Manage Software Licences"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ctxSoftware.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ctxComputer.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicences As System.Windows.Forms.TextBox
    Friend WithEvents rdoUnlimited As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNA As System.Windows.Forms.RadioButton
    Friend WithEvents lvwSoftware As System.Windows.Forms.ListView
    Friend WithEvents cmdUpdateInstallCount As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents cmbApproval As System.Windows.Forms.ComboBox
    Friend WithEvents lvwComputers As System.Windows.Forms.ListView
    Friend WithEvents ctxComputer As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeploySoftwareToListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeploySoftwareToSelectedComputerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UninstallSoftwareToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbApprovalUpdate As System.Windows.Forms.ComboBox
    Friend WithEvents ctxSoftware As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopySQLFilterToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblSoftwareCount As System.Windows.Forms.Label
    Friend WithEvents ScanAllComputersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetApprovalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyComputerNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtManufacturer As System.Windows.Forms.TextBox
    Friend WithEvents lblComputerCount As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PingListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblPackage As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents CreateUninstallPackageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteEntryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectComputerInMainFormToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbLicenceState As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbLicence As System.Windows.Forms.ComboBox
    Friend WithEvents SetLicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtInstallCount As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtLicenceCount As System.Windows.Forms.TextBox
    Friend WithEvents cmbShowInSoftwareReport As System.Windows.Forms.ComboBox
End Class
