Imports System.Threading
Imports System.Security
Imports System.Text

Public Class frmDeployNow
    Dim DeploymentStopping As Boolean
    Public InstallList() As String
    Dim ThreadCount As Integer
    Dim InstallTotal As Integer
    Dim InstallFail As Integer
    Dim InstallSuccess As Integer
    Dim InstallComputerNumber As Integer
    Dim Package As String
    Public StartTime As DateTime
    Dim TrueExit As Boolean

    ''' <summary>
    ''' Double buffering cuts flicker while many status lines are added in quick succession.
    ''' </summary>
    Public Class FlickerFreeTreeView
        Inherits TreeView   ' extend the standard treeview
        Public Sub New()
            DoubleBuffered = True
        End Sub
    End Class

    Dim PIDArray As ArrayList = Nothing
    Dim tvResults As FlickerFreeTreeView

    Private Sub RemoteInstaller_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ThreadCounter As Long
        ThreadCounter = ThreadCount
        Dim CurrentThreadCount As Long = Interlocked.Read(ThreadCounter)
        ThreadCount = CInt(ThreadCounter)
        If CurrentThreadCount > 0 Then
            Dim Answer As MsgBoxResult = MsgBox("Close Window?" & vbNewLine & vbNewLine & "This will not stop installs in progress, but will not install to new computers." & vbNewLine & vbNewLine & "If you close the window, you can check the install progress using the Software Install Report", MsgBoxStyle.YesNo, "AssetDB Software Deployment")
            ' Yes only stops new launches: TrueExit ends the launch loop at its next check.
            ' Installs already running carry on.
            If Answer = MsgBoxResult.Yes Then
                InstallTimer.Enabled = False
                TrueExit = True
            Else
                e.Cancel = True
            End If
        Else
            InstallTimer.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the tree with fixed sample entries in the success and failure colours.
    ''' </summary>
    Private Sub DoPic()
        Dim MyTreenode As TreeNode
        MyTreenode = tvResults.Nodes.Add("WORKSTATION01.LAB.EXAMPLE")
        Dim NewNode As TreeNode = MyTreenode.Nodes.Add("Pinging Computer")
        NewNode = MyTreenode.Nodes.Add("Connecting to WMI")
        NewNode = MyTreenode.Nodes.Add("Starting Program : \\192.168.2.5\Install\DotNet2\Install.exe /q")
        NewNode = MyTreenode.Nodes.Add("This program was started with a process ID of : 2088")

        MyTreenode.BackColor = Color.LightGreen

        MyTreenode = tvResults.Nodes.Add("WORKSTATION02.LAB.EXAMPLE")
        NewNode = MyTreenode.Nodes.Add("No such host is known")
        MyTreenode.BackColor = Color.LightSalmon

        MyTreenode = tvResults.Nodes.Add("WORKSTATION03.LAB.EXAMPLE")
        NewNode = MyTreenode.Nodes.Add("Pinging Computer")
        NewNode = MyTreenode.Nodes.Add("Connecting to WMI")
        NewNode = MyTreenode.Nodes.Add("Starting Program : \\192.168.2.5\Install\DotNet2\Install.exe /q")
        NewNode = MyTreenode.Nodes.Add("This program was started with a process ID of : 3148")
        MyTreenode.BackColor = Color.LightGreen

        MyTreenode = tvResults.Nodes.Add("WORKSTATION04.LAB.EXAMPLE")
        NewNode = MyTreenode.Nodes.Add("Pinging Computer")
        NewNode = MyTreenode.Nodes.Add("Connecting to WMI")
        NewNode = MyTreenode.Nodes.Add("Starting Program : \\192.168.2.5\Install\DotNet2\Install.exe /q")
        NewNode = MyTreenode.Nodes.Add("This program was started with a process ID of : 588")
        MyTreenode.BackColor = Color.LightGreen
    End Sub

    Private Sub DeploySoftware()
        PIDArray = New ArrayList
        For i As Integer = 1 To InstallList.Length
            If TrueExit Then Exit Sub
            If DeploymentStopping Then Exit Sub
            ThreadPool.SetMinThreads(TrackBar1.Value, TrackBar1.Value)
            ThreadPool.SetMaxThreads(TrackBar1.Value, TrackBar1.Value)

            ' InstallComputerNumber starts at 0 and goes up once per pass, so the 1-based loop
            ' visits every entry once. An empty list launches nothing.
            Dim Computer As String = InstallList(InstallComputerNumber)

            ' Clears earlier history for this computer and package, so the report only holds rows
            ' from this run.
            Call modSQL.SingleCommand("Delete from InstallHistory where computer='" & DoubleQuoteIt(Computer) & "' and Package ='" & DoubleQuoteIt(Package) & "'")

            InstallComputerNumber = InstallComputerNumber + 1
            Interlocked.Increment(ThreadCount)
            Try
                Dim info As New ProcessStartInfo()
                ' The helper gets the hidden box's window handle so it can report back into
                ' txtReturnBox.
                info.Arguments = txtReturnBox.Handle.ToString() & "~" & Computer & "~" & Package
                info.FileName = IO.Path.Combine(Application.StartupPath, "AssetDB.Remote.Installer.exe")
                ' A failed launch is ignored and the computer gets no tree node.
                PIDArray.Add(Process.Start(info))
            Catch ex As Exception

            End Try


            ' This loop runs on the UI thread, so DoEvents is what lets InstallTimer tick and
            ' remove exited processes from PIDArray; without it the loop would never leave. The
            ' cap is reread on every pass, so moving the trackbar changes it mid-run.
            While PIDArray.Count >= TrackBar1.Value
                If TrueExit Then Exit While
                Thread.Sleep(50)
                Application.DoEvents()
                ThreadPool.SetMaxThreads(TrackBar1.Value, TrackBar1.Value)
                ThreadPool.SetMinThreads(TrackBar1.Value, TrackBar1.Value)
            End While
        Next
    End Sub

    Private Sub InstallTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallTimer.Tick
        Try
            Try
                ' Walks backwards because exited processes are removed from the list during the
                ' walk.
                For ct As Integer = PIDArray.Count - 1 To 0 Step -1
                    Dim ThisProcess As Process = DirectCast(PIDArray(ct), Process)
                    Try
                        If ThisProcess.HasExited Then
                            PIDArray.Remove(ThisProcess)
                            Interlocked.Decrement(ThreadCount)
                        End If
                    Catch ex As Exception

                    End Try

                Next
            Catch ex As Exception

            End Try

            Label1.Text = Interlocked.Read(ThreadCount) & " Installs Running/" & TrackBar1.Value & " Maximum Concurrent Installs"
            If DeploymentStopping Then
                ThreadPool.SetMaxThreads(0, 0)
                ThreadPool.SetMinThreads(0, 0)
            Else
                ThreadPool.SetMaxThreads(TrackBar1.Value, TrackBar1.Value)
                ThreadPool.SetMinThreads(TrackBar1.Value, TrackBar1.Value)
            End If

            Dim W1 As Short
            Dim W2 As Short
            ThreadPool.GetMinThreads(W1, W2)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub txtReturnBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReturnBox.TextChanged
        Try
            Dim s As String = txtReturnBox.Text
            ' The helper sets this hidden box's text as "computer Ð message Ð ARGB colour"; a
            ' malformed message makes the index or CInt throw and is dropped silently.
            Dim data() As String = Split(s, "Ð")
            Dim Computer As String = data(0)
            Dim text As String = data(1)
            Dim BackColour As Color = Color.FromArgb(CInt(data(2)))
            Call ProgressReport(Computer, text, BackColour)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub ProgressReport(ByVal Computer As String, ByVal Text As String, ByVal BackColour As Color)
        UpdateTreeView(Computer, Text, BackColour)
    End Sub

    Private Sub UpdateTreeView(ByVal Computer As String, ByVal Text As String, ByVal BackColour As Color)
        ' Tree changes must run on the thread that owns the control, so calls from other threads
        ' are marshalled through Invoke.
        If tvResults.InvokeRequired Then
            Dim d As New RealTreeDelegate(AddressOf RealTree)
            tvResults.Invoke(d, New Object() {Computer, Text, BackColour})
        Else
            Call RealTree(Computer, Text, BackColour)
        End If
    End Sub

    Public Delegate Sub RealTreeDelegate(ByVal Computer As String, ByVal Text As String, ByVal BackColour As Color)

    Private Sub RealTree(ByVal Computer As String, ByVal Text As String, ByVal BackColour As Color)
        Try
            ' Searches every level by key; computer nodes are added with the computer name as key.
            Dim MatchingNodes() As TreeNode = tvResults.Nodes.Find(Computer, True)

            Dim ReplaceNode As TreeNode = Nothing
            Dim MainNode As TreeNode
            If MatchingNodes.Length = 0 Then
                MainNode = tvResults.Nodes.Add(Computer, Computer)
            Else
                MainNode = MatchingNodes(0)
            End If

            If BackColour = Color.LightGreen Then
                ' Tag "d" marks a computer whose final result has been counted, so ThreadCount is
                ' decremented only once per computer.
                If MainNode.Tag = "d" Then GoTo NotFail
                MainNode.Tag = "d"
                Interlocked.Decrement(ThreadCount)
            ElseIf BackColour = Color.LightSalmon Or BackColour = Color.LightPink Or BackColour = Color.LightGray Then
                If MainNode.Tag = "d" Then GoTo NotFail
                MainNode.Tag = "d"
                Interlocked.Decrement(ThreadCount)
            End If

