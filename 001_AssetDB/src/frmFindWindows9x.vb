' Sets up a three-column computer list and fills the domain combo box when the form loads; picking
' a domain then passes its name, the list view and the status label to ListWindows9x.
Option Strict Off
Option Explicit On

Public Class frmFindWindows9x

    Private Sub frmFindWindows9x_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        ' Clearing first keeps the three headings from being added twice if this handler runs
        ' again.
        lvwWindows9xComputers.Items.Clear()
        lvwWindows9xComputers.Columns.Clear()
        lvwWindows9xComputers.Columns.Add("Domain")
        lvwWindows9xComputers.Columns.Add("PC Name")
        lvwWindows9xComputers.Columns.Add("IP Address")

        Me.Visible = True

        'Get the list of browser domains and browser servers
        Call GetBrowserDomains(cmbDomains)

    End Sub

    Private Sub cmbDomains_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDomains.SelectedIndexChanged
        On Error Resume Next
        ' A blank selection leaves the list untouched.
        If cmbDomains.SelectedItem.ToString = "" Then
            Exit Sub
        End If
        ListWindows9x(cmbDomains.SelectedItem.ToString, lvwWindows9xComputers, ToolStripStatusLabel1)
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
