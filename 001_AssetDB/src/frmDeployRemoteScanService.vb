Imports System.Threading
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Management
Imports System.DirectoryServices

Public Class frmDeployRemoteScanService

    Private PIDArray As ArrayList = Nothing
    Private KillRemoteScanServiceDeployment As Boolean
    Private Treeview1 As FlickerFreeTreeView

    Public Class FlickerFreeTreeView
        Inherits TreeView
        Public Sub New()
            Me.DoubleBuffered = True
        End Sub
    End Class

    ''' <summary>
    ''' Setting the flag lets the Load loop exit at its next check; the form closes either way.
    ''' </summary>
    Private Sub frmDeployRemoteScanService_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        KillRemoteScanServiceDeployment = True
        Button1.Text = "&Stopping"

    End Sub

    ''' <summary>
    ''' Runs the whole deployment: it reads the remote scanning credentials, then walks the
    ''' DeployRemoteScanService array. It launches one installer per computer and holds back new
    ''' launches while the running count in Label1 has reached TrackBar1.Value.
    ''' </summary>
    Private Sub frmDeployRemoteScanService_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any failing statement below is skipped and execution continues with the next one.
        On Error Resume Next

        Button1.Text = "&Stop"

        ' The tree is built here rather than by the designer: one top-level node per computer,
        ' with a child node for each progress message.
        Treeview1 = New FlickerFreeTreeView
        With Treeview1
            .Dock = DockStyle.Fill
            .Location = New System.Drawing.Point(0, 0)
            .Size = New Size(718, 513)
        End With

        Me.Controls.Add(Treeview1)
        Treeview1.BringToFront()

        PIDArray = New ArrayList

        Me.Button1.Text = "&Stop"

        ' Label1 is the throttle counter, kept as text and read back through Int and Val; it
        ' counts installers launched but not yet finished.
        Label1.Text = CStr(0)

        Treeview1.Nodes.Clear()
        Treeview1.Visible = True

        KillRemoteScanServiceDeployment = False

        ' A missing username or password stops Load before any installer is launched.
        Dim strRemoteScanningUsername$, strRemoteScanningPassword$
        strRemoteScanningUsername = GetSQLField("Select Value from [Parameters] where xsetting ='RemoteScanningUsername'")
        If strRemoteScanningUsername.Length = 0 Then
            MsgBox("Username needs to be specified in the 'Admin','Remote Scan Service' section.")
            Exit Sub
        End If
        strRemoteScanningPassword = DecryptPassword(GetSQLField("Select Value from [Parameters] where xsetting ='RemoteScanningPassword'"))
        If strRemoteScanningPassword.Length = 0 Then
            MsgBox("Password needs to be specified in the 'Admin','Remote Scan Service' section.")
            Exit Sub
        End If

        ' The form is shown before the loop because Load does not return until every computer has
        ' been processed.
        Me.Visible = True

        If modPublicVariables.DeployRemoteScanService.Length > 0 Then
            For i = 0 To modPublicVariables.DeployRemoteScanService.Length - 1

                If KillRemoteScanServiceDeployment Then Exit Sub

                Application.DoEvents()
                ' The loop waits while running > limit - 1, which is the same as running >= limit.
                ' With TrackBar1.Value = 4 and Label1 = "4", 4 > 3 holds, so it waits. Once
                ' UpdateTreeNode drops the count to 3, 3 > 3 fails and the next launch goes ahead.
                ' DoEvents lets TextChanged, Scroll and Stop events run during the wait.
                While Int(Label1.Text) > TrackBar1.Value - 1
                    If KillRemoteScanServiceDeployment Then Exit Sub
                    Application.DoEvents()
                    Thread.Sleep(50)
                End While

                ' The count is raised before the launch. It is lowered again on cancel or failure
                ' in DeployRemoteScanServiceNow, or on "Complete" in UpdateTreeNode, so each slot
                ' is given back once.
                Interlocked.Increment(modPublicVariables.RemoteScanServiceThreadCount)
                Label1.Text = Val(Label1.Text) + 1

                DeployRemoteScanServiceNow(modPublicVariables.DeployRemoteScanService(i), strRemoteScanningUsername, strRemoteScanningPassword)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Starts the external installer for one computer. The installer gets the handle of
    ''' txtReturnBox and reports its progress back through that box. If no installer is started,
    ''' this method gives back the slot that Load already took.
    ''' </summary>
    Private Sub DeployRemoteScanServiceNow(ByVal Computer As String, ByVal RemoteScanUserName As String, ByVal RemoteScanPassword As String)

        Try

            If KillRemoteScanServiceDeployment Then
                Interlocked.Decrement(modPublicVariables.RemoteScanServiceThreadCount)
                Label1.Text = Val(Label1.Text) - 1
                Exit Sub
            End If

            Dim OpenInfo As New System.Diagnostics.ProcessStartInfo
            ' The arguments are comma-joined in a fixed order: return-box handle, computer,
            ' username, password.
            OpenInfo.Arguments = txtReturnBox.Handle.ToString & "," & Computer & "," & RemoteScanUserName & "," & RemoteScanPassword
            OpenInfo.FileName = IO.Path.Combine(Application.StartupPath, "AssetDB.Remote.Scan.Service.Installer.exe")

            PIDArray.Add(System.Diagnostics.Process.Start(OpenInfo))

        Catch ex As Exception
            ' A launch failure releases the slot and shows the exception message under the
            ' computer's node.
            Interlocked.Decrement(modPublicVariables.RemoteScanServiceThreadCount)
            Label1.Text = Val(Label1.Text) - 1
            UpdateTreeNode(Computer, ex.Message, Color.LightSalmon)
        End Try

    End Sub

    ''' <summary>
    ''' Only the caption changes here; the Load loop reads TrackBar1.Value on every pass, so a new
    ''' limit applies straight away.
    ''' </summary>
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        On Error Resume Next
        Treeview1.Visible = True
        Label2.Text = "Maximum Threads (" & TrackBar1.Value & ")"
    End Sub

    ''' <summary>
    ''' This handler acts only while the caption is exactly "&amp;Stop". After it changes the
    ''' caption, further clicks do nothing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Select Case Button1.Text
            Case "&Stop"
                KillRemoteScanServiceDeployment = True
                Button1.Text = "Stopping"
        End Select

    End Sub

    Private Sub CreatePic()

        Dim myTreeNode As TreeNode
        myTreeNode = Treeview1.Nodes.Add("TESTPC01.CORP.example")
        myTreeNode.Nodes.Add("Pinging Computer")
        myTreeNode.Nodes.Add("Checking for Install of DotNET2")
        myTreeNode.BackColor = Color.LightBlue

        myTreeNode = Treeview1.Nodes.Add("TESTPC02.CORP.example")
        myTreeNode.Nodes.Add("No such host is known")
        myTreeNode.BackColor = Color.LightSalmon

        myTreeNode = Treeview1.Nodes.Add("TESTPC03.CORP.example")
        myTreeNode.Nodes.Add("Pinging Computer")
        myTreeNode.Nodes.Add("Checking for Install of DotNET2")
        myTreeNode.Nodes.Add("Stopping Service")
        myTreeNode.Nodes.Add("Deleting Service")
        myTreeNode.Nodes.Add("RemoteScanService.exe Copied")
        myTreeNode.Nodes.Add("MachineInfo.exe Copied")
        myTreeNode.Nodes.Add("Creating Service")
        myTreeNode.Nodes.Add("Starting Service")
        myTreeNode.Nodes.Add("Service Started")
        myTreeNode.BackColor = Color.LightGreen

        myTreeNode = Treeview1.Nodes.Add("TESTPC04.CORP.example")
        myTreeNode.Nodes.Add("Pinging Computer")
        myTreeNode.Nodes.Add("Checking for Install of DotNET2")
        myTreeNode.Nodes.Add("Stopping Service")
        myTreeNode.Nodes.Add("Deleting Service")
        myTreeNode.Nodes.Add("RemoteScanService.exe Copied")
        myTreeNode.Nodes.Add("MachineInfo.exe Copied")
        myTreeNode.Nodes.Add("Creating Service")
        myTreeNode.Nodes.Add("Starting Service")
        myTreeNode.Nodes.Add("Service Started")
        myTreeNode.BackColor = Color.LightGreen

        myTreeNode = Treeview1.Nodes.Add("TESTPC05CORP.example")
        myTreeNode.Nodes.Add("Pinging Computer")
        myTreeNode.Nodes.Add("Checking for Install of DotNET2")
        myTreeNode.Nodes.Add("Stopping Service")
        myTreeNode.Nodes.Add("Deleting Service")
        myTreeNode.Nodes.Add("RemoteScanService.exe Copied")
        myTreeNode.Nodes.Add("MachineInfo.exe Copied")
        myTreeNode.Nodes.Add("Creating Service")
        myTreeNode.Nodes.Add("Starting Service")
        myTreeNode.Nodes.Add("Service Started")
        myTreeNode.BackColor = Color.LightGreen

        Label1.Text = 15

    End Sub

    ''' <summary>
    ''' Each message from an installer has the form computer, Ð, text, Ð, colour, where the colour
    ''' is an ARGB integer as a string. For example, "PC1ÐService StartedÐ255" adds the child
    ''' "Service Started" under PC1. If a message has fewer than three parts or a non-numeric
    ''' colour, it throws and is silently dropped.
    ''' </summary>
    Private Sub txtReturnBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReturnBox.TextChanged
        Try
            Dim strSplit = Split(txtReturnBox.Text, "Ð")
            Dim strComputerName As String = strSplit(0)
            Dim strText As String = strSplit(1)
            Dim NodeColour As Color = Color.FromArgb(strSplit(2))
            UpdateTreeNode(strComputerName, strText, NodeColour)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the computer's node by key across all levels. Nodes.Find matches on Name, which is
    ''' set only by the Add(key, text) call below, so the first message for a computer creates its
    ''' node. Each call appends Text as a new child node.
    ''' </summary>
    Private Sub UpdateTreeNode(ByVal Computer As String, ByVal Text As String, ByVal BackColour As Color)

        Try

            Dim tn1 As TreeNode
            Dim tnArray() As TreeNode = Nothing
            tnArray = Treeview1.Nodes.Find(Computer, True)
            ' When several nodes match, the first one is used.
            If tnArray.Length <> 0 Then tn1 = tnArray(0) Else tn1 = Treeview1.Nodes.Add(Computer, Computer)
            Try
                With tn1
                    Dim treeNode As TreeNode = .Nodes.Add(Text)
                    treeNode.EnsureVisible()
                    ' "Complete" keeps the colour set by the previous message.
                    If Text <> "Complete" Then tn1.BackColor = BackColour
                    ' "Complete" is the end signal: the node collapses and one throttle slot is
                    ' released for the Load loop.
                    If Text = "Complete" Then
                        tn1.Collapse(False)
                        Interlocked.Decrement(modPublicVariables.RemoteScanServiceThreadCount)
                        Label1.Text = Val(Label1.Text) - 1
                    End If
                End With
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try

    End Sub

End Class
