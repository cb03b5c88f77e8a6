<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSizeCalculator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSizeCalculator))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.txttb = New System.Windows.Forms.TextBox()
        Me.txtgb = New System.Windows.Forms.TextBox()
        Me.txtmb = New System.Windows.Forms.TextBox()
        Me.txtkb = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtBytes = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.txttb, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtgb, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtmb, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtkb, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtBytes, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(217, 134)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'txttb
        '
        Me.txttb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txttb.Location = New System.Drawing.Point(53, 111)
        Me.txttb.Name = "txttb"
        Me.txttb.Size = New System.Drawing.Size(161, 21)
        Me.txttb.TabIndex = 9
        '
        'txtgb
        '
        Me.txtgb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtgb.Location = New System.Drawing.Point(53, 84)
        Me.txtgb.Name = "txtgb"
        Me.txtgb.Size = New System.Drawing.Size(161, 21)
        Me.txtgb.TabIndex = 8
        '
        'txtmb
        '
        Me.txtmb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtmb.Location = New System.Drawing.Point(53, 57)
        Me.txtmb.Name = "txtmb"
        Me.txtmb.Size = New System.Drawing.Size(161, 21)
        Me.txtmb.TabIndex = 7
        '
        'txtkb
        '
        Me.txtkb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtkb.Location = New System.Drawing.Point(53, 30)
        Me.txtkb.Name = "txtkb"
        Me.txtkb.Size = New System.Drawing.Size(161, 21)
        Me.txtkb.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label3.Location = New System.Drawing.Point(19, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 27)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "KB:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Bytes:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label4.Location = New System.Drawing.Point(18, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 27)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "MB:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label2.Location = New System.Drawing.Point(18, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 27)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "GB:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label5.Location = New System.Drawing.Point(20, 108)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 27)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "TB:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBytes
        '
        Me.txtBytes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBytes.Location = New System.Drawing.Point(53, 3)
        Me.txtBytes.Name = "txtBytes"
        Me.txtBytes.Size = New System.Drawing.Size(161, 21)
        Me.txtBytes.TabIndex = 5
        '
        'frmSizeCalculator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(217, 134)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSizeCalculator"
        Me.Text = "Size Calculator"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txttb As System.Windows.Forms.TextBox
    Friend WithEvents txtgb As System.Windows.Forms.TextBox
    Friend WithEvents txtmb As System.Windows.Forms.TextBox
    Friend WithEvents txtkb As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtBytes As System.Windows.Forms.TextBox
End Class
