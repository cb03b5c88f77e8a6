Imports System.Data.SqlClient
Imports Microsoft.Win32
Public Class frmCreateAssetDB

    ' Each time the wizard opens: whether the recorded settings already reach the database.
    Private Sub frmCreateAssetDB_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        InitialSetup = True
        CancelSetup = False
        DBExist = CheckIfDatabaseExists()
    End Sub

    ' Without a database the program has nothing to show: closing the wizard while there is none
    ' tells the caller through CancelSetup.
    Private Sub frmCreateAssetDB_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        InitialSetup = False
        CancelSetup = Not DBExist
    End Sub

    Private Function ServerConnectString(ByVal Database As String) As String
        If optSQL.Checked Then
            Return "Data Source=" & cmbServer.Text & ";Initial Catalog=" & Database & ";User Id=" & txtUserName.Text & ";Password=" & txtPassword.Text & ";"
        End If
        Return "Data Source=" & cmbServer.Text & ";Initial Catalog=" & Database & ";Trusted_Connection=yes;Application Name=AssetDB"
    End Function

    ''' <summary>
    ''' Opens Database on the chosen server: "" when it opens, else the error. Unpooled, so that a failed
    ''' try is not handed back again to the connections that follow it.
    ''' </summary>
    Private Function OpenError(ByVal Database As String) As String
        Try
            Using Conn As New SqlConnection(New SqlConnectionStringBuilder(ServerConnectString(Database)) With {.Pooling = False}.ConnectionString)
                Conn.Open()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Private Sub ShowStatus(ByVal Text As String, ByVal Colour As Color)
        ToolStripStatusLabel1.ForeColor = Colour
        ToolStripStatusLabel1.Text = Text
        Me.Refresh()
    End Sub

    Private Sub cmdListServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListServers.Click
        cmbServer.Items.Clear()
        Try
            ListSQLServers(cmbServer, ToolStripStatusLabel1, txtDomain.Text)
        Catch ex As Exception
            ShowStatus(ex.Message & " : Please enter the server manually (SERVER / SERVER\SQLInstanceName)", Color.Red)
        End Try
    End Sub

    Private Sub optSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSQL.CheckedChanged
        txtUserName.Enabled = optSQL.Checked
        txtPassword.Enabled = optSQL.Checked
    End Sub

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        ShowStatus("Connecting to " & cmbServer.Text, Color.Black)
        Dim Result As String = OpenError("master")
        If Result.Length > 0 Then ShowStatus(Result, Color.Red) Else ShowStatus("Connected to " & cmbServer.Text, Color.Green)
    End Sub

    ''' <summary>
    ''' Creates CompulsionAsset and runs AssetDB.sql (batches separated by GO lines) in it, then records
    ''' the server and login for every part. An existing database is kept as it is.
    ''' </summary>
    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ShowStatus("Connecting to " & cmbServer.Text, Color.Black)
            Dim Result As String = OpenError("master")
            If Result.Length > 0 Then
                ShowStatus(Result, Color.Red)
                Exit Sub
            End If

            If OpenError("CompulsionAsset").Length > 0 Then
                ShowStatus("Creating database CompulsionAsset", Color.Black)
                ConnectString = ServerConnectString("master")
                If Not AssetCommandTables("CREATE DATABASE CompulsionAsset") Then Exit Sub
                ConnectString = ServerConnectString("CompulsionAsset")
                Dim Batch As New System.Text.StringBuilder
                Dim Count As Integer = 0
                For Each Line As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AssetDB.sql")).Concat({"GO"})
                    If Line.Trim.ToUpper <> "GO" Then
                        Batch.AppendLine(Line)
                    ElseIf Batch.ToString.Trim.Length > 0 Then
                        Count += 1
                        ShowStatus("Creating tables : statement " & Count, Color.Black)
                        If Not AssetCommandTables(Batch.ToString) Then Exit Sub
                        Batch.Length = 0
                    End If
                Next
            End If

            Dim ConnectStringType As String = IIf(optSQL.Checked, "SQL Authenication", "Windows Authentication")
            SaveString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer", cmbServer.Text)
            SaveString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", ConnectStringType)
            SaveString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", txtUserName.Text)
            SaveString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", txtPassword.Text)
            ' The scanner (MachineInfo) and the monitor service read the server from HKLM only.
            SaveString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", cmbServer.Text)
            SaveString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", ConnectStringType)

            DBServer = cmbServer.Text
            GetConnectionString()
            DBExist = CheckIfDatabaseExists()
            If DBExist Then
                ShowStatus("Database CompulsionAsset is ready on " & DBServer, Color.Green)
                Me.Close()
            Else
                ShowStatus("Database CompulsionAsset cannot be opened on " & DBServer, Color.Red)
            End If
        Catch ex As Exception
            ShowStatus(ex.Message, Color.Red)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class
