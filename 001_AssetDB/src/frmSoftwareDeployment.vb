Imports System.DirectoryServices
Public Class frmSoftwareDeployment

    ''' <summary>
    ''' Not referenced by any of the methods below.
    ''' </summary>
    Dim Methods As New ArrayList
    ''' <summary>
    ''' Adds a step to the selected package. It opens FormAddStep modally and then reloads the step
    ''' list so the new row shows up. With no package selected, SelectedItems(0) throws and the
    ''' empty Catch swallows it, so the click does nothing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If CheckUserPermissions() Then
                ' With no packages listed there is nothing to add a step to, so the handler leaves
                ' before it reads a selection.
                If lvwPackages.Items.Count = 0 Then Exit Sub
                FormAddStep.PackageName = lvwPackages.SelectedItems(0).Text
                FormAddStep.ShowDialog()
                ' Runs only after ShowDialog returns, so lvwSteps reflects whatever the dialog
                ' wrote to SoftwareDeployment.
                LoadPackageDetails(lvwPackages.SelectedItems(0).Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates a package by inserting its first row, after checking permission and that the name is
    ''' not already used.
    ''' </summary>
    Private Sub cmdAddNewPackage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNewPackage.Click
        Try
            If CheckUserPermissions() Then
                ' InputBox returns an empty string when the user cancels, so the length test also
                ' covers Cancel.
                Dim NewPackageName As String = InputBox("Please enter the name of the package", "New Package")
                If NewPackageName.Length > 0 Then
                    ' Any existing row with this PackageName counts as a clash, header row or step
                    ' row alike.
                    If GetSQLField("SELECT COUNT(PackageName) FROM SoftwareDeployment WHERE (PackageName = '" & DoubleQuoteIt(NewPackageName) & "')") > 0 Then
                        MsgBox("Package " & NewPackageName & " already exists")
                    Else
                        ' A package exists only as rows in SoftwareDeployment, so this placeholder
                        ' row is what makes the new name appear in LoadPackages' DISTINCT query.
                        AddConfigItem(NewPackageName)
                        LoadPackages()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the editing controls in step with the selection. The package buttons, details group
    ''' box and progress check are only usable when exactly one package is selected.
    ''' </summary>
    Private Sub lvwPackages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwPackages.SelectedIndexChanged
        Try
            If lvwPackages.Items.Count > 0 Then
                If lvwPackages.SelectedItems.Count = 1 Then
                    Button1.Enabled = True
                    cmdUpdatePackageDetails.Enabled = True
                    GroupBox1.Enabled = True
                    cmdCheckCurrentProgress.Enabled = True
                    ' Progress results belong to the previously selected package, so they are
                    ' cleared before the new package's details load.
                    lvwProgress.Items.Clear()
                    lblProgress.Text = ""
                    LoadPackageDetails(lvwPackages.SelectedItems(0).Text)
                Else
                    lvwSteps.Items.Clear()
                    Button1.Enabled = False
                    GroupBox1.Enabled = False
                    cmdUpdatePackageDetails.Enabled = False
                    cmdCheckCurrentProgress.Enabled = False
                    lvwProgress.Items.Clear()
                    lblProgress.Text = ""
                End If

            Else
                lvwSteps.Items.Clear()
                Button1.Enabled = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the right-hand panel for one package: its step list, its Add/Remove Programs name, its
    ''' Active flag and its computer-selection query. The form is disabled for the duration and
    ''' re-enabled in Finally, even when a query throws.
    ''' </summary>
    Public Sub LoadPackageDetails(ByVal PackageName As String)
        Try
            Me.Enabled = False
            lvwSteps.Items.Clear()
            lvwSteps.BeginUpdate()
            ' The fields are blanked first, so a failed or empty query leaves them empty rather
            ' than showing the previous package's values.
            txtAddRemoveProgramsName.Text = ""
            txtComputerSelection.Text = ""
            chkActive.Checked = False
            Dim SR As SqlClient.SqlDataReader
            ' Rows with a NULL StepType are skipped, so the placeholder row added by AddConfigItem
            ' never shows as a step.
            SR = GetSQLDataReader("SELECT * FROM SoftwareDeployment WHERE (PackageName = N'" & DoubleQuoteIt(PackageName) & "') AND (NOT (StepType IS NULL))")
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    ' Each row's StepOrder is used to fetch the step again through GetMethod,
                    ' which makes one extra query per step.
                    AddStepToListView(GetMethod(PackageName, SafeDataItem(SR, "StepOrder")))
                Loop
            End If
            SR.Close()
            ' Package-level values such as this name are repeated on every row a package has. TOP
            ' 1 with NOT NULL picks any row that carries one.
            Dim AddRemoveProgramsName As String = GetSQLField("SELECT TOP 1 AddRemoveProgramsName FROM SoftwareDeployment WHERE (PackageName = '" & DoubleQuoteIt(PackageName) & "') AND (NOT (AddRemoveProgramsName IS NULL))")
            txtAddRemoveProgramsName.Text = AddRemoveProgramsName

            Dim Active As String = GetSQLField("SELECT Active, PackageName FROM SoftwareDeployment WHERE (NOT (Active IS NULL)) AND (PackageName = N'" & DoubleQuoteIt(PackageName) & "')")
            ' The query result is converted to Boolean only when it is "1" or "0". VB converts "1"
            ' to True and "0" to False, and any other text (empty, for example) would throw, so
            ' everything else falls back to unchecked.
            If Active = "1" Or Active = "0" Then
                chkActive.Checked = GetSQLField("SELECT Active, PackageName FROM SoftwareDeployment WHERE (NOT (Active IS NULL)) AND (PackageName = N'" & DoubleQuoteIt(PackageName) & "')")
            Else
                chkActive.Checked = False
            End If
            ' The stored computer-selection SQL goes into the text box as written.
            ' cmdCheckCurrentProgress later executes that text.
            txtComputerSelection.Text = GetSQLField("SELECT InstallSQL FROM SoftwareDeployment WHERE (PackageName ='" & DoubleQuoteIt(PackageName) & "') AND (NOT (InstallSQL IS NULL))")
        Catch ex As Exception
        Finally
            lvwSteps.EndUpdate()
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds one lvwSteps row from a Method. The first column is always StepOrder and the second a
    ''' label for the step type. The remaining columns depend on the type, for example a registry
    ''' path and value, a UNC-style target or a command line with options. A type not listed below
    ''' adds no row at all.
    ''' </summary>
    Private Sub AddStepToListView(ByVal MD As Method)
        Dim NewItem As ListViewItem
        Dim Type As String
        Dim WaitForProgramCompletion As String
        Try
            Type = MD.Type
            Select Case (Type)
                Case "Stop if a user is logged on"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Stop if a user is logged on")
                Case "Rescan using AssetDB Service"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Rescan using AssetDB Service")

                    '################################################################
                    'New steps 
                Case "Set Registry Key"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Set Registry Key")
                    ' Shown as a single path, e.g. hive "HKLM", subkey "Software\X" and item "Ver"
                    ' give "HKLM\Software\X\Ver".
                    NewItem.SubItems.Add(MD.RegistryHive & "\" & MD.RegistrySubKey & "\" & MD.RegistryItem)
                    NewItem.SubItems.Add(MD.RegistryValue & " (" & MD.RegistryValueTye & ")")

                Case "Delete Registry Subkey Tree"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Delete Registry Subkey Tree")
                    NewItem.SubItems.Add(MD.RegistryHive & "\" & MD.RegistrySubKey)

                Case "Stop Remote Running Program"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    ' The label shown here is shorter than the stored type name "Stop Remote
                    ' Running Program".
                    NewItem.SubItems.Add("Stop Running Program")
                    NewItem.SubItems.Add(MD.FileName)

                Case "Stop Remote Service"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Stop Remote Service")
                    NewItem.SubItems.Add(MD.Arguments)
                Case "Delete Remote Service"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Delete Remote Service")
                    NewItem.SubItems.Add(MD.Arguments)
                Case "Start Remote Service"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Start Remote Service")
                    NewItem.SubItems.Add(MD.Arguments)

                Case "Create Directory"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Create Directory")
                    ' "\\COMPUTER\" is a literal display prefix. It marks the path as relative to
                    ' each target machine, so "C$\Temp" displays as "\\COMPUTER\C$\Temp".
                    NewItem.SubItems.Add("\\COMPUTER\" & MD.DirectoryPath)

                Case "Delete Directory"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Delete Directory")
                    NewItem.SubItems.Add("\\COMPUTER\" & MD.DirectoryPath)

                Case "Copy Directory"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Copy Directory")
                    NewItem.SubItems.Add(MD.FileSource)
                    NewItem.SubItems.Add("\\COMPUTER\" & MD.FileDestination)
                    ' For this type a fifth column shows the raw WaitForProgramCompletion value.
                    NewItem.SubItems.Add(MD.WaitForProgramCompletion)

                Case "Copy File"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Copy File")
                    NewItem.SubItems.Add(MD.FileSource)
                    NewItem.SubItems.Add("\\COMPUTER\" & MD.FileDestination)

                Case "Delete File"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Delete File")
                    NewItem.SubItems.Add("\\COMPUTER\" & MD.FileDestination)

                Case "Stop Remote Running Process(es)"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Stop Remote Running Process(es)")
                    NewItem.SubItems.Add(MD.FileName)


                Case "Run Program (Local)"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Run Program (Local)")
                    ' Displays the full command line, e.g. directory "C:\Tools", file "setup.exe"
                    ' and arguments "/q" give "C:\Tools\setup.exe /q".
                    NewItem.SubItems.Add(MD.WorkingDirectory & "\" & MD.FileName & " " & MD.Arguments)
                    Dim Options As String = ""

                    WaitForProgramCompletion = MD.WaitForProgramCompletion
                    ' CStr(True) is "True", so this matches the Boolean that GetMethod stored
                    ' after it was turned into text.
                    If WaitForProgramCompletion = CStr(True) Then
                        Options = Options & "Wait For Program Completion;"
                    End If
                    ' The options are joined into one column, e.g. a waiting, hidden step shows
                    ' "Wait For Program Completion;Hidden".
                    Select Case MD.WindowStyle
                        Case ProcessWindowStyle.Hidden
                            Options = Options & "Hidden"
                        Case ProcessWindowStyle.Maximized
                            Options = Options & "Maximized"
                        Case ProcessWindowStyle.Minimized
                            Options = Options & "Minimized"
                        Case ProcessWindowStyle.Normal
                            Options = Options & "Normal"
                    End Select

                    NewItem.SubItems.Add(Options)

                Case "Run Program (Service)"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Run Program (Service)")
                    NewItem.SubItems.Add(MD.WorkingDirectory & "\" & MD.FileName & " " & MD.Arguments)
                    Dim Options As String = ""
                    ' The account the program runs under comes first, as "Domain\UserName;". The
                    ' wait flag, if set, is appended after the semicolon.
                    Options = MD.Domain & "\" & MD.UserName & ";"
                    WaitForProgramCompletion = MD.WaitForProgramCompletion
                    If WaitForProgramCompletion = CStr(True) Then
                        Options = Options & "Wait For Program Completion"
                    End If
                    NewItem.SubItems.Add(Options)

                Case "Run Program (WMI)"
                    NewItem = lvwSteps.Items.Add(MD.StepOrder)
                    NewItem.SubItems.Add("Run Program (WMI)")
                    NewItem.SubItems.Add(MD.FileName)
                    WaitForProgramCompletion = MD.WaitForProgramCompletion
                    If WaitForProgramCompletion = CStr(True) Then
                        ' This step type gets a fourth column only when it waits; otherwise the
                        ' row stops at the file name.
                        NewItem.SubItems.Add("Wait For Program Completion")
                    End If

            End Select
            ' Column widths are refitted after every added row, so the widest value so far sets
            ' each width.
            lvwSteps.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties all three lists as the form closes.
    ''' </summary>
    Private Sub frmSoftwareDeployment_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        lvwPackages.Items.Clear()
        lvwProgress.Items.Clear()
        lvwSteps.Items.Clear()
    End Sub

    ''' <summary>
    ''' Sets up the list columns and then loads the package names. Any failure is silently ignored,
    ''' which leaves the lists empty.
    ''' </summary>
    Private Sub frmSoftwareDeployment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            InitListview()
            LoadPackages()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Decides who may edit packages. On one specific domain the user must belong to a group whose
    ''' name contains "Infrastructure Team"; users on any other domain are always allowed. If no
    ''' group matches, or the group lookup fails, the function falls through and returns the default
    ''' False.
    ''' </summary>
    Private Function CheckUserPermissions() As Boolean
        Try
            ' Environ("userdomain") is the logon domain of the current Windows session. LCase
            ' makes the comparison ignore case.
            If LCase(Environ("userdomain")) = "garnerex" Then  'Check User belongs in the Infrastructure Team group
                Dim Str As String
                ' If GetCurrentUserGroups returns Nothing, the For Each throws, and the Catch
                ' turns that into a False result.
                For Each Str In GetCurrentUserGroups()
                    ' The group strings are distinguished names, so a substring match catches the
                    ' group at any position in its DN.
                    If InStr(Str, "Infrastructure Team") > 0 Then
                        Return True
                    End If
                Next
            Else
                Return True
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Finds the Active Directory distinguished name for a sAMAccountName by searching the given
    ''' domain over LDAP. It returns an empty string when nothing matches or the search throws. If
    ''' several entries match, the last one enumerated wins. The directory objects are disposed in
    ''' Finally on every path.
    ''' </summary>
    Private Function GetUsersDistinguishedName(ByVal Domain As String, ByVal UserName As String) As String
        Dim DistinguishedName As String = ""
        Dim DE As DirectoryEntry = Nothing
        Dim ds As DirectorySearcher = Nothing
        Dim Searchresult As SearchResultCollection = Nothing
        ' Lets pending UI messages run before the directory query, which can block for a while.
        Application.DoEvents()

        Try
            DE = New DirectoryEntry("LDAP://" & Domain)
            ds = New DirectorySearcher(DE)
            ' The filter keeps only person/user objects with this exact account name, so computer
            ' or group objects with the same name are not returned.
            ds.Filter = "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & UserName & "))"
            Searchresult = ds.FindAll()

            If Searchresult.Count = 0 Then
                Return DistinguishedName
            Else
                For Each Result As SearchResult In Searchresult
                    ' Properties(...)(0) takes the first value of the attribute, since AD returns
                    ' attributes as value collections.
                    DistinguishedName = Result.Properties("DistinguishedName")(0)
                Next
                Return DistinguishedName
            End If
        Catch ex As Exception
            Application.DoEvents()
        Finally
            If Not DE Is Nothing Then DE.Dispose()
            If Not ds Is Nothing Then ds.Dispose()
            If Not Searchresult Is Nothing Then Searchresult.Dispose()
        End Try
        ' Reached only when the Try block threw, and then still returns whatever DistinguishedName
        ' held, normally the empty initial value.
        Return DistinguishedName
    End Function

    ''' <summary>
    ''' Returns the distinguished names of the groups the current user is directly a member of, read
    ''' from the user's memberOf attribute. It returns Nothing when the user has no memberOf values
    ''' or any step throws.
    ''' </summary>
    Private Function GetCurrentUserGroups() As String()
        Dim ValRet() As String = Nothing
        Try
            Dim Group As String
            Dim ListOfGroups() As String = Nothing
            Dim UserDistinguishedname As String

            ' The current Windows domain and user name are resolved to a DN, which is needed to
            ' bind to the user object itself.
            UserDistinguishedname = GetUsersDistinguishedName((Environ("userdomain")).ToString, (Environ("username")))

            Using tmpdirectoryEntry As New DirectoryEntry("LDAP://" & UserDistinguishedname)
                For Each Group In tmpdirectoryEntry.Properties("memberOf")
                    ' The array grows one slot per group: the first group creates a one-element
                    ' array and each later one re-dimensions to Length, which is the old upper
                    ' bound plus one, keeping the contents.
                    If ListOfGroups Is Nothing Then ReDim ListOfGroups(0) Else ReDim Preserve ListOfGroups(ListOfGroups.Length)
                    ListOfGroups(ListOfGroups.Length - 1) = Group
                Next
            End Using
            ValRet = ListOfGroups
        Catch ex As Exception
        End Try
        Return ValRet
    End Function

    ''' <summary>
    ''' Sets up the columns once per load. lvwSteps gets six columns to fit the widest row
    ''' AddStepToListView builds, "Copy Directory" with its five values. Its sorter is set so items
    ''' stay in ascending order.
    ''' </summary>
    Private Sub InitListview()
        Try
            ' The four-pixel reduction keeps the single column inside the control.
            lvwPackages.Columns.Add("Package Name", lvwPackages.Width - 4)
            lvwProgress.Columns.Add("Progress")
            lvwSteps.Columns.Add("Step Type", 100)
            ' The blank headers are for type-specific values whose meaning differs by step type.
            lvwSteps.Columns.Add("")
            lvwSteps.Columns.Add("")
            lvwSteps.Columns.Add("")
            lvwSteps.Columns.Add("")
            lvwSteps.Columns.Add("")
            lblProgress.Text = ""
            lvwSteps.ListViewItemSorter = New ClassListViewSorting
            lvwSteps.Sorting = SortOrder.Ascending
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the package list from the distinct PackageName values, sorted alphabetically.
    ''' </summary>
    Private Sub LoadPackages()
        Try
            lvwPackages.Items.Clear()
            Dim SR As SqlClient.SqlDataReader
            SR = GetSQLDataReader("SELECT DISTINCT PackageName FROM SoftwareDeployment ORDER BY PackageName")
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    lvwPackages.Items.Add(SR.Item(0))
                Loop
            End If
            SR.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads one step of a package into a Method object, matched on package name and StepOrder. If
    ''' no row matches, an empty Method is returned. If several match, the values of the last row
    ''' read are kept.
    ''' </summary>
    Private Function GetMethod(ByVal PackageName As String, ByVal StepNumber As Integer) As Method
        Dim TmpMethod As New Method
        Try
            Dim SR As SqlClient.SqlDataReader
            SR = GetSQLDataReader("Select * from SoftwareDeployment Where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='" & StepNumber & "'")
            If SafeDataReader(SR) = True Then
                Do While SR.Read

                    '################################################################
                    'Changed for new steps
                    TmpMethod.PackageName = PackageName
                    TmpMethod.StepOrder = StepNumber
                    TmpMethod.Type = SafeDataItem(SR, "StepType")

                    TmpMethod.DirectoryPath = SafeDataItem(SR, "Directory")
                    ' No separate working-directory column is read, so the Directory column serves
                    ' both as the directory path and as the working directory.
                    TmpMethod.WorkingDirectory = TmpMethod.DirectoryPath
                    TmpMethod.FileSource = SafeDataItem(SR, "FileSource")
                    TmpMethod.FileDestination = SafeDataItem(SR, "FileDestination")
                    TmpMethod.FileName = SafeDataItem(SR, "Filename")
                    TmpMethod.Arguments = SafeDataItem(SR, "Arguments")
                    TmpMethod.Domain = SafeDataItem(SR, "Domain")
                    TmpMethod.UserName = SafeDataItem(SR, "Username")
                    TmpMethod.Password = SafeDataItem(SR, "Password")
                    TmpMethod.RegistryHive = SafeDataItem(SR, "RegistryHive")
                    TmpMethod.RegistrySubKey = SafeDataItem(SR, "RegistrySubkey")
                    TmpMethod.RegistryItem = SafeDataItem(SR, "RegistryItem")
                    TmpMethod.RegistryValue = SafeDataItem(SR, "RegistryValue")
                    TmpMethod.RegistryValueTye = SafeDataItem(SR, "RegistryValueType")

                    ' Only a stored, non-empty password is decrypted, so steps without credentials
                    ' never go through DecryptPassword.
                    If TmpMethod.Password.Length > 0 Then
                        TmpMethod.Password = DecryptPassword(TmpMethod.Password)
                    End If

                    If SafeDataItem(SR, "WaitForProgramCompletion").Length > 0 Then
                        ' CBool accepts stored text such as "True" or "1". An empty value means
                        ' the step does not wait.
                        TmpMethod.WaitForProgramCompletion = CBool(SafeDataItem(SR, "WaitForProgramCompletion"))
                    Else
                        TmpMethod.WaitForProgramCompletion = False
                    End If
                    If SafeDataItem(SR, "WindowStyle").Length > 0 Then
                        ' The stored number is the integer value of a ProcessWindowStyle member.
                        ' When nothing is stored, the default is Hidden.
                        TmpMethod.WindowStyle = CInt(SafeDataItem(SR, "WindowStyle"))
                    Else
                        TmpMethod.WindowStyle = ProcessWindowStyle.Hidden
                    End If

                Loop
            End If
            SR.Close()
        Catch ex As Exception
        End Try
        Return TmpMethod
    End Function

    ''' <summary>
    ''' Inserts the placeholder row for a new package, StepOrder 0 with no StepType.
    ''' LoadPackageDetails never shows it as a step, yet it keeps the package name present in the
    ''' table.
    ''' </summary>
    Public Sub AddConfigItem(ByVal PackageName As String)
        Try
            SingleCommand("Insert into SoftwareDeployment (PackageName,StepOrder) Values ('" & DoubleQuoteIt(PackageName) & "',0)")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row of the selected package after a Yes/No confirmation. It then removes the
    ''' package from the list and clears the step view without reloading from the database.
    ''' </summary>
    Private Sub mnuDeletePackage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletePackage.Click
        Try
            If lvwPackages.Items.Count > 0 Then
                If lvwPackages.SelectedItems.Count = 1 Then
                    Dim Ans As MsgBoxResult
                    Ans = MsgBox("Delete package : " & lvwPackages.SelectedItems(0).Text, MsgBoxStyle.YesNo, "Delete Package")
                    If Ans = MsgBoxResult.Yes Then
                        SingleCommand("Delete from SoftwareDeployment where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                        lvwPackages.Items.Remove(lvwPackages.SelectedItems(0))
                        lvwSteps.Items.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected step. It only acts when exactly one step is selected.
    ''' </summary>
    Private Sub DeleteStepToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteStepToolStripMenuItem.Click
        Try
            If lvwSteps.SelectedItems.Count = 1 Then
                DeleteStep(lvwPackages.SelectedItems(0).Text, lvwSteps.SelectedItems(0).Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row with this StepOrder and then closes the gap in numbering before reloading.
    ''' The renumbering has to come first, because the move and keyboard handlers assume
    ''' neighbouring steps differ by exactly one.
    ''' </summary>
    Private Sub DeleteStep(ByVal PackageName As String, ByVal StepOrder As String)
        Try
            SingleCommand("Delete from SoftwareDeployment where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder = " & StepOrder)
            ' The row is removed from the list straight away, although LoadPackageDetails below
            ' rebuilds the list anyway.
            lvwSteps.Items.Remove(lvwSteps.SelectedItems(0))
            ReNumberSteps(lvwPackages.SelectedItems(0).Text)
            LoadPackageDetails(lvwPackages.SelectedItems(0).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites a package's StepOrder values as consecutive numbers from 0, visiting rows in
    ''' ascending order. Example: orders 0, 1, 3, 4 become 0, 1, 2, 3. Row 3 gets 2 and row 4 gets
    ''' 3. The placeholder row takes part, so it keeps 0 when it is the lowest.
    ''' </summary>
    Private Sub ReNumberSteps(ByVal PackageName As String)
        Try
            Dim SR As SqlClient.SqlDataReader
            SR = GetSQLDataReader("SELECT PackageName, StepOrder FROM SoftwareDeployment WHERE (PackageName = N'" & DoubleQuoteIt(PackageName) & "') ORDER BY StepOrder")
            Dim i As Int16 = 0
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    ' The k-th row in ascending order always holds a value of at least k, so each
                    ' target number is either unchanged or already vacated by an earlier row. Two
                    ' rows therefore never share a StepOrder during the pass.
                    If Not i = SafeDataItem(SR, "StepOrder") Then
                        SingleCommand("Update SoftwareDeployment Set StepOrder ='" & i & "' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder =" & SafeDataItem(SR, "StepOrder"))
                    End If
                    i += 1
                Loop
            End If
            SR.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens FormAddStep pre-filled with the selected step, for editing. The form is shown
    ''' non-modally by setting Visible, and every field is filled from GetMethod, whether or not the
    ''' step type uses it.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        Try
            Dim MD As Method
            MD = GetMethod(lvwPackages.SelectedItems(0).Text, CInt(lvwSteps.SelectedItems(0).Text))
            FormAddStep.Visible = True
            FormAddStep.cmbStepType.Text = MD.Type
            FormAddStep.txtExecutable.Text = MD.FileName
            FormAddStep.txtDirectory.Text = MD.DirectoryPath
            FormAddStep.txtDomain.Text = MD.Domain
            FormAddStep.txtFileDestination.Text = MD.FileDestination
            FormAddStep.txtFileSource.Text = MD.FileSource
            FormAddStep.txtParameters.Text = MD.Arguments
            FormAddStep.txtPassword.Text = MD.Password
            FormAddStep.txtProgramDirectory.Text = MD.WorkingDirectory
            FormAddStep.txtUsername.Text = MD.UserName
            FormAddStep.cmbRegistryHive.Text = MD.RegistryHive
            FormAddStep.txtRegistrySubkey.Text = MD.RegistrySubKey
            FormAddStep.txtRegistryItem.Text = MD.RegistryItem
            FormAddStep.txtRegistryValue.Text = MD.RegistryValue
            FormAddStep.cmbRegistryValueType.Text = MD.RegistryValueTye

            ' The Boolean is assigned as text, so this control shows "True" or "False".
            FormAddStep.cmdWaitForProgramCompletion.Text = MD.WaitForProgramCompletion
            Select Case MD.WindowStyle
                Case ProcessWindowStyle.Hidden
                    FormAddStep.cmbLocalVisible.Text = "Hidden"
                Case ProcessWindowStyle.Maximized
                    FormAddStep.cmbLocalVisible.Text = "Maximized"
                Case ProcessWindowStyle.Minimized
                    FormAddStep.cmbLocalVisible.Text = "Minimized"
                Case ProcessWindowStyle.Normal
                    FormAddStep.cmbLocalVisible.Text = "Normal"
            End Select

            ' Hands the form the step's order and package name, the two values that identify the
            ' row.
            FormAddStep.StepNumberToUpdate = MD.StepOrder
            FormAddStep.PackageToUpdate = MD.PackageName
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected step one place later. With no step or package selected, the handler
    ''' throws and the empty Catch swallows it.
    ''' </summary>
    Private Sub MoveDownToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownToolStripMenuItem.Click
        Try
            MoveItemDown(lvwPackages.SelectedItems(0).Text, CInt(lvwSteps.SelectedItems(0).Text))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Swaps a step with the one after it in three updates, using 1000 as a parking value. Example
    ''' with Index 2: step 3 becomes 1000, step 2 becomes 3, then 1000 becomes 2. Without the
    ''' parking value the second update would leave two rows at 3, and the third could not tell them
    ''' apart. The step view is then reloaded.
    ''' </summary>
    Private Sub MoveItemDown(ByVal PackageName As String, ByVal Index As Integer)
        Try
            SingleCommand("Update SoftwareDeployment Set StepOrder ='1000' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='" & Index + 1 & "'")
            SingleCommand("Update SoftwareDeployment Set StepOrder ='" & Index + 1 & "' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='" & Index & "'")
            SingleCommand("Update SoftwareDeployment Set StepOrder ='" & Index & "' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='1000'")
            LoadPackageDetails(lvwPackages.SelectedItems(0).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets which step-menu items work before the menu shows. All edit items need permission and
    ''' exactly one selected step. Move Up is disabled on the first row and Move Down on the last.
    ''' </summary>
    Private Sub mnuSteps_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuSteps.Opening
        Try
            If CheckUserPermissions() Then
                If lvwSteps.SelectedItems.Count = 1 Then
                    TestServiceStepLocallyToolStripMenuItem.Enabled = False
                    DeleteStepToolStripMenuItem.Enabled = True
                    MoveUpToolStripMenuItem.Enabled = True
                    MoveDownToolStripMenuItem.Enabled = True
                    EditToolStripMenuItem.Enabled = True
                    If lvwSteps.SelectedItems(0).Index = 0 Then
                        MoveUpToolStripMenuItem.Enabled = False
                    End If
                    If lvwSteps.SelectedItems(0).Index = lvwSteps.Items.Count - 1 Then
                        MoveDownToolStripMenuItem.Enabled = False
                    End If
                    ' SubItems(1) holds the type label written by AddStepToListView. Only
                    ' service-run steps carry credentials to test.
                    If lvwSteps.SelectedItems(0).SubItems(1).Text = "Run Program (Service)" Then
                        TestServiceStepLocallyToolStripMenuItem.Enabled = True
                    End If
                Else
                    TestServiceStepLocallyToolStripMenuItem.Enabled = False
                    EditToolStripMenuItem.Enabled = False
                    DeleteStepToolStripMenuItem.Enabled = False
                    MoveUpToolStripMenuItem.Enabled = False
                    MoveDownToolStripMenuItem.Enabled = False
                End If
            Else
                TestServiceStepLocallyToolStripMenuItem.Enabled = False
                EditToolStripMenuItem.Enabled = False
                DeleteStepToolStripMenuItem.Enabled = False
                MoveUpToolStripMenuItem.Enabled = False
                MoveDownToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected step one place earlier. With no step or package selected, the handler
    ''' throws and the empty Catch swallows it.
    ''' </summary>
    Private Sub MoveUpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUpToolStripMenuItem.Click
        Try
            MoveItemUp(lvwPackages.SelectedItems(0).Text, CInt(lvwSteps.SelectedItems(0).Text))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The mirror of MoveItemDown. It swaps a step with the one before it through the same 1000
    ''' parking value. Example with Index 2: step 1 becomes 1000, step 2 becomes 1, then 1000
    ''' becomes 2.
    ''' </summary>
    Private Sub MoveItemUp(ByVal PackageName As String, ByVal Index As Integer)
        Try
            SingleCommand("Update SoftwareDeployment Set StepOrder ='1000' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='" & Index - 1 & "'")
            SingleCommand("Update SoftwareDeployment Set StepOrder ='" & Index - 1 & "' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='" & Index & "'")
            SingleCommand("Update SoftwareDeployment Set StepOrder ='" & Index & "' where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder ='1000'")
            LoadPackageDetails(lvwPackages.SelectedItems(0).Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the step list: Up and Down move the selected step and keep it
    ''' selected, and Delete removes it. This handler does not check permission.
    ''' </summary>
    Private Sub lvwSteps_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwSteps.KeyDown
        If lvwPackages.SelectedItems.Count <> 1 Then Exit Sub
        If e.KeyData = Keys.Up Then 'Up arrow
            If lvwSteps.SelectedItems.Count = 1 Then
                If lvwSteps.SelectedItems(0).Index > 0 Then
                    Dim CI As Int16 = lvwSteps.SelectedItems(0).Index
                    ' Uses the StepOrder in the first column rather than the list position. The
                    ' two can differ when the placeholder row holds 0.
                    MoveItemUp(lvwPackages.SelectedItems(0).Text, CInt(lvwSteps.SelectedItems(0).Text))
                    ' MoveItemUp reloads the list, which drops the selection, so the moved step is
                    ' reselected at its new position, one row higher.
                    lvwSteps.Items(CI - 1).Selected = True
                    ' Marking the key handled stops the ListView from also moving its own
                    ' selection with the arrow key.
                    e.Handled = True
                End If
            End If
        ElseIf e.KeyData = Keys.Down Then 'Down arrow
            If lvwSteps.SelectedItems.Count = 1 Then
                Dim CI As Int16 = lvwSteps.SelectedItems(0).Index
                If lvwSteps.SelectedItems(0).Index < lvwSteps.Items.Count - 1 Then
                    ' The move is only attempted when the step is not last. The step after it is
                    ' then reselected at CI + 1.
                    MoveItemDown(lvwPackages.SelectedItems(0).Text, CInt(lvwSteps.SelectedItems(0).Text))
                    lvwSteps.Items(CI + 1).Selected = True
                    e.Handled = True
                End If
            End If
        ElseIf e.KeyData = Keys.Delete Then 'Delete key
            If lvwSteps.SelectedItems.Count = 1 Then
                DeleteStep(lvwPackages.SelectedItems(0).Text, Int(lvwSteps.SelectedItems(0).Text))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the selected step's program twice on this machine: first as the current user, then with
    ''' the step's stored domain, user and decrypted password. Both outcomes appear in one message
    ''' box.
    ''' </summary>
    Private Sub TestServiceStepLocallyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestServiceStepLocallyToolStripMenuItem.Click
        Try
            Dim StepNumberClicked As Integer = CInt(lvwSteps.SelectedItems(0).Text)
            Dim SR As SqlClient.SqlDataReader
            Dim PackageName As String = lvwPackages.SelectedItems(0).Text
            SR = GetSQLDataReader("Select * from SoftwareDeployment where PackageName ='" & DoubleQuoteIt(PackageName) & "' and StepOrder =" & StepNumberClicked)
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    Dim PSI As New ProcessStartInfo
                    Dim Result, AsUser As String
                    PSI.Arguments = SafeDataItem(SR, "Arguments")
                    PSI.FileName = SafeDataItem(SR, "FileName")
                    PSI.WorkingDirectory = SafeDataItem(SR, "Directory")
                    ' This first run carries no credentials, so it runs as whoever is using this
                    ' form.
                    Result = ServiceTest(PSI)

                    PSI.UserName = SafeDataItem(SR, "Username")
                    PSI.Domain = SafeDataItem(SR, "Domain")
                    ' ProcessStartInfo.Password takes a SecureString, so the decrypted text is
                    ' converted first.
                    PSI.Password = GetSSString(DecryptPassword(SafeDataItem(SR, "Password")))
                    ' Starting a process under other credentials requires UseShellExecute set to
                    ' False.
                    PSI.UseShellExecute = False
                    AsUser = ServiceTest(PSI)
                    MsgBox("Test as current user : Result = " & Result & vbCrLf & "Test with credentials : Result = " & AsUser, MsgBoxStyle.Information, "Remote Installer")

                Loop
            End If
            SR.Close()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Starts the process described by PSI and reports "Success" once it has started, without
    ''' waiting for it to exit. If Start throws, the exception message is returned instead.
    ''' </summary>
    Private Function ServiceTest(ByVal PSI As ProcessStartInfo) As String
        Try
            Dim proc As Process
            proc = Process.Start(PSI)
            If proc IsNot Nothing Then proc.Dispose()
            Return "Success"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Copies a string into a SecureString one character at a time. If anything throws, it shows a
    ''' message and returns Nothing.
    ''' </summary>
    Private Function GetSSString(ByVal Password As String) As Security.SecureString
        Dim TSS As Security.SecureString = Nothing
        Try
            Dim S As New Security.SecureString
            Dim c As Char
            For Each c In Password
                S.AppendChar(c)
            Next
            TSS = S
        Catch ex As Exception
            MsgBox("Error creating secure string (GetSSString) : " & ex.Message, MsgBoxStyle.Exclamation, "Remote Installer")
        End Try
        Return TSS
    End Function

    ''' <summary>
    ''' Opens frmNewFilter modally. It then places the query that form left in
    ''' PassSoftwareDeploymentFilter into the text box, where it stays unsaved until cmdSaveFilter
    ''' is clicked.
    ''' </summary>
    Private Sub SelectFilterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectFilterToolStripMenuItem.Click
        Try
            If CheckUserPermissions() = True Then
                frmNewFilter.ShowDialog()
                txtComputerSelection.Text = PassSoftwareDeploymentFilter
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the text box query as InstallSQL on every row of the selected package.
    ''' </summary>
    Private Sub cmdSaveFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveFilter.Click
        Try
            If CheckUserPermissions() Then
                Dim ErrMsg As String
                ' SingleCommand returns an error message, and an empty string means the update
                ' succeeded.
                ErrMsg = SingleCommand("Update SoftwareDeployment Set InstallSQL ='" & DoubleQuoteIt(txtComputerSelection.Text) & "' Where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                If ErrMsg.Length > 0 Then
                    MsgBox("Error saving filter : " & ErrMsg)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks how many target computers already have the package installed. It lists computers
    ''' chosen by the package's SQL, drops SNMP Discovery entries, colours every item salmon and
    ''' turns green those found in xSoftware under the Add/Remove Programs name. The label shows
    ''' "installed \ total". The form is disabled during the check and re-enabled after the Try
    ''' block, even on error.
    ''' </summary>
    Private Sub cmdCheckCurrentProgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckCurrentProgress.Click
        Try
            Dim SR As SqlClient.SqlDataReader
            Dim LI As ListViewItem
            Dim ComputerName As String
            Dim ComputerCount As Long = 0
            Dim ProgressCount As Long = 0
            Me.Cursor = Cursors.WaitCursor
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            lvwProgress.Items.Clear()
            ' Without this name there is nothing to match in xSoftware, so the check stops here.
            If txtAddRemoveProgramsName.Text.Length = 0 Then
                MsgBox("An 'Add/Remove Program' name needs to be specified for the package first.")
            Else
                If Not CheckUserPermissions() Then
                    ' Users without edit permission always get the stored query, read here with a
                    ' parameter. Anything typed into the text box is replaced before it is run.
                    Using Conn As New SqlClient.SqlConnection(ConnectString), Cmd As New SqlClient.SqlCommand("SELECT InstallSQL FROM SoftwareDeployment WHERE PackageName = @PackageName AND InstallSQL IS NOT NULL", Conn)
                        Cmd.Parameters.AddWithValue("@PackageName", lvwPackages.SelectedItems(0).Text)
                        Conn.Open()
                        ' Prefixing with "" turns a NULL or DBNull result into an empty string, so
                        ' the default query below takes over.
                        txtComputerSelection.Text = "" & Cmd.ExecuteScalar()
                    End Using
                End If
                If txtComputerSelection.Text.Length = 0 Then
                    ' With no package filter, every computer except SNMP Discovery entries is a
                    ' target.
                    txtComputerSelection.Text = "SELECT Computer FROM Asset WHERE (NOT (OS = 'SNMP Discovery'))"
                End If
                'populate list of computers matching criteria
                SR = GetSQLDataReader(txtComputerSelection.Text)
                lvwProgress.BeginUpdate()
                If SafeDataReader(SR) = True Then
                    Do While SR.Read
                        ComputerCount += 1
                        ComputerName = SafeDataItem(SR, "Computer")
                        ' The computer name is both the item key and its text. MakeItemGreen and
                        ' RemoveLVWItem match on the text.
                        lvwProgress.Items.Add(ComputerName, ComputerName)
                    Loop
                End If
                SR.Close()
                lvwProgress.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                Application.DoEvents()


                'Remove all SNMP discovery computers from the list
                Dim SNMPDiscoveryComputers As New ArrayList
                ' Computers discovered only through SNMP are removed even when a custom filter
                ' included them, so they never count towards the total.
                SR = GetSQLDataReader("Select Computer from Asset Where OS ='SNMP Discovery'")
                If SafeDataReader(SR) = True Then
                    Do While SR.Read
                        SNMPDiscoveryComputers.Add(SafeDataItem(SR, "Computer"))
                    Loop
                End If
                SR.Close()
                For i As Int32 = SNMPDiscoveryComputers.Count - 1 To 0 Step -1
                    ' ComputerCount is lowered only when the computer was actually in the list.
                    ' The total therefore stays equal to the number of items shown.
                    If RemoveLVWItem(SNMPDiscoveryComputers(i)) = True Then
                        ComputerCount -= 1
                    End If
                Next
                lvwProgress.EndUpdate()
                'Set background color to default color (Salmon)
                For Each LI In lvwProgress.Items
                    LI.BackColor = Color.LightSalmon
                Next
                SNMPDiscoveryComputers.Clear()


                ' Every xSoftware row whose SoftWare value equals the Add/Remove Programs name
                ' marks its SoftComputer as installed.
                SR = GetSQLDataReader("SELECT SoftComputer FROM xSoftware WHERE (SoftWare = N'" & DoubleQuoteIt(txtAddRemoveProgramsName.Text) & "')")
                If SafeDataReader(SR) = True Then
                    Do While SR.Read
                        ' Only computers still in the list are counted, so installations on
                        ' machines outside the filter do not raise the progress figure.
                        If MakeItemGreen(SR(0)) Then
                            ProgressCount += 1
                        End If
                    Loop
                End If
                SR.Close()
                ' For example, 12 green items out of 40 listed computers shows "12 \ 40".
                lblProgress.Text = ProgressCount & " \ " & ComputerCount
            End If
        Catch ex As Exception
        End Try
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Colours the first list item whose text equals Name green. It returns True when one was
    ''' found, and the default False when none was found or an error occurred.
    ''' </summary>
    Private Function MakeItemGreen(ByVal Name As String) As Boolean
        Try
            Dim LI As ListViewItem
            For Each LI In lvwProgress.Items
                If LI.Text = Name Then
                    LI.BackColor = Color.LightGreen
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Removes the first list item whose text equals Name. Returning straight after the removal
    ''' ends the For Each before the changed collection is enumerated again.
    ''' </summary>
    Private Function RemoveLVWItem(ByVal Name As String) As Boolean
        Try
            Dim LI As ListViewItem
            For Each LI In lvwProgress.Items
                If LI.Text = Name Then
                    lvwProgress.Items.Remove(LI)
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Saves the Add/Remove Programs name and the Active flag onto every row of the selected
    ''' package.
    ''' </summary>
    Private Sub cmdUpdatePackageDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdatePackageDetails.Click
        If lvwPackages.SelectedItems.Count <> 1 Then Exit Sub
        If CheckUserPermissions() = True Then
            Try
                SingleCommand("Update SoftwareDeployment Set AddRemoveProgramsName = '" & DoubleQuoteIt(txtAddRemoveProgramsName.Text) & "' Where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                If chkActive.Checked = True Then
                    ' Active is written as 1 or 0, the two values LoadPackageDetails accepts when
                    ' it reads the flag back.
                    SingleCommand("Update SoftwareDeployment Set Active = 1 Where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                Else
                    SingleCommand("Update SoftwareDeployment Set Active = 0 Where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Renames a package by updating PackageName on all of its rows. It refuses a name already used
    ''' by a different package and then updates the list item in place.
    ''' </summary>
    Private Sub RenamePackageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenamePackageToolStripMenuItem.Click
        If lvwPackages.SelectedItems.Count <> 1 Then Exit Sub
        Try
            Dim NewName As String = InputBox("Please enter the new name", "Rename Package", lvwPackages.SelectedItems(0).Text)
            If NewName.Length > 0 Then
                Dim Taken As Boolean
                ' The parameterized count ignores rows that already carry the current name, so
                ' re-entering the same name is not treated as a clash.
                Using Conn As New SqlClient.SqlConnection(ConnectString), Cmd As New SqlClient.SqlCommand("SELECT COUNT(PackageName) FROM SoftwareDeployment WHERE PackageName = @NewName AND PackageName <> @PackageName", Conn)
                    Cmd.Parameters.AddWithValue("@NewName", NewName)
                    Cmd.Parameters.AddWithValue("@PackageName", lvwPackages.SelectedItems(0).Text)
                    Conn.Open()
                    Taken = Cmd.ExecuteScalar() > 0
                End Using
                If Taken Then
                    MsgBox("Package " & NewName & " already exists")
                Else
                    SingleCommand("Update SoftwareDeployment Set PackageName = '" & DoubleQuoteIt(NewName) & "' Where PackageName ='" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                    lvwPackages.SelectedItems(0).Text = NewName
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies every row of the selected package, placeholder row included, under a new name. The
    ''' new name is "Copy of X", or "Copy (n) of X" with the first free n from 2 upward. Each row's
    ''' values are passed unchanged to SaveStep. The package list is reloaded in Finally whatever
    ''' happens.
    ''' </summary>
    Private Sub CopyPackageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyPackageToolStripMenuItem.Click
        Dim sr As SqlClient.SqlDataReader = Nothing
        Dim AddRemoveProgramsName As String
        Dim WaitForProgramCompletion As String
        Dim FileDestination As String
        Dim FileSource As String
        Dim FileName As String
        Dim Arguments As String
        Dim Domain As String
        Dim UserName As String
        Dim Password As String
        Dim StepOrder As String
        Dim StepType As String
        Dim WindowStyle As String
        Dim RegistryHive As String
        Dim RegistrySubkey As String
        Dim RegistryItem As String
        Dim RegistryValue As String
        Dim RegistryValueType As String
        Dim Directory As String
        Dim NewPackage As String = ""
        Try
            If lvwPackages.SelectedItems.Count = 1 Then
                If GetSQLField("Select Count (PackageName) from SoftwareDeployment where PackageName ='Copy of " & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'") > 0 Then
                    ' Numbers are tried in order, so with "Copy of X" and "Copy (2) of X" already
                    ' taken the result is "Copy (3) of X".
                    For i As Integer = 2 To 100
                        If GetSQLField("Select Count (PackageName) from SoftwareDeployment where PackageName ='Copy (" & i & ") of " & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'") > 0 Then
                            NewPackage = "Copy (" & i & ") of " & lvwPackages.SelectedItems(0).Text
                        Else
                            NewPackage = "Copy (" & i & ") of " & lvwPackages.SelectedItems(0).Text
                            Exit For
                        End If
                    Next
                Else
                    NewPackage = "Copy of " & lvwPackages.SelectedItems(0).Text
                End If
                sr = GetSQLDataReader("Select * from SoftwareDeployment where PackageName = '" & DoubleQuoteIt(lvwPackages.SelectedItems(0).Text) & "'")
                If SafeDataReader(sr) = True Then
                    Do While sr.Read
                        StepOrder = SafeDataItem(sr, "StepOrder")
                        StepType = SafeDataItem(sr, "StepType")
                        Directory = SafeDataItem(sr, "Directory")
                        FileSource = SafeDataItem(sr, "FileSource")
                        FileDestination = SafeDataItem(sr, "FileDestination")
                        FileName = SafeDataItem(sr, "Filename")
                        Arguments = SafeDataItem(sr, "Arguments")
                        Domain = SafeDataItem(sr, "Domain")
                        UserName = SafeDataItem(sr, "Username")
                        ' The stored password text is passed on without decrypting, so the copy
                        ' keeps the same stored form.
                        Password = SafeDataItem(sr, "Password")
                        WaitForProgramCompletion = SafeDataItem(sr, "WaitForProgramCompletion")
                        WindowStyle = SafeDataItem(sr, "WindowStyle")
                        AddRemoveProgramsName = SafeDataItem(sr, "AddRemoveProgramsName")
                        RegistryHive = SafeDataItem(sr, "RegistryHive")
                        RegistrySubkey = SafeDataItem(sr, "RegistrySubKey")
                        RegistryItem = SafeDataItem(sr, "RegistryItem")
                        RegistryValue = SafeDataItem(sr, "RegistryValue")
                        RegistryValueType = SafeDataItem(sr, "RegistryValueType")
                        SaveStep(NewPackage, StepOrder, StepType, Directory, FileSource, FileDestination, FileName, Arguments, Domain, UserName, Password, WaitForProgramCompletion, WindowStyle, RegistryHive, RegistrySubkey, RegistryItem, RegistryValue, RegistryValueType, AddRemoveProgramsName)
                    Loop
                End If
            End If
        Catch ex As Exception
        Finally
            Try
                ' The reader may never have been opened if an earlier query threw, hence the
                ' Nothing check.
                If Not sr Is Nothing Then sr.Close()
                LoadPackages()
            Catch ex As Exception

            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Sets which package-menu items work before the menu shows. Delete, rename and copy need
    ''' permission and exactly one selected package.
    ''' </summary>
    Private Sub mnuPackage_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPackage.Opening
        Try
            If CheckUserPermissions() Then
                If lvwPackages.SelectedItems.Count = 1 Then
                    mnuDeletePackage.Enabled = True
                    RenamePackageToolStripMenuItem.Enabled = True
                    CopyPackageToolStripMenuItem.Enabled = True
                Else
                    mnuDeletePackage.Enabled = False
                    RenamePackageToolStripMenuItem.Enabled = False
                    CopyPackageToolStripMenuItem.Enabled = False
                End If
            Else
                mnuDeletePackage.Enabled = False
                RenamePackageToolStripMenuItem.Enabled = False
                CopyPackageToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Package Installs Remaining" report the first time its tab is opened. A non-empty
    ''' list means it was already built, so switching tabs later shows the cached result; Button2
    ''' forces a rebuild. The calls must run in this order, because each one relies on the items and
    ''' sub-items the previous one added.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If TabControl1.SelectedTab.Text = "Package Installs Remaining" Then
                If lvwAutoPackages.Items.Count > 0 Then Exit Sub
                lvwAutoPackages.Items.Clear()
                lvwAutoPackages.Columns.Clear()
                lvwAutoPackages.Columns.Add("Package Name")
                lvwAutoPackages.Columns.Add("Enabled")
                lvwAutoPackages.Columns.Add("SQL")
                lvwAutoPackages.Columns.Add("Computers")
                GetAllPackages()
                RemovePackagesWithNoSQLFilter()
                GetTotalInstalls()
                lvwAutoPackages.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds up the Computers column of green items only: packages that are active and whose query
    ''' ran. Salmon items are inactive, and red items have a query that failed.
    ''' </summary>
    Private Sub GetTotalInstalls()
        Try
            Dim LI As ListViewItem
            Dim Total As Integer
            For Each LI In lvwAutoPackages.Items
                If LI.BackColor = Color.LightGreen Then 'Include only active packages with a valid SQL query
                    ' SubItems(3) is the Computers column, filled by GetComputerCountForPackage.
                    ' Its text is converted implicitly to a number here.
                    Total += LI.SubItems(3).Text
                End If
            Next
            lblTotal.Text = Total & " Total ACTIVE Packages Remaining"
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For each listed package, removes it if it has no InstallSQL. Otherwise it marks the package
    ''' active (green, "Yes") or inactive (salmon, "No") and adds its SQL and computer count. The
    ''' loop runs from the last item to the first, so a removal never shifts an item that has not
    ''' been visited.
    ''' </summary>
    Private Sub RemovePackagesWithNoSQLFilter()
        Try
            Dim SQL As String
            For i As Integer = lvwAutoPackages.Items.Count - 1 To 0 Step -1
                Me.Cursor = Cursors.WaitCursor
                SQL = GetSQLField("Select distinct InstallSQL from SoftwareDeployment where PackageName = '" & DoubleQuoteIt(lvwAutoPackages.Items(i).Text) & "'")
                lvwAutoPackages.Items(i).EnsureVisible()
                If SQL.Length > 0 Then
                    ' Only a stored Active of 1 counts as enabled. 0 and any other value fall to
                    ' the "No" branch.
                    If GetSQLField("Select Active from softwaredeployment where packagename ='" & DoubleQuoteIt(lvwAutoPackages.Items(i).Text) & "'") = 1 Then
                        lvwAutoPackages.Items(i).SubItems.Add("Yes")
                        lvwAutoPackages.Items(i).BackColor = Color.LightGreen
                    Else
                        lvwAutoPackages.Items(i).SubItems.Add("No")
                        lvwAutoPackages.Items(i).BackColor = Color.LightSalmon
                    End If
                    ' Must come after the Enabled sub-item is added, so the SQL and count land in
                    ' columns 2 and 3.
                    GetComputerCountForPackage(SQL, lvwAutoPackages.Items(i))
                Else
                    lvwAutoPackages.Items.Remove(lvwAutoPackages.Items(i))
                End If
                Me.Cursor = Cursors.Default
                lvwAutoPackages.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                ' Lets the window repaint between packages, since every package runs its own
                ' queries.
                Application.DoEvents()
            Next i
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Executes a package's selection SQL and appends the SQL text and the number of rows it
    ''' returned to the item. When SafeDataReader rejects the reader, the item turns red and its
    ''' count stays 0. The red colour overrides the green or salmon set earlier.
    ''' </summary>
    Private Sub GetComputerCountForPackage(ByVal SQL As String, ByVal Item As ListViewItem)
        Dim SR As SqlClient.SqlDataReader = Nothing
        Try
            SR = GetSQLDataReader(SQL)
            Dim Count As Integer = 0
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    Count += 1
                Loop
            Else 'SQL not valid
                Item.BackColor = Color.Red
            End If
            Item.SubItems.Add(SQL)
            ' The count is the number of rows, so a query that returns a computer twice counts it
            ' twice.
            Item.SubItems.Add(Count)
        Catch ex As Exception
        Finally
            If Not SR Is Nothing Then SR.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Adds one list item per distinct package name, read by column name through SafeDataItem.
    ''' </summary>
    Private Sub GetAllPackages()
        Me.Cursor = Cursors.WaitCursor
        Dim SR As SqlClient.SqlDataReader = Nothing
        Try
            SR = GetSQLDataReader("Select Distinct (Packagename) from SoftwareDeployment")
            If SafeDataReader(SR) = True Then
                Do While SR.Read
                    lvwAutoPackages.Items.Add(SafeDataItem(SR, "PackageName"))
                Loop
            End If
            lvwAutoPackages.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
        Finally
            If Not SR Is Nothing Then SR.Close()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the remaining-installs report from scratch, running the same steps as the first
    ''' visit to the tab.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            lvwAutoPackages.Items.Clear()
            lvwAutoPackages.Columns.Clear()
            lvwAutoPackages.Columns.Add("Package Name")
            lvwAutoPackages.Columns.Add("Enabled")
            lvwAutoPackages.Columns.Add("SQL")
            lvwAutoPackages.Columns.Add("Computers")
            GetAllPackages()
            RemovePackagesWithNoSQLFilter()
            GetTotalInstalls()
            lvwAutoPackages.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chkActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActive.CheckedChanged

    End Sub
End Class
