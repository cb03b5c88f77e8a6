<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAddStep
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
        Me.cmbStepType = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtExecutable = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtParameters = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtProgramDirectory = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdWaitForProgramCompletion = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cmbLocalVisible = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtDirectory = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtFileSource = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtFileDestination = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.cmbRegistryHive = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtRegistrySubkey = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtRegistryItem = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtRegistryValue = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.cmbRegistryValueType = New System.Windows.Forms.ComboBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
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
        Me.TableLayoutPanel1.Controls.Add(Me.cmbStepType, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtExecutable, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtParameters, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtProgramDirectory, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdWaitForProgramCompletion, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbLocalVisible, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDomain, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUsername, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassword, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDirectory, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFileSource, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFileDestination, 1, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbRegistryHive, 1, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.Label14, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.txtRegistrySubkey, 1, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.Label15, 0, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.txtRegistryItem, 1, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.Label16, 0, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.txtRegistryValue, 1, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.Label17, 0, 16)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbRegistryValueType, 1, 16)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 17)
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 2)
        Me.TableLayoutPanel1.RowCount = 18
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Step Type"
        '
        'cmbStepType
        '
        Me.cmbStepType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbStepType.Name = "cmbStepType"
        Me.cmbStepType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStepType.Items.AddRange(New Object() {"Stop if a user is logged on", "Rescan using AssetDB Service", "Set Registry Key", "Delete Registry Subkey Tree", "Stop Remote Running Program", "Stop Remote Service", "Delete Remote Service", "Start Remote Service", "Create Directory", "Delete Directory", "Copy Directory", "Copy File", "Delete File", "Stop Remote Running Process(es)", "Run Program (Local)", "Run Program (Service)", "Run Program (WMI)"})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Executable / Program / Process"
        '
        'txtExecutable
        '
        Me.txtExecutable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExecutable.Name = "txtExecutable"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Parameters / Service"
        '
        'txtParameters
        '
        Me.txtParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtParameters.Name = "txtParameters"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Program Directory"
        '
        'txtProgramDirectory
        '
        Me.txtProgramDirectory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtProgramDirectory.Name = "txtProgramDirectory"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Wait For Program Completion"
        '
        'cmdWaitForProgramCompletion
        '
        Me.cmdWaitForProgramCompletion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdWaitForProgramCompletion.Name = "cmdWaitForProgramCompletion"
        Me.cmdWaitForProgramCompletion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdWaitForProgramCompletion.Items.AddRange(New Object() {"True", "False"})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Window"
        '
        'cmbLocalVisible
        '
        Me.cmbLocalVisible.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbLocalVisible.Name = "cmbLocalVisible"
        Me.cmbLocalVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLocalVisible.Items.AddRange(New Object() {"Hidden", "Maximized", "Minimized", "Normal"})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Domain"
        '
        'txtDomain
        '
        Me.txtDomain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDomain.Name = "txtDomain"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Username"
        '
        'txtUsername
        '
        Me.txtUsername.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUsername.Name = "txtUsername"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Directory (on the computer)"
        '
        'txtDirectory
        '
        Me.txtDirectory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDirectory.Name = "txtDirectory"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "File Source"
        '
        'txtFileSource
        '
        Me.txtFileSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFileSource.Name = "txtFileSource"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "File Destination (on the computer)"
        '
        'txtFileDestination
        '
        Me.txtFileDestination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFileDestination.Name = "txtFileDestination"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Registry Hive"
        '
        'cmbRegistryHive
        '
        Me.cmbRegistryHive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbRegistryHive.Name = "cmbRegistryHive"
        Me.cmbRegistryHive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegistryHive.Items.AddRange(New Object() {"HKEY_LOCAL_MACHINE", "HKEY_CURRENT_USER", "HKEY_USERS", "HKEY_CLASSES_ROOT", "HKEY_CURRENT_CONFIG"})
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Registry Subkey"
        '
        'txtRegistrySubkey
        '
        Me.txtRegistrySubkey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRegistrySubkey.Name = "txtRegistrySubkey"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "Registry Item"
        '
        'txtRegistryItem
        '
        Me.txtRegistryItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRegistryItem.Name = "txtRegistryItem"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Registry Value"
        '
        'txtRegistryValue
        '
        Me.txtRegistryValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRegistryValue.Name = "txtRegistryValue"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "Registry Value Type"
        '
        'cmbRegistryValueType
        '
        Me.cmbRegistryValueType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbRegistryValueType.Name = "cmbRegistryValueType"
        Me.cmbRegistryValueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegistryValueType.Items.AddRange(New Object() {"String", "ExpandString", "DWord", "QWord", "MultiString", "Binary"})
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdCancel)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdSave)
        '
        'cmdSave
        '
        Me.cmdSave.AutoSize = True
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'FormAddStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 516)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.AcceptButton = Me.cmdSave
        Me.CancelButton = Me.cmdCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAddStep"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Deployment Step"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbStepType As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtExecutable As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtParameters As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtProgramDirectory As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdWaitForProgramCompletion As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbLocalVisible As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDirectory As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtFileSource As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtFileDestination As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbRegistryHive As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtRegistrySubkey As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtRegistryItem As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtRegistryValue As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmbRegistryValueType As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
