<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSDReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSDReport))
        Me.dtAfter = New System.Windows.Forms.DateTimePicker
        Me.dtBefore = New System.Windows.Forms.DateTimePicker
        Me.chkBefore = New System.Windows.Forms.CheckBox
        Me.chkAfter = New System.Windows.Forms.CheckBox
        Me.chkPackage = New System.Windows.Forms.CheckBox
        Me.cmbPackage = New System.Windows.Forms.ComboBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteSelectedEntriesFromDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Button2 = New System.Windows.Forms.Button
        Me.chkComputer = New System.Windows.Forms.CheckBox
        Me.cmbComputer = New System.Windows.Forms.ComboBox
        Me.tvPackages = New System.Windows.Forms.TreeView
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtAfter
        '
        Me.dtAfter.Location = New System.Drawing.Point(105, 3)
        Me.dtAfter.Name = "dtAfter"
        Me.dtAfter.Size = New System.Drawing.Size(149, 21)
        Me.dtAfter.TabIndex = 1
        '
        'dtBefore
        '
        Me.dtBefore.Location = New System.Drawing.Point(343, 3)
        Me.dtBefore.Name = "dtBefore"
        Me.dtBefore.Size = New System.Drawing.Size(149, 21)
        Me.dtBefore.TabIndex = 3
        '
        'chkBefore
        '
        Me.chkBefore.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkBefore.AutoSize = True
        Me.chkBefore.Location = New System.Drawing.Point(260, 3)
        Me.chkBefore.Name = "chkBefore"
        Me.chkBefore.Padding = New System.Windows.Forms.Padding(4)
        Me.chkBefore.Size = New System.Drawing.Size(77, 25)
        Me.chkBefore.TabIndex = 2
        Me.chkBefore.Text = "Before:"
        Me.chkBefore.UseVisualStyleBackColor = True
        '
        'chkAfter
        '
        Me.chkAfter.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkAfter.AutoSize = True
        Me.chkAfter.Location = New System.Drawing.Point(3, 3)
        Me.chkAfter.Name = "chkAfter"
        Me.chkAfter.Padding = New System.Windows.Forms.Padding(4)
        Me.chkAfter.Size = New System.Drawing.Size(67, 25)
        Me.chkAfter.TabIndex = 0
        Me.chkAfter.Text = "After:"
        Me.chkAfter.UseVisualStyleBackColor = True
        '
        'chkPackage
        '
        Me.chkPackage.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkPackage.AutoSize = True
        Me.chkPackage.Location = New System.Drawing.Point(3, 65)
        Me.chkPackage.Name = "chkPackage"
        Me.chkPackage.Padding = New System.Windows.Forms.Padding(4)
        Me.chkPackage.Size = New System.Drawing.Size(87, 25)
        Me.chkPackage.TabIndex = 4
        Me.chkPackage.Text = "Package:"
        Me.chkPackage.UseVisualStyleBackColor = True
        '
        'cmbPackage
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmbPackage, 3)
        Me.cmbPackage.FormattingEnabled = True
        Me.cmbPackage.Location = New System.Drawing.Point(105, 65)
        Me.cmbPackage.Name = "cmbPackage"
        Me.cmbPackage.Size = New System.Drawing.Size(298, 21)
        Me.cmbPackage.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.AutoSize = True
        Me.Button1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1.Location = New System.Drawing.Point(3, 96)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "&Go"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteSelectedEntriesFromDatabaseToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(271, 26)
        '
        'DeleteSelectedEntriesFromDatabaseToolStripMenuItem
        '
        Me.DeleteSelectedEntriesFromDatabaseToolStripMenuItem.Name = "DeleteSelectedEntriesFromDatabaseToolStripMenuItem"
        Me.DeleteSelectedEntriesFromDatabaseToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.DeleteSelectedEntriesFromDatabaseToolStripMenuItem.Text = "Delete selected entries from database"
        '
        'Button2
        '
        Me.Button2.AutoSize = True
        Me.Button2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button2.Location = New System.Drawing.Point(0, 438)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(772, 23)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "&Clear listed entries from database"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'chkComputer
        '
        Me.chkComputer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkComputer.AutoSize = True
        Me.chkComputer.Location = New System.Drawing.Point(3, 34)
        Me.chkComputer.Name = "chkComputer"
        Me.chkComputer.Padding = New System.Windows.Forms.Padding(4)
        Me.chkComputer.Size = New System.Drawing.Size(96, 25)
        Me.chkComputer.TabIndex = 9
        Me.chkComputer.Text = "Computer:"
        Me.chkComputer.UseVisualStyleBackColor = True
        '
        'cmbComputer
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmbComputer, 3)
        Me.cmbComputer.FormattingEnabled = True
        Me.cmbComputer.Location = New System.Drawing.Point(105, 34)
        Me.cmbComputer.Name = "cmbComputer"
        Me.cmbComputer.Size = New System.Drawing.Size(379, 21)
        Me.cmbComputer.TabIndex = 10
        '
        'tvPackages
        '
        Me.tvPackages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvPackages.Location = New System.Drawing.Point(0, 122)
        Me.tvPackages.Name = "tvPackages"
        Me.tvPackages.Size = New System.Drawing.Size(772, 316)
        Me.tvPackages.TabIndex = 11
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.chkAfter, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.dtAfter, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chkBefore, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbComputer, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.dtBefore, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbPackage, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkComputer, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkPackage, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(772, 122)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'frmSDReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(772, 461)
        Me.Controls.Add(Me.tvPackages)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Button2)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmSDReport"
        Me.ShowInTaskbar = False
        Me.Text = "AssetDB - Software Deployment Report"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtAfter As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtBefore As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkBefore As System.Windows.Forms.CheckBox
    Friend WithEvents chkAfter As System.Windows.Forms.CheckBox
    Friend WithEvents chkPackage As System.Windows.Forms.CheckBox
    Friend WithEvents cmbPackage As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteSelectedEntriesFromDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkComputer As System.Windows.Forms.CheckBox
    Friend WithEvents cmbComputer As System.Windows.Forms.ComboBox
    Friend WithEvents tvPackages As System.Windows.Forms.TreeView
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
End Class
