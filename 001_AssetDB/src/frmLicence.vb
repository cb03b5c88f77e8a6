' Lets a user browse and filter the software catalogue held in SoftwareList, edit each entry's
' approval, licence, licence count, report flag and comments, see which computers have a chosen
' entry, and start deployment, uninstall, rescan and ping actions against those computers. On load
' the approval and licence code tables are cached in two ArrayLists, which translate between the
' numeric codes stored in SoftwareList and the status text shown in lvwSoftware, so they must be
' filled before GetSoftware runs. The filter controls rebuild a SELECT through BuildFilter and
' hand it to GetSoftware, which refills the software list. Selecting one software row fills the
' edit controls and loads lvwComputers; the ItemSelected flag stops the licence, comments, licence
' count and report handlers from writing those values straight back. A separate two-stage routine
' recounts installs by grouping ComputerSoftware rows per software id and writing the counts back
' in batched CASE updates.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections
Imports System.Text
Imports AssetDB.modRoutines
Imports AssetDB.modSQL
Imports System.Threading

Public Class frmLicence

    ''' <summary>
    ''' Pairs a numeric code stored in SoftwareList.Approval with its display text;
    ''' GetApprovalStates fills ApprovalCodes with these.
    ''' </summary>
    Private Structure ApprovalCode
        Dim Code As Short
        Dim Status As String
    End Structure

    ''' <summary>
    ''' Pairs a numeric code stored in SoftwareList.Licenced with its display text; GetLicenceStates
    ''' fills LicenceCodes with these.
    ''' </summary>
    Private Structure SoftwareLicenceCode
        Dim Code As Short
        Dim Status As String
    End Structure
    ''' <summary>
    ''' One result of stage 1 of the install recount: a software id and the number of
    ''' ComputerSoftware rows found for it.
    ''' </summary>
    Private Structure UpdateArrayItem
        Dim SoftwareInt As Integer
        Dim SoftwareCount As Integer
    End Structure
    ''' <summary>
    ''' -1 matches no real column, so the first click on any column, column 0 included, starts an
    ''' ascending sort.
    ''' </summary>
    Private sortColumn As Integer = -1
    ''' <summary>
    ''' Replaced with a new list on each GetApprovalStates call; GetHumanApprovalCode and
    ''' GetApprovalCode search it from the start and stop at the first match.
    ''' </summary>
    Dim ApprovalCodes As ArrayList
    Dim LicenceCodes As ArrayList
    ''' <summary>
    ''' These three values are read only when the uninstall package step is saved, after
    ''' frmCreateUninstallPackageAs.ShowDialog returns; nothing in this class assigns them.
    ''' </summary>
    Public ReturnUsername As String
    Public ReturnDomain As String
    Public ReturnPassword As String
    ''' <summary>
    ''' True only while lvwSoftware_SelectedIndexChanged copies a row into the edit controls, so the
    ''' change handlers that test it skip their database writes during that copy.
    ''' </summary>
    Dim ItemSelected As Boolean

    ''' <summary>
    ''' Runs in a fixed order: disclaimer, combo and column setup, code lookups, software load, then
    ''' context menus. Any exception ends the remaining steps silently, leaving the form partly
    ''' filled.
    ''' </summary>
    Private Sub frmLicence_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' MsgBox is modal, so the lists are built only after the user dismisses this notice.
            MsgBox("The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. " & vbCrLf & _
                   "Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.", , "Fabrikam Tools - AssetDB")

            ' These exact strings are the ones GetSoftware writes for ShowInReport and the ones
            ' cmbShowInSoftwareReport_SelectedIndexChanged tests for.
            cmbShowInSoftwareReport.Items.Add("True")
            cmbShowInSoftwareReport.Items.Add("False")

            lvwComputers.Columns.Add("Computers")
            lvwComputers.Columns.Add("Updated")

            ' The order of these columns fixes the SubItems indices used throughout: 0 id, 1 name,
            ' 2 version, 5 approval, 6 licence, 7 licence count, 8 show in report, 9 install
            ' count, 10 comments.
            lvwSoftware.Columns.Add("ID")
            lvwSoftware.Columns.Add("Name")
            lvwSoftware.Columns.Add("Version")
            lvwSoftware.Columns.Add("Publisher")
            lvwSoftware.Columns.Add("Date Added")
            lvwSoftware.Columns.Add("Approval")
            lvwSoftware.Columns.Add("Licenced")
            lvwSoftware.Columns.Add("Licence Count")
            lvwSoftware.Columns.Add("Show In Report")
            lvwSoftware.Columns.Add("Install Count")
            lvwSoftware.Columns.Add("Comments")

            ' Each call rebuilds ApprovalCodes from scratch, so after the second call the list
            ' holds one copy of the codes while both combos get the full set of status names.
            GetApprovalStates(cmbApproval)
            GetApprovalStates(cmbApprovalUpdate)
            GetLicenceStates(cmbLicenceState)
            GetLicenceStates(cmbLicence)
            ' Has to follow the code lookups, otherwise GetHumanApprovalCode and
            ' GetHumanLicenceCode find no entries and the rows show raw numbers.
            GetSoftware("SELECT * FROM SoftwareList WITH (NOLOCK) ORDER BY SoftwareName")

            AddApprovalStatesToCTXSoftware()
            AddLicenceStatesToCTXSoftware()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The clicked item's text is a LicenceCodes status and is turned back into its code for the
    ''' update. Only the first selected row is changed, which matches ctxSoftware_Opening enabling
    ''' this submenu for exactly one selection. Column 6 is updated in place instead of reloading
    ''' the list.
    ''' </summary>
    Private Sub SetLicenceState(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SetLicenceToolStripMenuItem.DropDownItemClicked
        Try
            modSQL.SingleCommand("Update SoftwareList set Licenced = '" & GetLicenceCode(e.ClickedItem.Text) & "' where SoftwareInt ='" & lvwSoftware.SelectedItems(0).Text & "'")
            lvwSoftware.SelectedItems(0).SubItems(6).Text = e.ClickedItem.Text
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as SetLicenceState, writing the approval code and updating column 5 of the
    ''' first selected row.
    ''' </summary>
    Private Sub SetApprovalState(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SetApprovalToolStripMenuItem.DropDownItemClicked
        Try
            modSQL.SingleCommand("Update SoftwareList set Approval = '" & GetApprovalCode(e.ClickedItem.Text) & "' where SoftwareInt ='" & lvwSoftware.SelectedItems(0).Text & "'")
            lvwSoftware.SelectedItems(0).SubItems(5).Text = e.ClickedItem.Text
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds one submenu item per approval status, sorted by text. Items are appended, not replaced,
    ''' so the submenu holds a single set only because Load is the sole caller.
    ''' </summary>
    Private Sub AddApprovalStatesToCTXSoftware()

        Dim SQLReader As SqlDataReader = Nothing
        Try
            SQLReader = modSQL.GetSQLDataReader("SELECT Status FROM ApprovalCodes ORDER BY Status")
            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True
                    ' The item text must equal a cached status, because SetApprovalState maps it
                    ' back to a code by exact text match.
                    Me.SetApprovalToolStripMenuItem.DropDownItems.Add(modSQL.SafeDataItem(SQLReader, "Status"))
                End While
            End If
        Catch ex As Exception


        Finally
            Try
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Licence counterpart of AddApprovalStatesToCTXSoftware, filling the Set Licence submenu in
    ''' status order.
    ''' </summary>
    Private Sub AddLicenceStatesToCTXSoftware()

        Dim SQLReader As SqlDataReader = Nothing
        Try
            SQLReader = modSQL.GetSQLDataReader("SELECT Status FROM LicenceCodes ORDER BY Status")
            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True
                    Me.SetLicenceToolStripMenuItem.DropDownItems.Add(modSQL.SafeDataItem(SQLReader, "Status"))
                End While
            End If
        Catch ex As Exception


        Finally
            Try
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Fills the given combo and rebuilds LicenceCodes from the same rows, in the order the query
    ''' returns them. AC is a structure, so each Add boxes a separate copy and reusing the one
    ''' variable is harmless. A code that CShort cannot convert raises an exception that ends the
    ''' loop, leaving the list holding only the rows read before it.
    ''' </summary>
    Private Sub GetLicenceStates(ByVal CMB As ComboBox)
        Dim SQLReader As SqlDataReader = Nothing
        Try
            LicenceCodes = New ArrayList
            Dim AC As SoftwareLicenceCode
            SQLReader = modSQL.GetSQLDataReader("Select * from LicenceCodes")
            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True

                    CMB.Items.Add(modSQL.SafeDataItem(SQLReader, "Status"))
                    AC.Code = CShort(modSQL.SafeDataItem(SQLReader, "LicenceCode"))
                    AC.Status = modSQL.SafeDataItem(SQLReader, "Status")
                    LicenceCodes.Add(AC)
                End While
            End If
        Catch ex As Exception


        Finally
            Try
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Approval counterpart of GetLicenceStates, reading ApprovalCodes rows into both the combo and
    ''' the ApprovalCodes list.
    ''' </summary>
    Private Sub GetApprovalStates(ByVal CMB As ComboBox)
        Dim SQLReader As SqlDataReader = Nothing
        Try
            ApprovalCodes = New ArrayList
            Dim AC As ApprovalCode
            SQLReader = modSQL.GetSQLDataReader("Select * from ApprovalCodes")
            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True
                    CMB.Items.Add(modSQL.SafeDataItem(SQLReader, "Status"))
                    AC.Code = CShort(modSQL.SafeDataItem(SQLReader, "ApprovalCode"))
                    AC.Status = modSQL.SafeDataItem(SQLReader, "Status")
                    ApprovalCodes.Add(AC)
                End While
            End If
        Catch ex As Exception
        Finally
            Try
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Runs any SELECT that returns full SoftwareList rows and rebuilds lvwSoftware from it. The
    ''' form is disabled with a wait cursor during the load, and the Finally block restores both.
    ''' Approval and licence codes are shown as status text through the cached lookups.
    ''' </summary>
    Private Sub GetSoftware(ByVal SoftSelect As String)

        Dim SQLReader As SqlDataReader = Nothing
        Try
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            lvwSoftware.Items.Clear()
            SQLReader = modSQL.GetSQLDataReader(SoftSelect)
            lvwSoftware.BeginUpdate()

            ToolStripStatusLabel1.Text = "Getting software list - please wait"
            ' Lets the status text paint before the read loop, which otherwise blocks the UI
            ' thread.
            Application.DoEvents()

            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True

                    Dim itmX As ListViewItem = lvwSoftware.Items.Add(modSQL.SafeDataItem(SQLReader, "SoftwareInt"))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "SoftwareName"))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "SoftwareVersion"))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "Publisher"))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "DateAdded"))
                    ' A code with no cached match is shown as its number; GetHumanApprovalCode
                    ' handles that fallback.
                    itmX.SubItems.Add(GetHumanApprovalCode(CInt(modSQL.SafeDataItem(SQLReader, "Approval"))))
                    itmX.SubItems.Add(GetHumanLicenceCode(CInt(modSQL.SafeDataItem(SQLReader, "Licenced"))))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "LicenceCount"))
                    ' The stored 1 and 0 become the True and False strings that
                    ' cmbShowInSoftwareReport offers.
                    Select Case CInt(modSQL.SafeDataItem(SQLReader, "ShowInReport"))
                        Case 1
                            itmX.SubItems.Add("True")
                        Case 0
                            itmX.SubItems.Add("False")
                    End Select
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "InstallCount"))
                    itmX.SubItems.Add(modSQL.SafeDataItem(SQLReader, "Comments"))

                End While

                ' Sizing is done once after all rows are added, so each column fits its widest
                ' cell.
                lvwSoftware.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                lblSoftwareCount.Text = lvwSoftware.Items.Count & " software items"
            End If
        Catch ex As Exception

        Finally
            Try
                ' Runs even when the query fails, so the form is re-enabled and the cursor reset.
                ' GetSoftware does not clear lvwComputers, so this count reflects whatever
                ' computer list is already shown.
                lblComputerCount.Text = lvwComputers.Items.Count & " Computers"
                Me.Enabled = True
                lvwSoftware.EndUpdate()
                ToolStripStatusLabel1.Text = "Ready"
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If
                Me.Cursor = Cursors.Default
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Returns the status text for a code, falling back to the code as text. For example, code 7
    ''' with no cached entry returns "7".
    ''' </summary>
    Private Function GetHumanApprovalCode(ByVal Code As Integer) As String
        Dim ReturnCode As String = Code

        Try

            Dim CodeItem As ApprovalCode
            For Each CodeItem In ApprovalCodes
                If CodeItem.Code = Code Then
                    ReturnCode = CodeItem.Status
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

        Return ReturnCode
    End Function

    ''' <summary>
    ''' Licence counterpart of GetHumanApprovalCode, searching LicenceCodes with the same fallback
    ''' to the numeric text.
    ''' </summary>
    Private Function GetHumanLicenceCode(ByVal Code As Integer) As String
        Dim ReturnCode As String = Code

        Try

            Dim CodeItem As SoftwareLicenceCode
            For Each CodeItem In LicenceCodes
                If CodeItem.Code = Code Then
                    ReturnCode = CodeItem.Status
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

        Return ReturnCode
    End Function

    ''' <summary>
    ''' Returns True only when Value Mod By is 0, for example 2000 and 1000. Otherwise the function
    ''' ends with no Return and gives the Boolean default, False. A divisor of 0 raises
    ''' DivideByZeroException, which is caught, so the result is also False.
    ''' </summary>
    Private Function IsDivisibleBy(ByVal Value As Integer, ByVal By As Integer) As Boolean
        Try
            Dim i As Integer = Value Mod By
            If i = 0 Then Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Recounts InstallCount for every SoftwareList row in two stages. Stage 1 run-length counts a
    ''' sorted list of software ids from ComputerSoftware. Stage 2 writes the counts back in batches
    ''' of 100 per UPDATE. A failing TidyDatabase call is ignored and the recount still runs.
    ''' </summary>
    Private Sub cmdUpdateInstallCount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdateInstallCount.Click

        Try
            TidyDatabase()
        Catch ex As Exception
        End Try
        Dim SQLReader As SqlDataReader = Nothing
        Dim strSQLConnectionstring As String = ConnectString
        Dim LastSoftwareInt As Integer = 0
        Dim SoftwareCount As Integer = 0
        Dim SoftwareInt As Integer
        Dim SQLConnection As SqlConnection = Nothing
        Me.Cursor = Cursors.WaitCursor
        ToolStripProgressBar1.Visible = True
        Me.Enabled = False

        Dim RowNumber As Integer = 0

        Dim UpdateArray As New ArrayList
        Dim UpdateItem As UpdateArrayItem

        Try


            ' Zeroing every row first means software with no ComputerSoftware rows, which never
            ' appears in UpdateArray, ends with a count of 0.
            modSQL.SingleCommand("Update Softwarelist set installcount ='0'")
            ' The ORDER BY is required, because the counting below only merges rows whose software
            ' ids are next to each other.
            SQLReader = modSQL.GetSQLDataReader("Select Software From ComputerSoftware ORDER BY Software")
            ' Stage 2 updates run on this connection through SingleCommandOpen, and the Finally
            ' block closes it.
            SQLConnection = modSQL.OpenDatabaseConnection
            ' Used only for the stage 1 progress percentage.
            Dim TotalRecords As Integer = modSQL.GetSQLField("Select count (computer) from ComputerSoftware")

            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True
                    Application.DoEvents()
                    SoftwareInt = modSQL.SafeDataItem(SQLReader, "Software")
                    ' Worked example for ids 4, 4, 9. The first row starts run (4,1), the second
                    ' raises it to (4,2), and 9 pushes (4,2) and starts (9,1), which is pushed
                    ' after the loop.
                    If SoftwareInt = LastSoftwareInt Then
                        SoftwareCount += 1
                    Else
                        ' For an Integer, Nothing is 0, so this branch applies while no run has
                        ' started yet.
                        If LastSoftwareInt = Nothing Then
                            LastSoftwareInt = SoftwareInt
                            SoftwareCount = 1
                        Else
                            UpdateItem.SoftwareInt = LastSoftwareInt
                            UpdateItem.SoftwareCount = SoftwareCount
                            UpdateArray.Add(UpdateItem)

                            LastSoftwareInt = SoftwareInt
                            SoftwareCount = 1
                        End If
                    End If
                    RowNumber += 1
                    ' Updates progress every 1000 rows. At row 5000 of 20000 the ratio 0.25 is
                    ' shown as "25.00%", because Format's % pattern multiplies by 100, and the bar
                    ' is set to 25.
                    If IsDivisibleBy(RowNumber, 1000) Then
                        ToolStripStatusLabel1.Text = "Updating Install Count - Stage 1 - " & Format(RowNumber / TotalRecords, "00.00%")
                        ToolStripProgressBar1.Value = RowNumber / TotalRecords * 100
                        Application.DoEvents()
                    End If
                End While

                ' The loop only pushes a run when the id changes, so the last run has to be added
                ' here.
                UpdateItem.SoftwareInt = LastSoftwareInt
                UpdateItem.SoftwareCount = SoftwareCount
                UpdateArray.Add(UpdateItem)

                RowNumber = 0
                Dim UpdateCount As Integer = UpdateArray.Count
                Dim UpdateStringBuilder As New StringBuilder
                Dim UpdateCommandBuilder As New StringBuilder

                ' The two builders produce a statement such as "Update SoftwareList SET
                ' InstallCount = CASE SoftwareInt WHEN 4 THEN '2' WHEN 9 THEN '1' END where
                ' softwareint in (4,9)". The IN list limits the update to rows named in the CASE,
                ' so rows outside the batch are not touched by a CASE that has no ELSE.
                UpdateCommandBuilder.Append("where softwareint in (")
                UpdateStringBuilder.Append("Update SoftwareList SET InstallCount = CASE SoftwareInt ")

                For Each UpdateItem In UpdateArray

                    UpdateStringBuilder.Append(" WHEN " & UpdateItem.SoftwareInt & " THEN '" & UpdateItem.SoftwareCount & "'")
                    UpdateCommandBuilder.Append(UpdateItem.SoftwareInt & ",")

                    RowNumber += 1
                    ' Every 100th entry closes the CASE, drops the trailing comma from the IN
                    ' list, runs the statement, and resets both builders to their starting text
                    ' for the next batch.
                    If IsDivisibleBy(RowNumber, 100) Then
                        UpdateStringBuilder.Append("     END ")
                        UpdateCommandBuilder.Remove(UpdateCommandBuilder.Length - 1, 1)
                        UpdateCommandBuilder.Append(")")
                        UpdateStringBuilder.Append(UpdateCommandBuilder.ToString)
                        modSQL.SingleCommandOpen(UpdateStringBuilder.ToString, SQLConnection)
                        UpdateStringBuilder.Length = 0
                        UpdateCommandBuilder.Length = 0
                        UpdateCommandBuilder.Append("where softwareint in (")
                        UpdateStringBuilder.Append("Update SoftwareList SET InstallCount = CASE SoftwareInt ")
                        ToolStripStatusLabel1.Text = "Updating Install Count - Stage 2 - " & Format(RowNumber / UpdateCount, "00.00%")
                        ToolStripProgressBar1.Value = RowNumber / UpdateCount * 100
                        Application.DoEvents()
                    End If
                Next

                ' Sends the entries left after the last full batch of 100, for example the final
                ' 50 of 250.
                UpdateStringBuilder.Append("     END ")
                UpdateCommandBuilder.Remove(UpdateCommandBuilder.Length - 1, 1)
                UpdateCommandBuilder.Append(")")
                UpdateStringBuilder.Append(UpdateCommandBuilder.ToString)
                modSQL.SingleCommandOpen(UpdateStringBuilder.ToString, SQLConnection)

            End If

        Catch ex As Exception

        Finally
            ' The reload at the end also re-enables the form: this handler sets Me.Enabled to
            ' False, and GetSoftware's Finally sets it back to True.
            If SQLReader Is Nothing = False Then
                SQLReader.Close()
            End If
            modSQL.CloseDatabaseConnection(SQLConnection)
            ToolStripProgressBar1.Visible = False
            ToolStripStatusLabel1.Text = "Ready"
            Me.Cursor = Cursors.Default
            GetSoftware(BuildFilter)
        End Try

    End Sub

    ''' <summary>
    ''' The list is re-queried on each keystroke, using every filter currently set.
    ''' </summary>
    Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        Try
            GetSoftware(BuildFilter)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns a SELECT over SoftwareList that joins each filter set by the user with AND, the
    ''' first one preceded by WHERE. For example, a name filter "Off" plus an approval status whose
    ''' code is 2 gives "... WHERE (SoftwareName like N'Off%') AND (Approval='2') Order by
    ''' SoftwareName". As a side effect it clears lvwSoftware and the edit controls. If an exception
    ''' occurs, the unfiltered query set on the first line is returned.
    ''' </summary>
    Private Function BuildFilter() As String
        BuildFilter = "Select * from softwarelist WITH (NOLOCK) order by softwarename"
        Try

            lvwSoftware.Items.Clear()
            cmbApprovalUpdate.Text = ""
            cmbLicenceState.Text = ""
            txtComments.Text = ""
            cmbShowInSoftwareReport.Text = ""
            txtLicenceCount.Text = ""

            Dim SQLString As New System.Text.StringBuilder
            SQLString.Append("Select * from softwarelist with (nolock) ")


            Dim Filters As Integer = 0

            If Me.txtFilter.Text.Length > 0 Then
                SQLString.Append(" WHERE ")
                ' The trailing % makes this a prefix match on the software name; text goes through
                ' DoubleQuoteIt first.
                SQLString.Append("(SoftwareName like N'" & DoubleQuoteIt(Me.txtFilter.Text) & "%')")
                Filters += 1
            End If

            If Me.cmbApproval.Text.Length > 0 Then
                If Filters > 0 Then
                    SQLString.Append(" AND ")
                Else
                    SQLString.Append(" WHERE ")
                End If
                ' The combo shows status text, so it is converted back to its numeric code; text
                ' with no match gives 0.
                SQLString.Append("(Approval='" & GetApprovalCode(Me.cmbApproval.Text) & "')")
                Filters += 1
            End If

            If Me.txtManufacturer.Text.Length > 0 Then
                If Filters > 0 Then
                    SQLString.Append(" AND ")
                Else
                    SQLString.Append(" WHERE ")
                End If
                SQLString.Append("(Publisher like N'" & DoubleQuoteIt(txtManufacturer.Text) & "%')")
                Filters += 1
            End If

            If Me.cmbLicence.Text.Length > 0 Then
                If Filters > 0 Then
                    SQLString.Append(" AND ")
                Else
                    SQLString.Append(" WHERE ")
                End If
                SQLString.Append("(Licenced = '" & GetLicenceCode(Me.cmbLicence.Text) & "')")
                Filters += 1
            End If

            ' A leading "<" or ">" picks the comparison and every such character is stripped from
            ' the number, so ">10" gives InstallCount>'10'. Plain digits give an equality test.
            If Me.txtInstallCount.Text.Length > 0 Then
                If Filters > 0 Then
                    SQLString.Append(" AND ")
                Else
                    SQLString.Append(" WHERE ")
                End If
                Try
                    Select Case Me.txtInstallCount.Text.Substring(0, 1)
                        Case "<"
                            SQLString.Append("(InstallCount<'" & DoubleQuoteIt(Replace(Me.txtInstallCount.Text, "<", "")) & "')")
                        Case ">"
                            SQLString.Append("(InstallCount>'" & DoubleQuoteIt(Replace(Me.txtInstallCount.Text, ">", "")) & "')")
                        Case Else
                            SQLString.Append("(InstallCount='" & DoubleQuoteIt(Me.txtInstallCount.Text) & "')")
                    End Select
                Catch ex As Exception

                End Try
                Filters += 1
            End If
            SQLString.Append(" Order by SoftwareName")
            BuildFilter = SQLString.ToString

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Changing the approval filter reloads the list through BuildFilter.
    ''' </summary>
    Private Sub cmbApproval_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbApproval.SelectedIndexChanged
        Try
            GetSoftware(BuildFilter)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reverse lookup from status text to code, returning the first match. With no match, including
    ''' empty text, the function ends without a Return and yields 0.
    ''' </summary>
    Private Function GetApprovalCode(ByVal ApprovalString As String) As Integer
        Try
            Dim CodeItem As ApprovalCode
            For Each CodeItem In ApprovalCodes
                If CodeItem.Status = ApprovalString Then
                    Return CodeItem.Code
                End If
            Next
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Licence counterpart of GetApprovalCode, also yielding 0 when no status matches.
    ''' </summary>
    Private Function GetLicenceCode(ByVal LicenceString As String) As Integer
        Try
            Dim CodeItem As SoftwareLicenceCode
            For Each CodeItem In LicenceCodes
                If CodeItem.Status = LicenceString Then
                    Return CodeItem.Code
                End If
            Next
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Only a single selection loads details. With several rows selected the edit controls keep the
    ''' last loaded values, and the edit handlers apply any change to every selected row.
    ''' </summary>
    Private Sub lvwSoftware_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwSoftware.SelectedIndexChanged
        If lvwSoftware.SelectedItems.Count <> 1 Then Exit Sub

        Dim SQLReader As SqlDataReader = Nothing
        Try
            ' Set before the controls are filled, so the guarded change handlers see it; the
            ' Finally block clears it.
            ItemSelected = True
            cmbApprovalUpdate.Text = lvwSoftware.SelectedItems(0).SubItems(5).Text
            cmbLicenceState.Text = lvwSoftware.SelectedItems(0).SubItems(6).Text
            cmbShowInSoftwareReport.Text = lvwSoftware.SelectedItems(0).SubItems(8).Text
            txtLicenceCount.Text = lvwSoftware.SelectedItems(0).SubItems(7).Text
            txtComments.Text = lvwSoftware.SelectedItems(0).SubItems(10).Text

            lvwComputers.Items.Clear()

            Me.Cursor = Cursors.WaitCursor
            lvwComputers.BeginUpdate()

            ' Joins with Asset to get each computer's Updated value, keeping the selected software
            ' id as the filter.
            SQLReader = modSQL.GetSQLDataReader("SELECT ComputerSoftware.Computer, ComputerSoftware.UnininstallString, Asset.Updated FROM ComputerSoftware WITH (NOLOCK) INNER JOIN Asset ON ComputerSoftware.Computer = Asset.Computer WHERE (ComputerSoftware.Software = '" & lvwSoftware.SelectedItems(0).Text & "')")
            If modSQL.SafeDataReader(SQLReader) = True Then
                While SQLReader.Read = True
                    Dim itmx As ListViewItem = lvwComputers.Items.Add(modSQL.SafeDataItem(SQLReader, "Computer"))
                    ' The uninstall string is kept in Tag; ctxComputer_Opening checks its length
                    ' and the uninstall action extracts the product code from it.
                    itmx.Tag = modSQL.SafeDataItem(SQLReader, "UnininstallString")
                    itmx.SubItems.Add(modSQL.SafeDataItem(SQLReader, "Updated"))

                End While

                ' These labels are refreshed only when the reader is usable, so a failed query
                ' leaves the previous package shown.
                Me.lblPackage.Text = lvwSoftware.SelectedItems(0).SubItems(1).Text
                Me.lblVersion.Text = lvwSoftware.SelectedItems(0).SubItems(2).Text
                Me.txtComments.Text = lvwSoftware.SelectedItems(0).SubItems(10).Text
                lvwComputers.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

                lblComputerCount.Text = lvwComputers.Items.Count & " Computers"
            End If

        Catch ex As Exception

        Finally
            Try
                ItemSelected = False
                lvwComputers.EndUpdate()
                Me.Cursor = Cursors.Default
                If SQLReader Is Nothing = False Then
                    SQLReader.Close()
                End If

            Catch ex As Exception

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Opens a frmDeployNow for the clicked package with every computer in lvwComputers as its
    ''' install list. On Error Resume Next skips any failing statement and carries on with the next.
    ''' </summary>
    Private Sub mnuSoftwareDeploymentItem_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles DeploySoftwareToListToolStripMenuItem.DropDownItemClicked
        On Error Resume Next
        If Me.DeploySoftwareToListToolStripMenuItem.Visible = False Then Exit Sub

        SoftwareToDeployString = e.ClickedItem.Text
        If IsNothing(SoftwareToDeployString) = False Then
            If SoftwareToDeployString.Length > 0 Then
                DeploySoftwareNowString = SoftwareToDeployString
                Dim frmDeployNow As New frmDeployNow
                ' ReDim to Count - 1 gives one slot per computer; with no computers it gives an
                ' empty array and the loop does not run.
                ReDim frmDeployNow.InstallList(lvwComputers.Items.Count - 1)
                For I As Short = 0 To lvwComputers.Items.Count - 1
                    frmDeployNow.InstallList(I) = lvwComputers.Items(I).Text
                Next
                DeploySoftwareToListToolStripMenuItem.HideDropDown()
                Me.DeploySoftwareToListToolStripMenuItem.HideDropDown()
                frmDeployNow.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single-computer form of the list deployment: runs only with one computer selected and gives
    ''' frmDeployNow a one-entry InstallList.
    ''' </summary>
    Private Sub mnuSingleDeployment(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles DeploySoftwareToSelectedComputerToolStripMenuItem.DropDownItemClicked
        If lvwComputers.SelectedItems.Count = 1 Then
            On Error Resume Next
            If Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Visible = False Then Exit Sub
            SoftwareToDeployString = e.ClickedItem.Text

            If IsNothing(SoftwareToDeployString) = False Then
                If SoftwareToDeployString.Length > 0 Then
                    DeploySoftwareNowString = SoftwareToDeployString
                    Dim frmDeployNow As New frmDeployNow
                    ReDim frmDeployNow.InstallList(0)
                    For I As Short = 0 To 1
                        frmDeployNow.InstallList(0) = lvwComputers.SelectedItems(0).Text
                    Next
                    DeploySoftwareToSelectedComputerToolStripMenuItem.HideDropDown()
                    ' Closes the context menu that opened the submenu before the deployment form
                    ' appears.
                    Me.ctxComputer.Hide()
                    frmDeployNow.Show()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the computer menu each time it opens. Copy and uninstall need exactly one
    ''' selected computer, and uninstall also needs a non-empty uninstall string in Tag. Both
    ''' deployment submenus are rebuilt from the distinct package names in SoftwareDeployment.
    ''' </summary>
    Private Sub ctxComputer_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxComputer.Opening
        Dim SQLReader As SqlDataReader = Nothing
        Dim itemcount As Integer = 0
        Try

            If lvwComputers.SelectedItems.Count = 1 Then
                CopyComputerNameToolStripMenuItem.Enabled = True
                If lvwComputers.SelectedItems(0).Tag.ToString.Length > 0 Then
                    UninstallSoftwareToolStripMenuItem.Enabled = True
                Else
                    UninstallSoftwareToolStripMenuItem.Enabled = False
                End If
            Else
                CopyComputerNameToolStripMenuItem.Enabled = False
                UninstallSoftwareToolStripMenuItem.Enabled = False
            End If

            ' The submenus are cleared so packages added or removed since the last opening are
            ' reflected, with no duplicates.
            Me.DeploySoftwareToListToolStripMenuItem.DropDownItems.Clear()
            Me.DeploySoftwareToSelectedComputerToolStripMenuItem.DropDownItems.Clear()

            Dim PackageName As String
            SQLReader = modSQL.GetSQLDataReader("SELECT DISTINCT PackageName FROM SoftwareDeployment")
            If modSQL.SafeDataReader1(SQLReader) = True Then
                While SQLReader.Read = True
                    If SQLReader("PackageName") Is System.DBNull.Value = False Then
                        PackageName = SQLReader("PackageName")
                        Me.DeploySoftwareToListToolStripMenuItem.DropDownItems.Add(SQLReader("PackageName"))
                        ' itemcount indexes the item just added. Both submenus receive the same
                        ' names in the same order, so the one counter serves both. When the
                        ' selection count is not 1, the selected-computer submenu is disabled and
                        ' gets no items.
                        DeploySoftwareToListToolStripMenuItem.DropDownItems(itemcount).Tag = SQLReader("PackageName")
                        If lvwComputers.SelectedItems.Count = 1 Then
                            Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Enabled = True
                            Me.DeploySoftwareToSelectedComputerToolStripMenuItem.DropDownItems.Add(SQLReader("PackageName"))
                            DeploySoftwareToSelectedComputerToolStripMenuItem.DropDownItems(itemcount).Tag = SQLReader("PackageName")
                        Else
                            Me.DeploySoftwareToSelectedComputerToolStripMenuItem.Enabled = False
                        End If
                        itemcount += 1
                    End If
                End While
            End If

        Catch ex As Exception


        Finally
            If SQLReader Is Nothing = False Then
                SQLReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clearing txtFilter and txtManufacturer raises their TextChanged reloads when the text
    ''' actually changes. The final call then replaces those results with the software whose
    ''' InstallCount is 0.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            cmbApproval.Text = ""
            txtFilter.Text = ""
            txtManufacturer.Text = ""

            GetSoftware("SELECT * FROM SoftwareList WHERE(InstallCount = 0) ORDER BY SoftwareName")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Pings the selected computer by name before running a quiet msiexec uninstall on it. A
    ''' non-success ping shows its status instead. An exception, such as a name that cannot be
    ''' resolved, shows its message in the status bar.
    ''' </summary>
    Private Sub UninstallSoftwareToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UninstallSoftwareToolStripMenuItem.Click
        Dim PG As Net.NetworkInformation.Ping = Nothing
        Me.Cursor = Cursors.WaitCursor
        Try
            If lvwComputers.SelectedItems.Count = 1 Then
                ToolStripStatusLabel1.Text = "Pinging computer"
                Application.DoEvents()
                PG = New Net.NetworkInformation.Ping
                Dim PgR As Net.NetworkInformation.PingReply = PG.Send(lvwComputers.SelectedItems(0).Text)
                If PgR.Status = Net.NetworkInformation.IPStatus.Success Then
                    Dim ProductCode As String = GetProductCode(lvwComputers.SelectedItems(0).Tag)
                    If ProductCode.Length > 0 Then
                        ' For a product code {X}, this builds "msiexec.exe /X{X} /Q": /X
                        ' uninstalls the product and /Q runs without UI.
                        Dim MyApp As String = "msiexec.exe /X" & ProductCode & " /Q"
                        RunProgram(MyApp, lvwComputers.SelectedItems(0).Text, Me.ToolStripStatusLabel1)
                    Else
                        ToolStripStatusLabel1.Text = "No product code found in uninstall string"
                    End If
                Else
                    ToolStripStatusLabel1.Text = "Ping response : " & PgR.Status.ToString
                End If
            End If
        Catch ex As Exception
            ToolStripStatusLabel1.Text = ex.Message
        Finally
            If PG Is Nothing = False Then
                PG.Dispose()
            End If
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first brace-delimited substring only if it parses as a GUID in the braced "B"
    ''' format. For example, "MsiExec.exe /I{12345678-1234-1234-1234-123456789ABC}" yields the
    ''' braced GUID. A string with no braces, braces out of order or a non-GUID gives "", as does
    ''' Nothing, whose exception is caught.
    ''' </summary>
    Private Function GetProductCode(ByVal Inny As String) As String
        GetProductCode = ""
        Try
            Dim StartPos As Integer = Inny.IndexOf("{")
            If StartPos >= 0 Then
                Dim EndPos As Integer = Inny.IndexOf("}", StartPos)
                If EndPos > StartPos Then
                    Dim Candidate As String = Inny.Substring(StartPos, EndPos - StartPos + 1)
                    Dim ProductGuid As Guid
                    If Guid.TryParseExact(Candidate, "B", ProductGuid) Then
                        GetProductCode = Candidate
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes the chosen approval code to every selected row and updates column 5 of each, without
    ''' reloading the list.
    ''' </summary>
    Private Sub cmbApprovalUpdate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbApprovalUpdate.SelectedIndexChanged
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim lviItem As ListViewItem
            For Each lviItem In lvwSoftware.SelectedItems
                modSQL.SingleCommand("Update SoftwareList set Approval = '" & GetApprovalCode(cmbApprovalUpdate.Text) & "' where SoftwareInt = '" & lviItem.Text & "'")
                lviItem.SubItems(5).Text = cmbApprovalUpdate.Text
            Next
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Removes every SoftwareList row whose InstallCount is 0; lvwSoftware is not reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            modSQL.SingleCommand("delete FROM SoftwareList WHERE (InstallCount = 0)")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' No selection disables every item. One selection enables all of them. Several selections
    ''' enable only Delete, because the other actions read just SelectedItems(0).
    ''' </summary>
    Private Sub ctxSoftware_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxSoftware.Opening
        Try
            If lvwSoftware.SelectedItems.Count = 0 Then
                SetApprovalToolStripMenuItem.Enabled = False
                CopySQLFilterToClipboardToolStripMenuItem.Enabled = False
                CreateUninstallPackageToolStripMenuItem.Enabled = False
                DeleteEntryToolStripMenuItem.Enabled = False
                SetLicenceToolStripMenuItem.Enabled = False
            ElseIf lvwSoftware.SelectedItems.Count = 1 Then
                CopySQLFilterToClipboardToolStripMenuItem.Enabled = True
                SetApprovalToolStripMenuItem.Enabled = True
                CreateUninstallPackageToolStripMenuItem.Enabled = True
                DeleteEntryToolStripMenuItem.Enabled = True
                SetLicenceToolStripMenuItem.Enabled = True
            Else
                DeleteEntryToolStripMenuItem.Enabled = True
                SetApprovalToolStripMenuItem.Enabled = False
                CopySQLFilterToClipboardToolStripMenuItem.Enabled = False
                CreateUninstallPackageToolStripMenuItem.Enabled = False
                SetLicenceToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CopySQLFilterToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopySQLFilterToClipboardToolStripMenuItem.Click
        Try
            ' Places on the clipboard a query listing each computer that has the selected software
            ' id, with its logged-on user, update time and IP address.
            Clipboard.SetText("SELECT Asset.Computer, Asset.LoggedOn, Asset.Updated, Asset.[IP Address] FROM SoftwareList INNER JOIN ComputerSoftware ON SoftwareList.SoftwareInt = ComputerSoftware.Software INNER JOIN Asset ON ComputerSoftware.Computer = Asset.Computer WHERE (SoftwareList.SoftwareInt = " & lvwSoftware.SelectedItems(0).Text & ")")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets a scan request for each listed computer through SetScanNowNewThread. A 20 ms pause
    ''' between calls spaces them out. The status shows progress, for example the 3rd of 4 computers
    ''' as "75.00%".
    ''' </summary>
    Private Sub ScanAllComputersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanAllComputersToolStripMenuItem.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim lviItem As ListViewItem
            Dim ItemCount As Integer
            For Each lviItem In lvwComputers.Items
                modSetScanNow.SetScanNowNewThread(lviItem.Text)
                ItemCount += 1
                ToolStripStatusLabel1.Text = "Setting Scan Now on " & lvwComputers.Items.Count & " Computer(s) : " & Format(ItemCount / lvwComputers.Items.Count, "00.00%")
                Application.DoEvents()
                Thread.Sleep(20)
            Next
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CopyComputerNameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyComputerNameToolStripMenuItem.Click
        Try
            Clipboard.SetText(lvwComputers.SelectedItems(0).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Changing the publisher filter reloads the list through BuildFilter.
    ''' </summary>
    Private Sub txtManufacturer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtManufacturer.TextChanged
        Try
            GetSoftware(BuildFilter)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts one CheckRangeNewThread call per listed computer, passing lvwComputers along with
    ''' each name.
    ''' </summary>
    Private Sub PingListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PingListToolStripMenuItem.Click
        Try
            Dim lviItem As ListViewItem
            For Each lviItem In lvwComputers.Items
                modPingList.CheckRangeNewThread(lviItem.Text, lvwComputers)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-step deployment package that uninstalls the selected software, named "Uninstall
    ''' &lt;name&gt; (v:&lt;version&gt;)" and cut to 200 characters. Any package already saved under
    ''' that name is deleted first, so a rebuild replaces it. The product code comes from the first
    ''' non-empty uninstall string among the computers that have the software.
    ''' </summary>
    Private Sub CreateUninstallPackageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateUninstallPackageToolStripMenuItem.Click
        Dim UninstallString As String = ""
        Dim SQLReader As SqlDataReader = Nothing

        Try


            If lvwSoftware.SelectedItems.Count = 1 Then
                Dim SoftwareID As Integer = lvwSoftware.SelectedItems(0).Text
                Dim PackageName As String = "Uninstall " & lvwSoftware.SelectedItems(0).SubItems(1).Text & " (v:" & lvwSoftware.SelectedItems(0).SubItems(2).Text & ")"
                If PackageName.Length > 200 Then
                    PackageName = PackageName.Substring(0, 200)
                End If
                modSQL.SingleCommand("Delete from SoftwareDeployment where PackageName = '" & DoubleQuoteIt(PackageName) & "'")
                SQLReader = modSQL.GetSQLDataReader("Select UnininstallString from ComputerSoftware where Software =" & SoftwareID)
                If modSQL.SafeDataReader(SQLReader) = True Then
                    While SQLReader.Read = True
                        If modSQL.SafeDataItem(SQLReader, "UnininstallString").Length > 0 Then
                            UninstallString = modSQL.SafeDataItem(SQLReader, "UnininstallString")
                            Exit While
                        End If
                    End While
                End If
                Dim ProductCode As String = GetProductCode(UninstallString)
                If ProductCode.Length > 0 Then
                    ' The dialog is shown before the steps are saved, so the ReturnDomain,
                    ' ReturnUsername and ReturnPassword values it leaves are used for step 0.
                    frmCreateUninstallPackageAs.ShowDialog()
                    UninstallString = "/X" & ProductCode & " /Q"
                    ' Step 0 runs msiexec.exe from %systemroot%\system32 with "/X{code} /Q" as a
                    ' service under the collected credentials, with the password passed through
                    ' EncryptPassword. Step 1 requests a rescan, so install data reflects the
                    ' removal.
                    SaveStep(PackageName, "0", "Run Program (Service)", "%systemroot%\system32", "", "", "msiexec.exe", UninstallString, ReturnDomain, ReturnUsername, modEncryptPassword.EncryptPassword(ReturnPassword), 1, DBNull.Value.ToString, DBNull.Value.ToString, DBNull.Value.ToString, DBNull.Value.ToString, DBNull.Value.ToString, DBNull.Value.ToString, DBNull.Value.ToString)
                    SaveStep(PackageName, 1, "Rescan using AssetDB Service", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                Else
                    MsgBox("No uninstall string found - Package not created")
                End If
            End If

        Catch ex As Exception

        Finally
            If SQLReader Is Nothing = False Then
                SQLReader.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' A single selection is deleted directly. Otherwise the list is walked from the end, so
    ''' removing an item does not shift the indices still to be visited.
    ''' </summary>
    Private Sub DeleteEntryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteEntryToolStripMenuItem.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            If lvwSoftware.SelectedItems.Count = 1 Then
                modSQL.SingleCommand("Delete from softwarelist where softwareint ='" & lvwSoftware.SelectedItems(0).Text & "'")
                lvwSoftware.Items.Remove(lvwSoftware.SelectedItems(0))
            Else
                For lnx As Integer = lvwSoftware.Items.Count - 1 To 0 Step -1
                    If lvwSoftware.Items(lnx).Selected = True Then
                        modSQL.SingleCommand("Delete from softwarelist where softwareint ='" & lvwSoftware.Items(lnx).Text & "'")
                        lvwSoftware.Items.Remove(lvwSoftware.Items(lnx))
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips its direction; a new column starts ascending.
    ''' </summary>
    Private Sub lvwSoftware_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSoftware.ColumnClick
        Try
            If (e.Column = sortColumn) Then
                ' Reverse the current sort direction for this column.
                If (lvwSoftware.Sorting = Windows.Forms.SortOrder.Ascending) Then
                    lvwSoftware.Sorting = Windows.Forms.SortOrder.Descending
                Else
                    lvwSoftware.Sorting = Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' Set the column number that is to be sorted; default to ascending.
                sortColumn = e.Column
                lvwSoftware.Sorting = Windows.Forms.SortOrder.Ascending
            End If

            Me.Cursor = Cursors.WaitCursor


            ' Perform the sort with these new sort options.
            lvwSoftware.Sort()

            ' Picks the comparison per column: column 4 (date added) by date, columns 0 and 9 (id
            ' and install count) as numbers, and the other listed columns as text. Assigning
            ' ListViewItemSorter makes the ListView sort with that comparer straight away.
            Select Case e.Column
                Case 1, 2, 3, 5, 6, 7, 8
                    lvwSoftware.ListViewItemSorter = New ListViewSorter(e.Column, lvwSoftware.Sorting, "String")
                Case 4
                    lvwSoftware.ListViewItemSorter = New ListViewSorter(e.Column, lvwSoftware.Sorting, "Date")
                Case 0, 9
                    lvwSoftware.ListViewItemSorter = New ListViewSorter(e.Column, lvwSoftware.Sorting, "Number")
            End Select

            ' Clearing the sorter after the sort keeps later item additions from being re-sorted.
            lvwSoftware.ListViewItemSorter = Nothing


        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected computer's name into the main form's filter box and brings that form to
    ''' the front.
    ''' </summary>
    Private Sub SelectComputerInMainFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectComputerInMainFormToolStripMenuItem.Click
        Try
            If lvwComputers.SelectedItems.Count = 1 Then
                Formx.txtFilter.Text = lvwComputers.SelectedItems(0).Text
                Formx.Show()
                Formx.BringToFront()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Skipped while a row's values are being loaded. Otherwise writes the chosen licence code to
    ''' the one selected row or to every selected row, and updates column 6 in place.
    ''' </summary>
    Private Sub cmbLicenceState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLicenceState.SelectedIndexChanged
        If ItemSelected = True Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Try
            If lvwSoftware.SelectedItems.Count = 1 Then
                modSQL.SingleCommand("Update SoftwareList set Licenced = '" & GetLicenceCode(cmbLicenceState.Text) & "' where SoftwareInt = '" & lvwSoftware.SelectedItems(0).Text & "'")
                lvwSoftware.SelectedItems(0).SubItems(6).Text = cmbLicenceState.Text
            Else
                Dim lviItem As ListViewItem
                For Each lviItem In lvwSoftware.Items
                    If lviItem.Selected = True Then
                        modSQL.SingleCommand("Update SoftwareList set Licenced = '" & GetLicenceCode(cmbLicenceState.Text) & "' where SoftwareInt = '" & lviItem.Text & "'")
                        lviItem.SubItems(6).Text = cmbLicenceState.Text
                    End If
                Next

            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Changing the licence filter reloads the list through BuildFilter.
    ''' </summary>
    Private Sub cmbLicence_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLicence.SelectedIndexChanged
        Try
            GetSoftware(BuildFilter)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets through only backspace (8), "&gt;" (62), "&lt;" (60) and the digits 48 to 57, matching
    ''' the forms BuildFilter understands; any other key is marked handled and dropped.
    ''' </summary>
    Private Sub txtInstallCount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInstallCount.KeyPress
        On Error Resume Next
        Select Case AscW(e.KeyChar)
            Case 8
            Case 62
            Case 60
            Case 48 To 57
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Each change re-runs the query. Unlike the other filter handlers there is no Try around it,
    ''' although GetSoftware catches its own errors.
    ''' </summary>
    Private Sub txtInstallCount_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInstallCount.TextChanged
        GetSoftware(BuildFilter)
    End Sub

    ''' <summary>
    ''' Saves the comment on every keystroke to each selected row and mirrors it into column 10.
    ''' This is skipped while ItemSelected marks a load.
    ''' </summary>
    Private Sub txtComments_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComments.TextChanged
        If ItemSelected = True Then Exit Sub

        Try
            If lvwSoftware.SelectedItems.Count = 1 Then
                modSQL.SingleCommand("Update SoftwareList set Comments = '" & DoubleQuoteIt(Me.txtComments.Text) & "' where SoftwareInt = '" & lvwSoftware.SelectedItems(0).Text & "'")
                lvwSoftware.SelectedItems(0).SubItems(10).Text = Me.txtComments.Text
            Else
                Dim lviItem As ListViewItem
                For Each lviItem In lvwSoftware.Items
                    If lviItem.Selected = True Then
                        modSQL.SingleCommand("Update SoftwareList set Comments = '" & DoubleQuoteIt(Me.txtComments.Text) & "' where SoftwareInt = '" & lviItem.Text & "'")
                        lviItem.SubItems(10).Text = Me.txtComments.Text
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lets through only backspace and the digits 0 to 9, so the count can be typed only as a whole
    ''' number.
    ''' </summary>
    Private Sub txtLicenceCount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLicenceCount.KeyPress
        On Error Resume Next
        Select Case AscW(e.KeyChar)
            Case 8
            Case 48 To 57
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Saves the licence count on every change to each selected row and mirrors it into column 7.
    ''' This is skipped during a row load.
    ''' </summary>
    Private Sub txtLicenceCount_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicenceCount.TextChanged
        If ItemSelected = True Then Exit Sub
        Try
            If lvwSoftware.SelectedItems.Count = 1 Then
                modSQL.SingleCommand("Update SoftwareList set LicenceCount = '" & DoubleQuoteIt(Me.txtLicenceCount.Text) & "' where SoftwareInt = '" & lvwSoftware.SelectedItems(0).Text & "'")
                lvwSoftware.SelectedItems(0).SubItems(7).Text = Me.txtLicenceCount.Text
            Else
                Dim lviItem As ListViewItem
                For Each lviItem In lvwSoftware.Items
                    If lviItem.Selected = True Then
                        modSQL.SingleCommand("Update SoftwareList set LicenceCount = '" & DoubleQuoteIt(Me.txtLicenceCount.Text) & "' where SoftwareInt = '" & lviItem.Text & "'")
                        lviItem.SubItems(7).Text = Me.txtLicenceCount.Text
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' "True" is stored as 1 and "False" as 0, the values GetSoftware turns back into text. The
    ''' list's column 8 is then set to the combo text for each selected row.
    ''' </summary>
    Private Sub cmbShowInSoftwareReport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbShowInSoftwareReport.SelectedIndexChanged
        If ItemSelected = True Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Try
            Select Case Me.cmbShowInSoftwareReport.Text
                Case "True"
                    If lvwSoftware.SelectedItems.Count = 1 Then
                        modSQL.SingleCommand("Update SoftwareList set ShowInReport = '1' where SoftwareInt = '" & lvwSoftware.SelectedItems(0).Text & "'")
                    Else
                        Dim lviItem As ListViewItem
                        For Each lviItem In lvwSoftware.Items
                            If lviItem.Selected = True Then
                                modSQL.SingleCommand("Update SoftwareList set ShowInReport = '1' where SoftwareInt = '" & lviItem.Text & "'")
                            End If
                        Next
                    End If
                Case "False"
                    If lvwSoftware.SelectedItems.Count = 1 Then
                        modSQL.SingleCommand("Update SoftwareList set ShowInReport = '0' where SoftwareInt = '" & lvwSoftware.SelectedItems(0).Text & "'")
                    Else
                        Dim lviItem As ListViewItem
                        For Each lviItem In lvwSoftware.Items
                            If lviItem.Selected = True Then
                                modSQL.SingleCommand("Update SoftwareList set ShowInReport = '0' where SoftwareInt = '" & lviItem.Text & "'")
                            End If
                        Next
                    End If
            End Select
            If lvwSoftware.SelectedItems.Count = 1 Then
                lvwSoftware.SelectedItems(0).SubItems(8).Text = Me.cmbShowInSoftwareReport.Text
            Else
                Dim lviItem As ListViewItem
                For Each lviItem In lvwSoftware.Items
                    If lviItem.Selected = True Then
                        lviItem.SubItems(8).Text = Me.cmbShowInSoftwareReport.Text
                    End If
                Next

            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

End Class
