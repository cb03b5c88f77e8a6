''' <summary>
''' Keeps five text boxes showing one size in bytes, kilobytes, megabytes, gigabytes and terabytes,
''' using a factor of 1024 between neighbouring units. Each box has a KeyPress handler that lets
''' through only digits, backspace and at most one decimal point. Each box also has a KeyUp handler
''' that reads that box and rewrites the other four. The last box typed in is therefore the source,
''' and every other box is overwritten on each key release.
''' </summary>
Public Class frmSizeCalculator
    Private Sub txtkb_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtkb.KeyPress
        ' Any runtime error, such as converting an empty or partial entry, skips only the failing
        ' statement and carries on.
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            ' Backspace leaves the handler before the filter below, so it is the only non-digit
            ' key that reaches the box unchanged.
            Case 8 'Backspace ===========================================================================================================
                Exit Sub
        End Select
        ' Anything outside 0 to 9, including the decimal point, is cancelled here, so the branch
        ' below must insert the point itself.
        If KeyAscii < 48 Or KeyAscii > 57 Then e.Handled = True

        ' The typed point stays cancelled in both branches below. It is added by code, and a
        ' second point in a box that already has one is simply dropped.
        If KeyAscii = 46 Then
        
            ' An empty box becomes "0." with the caret after the point, so the text never starts
            ' with a bare point.
            If txtkb.Text.Length = 0 Then
                txtkb.Text = "0."
                txtkb.SelectionStart = 2
                e.Handled = True
                ' Recalculates the other boxes straight away from the new "0." text. The handler
                ' ignores both of its arguments, so passing Nothing is enough.
                txtkb_KeyUp(Nothing, Nothing)
            ElseIf InStr(txtkb.Text, ".") = 0 Then
                txtkb.Text = txtkb.Text & "."
                txtkb.SelectionStart = txtkb.Text.Length
                
            End If

        End If

    End Sub

    Private Sub txtkb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtkb.KeyUp
        On Error Resume Next

        ' The string is implicitly converted to Double for the multiplication. If that conversion
        ' fails, for example on an empty box, the statement is skipped and the bytes box keeps its
        ' old text. Unlike the other handlers, bytes is not rounded here: 2048 KB gives 2097152,
        ' and 0.001 KB gives 1.024.
        txtBytes.Text = Val(txtkb.Text * 1024)
        ' Six decimals hide tiny results: 2048 KB shows 2.000000 MB, 0.001953 GB and 0.000002 TB.
        txtmb.Text = Format(Val(txtkb.Text / 1024), "0.000000")
        txtgb.Text = Format(Val(txtkb.Text / 1024 / 1024), "0.000000")
        txttb.Text = Format(Val(txtkb.Text / 1024 / 1024 / 1024), "0.000000")

    End Sub

    Private Sub txtBytes_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBytes.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8 'Backspace ===========================================================================================================
                Exit Sub
        End Select
        If KeyAscii < 48 Or KeyAscii > 57 Then e.Handled = True

        If KeyAscii = 46 Then
            If txtBytes.Text.Length = 0 Then
                txtBytes.Text = "0."
                txtBytes.SelectionStart = 2
                e.Handled = True
                txtBytes_KeyUp(Nothing, Nothing)
            ElseIf InStr(txtBytes.Text, ".") = 0 Then
                txtBytes.Text = txtBytes.Text & "."
                txtBytes.SelectionStart = txtBytes.Text.Length
            End If
        End If
    End Sub

    Private Sub txtBytes_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBytes.KeyUp
        On Error Resume Next

        ' With 1536 bytes, this gives 1.500000 KB and 0.001465 MB, since 1536 / 1048576 =
        ' 0.00146484.
        txtkb.Text = Format(Val(txtBytes.Text / 1024), "0.000000")
        txtmb.Text = Format(Val(txtBytes.Text / 1024 / 1024), "0.000000")
        txtgb.Text = Format(Val(txtBytes.Text / 1024 / 1024 / 1024), "0.000000")
        txttb.Text = Format(Val(txtBytes.Text / 1024 / 1024 / 1024 / 1024), "0.000000")
    End Sub

    Private Sub txtmb_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtmb.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8 'Backspace ===========================================================================================================
                Exit Sub
        End Select
        If KeyAscii < 48 Or KeyAscii > 57 Then e.Handled = True

        If KeyAscii = 46 Then
            If txtmb.Text.Length = 0 Then
                txtmb.Text = "0."
                txtmb.SelectionStart = 2
                e.Handled = True
                txtmb_KeyUp(Nothing, Nothing)
            ElseIf InStr(txtmb.Text, ".") = 0 Then
                txtmb.Text = txtmb.Text & "."
                txtmb.SelectionStart = txtmb.Text.Length

            End If
        End If
    End Sub

    Private Sub txtmb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtmb.KeyUp
        On Error Resume Next

        ' Bytes are rounded to whole numbers, so 1.5 MB gives 1572864. The other results go to KB
        ' as 1536.000000 and to GB as 0.001465.
        txtBytes.Text = Format(Val(txtmb.Text * 1024 * 1024), "0")
        txtkb.Text = Format(Val(txtmb.Text * 1024), "0.000000")
        txtgb.Text = Format(Val(txtmb.Text / 1024), "0.000000")
        txttb.Text = Format(Val(txtmb.Text / 1024 / 1024), "0.000000")
    End Sub

    Private Sub txtgb_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtgb.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8 'Backspace ===========================================================================================================
                Exit Sub
        End Select
        If KeyAscii < 48 Or KeyAscii > 57 Then e.Handled = True

        If KeyAscii = 46 Then
            If txtgb.Text.Length = 0 Then
                txtgb.Text = "0."
                txtgb.SelectionStart = 2
                e.Handled = True
                txtgb_KeyUp(Nothing, Nothing)
            ElseIf InStr(txtgb.Text, ".") = 0 Then
                txtgb.Text = txtgb.Text & "."
                txtgb.SelectionStart = txtgb.Text.Length

            End If
        End If
    End Sub

    Private Sub txtgb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtgb.KeyUp
        On Error Resume Next

        ' 2 GB gives 2147483648 bytes, 2097152.000000 KB, 2048.000000 MB and 0.001953 TB.
        txtBytes.Text = Format(Val(txtgb.Text * 1024 * 1024 * 1024), "0")
        txtkb.Text = Format(Val(txtgb.Text * 1024 * 1024), "0.000000")
        txtmb.Text = Format(Val(txtgb.Text * 1024), "0.000000")
        txttb.Text = Format(Val(txtgb.Text / 1024), "0.000000")
    End Sub

    Private Sub txttb_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txttb.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        Select Case KeyAscii
            Case 8 'Backspace ===========================================================================================================
                Exit Sub
        End Select
        If KeyAscii < 48 Or KeyAscii > 57 Then e.Handled = True

        If KeyAscii = 46 Then
            If txttb.Text.Length = 0 Then
                txttb.Text = "0."
                txttb.SelectionStart = 2
                e.Handled = True
                txttb_KeyUp(Nothing, Nothing)
            ElseIf InStr(txttb.Text, ".") = 0 Then
                txttb.Text = txttb.Text & "."
                txttb.SelectionStart = txttb.Text.Length

            End If
        End If
    End Sub

    Private Sub txttb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txttb.KeyUp
        On Error Resume Next

        ' 1 TB gives 1099511627776 bytes. Every other box is a smaller unit here, so all four
        ' results are multiplications.
        txtBytes.Text = Format(Val(txttb.Text * 1024 * 1024 * 1024 * 1024), "0")
        txtkb.Text = Format(Val(txttb.Text * 1024 * 1024 * 1024), "0.000000")
        txtmb.Text = Format(Val(txttb.Text * 1024 * 1024), "0.000000")
        txtgb.Text = Format(Val(txttb.Text * 1024), "0.000000")
    End Sub
End Class
