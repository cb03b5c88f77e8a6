''' <summary>
''' Edits the remote scanning settings stored as name/value rows in the Parameters table. On load,
''' the form fills its controls with the username, the decrypted password and two flags. The button
''' handler checks that both fields are filled and replaces the credential rows, storing the
''' password encrypted. It then writes both flags as "True"/"False" text and closes.
''' </summary>
Public Class frmRemoteScanService
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A failing statement is skipped, but a failed credential save is reported and keeps the form open.
        On Error Resume Next
        If txtUserName.Text = "" Then
            MsgBox("Username cannot be blank")
            Exit Sub
        End If
        If txtPassword.Text = "" Then
            MsgBox("Password cannot be blank")
            Exit Sub
        End If
        ' Deleting before inserting leaves one row for each credential setting.
        SingleCommand("Delete from [Parameters] where xsetting ='RemoteScanningUsername'")
        SingleCommand("Delete from [Parameters] where xsetting ='RemoteScanningPassword'")
        ' Doubling single quotes keeps the value inside the SQL literal, so O'Neil becomes
        ' O''Neil. Error text from both inserts is joined, so any non-empty result means a
        ' failure.
        Dim strError As String = SingleCommand("Insert into [Parameters] (xsetting, value) VALUES ('RemoteScanningUsername','" & txtUserName.Text.Replace("'", "''") & "')")
        strError &= SingleCommand("Insert into [Parameters] (xsetting, value) VALUES ('RemoteScanningPassword','" & EncryptPassword(txtPassword.Text).Replace("'", "''") & "')")
        If strError <> "" Then
            MsgBox("The remote scanning credentials could not be saved: " & strError)
            Exit Sub
        End If
        ' This ensures a row exists for the update below; its returned error is not checked.
        SingleCommand("insert into [parameters] (xsetting) values ('EnableRemoteScanning')")
        SingleCommand("update Parameters Set [Value] ='" & CheckBox1.Checked.ToString & "' WHERE xsetting='EnableRemoteScanning'")
        SingleCommand("update Parameters Set [Value] ='" & chkAutoInstallRemoteScanService.Checked.ToString & "' WHERE xsetting='AutoInstallRemoteScanningService'")
        Me.Close()
    End Sub

    Private Sub frmRemoteScanService_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Me.txtUserName.Text = GetSQLField("Select Value from [Parameters] where xsetting ='RemoteScanningUsername'")
        Me.txtPassword.Text = DecryptPassword(GetSQLField("Select Value from [Parameters] where xsetting ='RemoteScanningPassword'"))
        ' CBool converts the stored "True"/"False" text; any other value raises, the assignment is
        ' skipped, and the checkbox keeps its default.
        Me.CheckBox1.Checked = CBool(GetSQLField("Select [Value] from Parameters where xsetting ='EnableRemoteScanning'"))
        Me.chkAutoInstallRemoteScanService.Checked = CBool(GetSQLField("Select [Value] from Parameters where xsetting ='AutoInstallRemoteScanningService'"))
    End Sub
End Class
