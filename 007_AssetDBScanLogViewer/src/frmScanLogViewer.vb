''' <summary>
''' Shows the rows of the ErrorLog database table in a list view, colours each row by its error
''' text, and gives advice for the selected row. On load the connection string is built from
''' registry values, six columns are added and GetSQLEntries fills the list; a timer then calls
''' GetSQLEntries again whenever Busy is False. GetSQLEntries reloads only when the table's row
''' count differs from LastCount, and appends just the rows that CheckEvent does not find already
''' listed. The delete menus remove rows from both the table and the list, by selection, by back
''' colour or all at once, then call GetSQLEntries to pick up the new count.
''' </summary>
Public Class frmScanLogViewer

    Private FileDateTime As Date
    ''' <summary>
    ''' Set True on the first row selection; while True, GetSQLEntries no longer writes its status
    ''' text, so the advice for the selected row stays in lblAdvice.
    ''' </summary>
    Private Locked As Boolean
    ''' <summary>
    ''' True while the list or table is being changed; Timer1_Tick skips its reload while it is set,
    ''' which matters because the loops call Application.DoEvents and so let timer ticks run
    ''' mid-work.
    ''' </summary>
    Private Busy As Boolean
    ''' <summary>
    ''' Holds every row read on the latest reload; cleared at the start of each GetSQLEntries call.
    ''' </summary>
    Private ErrorEventArray As New ArrayList
    ''' <summary>
    ''' One ErrorLog row held as text; the fields follow the table's first six columns in order and
    ''' map to list columns 0 to 5.
    ''' </summary>
    Public Structure TypeErrorEvent
        Dim DateTime As String
        Dim Computer As String
        Dim IPAddress As String
        Dim Category As String
        Dim ErrorString As String
        Dim Parameters As String
    End Structure

    Private FileName As String
    ''' <summary>
    ''' Chooses lblAdvice text for a single selected row: first from the description column (4),
    ''' matched case-insensitively against known messages, then from checks on the Error column (3),
    ''' which run later and so replace the first choice.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwErrors.SelectedIndexChanged

        On Error Resume Next
        Locked = True
        If lvwErrors.Items.Count = 0 Then Exit Sub
        If lvwErrors.SelectedItems.Count <> 1 Then Exit Sub

        Dim Item As ListViewItem
        Item = lvwErrors.SelectedItems(0)
        Select Case UCase(Item.SubItems(4).Text)
            Case UCase("Requested registry access is not allowed.")
                lblAdvice.Text = "Please ensure that you have the required access rights on the remote computer "
            Case UCase("Access is denied. (Exception from HRESULT: 0x80070005 (E_ACCESSDENIED))")
                lblAdvice.Text = "Please ensure that you have the required WMI access rights on the remote computer"
            Case UCase("Access denied ")
                lblAdvice.Text = "Please ensure that you have sufficient access rights on the remote computer"
            Case UCase("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)")
                lblAdvice.Text = "This error is usually caused by trying the access a non Windows Computer and can usually be ignored"
            Case UCase("The network path was not found.")
                lblAdvice.Text = "This error is usually caused by trying the access a non Windows Computer, or when a computer has been shutdown part way through a scan and can usually be ignored. Otherwise make sure that the computer is on the network, has remote administration enabled, and that both computers are running the remote registry service."
            Case UCase("Class not registered (Exception from HRESULT: 0x80040154 (REGDB_E_CLASSNOTREG))")
                lblAdvice.Text = "This indicates a problem with WMI on the remote computer, often caused when Window NT does not have the WMI service installed"
            Case UCase("Attempted to perform an unauthorized operation.")
                lblAdvice.Text = "Please ensure that you have sufficient access rights on the remote computer"
            ' UCase is applied to both sides, so the two cases together match this text in any
            ' letter case, with or without the trailing space.
            Case UCase("Invalid namespace "), UCase("invalid namespace")
                lblAdvice.Text = "If this error occurs running the CSMonitor service, please ensure that the computer has been logged onto locally by the user account specified for the service, this will create the necessary profile details. If the error occurs during a 'normal' scan it indicates a WMI problem on the remote computer."

            Case Else
                lblAdvice.Text = "No extra information is available for this error."
        End Select
        ' An exact, case-sensitive comparison, unlike the UCase matches above.
        If Item.SubItems(3).Text = "Computer name not found using either Registry or WMI" Then lblAdvice.Text = "Please ensure that you have the required access rights on the remote computer "

        ' Any Error text beginning with "Software Deployment", in any case, replaces the advice
        ' chosen above.
        If UCase(Item.SubItems(3).Text.Substring(0, 19)) = UCase("Software Deployment") Then lblAdvice.Text = "Software deployment attempt"

    End Sub
    ''' <summary>
    ''' Rebuilds ErrorEventArray from the table, then appends to the list only the rows not already
    ''' shown and colours them. The delete menus call it after removing rows so the changed count
    ''' triggers a reload.
    ''' </summary>
    Private Sub GetSQLEntries()


        On Error Resume Next

        If Locked = False Then lblAdvice.Text = "Loading events from Database - Please wait"
        Busy = True
        ErrorEventArray.Clear()
        Dim ErrorEvent As TypeErrorEvent
        Dim NewCount As Integer = Nothing
        ' The count gates the whole reload: with 25 rows and LastCount 25 nothing is read; after
        ' one row is deleted the count is 24, so the table is read again.
        NewCount = GetSQLField("Select count (*) from ErrorLog")
        If NewCount = LastCount Then
        Else
            Application.DoEvents()
            LastCount = NewCount

            ' All rows are read into ErrorEventArray before any are put into the list.
            RSTAsset("Select * from ErrorLog")
            If SafeDataReader(myDataReader) Then
                Do Until myDataReader.Read = False
                    Application.DoEvents()
                    ' Item(0) is converted implicitly to String, so the Time column shows the
                    ' value in the current culture's date format; DeleteEntry later parses that
                    ' same text back with CDate.
                    ErrorEvent.DateTime = myDataReader.Item(0)
                    ErrorEvent.Computer = myDataReader.Item(1).ToString
                    ErrorEvent.IPAddress = myDataReader.Item(2).ToString
                    ErrorEvent.Category = myDataReader.Item(3).ToString
                    ErrorEvent.ErrorString = myDataReader.Item(4).ToString
                    ErrorEvent.Parameters = myDataReader.Item(5).ToString
                    ErrorEventArray.Add(ErrorEvent)
                Loop
            End If
            Dim Item As ListViewItem = Nothing
            Dim Count As Short = 0
            ' Rows from earlier reloads are never cleared here, so CheckEvent is what stops them
            ' being listed twice.
            For Each ErrorEvent In ErrorEventArray
                Application.DoEvents()
                ' Redraws are batched: BeginUpdate when Count is 0, EndUpdate when it reaches 10,
                ' so 25 rows repaint after the 10th and 20th, and the EndUpdate after the loop
                ' covers the last 5.
                If Count = 0 Then lvwErrors.BeginUpdate()
                If CheckEvent(ErrorEvent) = False Then
                    Item = lvwErrors.Items.Add(ErrorEvent.DateTime)
                    Item.SubItems.Add(ErrorEvent.Computer)
                    Item.SubItems.Add(ErrorEvent.IPAddress)
                    Item.SubItems.Add(ErrorEvent.Category)
                    Item.SubItems.Add(ErrorEvent.ErrorString)
                    Item.SubItems.Add(ErrorEvent.Parameters)
                    ' The back colours set here are what the delete menus select rows by, so
                    ' changing a colour changes which menu removes those rows.
                    Select Case UCase(Item.SubItems(4).Text)
                        Case UCase("Requested registry access is not allowed.")
                            Item.BackColor = Color.LightPink
                        Case UCase("Access is denied. (Exception from HRESULT: 0x80070005 (E_ACCESSDENIED))")
                            Item.BackColor = Color.LightPink
                        Case UCase("Access denied ")
                            Item.BackColor = Color.LightPink
                        Case UCase("Value cannot be null.Parameter name: name")
                            ' Rows with this description are dropped as soon as they are added;
                            ' since they never stay listed, CheckEvent never finds them and each
                            ' reload adds and drops them again.
                            lvwErrors.Items.Remove(Item)
                        Case UCase("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)")
                            Item.BackColor = Color.LightSalmon
                        Case UCase("The network path was not found.")
                            Item.BackColor = Color.LightSalmon
                        Case UCase("Class not registered (Exception from HRESULT: 0x80040154 (REGDB_E_CLASSNOTREG))")
                            Item.BackColor = Color.LightSkyBlue
                        Case UCase("Attempted to perform an unauthorized operation.")
                            Item.BackColor = Color.LightPink
                        Case UCase("Invalid namespace "), UCase("invalid namespace")
                            Item.BackColor = Color.LightSkyBlue
                        Case UCase("Software Deployment - Package could not be started")
                            Item.BackColor = Color.Crimson
                        Case UCase("Software Deployment - Package Started")
                            Item.BackColor = Color.Aquamarine
                        Case UCase("Software Deployment - Error")
                            Item.BackColor = Color.Crimson
                        Case Else
                            Item.BackColor = Color.BlanchedAlmond
                    End Select
                    ' These Error-column checks run after the description colour and overwrite it:
                    ' a row whose Error starts with "Software Deployment" and whose description is
                    ' "Software Deployment - Package Started" ends LightYellow, not Aquamarine.
                    If Item.SubItems(3).Text = "Computer name not found using either Registry or WMI" Then
                        Item.BackColor = Color.LightGray
                    End If
                    ' The length check keeps Substring(0, 19) from running on shorter text.
                    If Item.SubItems(3).Text.Length >= 19 Then
                        If UCase(Item.SubItems(3).Text.Substring(0, 19)) = UCase("Software Deployment") Then
                            Item.BackColor = Color.LightYellow
                        End If
                    End If
                    If InStr(Item.SubItems(3).Text, "Running local software install") > 0 Then
                        Item.BackColor = Color.LightYellow
                    End If
                    If InStr(Item.SubItems(3).Text, "Running remote software install") > 0 Then
                        Item.BackColor = Color.LightYellow
                    End If
                End If
                Count += 1
                If Count = 10 Then lvwErrors.EndUpdate() : Count = 0
            Next ErrorEvent
            lvwErrors.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            lvwErrors.EndUpdate()
            ' Item is the last row added; if that row was dropped by the null-name case its Index
            ' is -1, so no scroll is attempted.
            If Not Item Is Nothing Then
                If Item.Index >= 0 Then
                    lvwErrors.Items.Item(Item.Index).EnsureVisible()
                End If
            End If
        End If
        Busy = False
        If Locked = False Then lblAdvice.Text = "Ready"
    End Sub

    Private Sub frmScanLogViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim DBServer As String = GetDBServer()
        ' GetDBServer's result is the only server source used in the connection string.
        If DBServer.Length = 0 Then
            MsgBox("DBServer registry entry not found. Cannot continue", vbExclamation Or vbOKOnly, "Log Viewer Error")
            Me.Close()
        End If
        ' The current user's value wins; the machine-wide value is read only when the user value
        ' is empty.
        Dim ConnectType As String = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType")
        If ConnectType.Length = 0 Then
            ConnectType = GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType")
        End If

        ' Needs an exact match of this text; any other value, including empty, gives the
        ' Trusted_Connection string.
        If ConnectType = "SQL Authenication" Then
            Dim SQLUserName As String = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName")
            Dim SQLUserPassword As String = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword")
            ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;User Id=" & SQLUserName & ";Password=" & SQLUserPassword & ";"
        Else
            ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes"
        End If

        Me.Visible = True
        lblAdvice.Text = ""
        ' This order fixes the SubItems indexes used throughout: 0 Time, 1 Computer, 2 IPAddress,
        ' 3 Error (Category), 4 Description (ErrorString), 5 Parameters.
        lvwErrors.Columns.Add("Time")
        lvwErrors.Columns.Add("Computer")
        lvwErrors.Columns.Add("IPAddress")
        lvwErrors.Columns.Add("Error")
        lvwErrors.Columns.Add("Description")
        lvwErrors.Columns.Add("Parameters")

        GetSQLEntries()
        ' The timer starts only after the first load has finished.
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns True when a listed row equals the event in all six columns, by a linear scan of the
    ''' list; on an empty list or no match it returns the Boolean default, False.
    ''' </summary>
    Private Function CheckEvent(ByVal ErrorEvent As TypeErrorEvent) As Boolean

        On Error Resume Next
        Busy = True
        If lvwErrors.Items.Count = 0 Then Exit Function

        Dim ig As Integer
        For ig = 0 To lvwErrors.Items.Count - 1
            If lvwErrors.Items(ig).Text = ErrorEvent.DateTime Then
                If lvwErrors.Items(ig).SubItems(1).Text = ErrorEvent.Computer Then
                    If lvwErrors.Items(ig).SubItems(2).Text = ErrorEvent.IPAddress Then
                        If lvwErrors.Items(ig).SubItems(3).Text = ErrorEvent.Category Then
                            If lvwErrors.Items(ig).SubItems(4).Text = ErrorEvent.ErrorString Then
                                If lvwErrors.Items(ig).SubItems(5).Text = ErrorEvent.Parameters Then
                                    Return True
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        Next

        Exit Function

    End Function

    ''' <summary>
    ''' The copy menus act only when exactly one row is selected and put a single column's text on
    ''' the clipboard.
    ''' </summary>
    Private Sub mnuCopyComputerName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyComputerName.Click

        On Error Resume Next
        If lvwErrors.Items.Count < 1 Then Exit Sub
        If lvwErrors.SelectedItems.Count <> 1 Then Exit Sub

        Clipboard.Clear()
        Clipboard.SetText(lvwErrors.SelectedItems(0).SubItems(1).Text)

    End Sub

    Private Sub mnuCopyComputerIPAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyComputerIPAddress.Click

        On Error Resume Next
        If lvwErrors.Items.Count < 1 Then Exit Sub
        If lvwErrors.SelectedItems.Count <> 1 Then Exit Sub

        Clipboard.Clear()
        Clipboard.SetText(lvwErrors.SelectedItems(0).SubItems(2).Text)
    End Sub

    Private Sub mnuCopyDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyDetails.Click

        On Error Resume Next
        If lvwErrors.Items.Count < 1 Then Exit Sub
        If lvwErrors.SelectedItems.Count <> 1 Then Exit Sub
        Clipboard.Clear()
        ' Clipboard.SetText does not accept an empty string, so an empty description just leaves
        ' the clipboard cleared.
        If lvwErrors.SelectedItems(0).SubItems(4).Text.Length > 0 Then Clipboard.SetText(lvwErrors.SelectedItems(0).SubItems(4).Text)

    End Sub

    Private Sub frmScanLogViewer_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        On Error Resume Next
        ' Keeps fixed margins as the form resizes: with an 800 by 600 client area the list becomes
        ' 780 by 500, and the label and picture sit at top 540.
        lvwErrors.Width = Me.ClientRectangle.Width - 20
        lvwErrors.Height = Me.ClientRectangle.Height - 100

        lblAdvice.Top = Me.ClientRectangle.Height - 60
        lblAdvice.Width = Me.ClientRectangle.Width - 60
        PictureBox1.Top = Me.ClientRectangle.Height - 60

    End Sub

    ''' <summary>
    ''' Aquamarine is the colour for the description "Software Deployment - Package Started".
    ''' </summary>
    Private Sub ClearGREENEntriesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearGREENEntriesToolStripMenuItem.Click

        On Error Resume Next
        DeleteColouredEntries(Color.Aquamarine)

    End Sub

    ''' <summary>
    ''' LightSkyBlue marks the WMI class-not-registered and invalid-namespace descriptions.
    ''' </summary>
    Private Sub mnuDeleteBlueEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteBlueEntries.Click

        On Error Resume Next
        DeleteColouredEntries(Color.LightSkyBlue)

    End Sub

    ''' <summary>
    ''' BlanchedAlmond marks descriptions that matched none of the known messages.
    ''' </summary>
    Private Sub mnuDeleteBuffEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteBuffEntries.Click

        On Error Resume Next
        DeleteColouredEntries(Color.BlanchedAlmond)

    End Sub

    ''' <summary>
    ''' LightPink marks the access-denied and unauthorized-operation descriptions.
    ''' </summary>
    Private Sub mnuDeleteRedEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteRedEntries.Click

        On Error Resume Next
        DeleteColouredEntries(Color.LightPink)

    End Sub

    ''' <summary>
    ''' Deletes every listed row whose back colour equals xColor from both table and list, then
    ''' reloads so LastCount follows the new row count.
    ''' </summary>
    Private Sub DeleteColouredEntries(ByVal xColor As Color)

        On Error Resume Next
        Busy = True
        lvwErrors.BeginUpdate()
        Dim Item As ListViewItem
        ' Iterates over a copy because rows are removed from lvwErrors.Items inside the loop.
        For Each Item In New ArrayList(lvwErrors.Items)
            If Item.BackColor = xColor Then
                DeleteEntry(Item)
                lvwErrors.Items.Remove(Item)
            End If
        Next
        lvwErrors.EndUpdate()

        GetSQLEntries()
        Busy = False

    End Sub

    ''' <summary>
    ''' Empties the whole table and the list, then reloads so LastCount matches the empty table.
    ''' </summary>
    Private Sub mnuDeleteAllEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAllEntries.Click

        On Error Resume Next
        Busy = True
        AssetCommand("Delete from ErrorLog")
        lvwErrors.Items.Clear()
        GetSQLEntries()
        Busy = False

    End Sub

    ''' <summary>
    ''' LightGray marks rows whose Error is "Computer name not found using either Registry or WMI".
    ''' </summary>
    Private Sub DeleteGRAYEntriesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteGRAYEntriesToolStripMenuItem.Click

        On Error Resume Next
        DeleteColouredEntries(Color.LightGray)

    End Sub

    ''' <summary>
    ''' Deletes every selected row, not just the first, walking a copy of the items because
    ''' DeleteEntry removes each one from the list.
    ''' </summary>
    Private Sub mnuDeleteEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteEntry.Click

        On Error Resume Next
        If lvwErrors.Items.Count = 0 Then Exit Sub
        If lvwErrors.SelectedItems.Count < 1 Then Exit Sub
        Busy = True

        Dim Item As ListViewItem
        For Each Item In New ArrayList(lvwErrors.Items)
            If Item.Selected = True Then DeleteEntry(Item)
        Next

        GetSQLEntries()
        Busy = False

    End Sub

    ''' <summary>
    ''' LightYellow marks rows whose Error starts with "Software Deployment" or mentions a local or
    ''' remote software install.
    ''' </summary>
    Private Sub mnuDeleteYellowEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteYellowEntries.Click

        DeleteColouredEntries(Color.LightYellow)

    End Sub

    Private Sub DeleteEntry(ByVal Item As ListViewItem)

        On Error Resume Next
        Busy = True
        ' The displayed Time text is parsed back to a Date so it can be written in the fixed
        ' yyyyMMdd form used in the query, whatever the display format.
        Dim xDate As Date = CDate(Item.Text)
        ' Matches on all six columns, so every identical row in the table is removed together.
        ' The list shows Time to the second, so any time within that second matches (rows keep milliseconds).
        AssetCommand("delete from ErrorLog where Time >='" & Format(xDate, "yyyyMMdd HH:mm:ss") & "' AND Time <'" & Format(xDate.AddSeconds(1), "yyyyMMdd HH:mm:ss") & "' AND Computer = '" & DoubleQuoteIt(Item.SubItems(1).Text) & "' AND IPAddress = '" & DoubleQuoteIt(Item.SubItems(2).Text) & "' AND Error = '" & DoubleQuoteIt(Item.SubItems(3).Text) & "' AND Description = '" & DoubleQuoteIt(Item.SubItems(4).Text) & "' AND Parameters ='" & DoubleQuoteIt(Item.SubItems(5).Text) & "'")
        lvwErrors.Items.Remove(Item)
        Busy = False

    End Sub
    ''' <summary>
    ''' Polls the table on each tick unless a load or delete is already in progress.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If Busy = False Then GetSQLEntries()
    End Sub
End Class
