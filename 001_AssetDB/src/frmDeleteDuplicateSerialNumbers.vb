' Shows assets that share a serial number and lets the user delete one of them. Load builds the
' four list columns and calls RefreshMe. RefreshMe reads every asset sorted by serial and lists
' each row next to the row before it when their serials match. The context menu enables deletion
' only when exactly one row is selected. Deleting passes that row's computer name to DeletePC and
' then rebuilds the list.
Imports System.Data.SqlClient

Public Class frmDeleteDuplicateSerialNumbers

    ''' <summary>
    ''' Holds the previous reader row so RefreshMe can compare it with the current one; the
    ''' IPAddress field is never filled.
    ''' </summary>
    Private Structure SerialTest
        Public Computer As String
        Public IPAddress As String
        Public LoggedOn As String
        Public LastUpdated As String
        Public SerialNum As String
    End Structure

    Private Sub frmDeleteDuplicateSerialNumbers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With ListView1
                .Columns.Clear()
                .Columns.Add("Computer")
                .Columns.Add("Logged On")
                .Columns.Add("Last Updated")
                .Columns.Add("Serial Num")
            End With
            Me.Visible = True
            RefreshMe()
        Catch ex As Exception
            MsgBox("Error in form_load : " & ex.Message, MsgBoxStyle.Exclamation, "AssetDB - Find Duplicate Serial Numbers")
        Finally
        End Try

    End Sub

    Private Sub DoAPic()
        On Error Resume Next
        Dim lst As ListViewItem
        lst = ListView1.Items.Add("PC01.CORP.EXAMPLE")
        lst.SubItems.Add("CORP\Administrator")
        lst.SubItems.Add("17/12/2009 15:05:05")
        lst.SubItems.Add("123FSD5TW4")

        lst = ListView1.Items.Add("PC02.CORP.EXAMPLE")
        lst.SubItems.Add("CORP\Administrator")
        lst.SubItems.Add("17/12/2009 15:05:06")
        lst.SubItems.Add("123FSD5TW4")

        ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try
            If ListView1.SelectedItems.Count = 1 Then
                mnuDeleteEntry.Enabled = True
            Else
                mnuDeleteEntry.Enabled = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RefreshMe()
        Try
            Dim lst As ListViewItem
            Dim dar As SqlDataReader
            Dim Old As SerialTest

            Me.Cursor = Cursors.WaitCursor
            ' Sorting by serial puts identical serials next to each other, so comparing each row
            ' with the one before it finds every duplicate.
            dar = GetSQLDataReader("select computer,updated,loggedon,serialnum from asset order by serialnum")
            ' Starting value for the comparison, so the first row is stored rather than listed
            ' unless its serial equals this text.
            Old.SerialNum = "george"
            ListView1.Items.Clear()
            If SafeDataReader(dar) Then
                Do While dar.Read
                    ' On a match both the previous and current rows are added, and the current row
                    ' then becomes the previous one, so a run of three or more keeps pairing.
                    If Old.SerialNum = SafeDataItem(dar, "SerialNum") Then
                        'We have a duplicate
                        lst = ListView1.Items.Add(Old.Computer)
                        lst.SubItems.Add(Old.LoggedOn)
                        lst.SubItems.Add(Old.LastUpdated)
                        lst.SubItems.Add(Old.SerialNum)

                        lst = ListView1.Items.Add(SafeDataItem(dar, "Computer"))
                        lst.SubItems.Add(SafeDataItem(dar, "loggedon"))
                        lst.SubItems.Add(SafeDataItem(dar, "updated"))
                        lst.SubItems.Add(SafeDataItem(dar, "serialnum"))

                        Old.Computer = SafeDataItem(dar, "Computer")
                        Old.LastUpdated = SafeDataItem(dar, "updated")
                        Old.LoggedOn = SafeDataItem(dar, "loggedon")
                        Old.SerialNum = SafeDataItem(dar, "serialnum")
                    Else
                        Old.Computer = SafeDataItem(dar, "Computer")
                        Old.LastUpdated = SafeDataItem(dar, "updated")
                        Old.LoggedOn = SafeDataItem(dar, "loggedon")
                        Old.SerialNum = SafeDataItem(dar, "serialnum")
                    End If
                Loop

                'Delete any doubled entries - caused if both are "bad" - just delete the second entry
                For dwCnt As Integer = ListView1.Items.Count - 1 To 1 Step -1
                    ' For example, rows A, B and C with one serial produce A,B and then B,C,
                    ' giving A,B,B,C; walking backwards and removing any item whose computer name
                    ' equals the one above it leaves A,B,C.
                    If (ListView1.Items(dwCnt).Text = ListView1.Items(dwCnt - 1).Text) Then
                        ListView1.Items.Remove(ListView1.Items(dwCnt))
                    End If
                Next

            End If

        Catch ex As Exception
            MsgBox("Error in RefreshMe : " & ex.Message, MsgBoxStyle.Exclamation, "AssetDB - Find Duplicate Serial Numbers")
        Finally
            ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuDeleteEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteEntry.Click
        Try
            ' The menu item is already disabled in other cases, but this guard stops a delete with
            ' zero or several rows selected.
            If ListView1.SelectedItems.Count <> 1 Then Exit Sub
            Dim lst As ListViewItem
            lst = ListView1.SelectedItems(0)

            Me.Cursor = Cursors.WaitCursor
            DeletePC(lst.Text)
            Me.Cursor = Cursors.Default

            ' Rebuilds the list from the database, so a computer whose only duplicate was deleted
            ' no longer appears.
            RefreshMe()
        Catch ex As Exception

        End Try
    End Sub
End Class
