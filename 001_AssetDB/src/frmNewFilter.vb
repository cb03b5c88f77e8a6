Public Class frmNewFilter

    ''' <summary>
    ''' Builds the package's computer selection: a SELECT returning Computer from Asset with a WHERE,
    ''' to which MachineInfo appends "AND (Asset.Computer IN (...))".
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Pattern As String = DoubleQuoteIt(txtValue.Text)
        Select Case cmbCondition.Text
            Case "Starts with" : Pattern = "LIKE '" & Pattern & "%'"
            Case "Contains" : Pattern = "LIKE '%" & Pattern & "%'"
            Case "Does not contain" : Pattern = "NOT LIKE '%" & Pattern & "%'"
            Case Else : Pattern = "= '" & Pattern & "'"
        End Select
        PassSoftwareDeploymentFilter = "SELECT Computer FROM Asset WHERE (NOT (OS = 'SNMP Discovery')) AND (Asset.[" & cmbField.Text & "] " & Pattern & ")"
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ' Closed without OK, the package keeps the selection it has.
    Private Sub frmNewFilter_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> DialogResult.OK Then PassSoftwareDeploymentFilter = frmSoftwareDeployment.txtComputerSelection.Text
    End Sub

End Class
