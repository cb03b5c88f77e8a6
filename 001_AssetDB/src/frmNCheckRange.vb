''' <summary>
''' Builds a run of consecutive IPv4 addresses from four octet boxes and a count, shows them in a
''' double-buffered list view created at load, and passes each address with the list view to
''' CheckRangeNewThread. The octet boxes accept only digits; focus moves forward after three digits
''' or a '.', and backspace in an empty box steps back to the previous one. Selecting exactly one
''' row launches telnet to that address. FreeMemory runs both at the start of each run and when the
''' form closes.
''' </summary>
Public Class frmNCheckRange
    ''' <summary>
    ''' Created in the Load handler, not the designer, so every handler that touches lv relies on
    ''' Load having run first.
    ''' </summary>
    Private lv As FlickerFreeListView

    Private Sub cmdAddIPs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddIPs.Click
        ' Errors are swallowed statement by statement, so a failing step continues instead of
        ' aborting the whole run.
        On Error Resume Next
        lv.Items.Clear()
        Call FreeMemory()

        ' An empty count means one address; Val turns non-numeric text into 0, and a count of 0 or
        ' less makes the generation loop run zero times.
        If txtCount.Text = "" Then txtCount.Text = 1

        Dim A As Integer
        Dim b As Integer
        Dim c As Integer
        Dim d As Integer
        Dim i As Integer
        Dim x As Integer

        x = Val(txtCount.Text)

        ' All four octets are required; any empty box ends the run before anything is added.
        If txtIP1.Text = "" Then Exit Sub
        If txtIP2.Text = "" Then Exit Sub
        If txtIP3.Text = "" Then Exit Sub
        If txtIP4.Text = "" Then Exit Sub

        A = Val(txtIP1.Text)
        b = Val(txtIP2.Text)
        c = Val(txtIP3.Text)
        d = Val(txtIP4.Text)

        ' Repainting is suspended while addresses are added; the early exit below calls EndUpdate
        ' itself so the list is not left frozen.
        lv.BeginUpdate()
        For i = 1 To x
            If d > 255 Then
                d = 1
                c = c + 1
            End If

            If c > 255 Then
                d = 1
                c = 1
                b = b + 1
            End If

            If b > 255 Then
                d = 1
                c = 1
                b = 1
                A = A + 1
            End If

            ' Exit Sub here also skips the check loop and the column resize below.
            If A > 224 Then
                lv.EndUpdate()
                Exit Sub
            End If

            lv.Items.Add(A & "." & b & "." & c & "." & d)
            d = d + 1
        Next i
        lv.EndUpdate()

        ' The upper bound is fixed when the loop starts. DoEvents keeps the form responsive
        ' between addresses and the 50 ms sleep spaces out the calls, so 100 addresses take at
        ' least five seconds to dispatch.
        For i = 0 To lv.Items.Count - 1
            Application.DoEvents()
            System.Threading.Thread.Sleep(50)
            CheckRangeNewThread(lv.Items(i).Text, lv)
        Next

        lv.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        lv.Items.Clear()
    End Sub

    Private Sub txtIP1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP1.TextChanged
        On Error Resume Next
        ' Three characters fill an octet, so focus jumps ahead; the first three boxes do this, the
        ' fourth does not.
        If Len(txtIP1.Text) = 3 Then
            txtIP2.Focus()
        End If
    End Sub

    Private Sub txtIP2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP2.TextChanged
        On Error Resume Next
        If Len(txtIP2.Text) = 3 Then
            txtIP3.Focus()
        End If
    End Sub

    Private Sub txtIP3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP3.TextChanged
        On Error Resume Next
        If Len(txtIP3.Text) = 3 Then
            txtIP4.Focus()
        End If
    End Sub

    Private Sub txtIP4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP4.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        ' Backspace in an empty box drops the last character of the third box when it has more
        ' than one, then returns focus there. A '.' after at least one digit moves on to the count
        ' box.
        Select Case KeyAscii
            Case 8
                If Len(txtIP4.Text) = 0 Then
                    If txtIP3.Text.Length > 1 Then
                        txtIP3.Text = txtIP3.Text.Substring(0, txtIP3.Text.Length - 1)
                    End If
                    txtIP3.SelectionStart = 3
                    txtIP3.Focus()
                Else
                    Exit Sub
                End If

            Case 46
                If txtIP4.Text.Length > 0 Then
                    KeyAscii = 0
                    txtCount.Focus()
                End If
        End Select

        ' The '.' case sets KeyAscii to 0 and backspace is 8, so both fall below 48 and are
        ' swallowed with every other non-digit, including the backspace that just stepped back.
        If KeyAscii < 48 Or KeyAscii > 57 Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtIP1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP1.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8
                ' The first box has no box before it, so backspace passes through unfiltered.
                Exit Sub
            Case 46
                If txtIP1.Text.Length > 0 Then
                    KeyAscii = 0
                    txtIP2.Focus()
                End If
        End Select

        If KeyAscii < 48 Or KeyAscii > 57 Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtIP2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP2.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8
                ' Same step-back rule as the fourth box, aimed at the first box.
                If Len(txtIP2.Text) = 0 Then
                    If txtIP1.Text.Length > 1 Then
                        txtIP1.Text = txtIP1.Text.Substring(0, txtIP1.Text.Length - 1)
                    End If
                    txtIP1.SelectionStart = 3
                    txtIP1.Focus()
                Else
                    Exit Sub
                End If

            Case 46
                If txtIP2.Text.Length > 0 Then
                    KeyAscii = 0
                    txtIP3.Focus()
                End If
        End Select

        If KeyAscii < 48 Or KeyAscii > 57 Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtIP3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP3.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8
                ' Same step-back rule, aimed at the second box.
                If Len(txtIP3.Text) = 0 Then
                    If txtIP2.Text.Length > 1 Then
                        txtIP2.Text = txtIP2.Text.Substring(0, txtIP2.Text.Length - 1)
                    End If
                    txtIP2.SelectionStart = 3
                    txtIP2.Focus()
                Else
                    Exit Sub
                End If

            Case 46
                If txtIP3.Text.Length > 0 Then
                    KeyAscii = 0
                    txtIP4.Focus()
                End If
        End Select

        If KeyAscii < 48 Or KeyAscii > 57 Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtCount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCount.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8
                Exit Sub
            ' Unlike the octet boxes, '.' is always swallowed here and moves focus to the add
            ' button, even when the count is empty.
            Case 46
                KeyAscii = 0
                cmdAddIPs.Focus()
        End Select

        If KeyAscii < 48 Or KeyAscii > 57 Then
            e.Handled = True
        End If
    End Sub

    Private Sub frmNCheckRange_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        FreeMemory()
    End Sub


    Private Sub frmNCheckRange_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Built in code so it can be the double-buffered subclass; Dock Fill overrides the
        ' location and size set next.
        lv = New FlickerFreeListView
        With lv
            .Dock = DockStyle.Fill
            .Location = New Point(0, 0)
            .Size = New Size(718, 513)
            .UseCompatibleStateImageBehavior = False
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            .Columns.Add("IP Address", 100)
            .Columns.Add("Ping Time (ms)", 50)
            .Columns.Add("Name", 300)
            ' Wired by AddHandler because lv is not declared WithEvents.
            AddHandler lv.SelectedIndexChanged, AddressOf lv_SelectedIndexChanged
        End With
        Me.Controls.Add(lv)
        lv.BringToFront()
    End Sub

    ''' <summary>
    ''' Fills the list with six fixed rows and sets the inputs to a matching six-address range,
    ''' without calling any check.
    ''' </summary>
    Private Sub DoDrawing()
        Dim lvi As ListViewItem
        lvi = lv.Items.Add("192.168.1.1")
        lvi.SubItems.Add("10")
        lvi.SubItems.Add("WXTEST01MASTER")

        lvi = lv.Items.Add("192.168.1.2")
        lvi.SubItems.Add("4")
        lvi.SubItems.Add("WXTEST02MASTER")

        lvi = lv.Items.Add("192.168.1.3")
        lvi.SubItems.Add("2")
        lvi.SubItems.Add("WXTEST03MASTER")


        lvi = lv.Items.Add("192.168.1.4")
        lvi.SubItems.Add("12")
        lvi.SubItems.Add("WXTEST10MASTER")

        lvi = lv.Items.Add("192.168.1.5")
        lvi.SubItems.Add("7")
        lvi.SubItems.Add("WXTEST04MASTER")

        lvi = lv.Items.Add("192.168.1.6")
        lvi.SubItems.Add("43")
        lvi.SubItems.Add("WXTEST09MASTER")

        lv.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)


        ' The integer 6 becomes the string "6" by implicit conversion.
        txtCount.Text = 6
        txtIP1.Text = "192"
        txtIP2.Text = "168"
        txtIP3.Text = "1"
        txtIP4.Text = "1"
    End Sub

    Private Sub lv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Only a single selection acts; Shell opens telnet minimized with focus, and any
            ' exception it raises is discarded by the empty Catch.
            If lv.SelectedItems.Count = 1 Then
                Shell("telnet " & lv.SelectedItems(0).Text, AppWinStyle.MinimizedFocus)
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "FlickerFree ListView"
    Public Class FlickerFreeListView
        Inherits ListView

        ''' <summary>
        ''' DoubleBuffered is protected on Control, so a subclass is needed to set it.
        ''' </summary>
        Public Sub New()
            'Reduce flicker from Listview drawing.
            Me.DoubleBuffered = True
        End Sub
    End Class
#End Region

End Class
