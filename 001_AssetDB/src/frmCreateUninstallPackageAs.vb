''' <summary>
''' Fills in the domain and user name from the current Windows session with a blank password. On
''' button click it copies the three fields into frmLicence's Return properties and closes the form,
''' even if that copy fails.
''' </summary>
Public Class frmCreateUninstallPackageAs

    Private Sub frmCreateUninstallPackageAs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            txtDomain.Text = Environ("USERDOMAIN")
            txtUsername.Text = Environ("USERNAME")
            txtPassword.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            frmLicence.ReturnDomain = txtDomain.Text
            frmLicence.ReturnPassword = txtPassword.Text
            frmLicence.ReturnUsername = txtUsername.Text
        Catch ex As Exception

        Finally
            Me.Close()
        End Try

    End Sub

End Class
