<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComputerReport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComputerReport))
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkShowUserDetails = New System.Windows.Forms.CheckBox
        Me.chkShowHistory = New System.Windows.Forms.CheckBox
        Me.chkShowDiskDrives = New System.Windows.Forms.CheckBox
        Me.chkShowSoftware = New System.Windows.Forms.CheckBox
        Me.chkShowServices = New System.Windows.Forms.CheckBox
        Me.chkShowSignatureBoxes = New System.Windows.Forms.CheckBox
        Me.cmdContinue = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(5)
        Me.Label1.Size = New System.Drawing.Size(343, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please select the options you require and click 'Continue'"
        '
        'chkShowUserDetails
        '
        Me.chkShowUserDetails.AutoSize = True
        Me.chkShowUserDetails.Checked = True
        Me.chkShowUserDetails.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowUserDetails.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowUserDetails.Location = New System.Drawing.Point(0, 23)
        Me.chkShowUserDetails.Name = "chkShowUserDetails"
        Me.chkShowUserDetails.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowUserDetails.Size = New System.Drawing.Size(468, 21)
        Me.chkShowUserDetails.TabIndex = 1
        Me.chkShowUserDetails.Text = "Show User Details"
        Me.chkShowUserDetails.UseVisualStyleBackColor = True
        '
        'chkShowHistory
        '
        Me.chkShowHistory.AutoSize = True
        Me.chkShowHistory.Checked = True
        Me.chkShowHistory.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowHistory.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowHistory.Location = New System.Drawing.Point(0, 44)
        Me.chkShowHistory.Name = "chkShowHistory"
        Me.chkShowHistory.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowHistory.Size = New System.Drawing.Size(468, 21)
        Me.chkShowHistory.TabIndex = 2
        Me.chkShowHistory.Text = "Show History"
        Me.chkShowHistory.UseVisualStyleBackColor = True
        '
        'chkShowDiskDrives
        '
        Me.chkShowDiskDrives.AutoSize = True
        Me.chkShowDiskDrives.Checked = True
        Me.chkShowDiskDrives.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowDiskDrives.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowDiskDrives.Location = New System.Drawing.Point(0, 65)
        Me.chkShowDiskDrives.Name = "chkShowDiskDrives"
        Me.chkShowDiskDrives.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowDiskDrives.Size = New System.Drawing.Size(468, 21)
        Me.chkShowDiskDrives.TabIndex = 3
        Me.chkShowDiskDrives.Text = "Show Disk Drives"
        Me.chkShowDiskDrives.UseVisualStyleBackColor = True
        '
        'chkShowSoftware
        '
        Me.chkShowSoftware.AutoSize = True
        Me.chkShowSoftware.Checked = True
        Me.chkShowSoftware.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowSoftware.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowSoftware.Location = New System.Drawing.Point(0, 86)
        Me.chkShowSoftware.Name = "chkShowSoftware"
        Me.chkShowSoftware.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowSoftware.Size = New System.Drawing.Size(468, 21)
        Me.chkShowSoftware.TabIndex = 4
        Me.chkShowSoftware.Text = "Show Software"
        Me.chkShowSoftware.UseVisualStyleBackColor = True
        '
        'chkShowServices
        '
        Me.chkShowServices.AutoSize = True
        Me.chkShowServices.Checked = True
        Me.chkShowServices.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowServices.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowServices.Location = New System.Drawing.Point(0, 107)
        Me.chkShowServices.Name = "chkShowServices"
        Me.chkShowServices.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowServices.Size = New System.Drawing.Size(468, 21)
        Me.chkShowServices.TabIndex = 5
        Me.chkShowServices.Text = "Show Services"
        Me.chkShowServices.UseVisualStyleBackColor = True
        '
        'chkShowSignatureBoxes
        '
        Me.chkShowSignatureBoxes.AutoSize = True
        Me.chkShowSignatureBoxes.Checked = True
        Me.chkShowSignatureBoxes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowSignatureBoxes.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkShowSignatureBoxes.Location = New System.Drawing.Point(0, 128)
        Me.chkShowSignatureBoxes.Name = "chkShowSignatureBoxes"
        Me.chkShowSignatureBoxes.Padding = New System.Windows.Forms.Padding(2)
        Me.chkShowSignatureBoxes.Size = New System.Drawing.Size(468, 21)
        Me.chkShowSignatureBoxes.TabIndex = 6
        Me.chkShowSignatureBoxes.Text = "Show Signature Boxes"
        Me.chkShowSignatureBoxes.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        Me.cmdContinue.AutoSize = True
        Me.cmdContinue.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdContinue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdContinue.Location = New System.Drawing.Point(0, 211)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(468, 23)
        Me.cmdContinue.TabIndex = 7
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.UseVisualStyleBackColor = True
        '
        'frmComputerReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(468, 234)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.chkShowSignatureBoxes)
        Me.Controls.Add(Me.chkShowServices)
        Me.Controls.Add(Me.chkShowSoftware)
        Me.Controls.Add(Me.chkShowDiskDrives)
        Me.Controls.Add(Me.chkShowHistory)
        Me.Controls.Add(Me.chkShowUserDetails)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmComputerReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AssetDB - Computer Report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkShowUserDetails As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowHistory As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowDiskDrives As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSoftware As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowServices As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSignatureBoxes As System.Windows.Forms.CheckBox
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
End Class
