' Lists Asset rows whose Updated date is older than a number of days typed by the user, then
' deletes or archives the listed hosts. The form caption picks the query: "Delete Old Records"
' lists every old row, otherwise only rows not yet archived. Rows whose Locked value is "1" are
' drawn red, and the action button's loops use that colour to skip them, so the list must be
' filled first.
Imports System.Data.SqlClient
Public Class frmArchiveOldRecords

#Region "Methods"
    
    Private Sub cmdListComputers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListComputers.Click
        On Error Resume Next
        Dim dteBeforeDate As Date
        Dim Reader As SqlDataReader
        Dim lviItem As ListViewItem

        lvwOldComputers.Items.Clear()
        ' Val turns the text into days, so "30" moves the cutoff 30 days back, and empty text
        ' gives 0, meaning anything updated before today.
        dteBeforeDate = Date.Now.AddDays(-Val(txtOldRecords.Text))

        If Me.Text = "Delete Old Records" Then
            Reader = GetSQLDataReader("select computer, updated, Locked, archived from Asset where (Updated < '" & Format(dteBeforeDate, "yyyy-MM-dd") & "')")
        Else
            Reader = GetSQLDataReader("select computer, updated, Locked, archived from Asset where (Updated < '" & Format(dteBeforeDate, "yyyy-MM-dd") & "' and archived = 0)")
        End If
        lvwOldComputers.BeginUpdate()
        Me.Cursor = Cursors.WaitCursor
        If SafeDataReader(Reader) Then
            With Reader
                Do While .Read
                    lviItem = lvwOldComputers.Items.Add(SafeDataItem(Reader, "Computer"))
                    lviItem.SubItems.Add(SafeDataItem(Reader, "Updated"))
                    ' A null Locked leaves the default colour; only "1" marks the row red.
                    If SafeDataItem(Reader, "Locked") Is DBNull.Value Then
                    Else
                        If SafeDataItem(Reader, "Locked") = "1" Then
                            lviItem.ForeColor = Drawing.Color.Red
                        End If
                    End If
                Loop
            End With
        End If
        If Not Reader Is Nothing Then Reader.Close()
        Me.Cursor = Cursors.Default
        lvwOldComputers.EndUpdate()
        lvwOldComputers.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

    End Sub
    Private Sub txtOldRecords_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOldRecords.KeyPress
        On Error Resume Next
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        ' Backspace (8) passes through; every other key outside '0' to '9' (48 to 57), including
        ' '.', is swallowed, so only whole day counts can be typed.
        If KeyAscii = 8 Then
        Else
            If KeyAscii = 46 Then
                KeyAscii = 0
            End If
            If KeyAscii < 48 Or KeyAscii > 57 Then
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub frmDeleteOldRecords_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        lvwOldComputers.Columns.Clear()
        lvwOldComputers.Columns.Add("Host")
        lvwOldComputers.Columns.Add("Date")
        Me.Visible = True
        ' The form height is set to end 50 pixels below Label3.
        Me.Height = Label3.Top + Label3.Height + 50
    End Sub
    Private Sub cmdDeleteOldComputers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteOldComputers.Click
        On Error Resume Next

        Me.Cursor = Cursors.WaitCursor

        Dim intCounter As Integer
        Dim intRow As Integer = 0
        Dim strError As String
        Dim lviItem As ListViewItem
        Select Case cmdDeleteOldComputers.Text
            Case "Delete Old Records"
                ' intRow walks the list instead of intCounter because each removal shifts later
                ' rows up; it only advances when DeletePC returns error text and the row stays.
                ' Red rows skip DeletePC, keep an empty error, and so are removed from the list
                ' too.
                For intCounter = 0 To lvwOldComputers.Items.Count - 1
                    Application.DoEvents()
                    strError = ""
                    If lvwOldComputers.Items(intRow).ForeColor = Drawing.Color.Red Then
                    Else
                        strError = DeletePC(lvwOldComputers.Items(intRow).Text)
                    End If
                    If strError <> "" Then
                        intRow += 1
                    Else
                        lvwOldComputers.Items.Remove(lvwOldComputers.Items(intRow))
                    End If
                Next
            Case Else
                For Each lviItem In lvwOldComputers.Items
                    If lviItem.ForeColor <> Drawing.Color.Red Then
                        ' Single quotes in the host name are doubled to keep the SQL literal
                        ' intact.
                        SingleCommand("update asset set [archived] = 1 where computer = '" & Replace(lviItem.Text, "'", "''") & "'")
                    End If
                Next lviItem
                lvwOldComputers.Items.Clear()
        End Select

        Me.Cursor = Cursors.Default
    End Sub
#End Region

End Class
