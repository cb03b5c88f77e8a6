''' <summary>
''' Starts a timed trace toward the address of the computer named in Formx.txtComputer. TraceRoute
''' resets the shared trace state, resolves the address and enables the timer. Each tick appends a
''' numbered row with three empty cells to Formx.lvwTrace and passes the row and its number to
''' TraceNewThread, and the timer switches off once TraceComplete is set or the list holds 127 rows.
''' </summary>
Public Class frmHiddenTrace
    Dim TraceAddress As String

    Public Sub TraceRoute(ByVal Host As String, ByVal LV As ListView)
        If Formx.txtComputer.Text.Length = 0 Then Exit Sub
        TraceComplete = False
        SuccessCount = 0
        Resized = False
        TraceAddress = GetIPAddress(Formx.txtComputer.Text)
        If TraceAddress.Length = 0 Then Exit Sub
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next

        If TraceComplete Then
            Timer1.Enabled = False
            Exit Sub
        End If

        If Formx.lvwTrace.Items.Count >= 127 Then
            Timer1.Enabled = False
        End If

        Dim lv As ListViewItem = Formx.lvwTrace.Items.Add(CStr(Formx.lvwTrace.Items.Count + 1))
        Formx.lvwTrace.Items(Formx.lvwTrace.Items.Count - 1).SubItems.Add("")
        Formx.lvwTrace.Items(Formx.lvwTrace.Items.Count - 1).SubItems.Add("")
        Formx.lvwTrace.Items(Formx.lvwTrace.Items.Count - 1).SubItems.Add("")

        TraceNewThread(TraceAddress, Formx.lvwTrace, lv, Formx.lvwTrace.Items.Count, False, TraceAddress)

    End Sub

End Class
