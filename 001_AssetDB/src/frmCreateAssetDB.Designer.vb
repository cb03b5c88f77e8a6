<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCreateAssetDB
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbServer = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.optWindows = New System.Windows.Forms.RadioButton
        Me.optSQL = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.cmdListServers = New System.Windows.Forms.Button
        Me.cmdTest = New System.Windows.Forms.Button
        Me.cmdCreate = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbServer, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDomain, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.optWindows, 0, 2)
        Me.TableLayoutPanel1.SetColumnSpan(Me.optWindows, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.optSQL, 0, 3)
        Me.TableLayoutPanel1.SetColumnSpan(Me.optSQL, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUserName, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassword, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 6)
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 2)
        Me.TableLayoutPanel1.RowCount = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "SQL Server (SERVER or SERVER\Instance)"
        '
        'cmbServer
        '
        Me.cmbServer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbServer.Name = "cmbServer"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Domain / Workgroup to list"
        '
        'txtDomain
        '
        Me.txtDomain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDomain.Name = "txtDomain"
        '
        'optWindows
        '
        Me.optWindows.AutoSize = True
        Me.optWindows.Name = "optWindows"
        Me.optWindows.Text = "Windows Authentication"
        '
        'optSQL
        '
        Me.optSQL.AutoSize = True
        Me.optSQL.Name = "optSQL"
        Me.optSQL.Text = "SQL Authentication"
        Me.optSQL.Checked = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "SQL User Name"
        '
        'txtUserName
        '
        Me.txtUserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUserName.Name = "txtUserName"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "SQL Password"
        '
        'txtPassword
        '
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdCancel)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdCreate)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdTest)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdListServers)
        '
        'cmdListServers
        '
        Me.cmdListServers.AutoSize = True
        Me.cmdListServers.Name = "cmdListServers"
        Me.cmdListServers.Text = "&List SQL Servers"
        Me.cmdListServers.UseVisualStyleBackColor = True
        '
        'cmdTest
        '
        Me.cmdTest.AutoSize = True
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Text = "&Test Connection"
        Me.cmdTest.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.AutoSize = True
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Text = "C&reate Database"
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'frmCreateAssetDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 230)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.AcceptButton = Me.cmdCreate
        Me.CancelButton = Me.cmdCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreateAssetDB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create the AssetDB Database"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox
    Friend WithEvents optWindows As System.Windows.Forms.RadioButton
    Friend WithEvents optSQL As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdListServers As System.Windows.Forms.Button
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
End Class
