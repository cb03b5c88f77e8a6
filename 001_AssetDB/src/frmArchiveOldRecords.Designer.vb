<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmArchiveOldRecords
#Region "Member Declarations "

    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOldRecords As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdListComputers As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteOldComputers As System.Windows.Forms.Button
    Friend WithEvents lvwOldComputers As System.Windows.Forms.ListView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private components As System.ComponentModel.IContainer

#End Region
#Region "Methods"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArchiveOldRecords))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtOldRecords = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdListComputers = New System.Windows.Forms.Button()
        Me.cmdDeleteOldComputers = New System.Windows.Forms.Button()
        Me.lvwOldComputers = New System.Windows.Forms.ListView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label1, 2)
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(5)
        Me.Label1.Size = New System.Drawing.Size(148, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "List Records older than"
        '
        'txtOldRecords
        '
        Me.txtOldRecords.Location = New System.Drawing.Point(157, 3)
        Me.txtOldRecords.MaxLength = 3
        Me.txtOldRecords.Name = "txtOldRecords"
        Me.txtOldRecords.Size = New System.Drawing.Size(35, 21)
        Me.txtOldRecords.TabIndex = 1
        Me.txtOldRecords.Text = "365"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label2, 2)
        Me.Label2.Location = New System.Drawing.Point(198, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(5)
        Me.Label2.Size = New System.Drawing.Size(46, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Days"
        '
        'cmdListComputers
        '
        Me.cmdListComputers.AutoSize = True
        Me.cmdListComputers.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmdListComputers, 2)
        Me.cmdListComputers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdListComputers.Location = New System.Drawing.Point(3, 30)
        Me.cmdListComputers.Name = "cmdListComputers"
        Me.cmdListComputers.Size = New System.Drawing.Size(148, 23)
        Me.cmdListComputers.TabIndex = 3
        Me.cmdListComputers.Text = "&List Computers"
        Me.ToolTip1.SetToolTip(Me.cmdListComputers, "List hosts in the database that have not been successfully scanned for x days")
        Me.cmdListComputers.UseVisualStyleBackColor = True
        '
        'cmdDeleteOldComputers
        '
        Me.cmdDeleteOldComputers.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmdDeleteOldComputers, 2)
        Me.cmdDeleteOldComputers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdDeleteOldComputers.Location = New System.Drawing.Point(198, 30)
        Me.cmdDeleteOldComputers.Name = "cmdDeleteOldComputers"
        Me.cmdDeleteOldComputers.Size = New System.Drawing.Size(389, 23)
        Me.cmdDeleteOldComputers.TabIndex = 4
        Me.cmdDeleteOldComputers.Text = "&Archive Computers"
        Me.ToolTip1.SetToolTip(Me.cmdDeleteOldComputers, "Delete the listed hosts from the database")
        Me.cmdDeleteOldComputers.UseVisualStyleBackColor = True
        '
        'lvwOldComputers
        '
        Me.lvwOldComputers.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.TableLayoutPanel1.SetColumnSpan(Me.lvwOldComputers, 5)
        Me.lvwOldComputers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwOldComputers.FullRowSelect = True
        Me.lvwOldComputers.GridLines = True
        Me.lvwOldComputers.HideSelection = False
        Me.lvwOldComputers.Location = New System.Drawing.Point(3, 59)
        Me.lvwOldComputers.Name = "lvwOldComputers"
        Me.lvwOldComputers.Size = New System.Drawing.Size(584, 192)
        Me.lvwOldComputers.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwOldComputers.TabIndex = 5
        Me.lvwOldComputers.UseCompatibleStateImageBehavior = False
        Me.lvwOldComputers.View = System.Windows.Forms.View.Details
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label3, 5)
        Me.Label3.Location = New System.Drawing.Point(3, 254)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(285, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "*Red items are locked and will NOT be archived."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtOldRecords, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lvwOldComputers, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdDeleteOldComputers, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdListComputers, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(590, 308)
        Me.TableLayoutPanel1.TabIndex = 7
        '
        'frmArchiveOldRecords
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(590, 308)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArchiveOldRecords"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archive Old Records"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
