Imports System.Data.SqlClient
Public Class FormAddStep
    ''' <summary>Package a new step is added to (set by the caller before ShowDialog).</summary>
    Public PackageName As String
    ''' <summary>Set by the caller when an existing step is edited; the step keeps its number.</summary>
    Public StepNumberToUpdate As Integer
    Public PackageToUpdate As String = ""

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            If cmbStepType.Text.Length = 0 Then Exit Sub
            Dim Package As String = PackageName
            Dim StepOrder As Integer
            Using Conn As New SqlConnection(ConnectString)
                Conn.Open()
                If PackageToUpdate.Length > 0 Then
                    Package = PackageToUpdate
                    StepOrder = StepNumberToUpdate
                    Dim Cmd As New SqlCommand("DELETE FROM SoftwareDeployment WHERE PackageName = @PackageName AND StepOrder = @StepOrder", Conn)
                    Cmd.Parameters.AddWithValue("@PackageName", Package)
                    Cmd.Parameters.AddWithValue("@StepOrder", StepOrder)
                    Cmd.ExecuteNonQuery()
                Else
                    Dim Cmd As New SqlCommand("SELECT MAX(StepOrder) FROM SoftwareDeployment WHERE PackageName = @PackageName", Conn)
                    Cmd.Parameters.AddWithValue("@PackageName", Package)
                    StepOrder = Val(Cmd.ExecuteScalar().ToString) + 1
                End If
            End Using

            ' One Directory column holds the program directory of the Run Program steps and the
            ' directory of the directory steps.
            Dim Directory As String = txtDirectory.Text
            If cmbStepType.Text.StartsWith("Run Program") Then Directory = txtProgramDirectory.Text
            Dim Password As String = ""
            If txtPassword.Text.Length > 0 Then Password = modEncryptPassword.EncryptPassword(txtPassword.Text)
            Dim WindowStyle As String = ""
            If cmbLocalVisible.Text.Length > 0 Then WindowStyle = CInt([Enum].Parse(GetType(ProcessWindowStyle), cmbLocalVisible.Text))

            SaveStep(Package, StepOrder, cmbStepType.Text, Directory, txtFileSource.Text, txtFileDestination.Text, txtExecutable.Text, _
                     txtParameters.Text, txtDomain.Text, txtUsername.Text, Password, cmdWaitForProgramCompletion.Text, WindowStyle, _
                     cmbRegistryHive.Text, txtRegistrySubkey.Text, txtRegistryItem.Text, txtRegistryValue.Text, cmbRegistryValueType.Text, _
                     frmSoftwareDeployment.txtAddRemoveProgramsName.Text)

            ' An edit is opened without ShowDialog, so the step list is reloaded here.
            If PackageToUpdate.Length > 0 Then frmSoftwareDeployment.LoadPackageDetails(PackageToUpdate)
            PackageToUpdate = ""
            Me.Close()
        Catch ex As Exception
            MsgBox("Error saving step : " & ex.Message)
        End Try
    End Sub

    ' The caller opens the default instance for every new step, so a closed form starts afresh.
    Private Sub FormAddStep_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        PackageToUpdate = ""
        Me.Close()
    End Sub

End Class
