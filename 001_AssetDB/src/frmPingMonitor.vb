'A standalone form which monitors a list of hosts
'Must put ip address in though as cannot do a reverse lookup
Public Class frmPingMonitor

    Private Sub AddHostToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddHostToolStripMenuItem.Click

        ' ShowDialog blocks until the add-host dialog closes, so PassHostname and PassIPAddress
        ' are read only after the user has finished with it.
        frmAddHost.ShowDialog()

        If PassHostname.Length > 0 AndAlso PassIPAddress.Length > 0 Then

            'Add the ip address to the list of hosts
            Dim anitm As ListViewItem
            ' The hostname is stored upper-cased as the row text, with the IP address as the first
            ' sub-item and two empty sub-items after it.
            anitm = Me.lvwPingMonitor.Items.Add(UCase(PassHostname))
            anitm.SubItems.Add(PassIPAddress)
            anitm.SubItems.Add("")
            anitm.SubItems.Add("")

            Me.lvwPingMonitor.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        End If

    End Sub

    Private Sub frmPingMonitor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The list view is replaced by the double-buffered subclass at load time, so its columns
        ' and context menu are set up here rather than in the designer.
        lvwPingMonitor = New FlickerFreeListView

        With Me.lvwPingMonitor

            .Dock = System.Windows.Forms.DockStyle.Fill
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(718, 513)
            .UseCompatibleStateImageBehavior = False
            .View = System.Windows.Forms.View.Details
            .FullRowSelect = True
            .GridLines = True
            .Columns.Add("Hostname", 300)
            .Columns.Add("IP Address", 150)
            .Columns.Add("RTT (ms)", 50)
            .ContextMenuStrip = ContextMenuStrip1

        End With

        Me.Controls.Add(lvwPingMonitor)

    End Sub
    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

        Try

            ' Deleting is enabled only when exactly one row is selected, which matches the delete
            ' handler removing SelectedItems(0).
            If Me.lvwPingMonitor.SelectedItems.Count = 1 Then
                DeleteSelectedHostToolStripMenuItem.Enabled = True
            Else
                DeleteSelectedHostToolStripMenuItem.Enabled = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DeleteSelectedHostToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSelectedHostToolStripMenuItem.Click

        Try

            ' If nothing is selected, the index access throws, and the empty Catch turns that into
            ' a no-op.
            Me.lvwPingMonitor.Items.Remove(Me.lvwPingMonitor.SelectedItems.Item(0))

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Try

            For Each Item As ListViewItem In lvwPingMonitor.Items

                ' Each tick passes the row text (the upper-cased hostname), not the IP sub-item,
                ' and an exception ends the loop for that tick.
                PingItNewThread(Item.Text, lvwPingMonitor)

            Next

        Catch ex As Exception

        End Try

    End Sub

    Public Class FlickerFreeListView

        Inherits System.Windows.Forms.ListView

        Public Sub New()

            ' DoubleBuffered is a protected property, so it can only be set from inside a
            ' subclass.
            Me.DoubleBuffered = True

        End Sub

    End Class

End Class
