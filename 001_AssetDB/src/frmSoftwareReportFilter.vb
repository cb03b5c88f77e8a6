Public Class frmSoftwareReportFilter

    ''' <summary>
    ''' Software per computer (Asset and Software, filtered as the main window's computer list is),
    ''' with licence counts. Several names in the filter are separated by ";".
    ''' </summary>
    Private Sub cmdSoftwareReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSoftwareReport.Click
        Me.Cursor = Cursors.WaitCursor
        ReportSoftware(txtSoftwareFilter.Text)
        Me.Cursor = Cursors.Default
        ToolStripStatusLabel1.Text = "Ready"
    End Sub

    ''' <summary>
    ''' The catalogue (SoftwareList) with install and licence counts and a page of computers each.
    ''' </summary>
    Private Sub cmdLicenceReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicenceReport.Click
        Try
            ReportSoftwareNew(txtSoftwareFilter.Text, ToolStripStatusLabel1)
        Catch ex As Exception
            ' The report is written; only opening it failed.
            ToolStripStatusLabel1.Text = Environment.GetEnvironmentVariable("TEMP") & "\CSAssetDB\ReportSoftware.html : " & ex.Message
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
