<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSoftwareDeployment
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSoftwareDeployment))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lvwPackages = New System.Windows.Forms.ListView()
        Me.mnuPackage = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyPackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeletePackage = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenamePackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAddRemoveProgramsName = New System.Windows.Forms.TextBox()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.cmdUpdatePackageDetails = New System.Windows.Forms.Button()
        Me.cmdAddNewPackage = New System.Windows.Forms.Button()
        Me.lvwSteps = New System.Windows.Forms.ListView()
        Me.mnuSteps = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteStepToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestServiceStepLocallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lvwProgress = New System.Windows.Forms.ListView()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.cmdCheckCurrentProgress = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtComputerSelection = New System.Windows.Forms.TextBox()
        Me.mnuSelection = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSaveFilter = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lvwAutoPackages = New System.Windows.Forms.ListView()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.mnuPackage.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.mnuSteps.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.mnuSelection.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(784, 467)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Cornsilk
        Me.TabPage1.Controls.Add(Me.SplitContainer2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(776, 441)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Packages"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer2.Size = New System.Drawing.Size(770, 435)
        Me.SplitContainer2.SplitterDistance = 481
        Me.SplitContainer2.SplitterWidth = 10
        Me.SplitContainer2.TabIndex = 3
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lvwPackages)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cmdAddNewPackage)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lvwSteps)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button1)
        Me.SplitContainer1.Size = New System.Drawing.Size(481, 435)
        Me.SplitContainer1.SplitterDistance = 228
        Me.SplitContainer1.SplitterWidth = 10
        Me.SplitContainer1.TabIndex = 3
        '
        'lvwPackages
        '
        Me.lvwPackages.BackColor = System.Drawing.SystemColors.Window
        Me.lvwPackages.ContextMenuStrip = Me.mnuPackage
        Me.lvwPackages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwPackages.FullRowSelect = True
        Me.lvwPackages.HideSelection = False
        Me.lvwPackages.Location = New System.Drawing.Point(0, 40)
        Me.lvwPackages.Name = "lvwPackages"
        Me.lvwPackages.Size = New System.Drawing.Size(228, 301)
        Me.lvwPackages.TabIndex = 5
        Me.lvwPackages.UseCompatibleStateImageBehavior = False
        Me.lvwPackages.View = System.Windows.Forms.View.Details
        '
        'mnuPackage
        '
        Me.mnuPackage.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyPackageToolStripMenuItem, Me.mnuDeletePackage, Me.RenamePackageToolStripMenuItem})
        Me.mnuPackage.Name = "mnuPackage"
        Me.mnuPackage.Size = New System.Drawing.Size(165, 70)
        '
        'CopyPackageToolStripMenuItem
        '
        Me.CopyPackageToolStripMenuItem.Name = "CopyPackageToolStripMenuItem"
        Me.CopyPackageToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.CopyPackageToolStripMenuItem.Text = "Copy Package"
        '
        'mnuDeletePackage
        '
        Me.mnuDeletePackage.Name = "mnuDeletePackage"
        Me.mnuDeletePackage.Size = New System.Drawing.Size(164, 22)
        Me.mnuDeletePackage.Text = "Delete Package"
        '
        'RenamePackageToolStripMenuItem
        '
        Me.RenamePackageToolStripMenuItem.Name = "RenamePackageToolStripMenuItem"
        Me.RenamePackageToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.RenamePackageToolStripMenuItem.Text = "Rename Package"
        '
        'GroupBox3
        '
        Me.GroupBox3.AutoSize = True
        Me.GroupBox3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtAddRemoveProgramsName)
        Me.GroupBox3.Controls.Add(Me.chkActive)
        Me.GroupBox3.Controls.Add(Me.cmdUpdatePackageDetails)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(0, 341)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(228, 94)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Package Details"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Location = New System.Drawing.Point(3, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(177, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Add/Remove Programs Name"
        '
        'txtAddRemoveProgramsName
        '
        Me.txtAddRemoveProgramsName.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtAddRemoveProgramsName.Location = New System.Drawing.Point(3, 30)
        Me.txtAddRemoveProgramsName.Name = "txtAddRemoveProgramsName"
        Me.txtAddRemoveProgramsName.Size = New System.Drawing.Size(222, 21)
        Me.txtAddRemoveProgramsName.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtAddRemoveProgramsName, "Please enter the name as it appears in Add/Remove Programs")
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chkActive.Location = New System.Drawing.Point(3, 51)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(222, 17)
        Me.chkActive.TabIndex = 2
        Me.chkActive.Text = "Deployment Active"
        Me.ToolTip1.SetToolTip(Me.chkActive, "Mark Deployment Active/Inactive")
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'cmdUpdatePackageDetails
        '
        Me.cmdUpdatePackageDetails.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdUpdatePackageDetails.Enabled = False
        Me.cmdUpdatePackageDetails.Location = New System.Drawing.Point(3, 68)
        Me.cmdUpdatePackageDetails.Name = "cmdUpdatePackageDetails"
        Me.cmdUpdatePackageDetails.Size = New System.Drawing.Size(222, 23)
        Me.cmdUpdatePackageDetails.TabIndex = 3
        Me.cmdUpdatePackageDetails.Text = "Up&date Package Details"
        Me.cmdUpdatePackageDetails.UseVisualStyleBackColor = True
        '
        'cmdAddNewPackage
        '
        Me.cmdAddNewPackage.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdAddNewPackage.Image = CType(resources.GetObject("cmdAddNewPackage.Image"), System.Drawing.Image)
        Me.cmdAddNewPackage.Location = New System.Drawing.Point(0, 0)
        Me.cmdAddNewPackage.Name = "cmdAddNewPackage"
        Me.cmdAddNewPackage.Size = New System.Drawing.Size(228, 40)
        Me.cmdAddNewPackage.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmdAddNewPackage, "Click to add a new package to the list")
        Me.cmdAddNewPackage.UseVisualStyleBackColor = True
        '
        'lvwSteps
        '
        Me.lvwSteps.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSteps.ContextMenuStrip = Me.mnuSteps
        Me.lvwSteps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwSteps.FullRowSelect = True
        Me.lvwSteps.HideSelection = False
        Me.lvwSteps.Location = New System.Drawing.Point(0, 40)
        Me.lvwSteps.MultiSelect = False
        Me.lvwSteps.Name = "lvwSteps"
        Me.lvwSteps.Size = New System.Drawing.Size(243, 395)
        Me.lvwSteps.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwSteps.TabIndex = 3
        Me.lvwSteps.UseCompatibleStateImageBehavior = False
        Me.lvwSteps.View = System.Windows.Forms.View.Details
        '
        'mnuSteps
        '
        Me.mnuSteps.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteStepToolStripMenuItem, Me.EditToolStripMenuItem, Me.MoveDownToolStripMenuItem, Me.MoveUpToolStripMenuItem, Me.TestServiceStepLocallyToolStripMenuItem})
        Me.mnuSteps.Name = "mnuSteps"
        Me.mnuSteps.Size = New System.Drawing.Size(203, 114)
        '
        'DeleteStepToolStripMenuItem
        '
        Me.DeleteStepToolStripMenuItem.Name = "DeleteStepToolStripMenuItem"
        Me.DeleteStepToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.DeleteStepToolStripMenuItem.Text = "Delete Step"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'MoveDownToolStripMenuItem
        '
        Me.MoveDownToolStripMenuItem.Name = "MoveDownToolStripMenuItem"
        Me.MoveDownToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.MoveDownToolStripMenuItem.Text = "Move Down"
        '
        'MoveUpToolStripMenuItem
        '
        Me.MoveUpToolStripMenuItem.Name = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.MoveUpToolStripMenuItem.Text = "Move Up"
        '
        'TestServiceStepLocallyToolStripMenuItem
        '
        Me.TestServiceStepLocallyToolStripMenuItem.Name = "TestServiceStepLocallyToolStripMenuItem"
        Me.TestServiceStepLocallyToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.TestServiceStepLocallyToolStripMenuItem.Text = "Test Service Step Locally"
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button1.Enabled = False
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(243, 40)
        Me.Button1.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.Button1, "Add Step to Package")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lvwProgress)
        Me.GroupBox2.Controls.Add(Me.lblProgress)
        Me.GroupBox2.Controls.Add(Me.cmdCheckCurrentProgress)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 188)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(279, 247)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Progress"
        '
        'lvwProgress
        '
        Me.lvwProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwProgress.FullRowSelect = True
        Me.lvwProgress.Location = New System.Drawing.Point(3, 17)
        Me.lvwProgress.Name = "lvwProgress"
        Me.lvwProgress.Size = New System.Drawing.Size(273, 191)
        Me.lvwProgress.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.lvwProgress, "Progress details")
        Me.lvwProgress.UseCompatibleStateImageBehavior = False
        Me.lvwProgress.View = System.Windows.Forms.View.Details
        '
        'lblProgress
        '
        Me.lblProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblProgress.Location = New System.Drawing.Point(3, 208)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(273, 13)
        Me.lblProgress.TabIndex = 3
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdCheckCurrentProgress
        '
        Me.cmdCheckCurrentProgress.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdCheckCurrentProgress.Enabled = False
        Me.cmdCheckCurrentProgress.Location = New System.Drawing.Point(3, 221)
        Me.cmdCheckCurrentProgress.Name = "cmdCheckCurrentProgress"
        Me.cmdCheckCurrentProgress.Size = New System.Drawing.Size(273, 23)
        Me.cmdCheckCurrentProgress.TabIndex = 2
        Me.cmdCheckCurrentProgress.Text = "&Check Current Progress"
        Me.cmdCheckCurrentProgress.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtComputerSelection)
        Me.GroupBox1.Controls.Add(Me.cmdSaveFilter)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(279, 188)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Computer Selection"
        '
        'txtComputerSelection
        '
        Me.txtComputerSelection.ContextMenuStrip = Me.mnuSelection
        Me.txtComputerSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComputerSelection.Location = New System.Drawing.Point(3, 17)
        Me.txtComputerSelection.Multiline = True
        Me.txtComputerSelection.Name = "txtComputerSelection"
        Me.txtComputerSelection.Size = New System.Drawing.Size(273, 145)
        Me.txtComputerSelection.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtComputerSelection, "The computer selection filter for the deployment. Please enter the SQL select sta" & _
                "tement required/Right click for the selection screen")
        '
        'mnuSelection
        '
        Me.mnuSelection.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectFilterToolStripMenuItem})
        Me.mnuSelection.Name = "mnuSelection"
        Me.mnuSelection.Size = New System.Drawing.Size(135, 26)
        '
        'SelectFilterToolStripMenuItem
        '
        Me.SelectFilterToolStripMenuItem.Name = "SelectFilterToolStripMenuItem"
        Me.SelectFilterToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.SelectFilterToolStripMenuItem.Text = "Select Filter"
        '
        'cmdSaveFilter
        '
        Me.cmdSaveFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdSaveFilter.Location = New System.Drawing.Point(3, 162)
        Me.cmdSaveFilter.Name = "cmdSaveFilter"
        Me.cmdSaveFilter.Size = New System.Drawing.Size(273, 23)
        Me.cmdSaveFilter.TabIndex = 1
        Me.cmdSaveFilter.Text = "&Save Filter"
        Me.cmdSaveFilter.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.Controls.Add(Me.lvwAutoPackages)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.lblTotal)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(776, 441)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Package Installs Remaining"
        '
        'lvwAutoPackages
        '
        Me.lvwAutoPackages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwAutoPackages.FullRowSelect = True
        Me.lvwAutoPackages.GridLines = True
        Me.lvwAutoPackages.HideSelection = False
        Me.lvwAutoPackages.Location = New System.Drawing.Point(0, 0)
        Me.lvwAutoPackages.Name = "lvwAutoPackages"
        Me.lvwAutoPackages.Size = New System.Drawing.Size(776, 338)
        Me.lvwAutoPackages.TabIndex = 1
        Me.lvwAutoPackages.UseCompatibleStateImageBehavior = False
        Me.lvwAutoPackages.View = System.Windows.Forms.View.Details
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button2)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox4.Location = New System.Drawing.Point(0, 338)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(776, 90)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Key"
        '
        'Button2
        '
        Me.Button2.AutoSize = True
        Me.Button2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button2.Location = New System.Drawing.Point(712, 17)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(61, 70)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "&Refresh"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(11, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(235, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "SQL Not Valid or 0 Computers Returned"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.LightSalmon
        Me.Label3.Location = New System.Drawing.Point(11, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(201, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Package Not Active and SQL Valid"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.LightGreen
        Me.Label2.Location = New System.Drawing.Point(11, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(178, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Package Active and SQL Valid"
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblTotal.Location = New System.Drawing.Point(0, 428)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(0, 13)
        Me.lblTotal.TabIndex = 0
        '
        'frmSoftwareDeployment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 467)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSoftwareDeployment"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AssetDB - Software Deployment"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.mnuPackage.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.mnuSteps.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.mnuSelection.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents mnuPackage As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDeletePackage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSteps As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteStepToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveUpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestServiceStepLocallyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lvwSteps As System.Windows.Forms.ListView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lvwPackages As System.Windows.Forms.ListView
    Friend WithEvents cmdAddNewPackage As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents txtAddRemoveProgramsName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtComputerSelection As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lvwProgress As System.Windows.Forms.ListView
    Friend WithEvents cmdUpdatePackageDetails As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSelection As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdSaveFilter As System.Windows.Forms.Button
    Friend WithEvents cmdCheckCurrentProgress As System.Windows.Forms.Button
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents RenamePackageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyPackageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lvwAutoPackages As System.Windows.Forms.ListView
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
