<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScanLogViewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScanLogViewer))
        Me.lvwErrors = New System.Windows.Forms.ListView
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCopyComputerName = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopyComputerIPAddress = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopyDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteEntry = New System.Windows.Forms.ToolStripMenuItem
        Me.lblAdvice = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ClearEntriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteAllEntries = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteBlueEntries = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteBuffEntries = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteGRAYEntriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearGREENEntriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteRedEntries = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeleteYellowEntries = New System.Windows.Forms.ToolStripMenuItem
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwErrors
        '
        Me.lvwErrors.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lvwErrors.FullRowSelect = True
        Me.lvwErrors.GridLines = True
        Me.lvwErrors.Location = New System.Drawing.Point(10, 27)
        Me.lvwErrors.Name = "lvwErrors"
        Me.lvwErrors.Size = New System.Drawing.Size(679, 272)
        Me.lvwErrors.TabIndex = 0
        Me.lvwErrors.UseCompatibleStateImageBehavior = False
        Me.lvwErrors.View = System.Windows.Forms.View.Details
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyComputerName, Me.mnuCopyComputerIPAddress, Me.mnuCopyDetails, Me.mnuDeleteEntry})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(218, 92)
        '
        'mnuCopyComputerName
        '
        Me.mnuCopyComputerName.Name = "mnuCopyComputerName"
        Me.mnuCopyComputerName.Size = New System.Drawing.Size(217, 22)
        Me.mnuCopyComputerName.Text = "Copy Computer Name"
        '
        'mnuCopyComputerIPAddress
        '
        Me.mnuCopyComputerIPAddress.Name = "mnuCopyComputerIPAddress"
        Me.mnuCopyComputerIPAddress.Size = New System.Drawing.Size(217, 22)
        Me.mnuCopyComputerIPAddress.Text = "Copy Computer IP Address"
        '
        'mnuCopyDetails
        '
        Me.mnuCopyDetails.Name = "mnuCopyDetails"
        Me.mnuCopyDetails.Size = New System.Drawing.Size(217, 22)
        Me.mnuCopyDetails.Text = "Copy Details"
        '
        'mnuDeleteEntry
        '
        Me.mnuDeleteEntry.Name = "mnuDeleteEntry"
        Me.mnuDeleteEntry.Size = New System.Drawing.Size(217, 22)
        Me.mnuDeleteEntry.Text = "Delete Entry(ies)"
        '
        'lblAdvice
        '
        Me.lblAdvice.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvice.Location = New System.Drawing.Point(49, 418)
        Me.lblAdvice.Name = "lblAdvice"
        Me.lblAdvice.Size = New System.Drawing.Size(285, 49)
        Me.lblAdvice.TabIndex = 0
        Me.lblAdvice.Text = "placeholder"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 418)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(33, 34)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClearEntriesToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(825, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ClearEntriesToolStripMenuItem
        '
        Me.ClearEntriesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeleteAllEntries, Me.mnuDeleteBlueEntries, Me.mnuDeleteBuffEntries, Me.DeleteGRAYEntriesToolStripMenuItem, Me.ClearGREENEntriesToolStripMenuItem, Me.mnuDeleteRedEntries, Me.mnuDeleteYellowEntries})
        Me.ClearEntriesToolStripMenuItem.Name = "ClearEntriesToolStripMenuItem"
        Me.ClearEntriesToolStripMenuItem.Size = New System.Drawing.Size(90, 20)
        Me.ClearEntriesToolStripMenuItem.Text = "Delete Entries"
        '
        'mnuDeleteAllEntries
        '
        Me.mnuDeleteAllEntries.Name = "mnuDeleteAllEntries"
        Me.mnuDeleteAllEntries.Size = New System.Drawing.Size(193, 22)
        Me.mnuDeleteAllEntries.Text = "Delete ALL Entries"
        '
        'mnuDeleteBlueEntries
        '
        Me.mnuDeleteBlueEntries.Name = "mnuDeleteBlueEntries"
        Me.mnuDeleteBlueEntries.Size = New System.Drawing.Size(193, 22)
        Me.mnuDeleteBlueEntries.Text = "Delete BLUE Entries"
        '
        'mnuDeleteBuffEntries
        '
        Me.mnuDeleteBuffEntries.Name = "mnuDeleteBuffEntries"
        Me.mnuDeleteBuffEntries.Size = New System.Drawing.Size(193, 22)
        Me.mnuDeleteBuffEntries.Text = "Delete Buff Entries"
        '
        'DeleteGRAYEntriesToolStripMenuItem
        '
        Me.DeleteGRAYEntriesToolStripMenuItem.Name = "DeleteGRAYEntriesToolStripMenuItem"
        Me.DeleteGRAYEntriesToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.DeleteGRAYEntriesToolStripMenuItem.Text = "Delete GREY Entries"
        '
        'ClearGREENEntriesToolStripMenuItem
        '
        Me.ClearGREENEntriesToolStripMenuItem.Name = "ClearGREENEntriesToolStripMenuItem"
        Me.ClearGREENEntriesToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClearGREENEntriesToolStripMenuItem.Text = "Delete GREEN Entries"
        '
        'mnuDeleteRedEntries
        '
        Me.mnuDeleteRedEntries.Name = "mnuDeleteRedEntries"
        Me.mnuDeleteRedEntries.Size = New System.Drawing.Size(193, 22)
        Me.mnuDeleteRedEntries.Text = "Delete RED Entries"
        '
        'mnuDeleteYellowEntries
        '
        Me.mnuDeleteYellowEntries.Name = "mnuDeleteYellowEntries"
        Me.mnuDeleteYellowEntries.Size = New System.Drawing.Size(193, 22)
        Me.mnuDeleteYellowEntries.Text = "Delete YELLOW Entries"
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'frmScanLogViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(825, 476)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.lvwErrors)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblAdvice)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmScanLogViewer"
        Me.Text = "AssetDB Log Viewer"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwErrors As System.Windows.Forms.ListView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCopyComputerName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyComputerIPAddress As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblAdvice As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ClearEntriesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearGREENEntriesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteRedEntries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteBlueEntries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteBuffEntries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteAllEntries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteGRAYEntriesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteEntry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteYellowEntries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
