''' <summary>
''' Runs a hop-by-hop trace to a host and shows one list-view row per hop. Start either takes the
''' typed text as an address or resolves it through DNS, lists the addresses and starts the timer.
''' Each timer tick adds a blank row and hands it, with its hop number and the first address, to
''' TraceNewThread. The shared TraceComplete flag ends the run, and double-clicking a filled row
''' opens telnet to that hop.
''' </summary>
Public Class frmTrace
#Region "Variable Declaration"
    ''' <summary>
    ''' Set only when the input is a name, from the DNS host entry.
    ''' </summary>
    Private TraceName As String
    ''' <summary>
    ''' First entry of lstIPAddressList, used as the target on every tick.
    ''' </summary>
    Private TraceAddress As String
#End Region

    Private Sub frmTrace_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        FreeMemory()

    End Sub

    Private Sub frmTrace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next


        If lvwTrace.Columns.Count > 0 Then
            lvwTrace.Columns.Clear()
        End If
        lvwTrace.Columns.Add("Hop", 50)
        lvwTrace.Columns.Add("IP Address", 120)
        lvwTrace.Columns.Add("ms", 50)
        ' The Name column takes the remaining width; a 600-pixel list gives it 395.
        lvwTrace.Columns.Add("Name", lvwTrace.Width - 205)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        FreeMemory()
        ' The button caption doubles as the run state, so it decides between starting and
        ' stopping.
        Select Case Button1.Text
            Case "&Start"
                ' Shared flags are reset first so the first tick does not see the previous run's
                ' stop.
                TraceComplete = False
                SuccessCount = 0
                Resized = False
                lvwTrace.Items.Clear()
                lstIPAddressList.Items.Clear()
                If AlreadyIsIPAddress(txtHostName.Text) = True Then
                    lstIPAddressList.Items.Add(txtHostName.Text)
                Else
                    Dim AddressList As Array
                    Dim i As Int16
                    Try
                        TraceName = System.Net.Dns.GetHostEntry(txtHostName.Text).HostName
                    Catch ex As Exception
                        Resized = True
                        Button1.Text = "&Start"
                        TraceComplete = True
                        MsgBox(Err.Description)
                        Exit Sub
                    End Try

                    ' A second lookup supplies every address, though only the first is traced.
                    AddressList = System.Net.Dns.GetHostEntry(txtHostName.Text).AddressList

                    For i = 0 To UBound(AddressList)
                        lstIPAddressList.Items.Add(AddressList(i).ToString)
                    Next i
                End If

                TraceAddress = lstIPAddressList.Items(0)
                Timer1.Enabled = True
                Button1.Text = "&Stop"
            Case "&Stop"
                Resized = True
                Button1.Text = "&Start"
                TraceComplete = True
        End Select

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If TraceComplete = True Then
            Button1.Text = "&Start"
            Timer1.Enabled = False 'Stop the timer
            Exit Sub
        End If

        ' Caps the trace at 127 rows; that tick stops the timer without adding a row.
        If lvwTrace.Items.Count >= 127 Then
            Button1.Text = "&Start"
            Timer1.Enabled = False
            Resized = True
            Exit Sub
        End If

        ' Hop text is count plus one, so three rows give hop 4; three blank subitems hold IP, ms
        ' and Name.
        lvwTrace.Items.Add(CStr(lvwTrace.Items.Count + 1))
        lvwTrace.Items(lvwTrace.Items.Count - 1).SubItems.Add("")
        lvwTrace.Items(lvwTrace.Items.Count - 1).SubItems.Add("")
        lvwTrace.Items(lvwTrace.Items.Count - 1).SubItems.Add("")
        TraceNewThread(TraceAddress, lvwTrace, lvwTrace.Items(lvwTrace.Items.Count - 1), lvwTrace.Items.Count, False, TraceAddress)

    End Sub

    Private Sub lvwTrace_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTrace.DoubleClick
        If lvwTrace.Items.Count = 0 Then Exit Sub
        If lvwTrace.SelectedItems.Count <> 1 Then Exit Sub
        ' A row whose IP column is still blank has no hop to connect to.
        If lvwTrace.SelectedItems(0).SubItems(1).Text = "" Then Exit Sub

        'Open a telnet session to the selected hop
        Try
            Process.Start("telnet.exe", lvwTrace.SelectedItems(0).SubItems(1).Text)
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try

    End Sub

End Class
