' Lets the user edit eleven tool-menu entries, numbered 0 to 10, whose settings are values under
' one current-user registry key, each named "Tool" plus the slot number plus a field name. When
' the form loads, FillBoxes reads every slot into the list view. Selecting a row copies that slot
' into the edit boxes and records its number in ToolMenu. Button1 then writes the boxes back under
' that same number and updates the row. Run-as credentials are stored only while the run-as box is
' checked, and the password goes through the encrypted-data helpers.
Option Strict Off
Option Explicit On
Public Class frmEditCommands
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Slot number of the row last selected. It builds the registry value names in Button1_Click
    ''' and also serves as the list row index, which matches because FillBoxes adds rows in slot
    ''' order. Until a row is selected it stays 0, so a save writes slot 0.
    ''' </summary>
    Dim ToolMenu As Short
    Private Sub frmEditCommands_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Called directly so the domain, user and password boxes start enabled or disabled to
        ' match the check box's initial state, since the handler otherwise runs only when that
        ' state changes.
        chkRunAsUser_CheckedChanged(sender, e)
        ' The column order is relied on elsewhere: SubItems(1) is enabled, (2) is caption and (3)
        ' is command.
        lvwCommands.Columns.Clear()
        lvwCommands.Columns.Add("Tool")
        lvwCommands.Columns.Add("Enabled")
        lvwCommands.Columns.Add("Caption")
        lvwCommands.Columns.Add("Command")
        FillBoxes()
    End Sub
    Private Sub FillBoxes()
        On Error Resume Next
        Dim lvi As ListViewItem
        Dim i As Integer
        Dim j As Short
        Dim Tempstring As String
        Dim Directory As String
        Dim EXE As String
        Dim Parameters As String

        ' One row per slot from 0 to 10; the row text is the slot number, which the selection
        ' handler parses back with CShort.
        For i = 0 To 10
            lvi = lvwCommands.Items.Add(CStr(i))
            ' Three blank subitems are added first so SubItems(1) to (3) exist before they are
            ' assigned below.
            For j = 1 To 3
                lvi.SubItems.Add("")
            Next j
            ' An empty Program value marks a slot holding a single Command string; otherwise the
            ' command shown is assembled from separate Directory, Program and Parameters values.
            If GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Program", False) = "" Then
                Tempstring = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Enabled", False)
                ' Val of non-numeric text such as "yes" is 0, so only values that parse to a
                ' non-zero number, like the "1" that Button1_Click writes, show Yes.
                If Val(Tempstring) = 0 Or Tempstring = "" Then
                    lvi.SubItems(1).Text = "No"
                Else
                    lvi.SubItems(1).Text = "Yes"
                End If
                Tempstring = ""
                Tempstring = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Caption", False)
                Dim tempCommand As String
                tempCommand = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Command", False)
                lvi.SubItems(2).Text = Tempstring
                lvi.SubItems(3).Text = tempCommand
            Else
                Tempstring = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Enabled", False)
                If Val(Tempstring) = 0 Or Tempstring = "" Then
                    lvi.SubItems(1).Text = "No"
                Else
                    lvi.SubItems(1).Text = "Yes"
                End If
                lvi.SubItems(2).Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Caption", False)


                Directory = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Directory", False)
                EXE = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Program", False)
                Parameters = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(i) & "Parameters", False)
                ' For example, Directory "C:\Tools", Program "ping.exe" and Parameters "-t" give
                ' "C:\Tools\ping.exe -t"; with no parameters the text ends in a space.
                lvi.SubItems(3).Text = Directory + "\" + EXE + " " + Parameters
            End If
        Next
        ' Sized after all rows are filled so each column fits its widest caption or command.
        lvwCommands.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub
    Private Sub lvwCommands_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCommands.SelectedIndexChanged
        On Error Resume Next
        Dim item As ListViewItem
        ' SelectedIndexChanged also fires when the selection is cleared, which leaves no item to
        ' read.
        If lvwCommands.SelectedItems.Count < 1 Then
            Exit Sub
        End If
        ToolMenu = CShort(lvwCommands.SelectedItems(0).Text)
        item = lvwCommands.SelectedItems(0)
        txtCaption.Text = item.SubItems(2).Text
        If item.SubItems(1).Text = "Yes" Then
            Me.CheckBox1.Checked = True
        Else
            Me.CheckBox1.Checked = False
        End If

        ' Same test as FillBoxes: for a slot with no Program value, the row's whole command text
        ' goes into the Directory box and the other fields are blanked, so saving it stores a
        ' directory-only command.
        If GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Program", False) = "" Then
            txtDirectory.Text = item.SubItems(3).Text
            chkRunAsUser.Checked = False
            txtDomain.Text = ""
            txtUsername.Text = ""
            txtPassword.Text = ""
            txtProgram.Text = ""
            txtParameters.Text = ""
        Else
            txtDirectory.Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Directory", False)
            txtProgram.Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Program", False)
            txtParameters.Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Parameters", False)
            ' RunAs is written as the text "True" or "False"; with Option Strict Off the
            ' comparison converts that text to Boolean.
            If GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "RunAs", False) = True Then
                ' Setting Checked raises chkRunAsUser_CheckedChanged, which enables or disables
                ' the credential boxes to match.
                chkRunAsUser.Checked = True
                txtDomain.Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Domain", False)
                ' The password is read through GetEncryptedData rather than GetString, pairing
                ' with SaveEncryptedData in Button1_Click.
                txtPassword.Text = GetEncryptedData("Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "Password").ToString
                txtUsername.Text = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & CStr(ToolMenu) & "UserName", False)
            Else
                chkRunAsUser.Checked = False
                txtDomain.Text = ""
                txtUsername.Text = ""
                txtPassword.Text = ""
            End If
        End If

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Any failing step is skipped and the following statements still run, so a save can be
        ' partial without any message.
        On Error Resume Next
        Dim CommandKey, CaptionKey, DirectoryKey, EnabledKey As String
        Dim RunAsKey, DomainKey, UsernameKey, PasswordKey, ProgramKey, ParametersKey As String

        CommandKey = "Tool" & CStr(ToolMenu) & "Command"
        CaptionKey = "Tool" & CStr(ToolMenu) & "Caption"
        EnabledKey = "Tool" & CStr(ToolMenu) & "Enabled"
        RunAsKey = "Tool" & CStr(ToolMenu) & "RunAs"
        DomainKey = "Tool" & CStr(ToolMenu) & "Domain"
        UsernameKey = "Tool" & CStr(ToolMenu) & "Username"
        PasswordKey = "Tool" & CStr(ToolMenu) & "Password"
        DirectoryKey = "Tool" & CStr(ToolMenu) & "Directory"
        ProgramKey = "Tool" & CStr(ToolMenu) & "Program"
        ParametersKey = "Tool" & CStr(ToolMenu) & "Parameters"

        ' The row is updated in place, indexed by ToolMenu, so the list reflects the edit without
        ' refilling; its command cell takes the Directory box text.
        lvwCommands.Items.Item(CInt(ToolMenu)).SubItems(2).Text = txtCaption.Text
        lvwCommands.Items.Item(CInt(ToolMenu)).SubItems(3).Text = txtDirectory.Text
        SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", DirectoryKey, txtDirectory.Text)
        SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", ProgramKey, txtProgram.Text)
        SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", ParametersKey, txtParameters.Text)
        SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", CaptionKey, txtCaption.Text)
        ' The command GetToolCommands reads: the Directory box alone, or directory\program parameters.
        SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", CommandKey, If(txtProgram.Text = "", txtDirectory.Text, txtDirectory.Text & "\" & txtProgram.Text & " " & txtParameters.Text))
        ' Enabled is stored as "1" or "0" so FillBoxes can read it back with Val.
        If Me.CheckBox1.Checked = True Then
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", EnabledKey, "1")
            lvwCommands.Items.Item(CInt(ToolMenu)).SubItems(1).Text = "Yes"
        Else
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "software\Compulsion\AssetDB", EnabledKey, "0")
            lvwCommands.Items.Item(CInt(ToolMenu)).SubItems(1).Text = "No"
        End If

        'save run as details
        If chkRunAsUser.Checked = True Then
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", DomainKey, txtDomain.Text)
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", RunAsKey, "True")
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", UsernameKey, txtUsername.Text)
            ' The password goes through SaveEncryptedData, the counterpart of the GetEncryptedData
            ' call used when a row is selected.
            SaveEncryptedData("Software\Compulsion\AssetDB", PasswordKey, txtPassword.Text)
        Else
            ' With run-as off, the stored credentials are overwritten with empty text and RunAs
            ' with "False", so the selection handler blanks those boxes for this slot.
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", DomainKey, "")
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", RunAsKey, "False")
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", UsernameKey, "")
            SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", PasswordKey, "")
        End If
        ' Columns are refitted because the new caption or command text may be wider or narrower.
        lvwCommands.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)

    End Sub
    Private Sub chkRunAsUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRunAsUser.CheckedChanged
        ' The credential boxes are editable only while run-as is checked; their text stays when
        ' they are disabled, but Button1_Click then saves empty values.
        If chkRunAsUser.Checked = True Then
            txtUsername.Enabled = True
            txtPassword.Enabled = True
            txtDomain.Enabled = True
        Else
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            txtDomain.Enabled = False
        End If
    End Sub
End Class
