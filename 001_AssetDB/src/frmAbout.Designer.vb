<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCopyRight = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdRegister = New System.Windows.Forms.Button()
        Me.cmdPurchase = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtRegistrationCode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtRegistrationName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblExpiry = New System.Windows.Forms.Label()
        Me.lblLicenceCount = New System.Windows.Forms.Label()
        Me.lblRegistrationCode = New System.Windows.Forms.Label()
        Me.lblRegistered = New System.Windows.Forms.Label()
        Me.lblRegistrationName = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(357, 80)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.lblCopyRight)
        Me.GroupBox1.Controls.Add(Me.lblVersion)
        Me.GroupBox1.Controls.Add(Me.LinkLabel1)
        Me.GroupBox1.Controls.Add(Me.cmdClose)
        Me.GroupBox1.Controls.Add(Me.cmdRegister)
        Me.GroupBox1.Controls.Add(Me.cmdPurchase)
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Controls.Add(Me.lblExpiry)
        Me.GroupBox1.Controls.Add(Me.lblLicenceCount)
        Me.GroupBox1.Controls.Add(Me.lblRegistrationCode)
        Me.GroupBox1.Controls.Add(Me.lblRegistered)
        Me.GroupBox1.Controls.Add(Me.lblRegistrationName)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 80)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(357, 387)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Licence Details"
        '
        'lblCopyRight
        '
        Me.lblCopyRight.AutoSize = True
        Me.lblCopyRight.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCopyRight.Location = New System.Drawing.Point(3, 292)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Padding = New System.Windows.Forms.Padding(5)
        Me.lblCopyRight.Size = New System.Drawing.Size(260, 23)
        Me.lblCopyRight.TabIndex = 22
        Me.lblCopyRight.Text = "Telvarix Software - AssetDB - Version "
        Me.lblCopyRight.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblVersion.Location = New System.Drawing.Point(3, 269)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Padding = New System.Windows.Forms.Padding(5)
        Me.lblVersion.Size = New System.Drawing.Size(260, 23)
        Me.lblVersion.TabIndex = 21
        Me.lblVersion.Text = "Telvarix Software - AssetDB - Version "
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 246)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Padding = New System.Windows.Forms.Padding(5)
        Me.LinkLabel1.Size = New System.Drawing.Size(226, 23)
        Me.LinkLabel1.TabIndex = 11
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.telvarixsoftware.example"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = True
        Me.cmdClose.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdClose.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdClose.Location = New System.Drawing.Point(3, 223)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(351, 23)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdRegister
        '
        Me.cmdRegister.AutoSize = True
        Me.cmdRegister.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdRegister.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdRegister.Location = New System.Drawing.Point(3, 200)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(351, 23)
        Me.cmdRegister.TabIndex = 19
        Me.cmdRegister.Text = "Enter/Update Registration"
        Me.cmdRegister.UseVisualStyleBackColor = True
        '
        'cmdPurchase
        '
        Me.cmdPurchase.AutoSize = True
        Me.cmdPurchase.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdPurchase.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdPurchase.Location = New System.Drawing.Point(3, 177)
        Me.cmdPurchase.Name = "cmdPurchase"
        Me.cmdPurchase.Size = New System.Drawing.Size(351, 23)
        Me.cmdPurchase.TabIndex = 18
        Me.cmdPurchase.Text = "Purchase/Upgrade Online Now"
        Me.cmdPurchase.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel2.Controls.Add(Me.txtRegistrationCode)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 142)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(2)
        Me.Panel2.Size = New System.Drawing.Size(351, 35)
        Me.Panel2.TabIndex = 16
        '
        'txtRegistrationCode
        '
        Me.txtRegistrationCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRegistrationCode.Location = New System.Drawing.Point(126, 2)
        Me.txtRegistrationCode.Name = "txtRegistrationCode"
        Me.txtRegistrationCode.Size = New System.Drawing.Size(223, 21)
        Me.txtRegistrationCode.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Location = New System.Drawing.Point(2, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(5)
        Me.Label3.Size = New System.Drawing.Size(124, 23)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Registration Code:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtRegistrationName)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 107)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(2)
        Me.Panel1.Size = New System.Drawing.Size(351, 35)
        Me.Panel1.TabIndex = 15
        '
        'txtRegistrationName
        '
        Me.txtRegistrationName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRegistrationName.Location = New System.Drawing.Point(125, 2)
        Me.txtRegistrationName.Name = "txtRegistrationName"
        Me.txtRegistrationName.Size = New System.Drawing.Size(224, 21)
        Me.txtRegistrationName.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Location = New System.Drawing.Point(2, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(3)
        Me.Label2.Size = New System.Drawing.Size(123, 19)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Registration Name:"
        '
        'lblExpiry
        '
        Me.lblExpiry.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblExpiry.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiry.Location = New System.Drawing.Point(3, 89)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(351, 18)
        Me.lblExpiry.TabIndex = 13
        Me.lblExpiry.Text = "Expiry"
        Me.lblExpiry.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLicenceCount
        '
        Me.lblLicenceCount.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblLicenceCount.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenceCount.Location = New System.Drawing.Point(3, 71)
        Me.lblLicenceCount.Name = "lblLicenceCount"
        Me.lblLicenceCount.Size = New System.Drawing.Size(351, 18)
        Me.lblLicenceCount.TabIndex = 2
        Me.lblLicenceCount.Text = "Label3"
        Me.lblLicenceCount.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRegistrationCode
        '
        Me.lblRegistrationCode.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRegistrationCode.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistrationCode.Location = New System.Drawing.Point(3, 53)
        Me.lblRegistrationCode.Name = "lblRegistrationCode"
        Me.lblRegistrationCode.Size = New System.Drawing.Size(351, 18)
        Me.lblRegistrationCode.TabIndex = 1
        Me.lblRegistrationCode.Text = "Label2"
        Me.lblRegistrationCode.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRegistered
        '
        Me.lblRegistered.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRegistered.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistered.Location = New System.Drawing.Point(3, 35)
        Me.lblRegistered.Name = "lblRegistered"
        Me.lblRegistered.Size = New System.Drawing.Size(351, 18)
        Me.lblRegistered.TabIndex = 12
        Me.lblRegistered.Text = "Label1"
        Me.lblRegistered.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRegistrationName
        '
        Me.lblRegistrationName.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRegistrationName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistrationName.Location = New System.Drawing.Point(3, 17)
        Me.lblRegistrationName.Name = "lblRegistrationName"
        Me.lblRegistrationName.Size = New System.Drawing.Size(351, 18)
        Me.lblRegistrationName.TabIndex = 0
        Me.lblRegistrationName.Text = "Label1"
        Me.lblRegistrationName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(357, 467)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.Text = "AssetDB - About"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblLicenceCount As System.Windows.Forms.Label
    Friend WithEvents lblRegistrationCode As System.Windows.Forms.Label
    Friend WithEvents lblRegistrationName As System.Windows.Forms.Label
    Friend WithEvents txtRegistrationCode As System.Windows.Forms.TextBox
    Friend WithEvents txtRegistrationName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRegistered As System.Windows.Forms.Label
    Friend WithEvents lblExpiry As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents cmdPurchase As System.Windows.Forms.Button
    Friend WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
End Class
