<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrace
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrace))
        Me.lvwTrace = New System.Windows.Forms.ListView
        Me.Button1 = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtHostName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstIPAddressList = New System.Windows.Forms.ListBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lvwTrace
        '
        Me.lvwTrace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwTrace.FullRowSelect = True
        Me.lvwTrace.GridLines = True
        Me.lvwTrace.Location = New System.Drawing.Point(0, 144)
        Me.lvwTrace.Name = "lvwTrace"
        Me.lvwTrace.Size = New System.Drawing.Size(553, 443)
        Me.lvwTrace.TabIndex = 0
        Me.lvwTrace.TabStop = False
        Me.ToolTip1.SetToolTip(Me.lvwTrace, "Double click to telnet to the IP address")
        Me.lvwTrace.UseCompatibleStateImageBehavior = False
        Me.lvwTrace.View = System.Windows.Forms.View.Details
        '
        'Button1
        '
        Me.Button1.AutoSize = True
        Me.Button1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button1.Location = New System.Drawing.Point(0, 39)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(553, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "&Start"
        Me.ToolTip1.SetToolTip(Me.Button1, "Click to start trace")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(553, 18)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Please enter the Hostname or IP Address and press Start"
        '
        'txtHostName
        '
        Me.txtHostName.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtHostName.Location = New System.Drawing.Point(0, 18)
        Me.txtHostName.Name = "txtHostName"
        Me.txtHostName.Size = New System.Drawing.Size(553, 21)
        Me.txtHostName.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtHostName, "Please enter an IP Address/Hostname to trace and click 'Start'")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "IP Address(es):"
        '
        'lstIPAddressList
        '
        Me.lstIPAddressList.Dock = System.Windows.Forms.DockStyle.Top
        Me.lstIPAddressList.FormattingEnabled = True
        Me.lstIPAddressList.Location = New System.Drawing.Point(0, 75)
        Me.lstIPAddressList.Name = "lstIPAddressList"
        Me.lstIPAddressList.Size = New System.Drawing.Size(553, 69)
        Me.lstIPAddressList.TabIndex = 1
        Me.lstIPAddressList.TabStop = False
        Me.ToolTip1.SetToolTip(Me.lstIPAddressList, "IP Address(es) associated with the hostname")
        '
        'frmTrace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 587)
        Me.Controls.Add(Me.lvwTrace)
        Me.Controls.Add(Me.lstIPAddressList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtHostName)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTrace"
        Me.Text = "Trace Route"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwTrace As System.Windows.Forms.ListView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHostName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstIPAddressList As System.Windows.Forms.ListBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
