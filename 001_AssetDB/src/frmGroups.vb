''' <summary>
''' Fills a checked list with the groups that the WinNT provider returns for the logged-in user's
''' domain, ticks the groups the user belongs to, and turns each later tick or untick into adding or
''' removing the user in that group in Active Directory. The Load handler splits the login name and
''' calls GetUserGroups, which stores each group's LDAP distinguished name in a hidden second column
''' and then matches the user's memberOf values against that column. InitGroups stops the
''' ItemChecked handler from writing to the directory while the code itself changes ticks. A red
''' status label is the failure signal that ItemChecked reads to undo a tick.
''' </summary>
Public Class frmGroups
    ''' <summary>
    ''' True while the list is being filled or a failed tick is being undone, so that ItemChecked
    ''' returns without contacting the directory.
    ''' </summary>
    Private InitGroups As Boolean

    Private Sub frmGroups_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        lvwGroups.Items.Clear()
        lvwGroups.Columns.Clear()
    End Sub

    Private Sub frmGroups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Dim Userx() As String

        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel1.ForeColor = Color.Green

        ' Column 0 (headed LDAP) receives the group name and column 1 (headed Name) receives the
        ' distinguished name, which GetUserGroups later hides by setting its width to 0.
        Me.lvwGroups.Columns.Add("LDAP")
        Me.lvwGroups.Columns.Add("Name")
        Me.Visible = True
        ' Set before filling because the ticks that GetUserGroups sets raise ItemChecked, and
        ' those must not be written back.
        InitGroups = True

        ' Expects "DOMAIN\account", where element 0 is the domain and element 1 is the account; a
        ' name with no backslash gives a single element, and the resulting index error is skipped
        ' by On Error Resume Next.
        Userx = Split(Formx.lblLoginName.Text, "\")
        Me.Cursor = Cursors.WaitCursor
        Me.lvwGroups.Enabled = False
        GetUserGroups(Userx(0), Userx(1), Me.lvwGroups)
        Me.lvwGroups.Enabled = True
        Me.Cursor = Cursors.Default

        InitGroups = False
    End Sub

    Private Function EscapeLdapFilterValue(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        ' The backslash is replaced first so that the backslashes added by the later replacements
        ' are not escaped again; for example "a*b" becomes "a\2ab", and Nothing becomes "".
        Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
    End Function

    Private Function GetGroupADSPath(ByVal Domain As String, ByVal GroupName As String) As String

        On Error Resume Next

        Dim Path As String
        Dim DirectoryEntry As System.DirectoryServices.DirectoryEntry
        Dim Filter As System.DirectoryServices.DirectorySearcher
        Dim Result As System.DirectoryServices.SearchResult = Nothing

        DirectoryEntry = Nothing

        'Retrieve an instance of System.DirectoryServices.DirectoryEntry
        DirectoryEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" + Domain)

        Filter = New System.DirectoryServices.DirectorySearcher(DirectoryEntry)

        ' Matches group objects by common name, and FindOne keeps only the first match.
        Filter.Filter = "(&(objectClass=group)(cn=" + EscapeLdapFilterValue(GroupName) + "))"
        Result = Filter.FindOne()

        ' If no group matches, reading the property raises an error that On Error Resume Next
        ' passes over, so Path keeps its unassigned value.
        Path = CStr(Result.Properties("distinguishedName")(0))
        If Not Result Is Nothing Then Result = Nothing
        If Not DirectoryEntry Is Nothing Then DirectoryEntry.Dispose()
        DirectoryEntry = Nothing

        If Not Filter Is Nothing Then Filter.Dispose()
        Filter = Nothing

        Return Path
    End Function

    Private Sub GetUserGroups(ByVal Domain As String, ByVal UserName As String, ByVal LVW As ListView)

        Dim Result As System.DirectoryServices.SearchResult = Nothing
        Dim ctr As Integer
        Dim GroupCollection As Object
        Dim GroupName As String
        Dim Group As Object
        Dim member As Object
        Dim MyGroups As ListViewItem
        Dim DirectoryEntry As System.DirectoryServices.DirectoryEntry = Nothing

        LVW.Items.Clear()

        LVW.BeginUpdate()
        Try
            ToolStripStatusLabel1.Text = "Retrieving groups from Active Directory."
            ' Binds the domain through ADSI late binding, and the Filter limits the enumeration to
            ' objects of class Group.
            GroupCollection = GetObject("WinNT://" + Domain)
            GroupCollection.Filter = New Object() {"Group"}
            'Read all the Groups in the Domain
            For Each Group In GroupCollection
                ' Lets the form repaint on each group; the Select below cycles one, two and three
                ' trailing dots as a progress indicator.
                System.Windows.Forms.Application.DoEvents()
                Select Case ToolStripStatusLabel1.Text
                    Case "Retrieving groups from Active Directory."
                        ToolStripStatusLabel1.Text = "Retrieving groups from Active Directory.."
                    Case "Retrieving groups from Active Directory.."
                        ToolStripStatusLabel1.Text = "Retrieving groups from Active Directory..."
                    Case "Retrieving groups from Active Directory..."
                        ToolStripStatusLabel1.Text = "Retrieving groups from Active Directory."

                End Select
                MyGroups = LVW.Items.Add(Group.Name)
                MyGroups.SubItems.Add("")
                ' Runs one LDAP search per group, so load time grows with the number of groups in
                ' the domain.
                MyGroups.SubItems(1).Text = Me.GetGroupADSPath(Domain, MyGroups.Text)
            Next Group

            LVW.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            ' The width is 0 rather than the column being removed, so the distinguished name stays
            ' available for matching and for the add and remove calls.
            LVW.Columns(1).Width = 0

            ' The account name is replaced by its distinguished name, and lblLDAPUser keeps it as
            ' the value that ItemChecked passes to the group's member attribute.
            UserName = GetUsersDistinguishedName(Domain, UserName)
            Me.lblLDAPUser.Text = UserName

            ToolStripStatusLabel1.Text = "Enumerating users group membership"
            DirectoryEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" + UserName)
            ' Each memberOf value is a group distinguished name, and a row is ticked only when its
            ' hidden column equals that value exactly as a string.
            For Each member In DirectoryEntry.Properties("memberOf")
                GroupName = CStr(member)
                For ctr = 0 To LVW.Items.Count - 1
                    If GroupName = LVW.Items(ctr).SubItems(1).Text Then
                        LVW.Items(ctr).Checked = True
                    End If
                Next
            Next member
        Catch ex As Exception
            ' The red colour makes the Finally block leave this message in place instead of
            ' showing Ready.
            ToolStripStatusLabel1.Text = Err.Description
            ToolStripStatusLabel1.ForeColor = Color.Red
        Finally
            ' EndUpdate sits in Finally so that list redrawing resumes even after an error.
            LVW.EndUpdate()
            If Not DirectoryEntry Is Nothing Then DirectoryEntry.Dispose()
            If ToolStripStatusLabel1.ForeColor <> Color.Red Then
                ToolStripStatusLabel1.Text = "Ready"
                ToolStripStatusLabel1.ForeColor = Color.Green
            End If
        End Try
    End Sub

    Private Function GetUsersDistinguishedName(ByVal Domain As String, ByVal UserName As String) As String

        Dim UserDistinguishedName As String = ""
        Dim DirectoryEntry As System.DirectoryServices.DirectoryEntry
        Dim DirectorySearcher As System.DirectoryServices.DirectorySearcher
        Dim SearchResultCollection As System.DirectoryServices.SearchResultCollection
        Dim SearchResult As System.DirectoryServices.SearchResult

        DirectoryEntry = Nothing
        DirectorySearcher = Nothing
        SearchResultCollection = Nothing

        ToolStripStatusLabel1.Text = "Retrieving users distinguished name"
        System.Windows.Forms.Application.DoEvents()

        Try
            DirectoryEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" + Domain)
            DirectorySearcher = New System.DirectoryServices.DirectorySearcher(DirectoryEntry)
            ' Restricts the search to user accounts whose sAMAccountName equals the escaped
            ' account name.
            DirectorySearcher.Filter = "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & EscapeLdapFilterValue(UserName) & "))"
            SearchResultCollection = DirectorySearcher.FindAll
            ' With no match, the GoTo leaves the Try block, so the Finally disposal still runs and
            ' the function returns "".
            If SearchResultCollection.Count = 0 Then GoTo ExitFunction
            For Each SearchResult In SearchResultCollection
                ' If several entries match, the last one overwrites the earlier ones.
                UserDistinguishedName = CStr(SearchResult.Properties("DistinguishedName")(0))
            Next SearchResult
        Catch ex As Exception
            ' On an error the result stays "" and the status turns red, which the caller's Finally
            ' keeps showing.
            ToolStripStatusLabel1.Text = Err.Description
            ToolStripStatusLabel1.ForeColor = Color.Red
            Application.DoEvents()
        Finally
            If Not DirectoryEntry Is Nothing Then DirectoryEntry.Dispose()
            If Not DirectorySearcher Is Nothing Then DirectorySearcher.Dispose()
            If Not SearchResultCollection Is Nothing Then SearchResultCollection.Dispose()
        End Try
ExitFunction:
        Return UserDistinguishedName
    End Function


    ''' <summary>
    ''' Binds the group by its distinguished name, adds the user's distinguished name to the
    ''' multi-valued member attribute, and CommitChanges writes it; a failure turns the status red
    ''' for ItemChecked to detect.
    ''' </summary>
    Sub AddMemberToGroup(ByVal LDAPGroup As String, ByVal LDAPUser As String)
        Dim Group As System.DirectoryServices.DirectoryEntry = Nothing
        Me.Cursor = Cursors.WaitCursor
        Me.lvwGroups.Enabled = False
        Try
            Group = New System.DirectoryServices.DirectoryEntry("LDAP://" & LDAPGroup)
            Group.Properties("member").Add(LDAPUser)
            Group.CommitChanges()
        Catch ex As Exception
            ToolStripStatusLabel1.Text = Err.Description
            ToolStripStatusLabel1.ForeColor = Color.Red
        Finally
            If Not Group Is Nothing Then Group.Dispose()
        End Try
        Me.Cursor = Cursors.Default
        Me.lvwGroups.Enabled = True
    End Sub


    ''' <summary>
    ''' Works like AddMemberToGroup, but removes the user's distinguished name from the member
    ''' attribute before committing.
    ''' </summary>
    Sub RemoveMemberFromGroup(ByVal LDAPGroup As String, ByVal LDAPUser As String)
        Dim Group As System.DirectoryServices.DirectoryEntry = Nothing
        Me.Cursor = Cursors.WaitCursor
        Me.lvwGroups.Enabled = False
        Try
            Group = New System.DirectoryServices.DirectoryEntry("LDAP://" & LDAPGroup)
            Group.Properties("member").Remove(LDAPUser)
            Group.CommitChanges()
        Catch ex As Exception
            ToolStripStatusLabel1.Text = Err.Description
            ToolStripStatusLabel1.ForeColor = Color.Red
        Finally
            If Not Group Is Nothing Then Group.Dispose()
        End Try
        Me.Cursor = Cursors.Default
        Me.lvwGroups.Enabled = True
    End Sub


    Private Sub lvwGroups_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwGroups.ItemChecked
        On Error Resume Next

        ' Skips ticks that the code made itself during loading or while undoing a tick.
        If InitGroups = True Then Exit Sub

        ' Reset to green so that a red colour afterwards can only come from the add or remove call
        ' just made.
        ToolStripStatusLabel1.ForeColor = Color.Green
        If e.Item.Checked = True Then
            AddMemberToGroup(e.Item.SubItems(1).Text, lblLDAPUser.Text)
        Else
            RemoveMemberFromGroup(e.Item.SubItems(1).Text, lblLDAPUser.Text)
        End If
        ' If the directory write failed, the tick is flipped back with InitGroups raised, so that
        ' the undo does not trigger another write.
        If ToolStripStatusLabel1.ForeColor = Color.Red Then
            InitGroups = True
            e.Item.Checked = Not e.Item.Checked
            InitGroups = False
        End If

    End Sub
End Class