NotFail:
            If InStr(Text, "Copying file : ") > 0 Then
                ' A "Copying file" update overwrites the last child rather than adding one, so
                ' progress shows as a single changing line. This assumes the computer already has
                ' a child node; if not, the exception drops the whole update.
                ReplaceNode = MainNode.Nodes(MainNode.Nodes.Count - 1)
                If InStr(ReplaceNode.Text, "Copying file : ") > 0 Then
                    ReplaceNode.Text = Text
                Else
                    ReplaceNode = MainNode.Nodes.Add(Text)
                End If
            ElseIf InStr(Text, "File copied ") > 0 Then
                ReplaceNode = MainNode.Nodes(MainNode.Nodes.Count - 1)
                ReplaceNode.Text = Text
                Dim SB As New StringBuilder
                SB.Append("Insert into InstallHistory ([DateTime],[Computer],[Package],[Response],[Colour]) VALUES ('")
                SB.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
                SB.Append(DoubleQuoteIt(Computer) & "','")
                SB.Append(DoubleQuoteIt(Package) & "','")
                SB.Append(DoubleQuoteIt(Text) & "','")
                SB.Append(BackColour.ToArgb & "')")

                Call modSQL.SingleCommand(SB.ToString)
                SB.Length = 0
                SB = Nothing
                If BackColour = Color.LightSalmon Or BackColour = Color.LightPink Or BackColour = Color.LightGray Then
                    Call modSQL.SingleCommand("Update InstallHistory Set Failure = 1 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                End If
                If BackColour = Color.LightGreen Then
                    Call modSQL.SingleCommand("Update InstallHistory Set Failure = 0 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                End If
            Else
                ReplaceNode = MainNode.Nodes.Add(Text)

                Dim SB As New StringBuilder
                SB.Append("Insert into InstallHistory ([DateTime],[Computer],[Package],[Response],[Colour]) VALUES ('")
                SB.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
                SB.Append(DoubleQuoteIt(Computer) & "','")
                SB.Append(DoubleQuoteIt(Package) & "','")
                SB.Append(DoubleQuoteIt(Text) & "','")
                SB.Append(BackColour.ToArgb & "')")

                Call modSQL.SingleCommand(SB.ToString)
                SB.Length = 0
                SB = Nothing
                If BackColour = Color.LightSalmon Or BackColour = Color.LightPink Or BackColour = Color.LightGray Then
                    Call modSQL.SingleCommand("Update InstallHistory Set Failure = 1 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                End If
                If BackColour = Color.LightGreen Then
                    Call modSQL.SingleCommand("Update InstallHistory Set Failure = 0 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                End If
            End If

            ' Only lines containing "Resolving" scroll the tree to the new entry.
            If InStr(Text, "Resolving") > 0 Then ReplaceNode.EnsureVisible()

            MainNode.BackColor = BackColour
            ' Compared by ARGB value because the colour arrives as a plain number from the helper.
            ' Salmon, pink and grey count as failures, light green as success.
            If BackColour.ToArgb = Color.LightSalmon.ToArgb Or BackColour.ToArgb = Color.LightPink.ToArgb Or BackColour.ToArgb = Color.LightGray.ToArgb Then
                InstallTotal = InstallTotal + 1
                InstallFail = InstallFail + 1
                ' The label shows success\fail\total¦rate, for example 3 successes and 1 failure
                ' give "3\1\4¦75.00%".
                Label2.Text = InstallSuccess.ToString & "\" & InstallFail.ToString & "\" & InstallTotal.ToString & "¦" & Format(InstallSuccess / InstallTotal, "00.00%")
                MainNode.Text = MainNode.Text & " : " & Text
                MainNode.Collapse(True)
            End If
            If BackColour.ToArgb = Color.LightGreen.ToArgb Then
                InstallTotal = InstallTotal + 1
                InstallSuccess = InstallSuccess + 1
                Label2.Text = InstallSuccess.ToString & "\" & InstallFail.ToString & "\" & InstallTotal.ToString & "¦" & Format(InstallSuccess / InstallTotal, "00.00%")
                MainNode.Text = MainNode.Text & " : " & Text
                MainNode.Collapse(True)
            End If
            If InStr(Text, "Program has completed with return code : ") > 0 Then
                If Text.Length > 41 Then
                    ' The return-code prefix is 41 characters, so "Program has completed with
                    ' return code : 5" gives "5", and any non-zero value marks that line salmon.
                    Dim FailNumber As String = Text.Substring(41)
                    If Val(FailNumber) <> 0 Then
                        ReplaceNode.BackColor = Color.LightSalmon
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the text into a SecureString one character at a time. On failure it shows a message
    ''' and returns Nothing.
    ''' </summary>
    Private Function GetSSString(ByVal Password As String) As SecureString
        Dim x As SecureString = Nothing
        Try
            Dim NEWPW As New SecureString
            For Each c As Char In Password
                NEWPW.AppendChar(c)
            Next
            x = NEWPW
        Catch ex As Exception
            MsgBox("Error creating secure string (GetSSString) : " & ex.Message, MsgBoxStyle.Exclamation, "Remote Installer")
        End Try

        Return x
    End Function

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Label2.Text = "Max " & TrackBar1.Value & " threads"
    End Sub

    Private Sub TrackBar1_Scroll_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        Label2.Text = "Maximum Threads (" & TrackBar1.Value & ")"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Checked before each launch. Running installs are not touched.
        DeploymentStopping = True
        Button1.Text = "Stopping"
    End Sub

    Private Sub RemoteInstaller_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        tvResults = New FlickerFreeTreeView()
        With tvResults
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .Size = New System.Drawing.Size(718, 513)
        End With
        Me.Controls.Add(tvResults)
        ' Brought to the front so it is docked last and fills only the space left by the controls
        ' docked bottom and right.
        tvResults.BringToFront()

        InstallComputerNumber = 0
        InstallTotal = 0
        InstallSuccess = 0
        InstallFail = 0
        Button1.Text = "&Stop"
        DeploymentStopping = False
        tvResults.Nodes.Clear()
        Package = modPublicVariables.DeploySoftwareNowString

        ' The timer must run before DeploySoftware, whose wait loop depends on ticks to free
        ' slots. Load does not return until every computer has been launched or the run stops.
        InstallTimer.Enabled = True
        ' Shows the form now, as Load only returns after the deployment loop ends.
        Me.Visible = True
        DeploySoftware()
    End Sub

End Class
