' Routines for a tool that collects details about users, computers, drives, printers and network
' adapters and keeps them in a SQL database. They write results straight into the controls of
' Formx and report progress on its status line. User routines split a DOMAIN\name login into its
' two parts and bind through the WinNT or LDAP directory providers. Computer routines reach the
' remote machine through WMI, the remote registry or the admin$ share; several skip that work when
' the IP label on Formx is red, and GetPrinters then reads stored rows instead. Drive data flows
' from UpdateWMIDriveInfo into DriveHistory rows keyed as computer~letter, gains a BitLocker
' state, and is read back by GetDriveInfo and ReportDiskHist. SQL text is built by concatenation,
' with DoubleQuoteIt doubling the single quotes in each value placed between quotes.
Imports AssetDB.modPublicVariables
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO
Imports Microsoft
Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Net
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.ComponentModel


''' <summary>
''' All members are shared module routines that run on the UI thread. Long ones disable the form
''' through EnableFormx, and they call Application.DoEvents or refresh the status strip so the
''' window keeps painting during slow network calls.
''' </summary>
Module modRoutines

    ''' <summary>
    ''' Filled by NetAdapters. Slot i holds the i-th IP-enabled adapter found, in the same order as
    ''' the items added to cmbNetAdapt, so a combo index can be used directly as an index here. Each
    ''' call re-dimensions it to 101 empty slots, discarding earlier contents, and only the first
    ''' intCount slots hold data.
    ''' </summary>
    Public netarray() As NetAdapter

#Region "Enums"

    ''' <summary>
    ''' Bit values of the directory user-account flags. Each is a single bit and they combine with
    ''' Or: ADS_UF_NORMAL_ACCOUNT Or ADS_UF_ACCOUNTDISABLE gives &amp;H202, and a flag is tested
    ''' with (value And flag) &lt;&gt; 0.
    ''' </summary>
    Public Enum ADS_USER_FLAG_Enum
        ADS_UF_SCRIPT = &H1
        ADS_UF_ACCOUNTDISABLE = &H2
        ADS_UF_HOMEDIR_REQUIRED = &H8
        ADS_UF_LOCKOUT = &H10
        ADS_UF_PASSWD_NOTREQD = &H20
        ADS_UF_PASSWD_CANT_CHANGE = &H40
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = &H80
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = &H100
        ADS_UF_NORMAL_ACCOUNT = &H200
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = &H800
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = &H1000
        ADS_UF_SERVER_TRUST_ACCOUNT = &H2000
        ADS_UF_DONT_EXPIRE_PASSWD = &H10000
        ADS_UF_MNS_LOGON_ACCOUNT = &H20000
        ADS_UF_SMARTCARD_REQUIRED = &H40000
        ADS_UF_TRUSTED_FOR_DELEGATION = &H80000
        ADS_UF_NOT_DELEGATED = &H100000
        ADS_UF_USE_DES_KEY_ONLY = &H200000
        ADS_UF_DONT_REQUIRE_PREAUTH = &H400000
        ADS_UF_PASSWORD_EXPIRED = &H800000
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = &H1000000
    End Enum

#End Region

#Region "Types"
    ''' <summary>
    ''' One network adapter as NetAdapters builds it. netIP, netSubnet, netGateway and netDNSServer
    ''' hold every address of their kind joined by " ; ". The switch and VLAN fields come from the
    ''' NetworkAdapters table, matched on MAC address and computer, not from WMI.
    ''' </summary>
    Public Structure NetAdapter
        Dim netHostname As String
        Dim netDNS As String 'netDNSDomain
        Dim netDescription As String
        Dim netMAC As String
        Dim netDHCP As String
        Dim netIP As String
        Dim NetSwitchPort As String
        Dim NetSwitchIP As String
        Dim NetSwitchName As String
        Dim VLAN As String
        Dim netSubnet As String
        Dim netGateway As String
        Dim netDHCPServer As String
        Dim netDNSServer As String
        Dim netWINS1 As String
        Dim netWINS2 As String
    End Structure
    ''' <summary>
    ''' One volume as GetBitlockerStatus reads it. DriveLetter is stored without its colon so it
    ''' matches the letter part of a DriveHistory key.
    ''' </summary>
    Private Structure BitLockerStatus
        Dim DriveLetter As String
        Dim ProtectionStatus As String
        Dim ConversionStatus As String
        Dim ConversionPercent As String

    End Structure
    ''' <summary>
    ''' One row of the mapped-drives list. Being a Structure it is a value type, so adding it to an
    ''' ArrayList boxes a copy, and the same variable can be refilled for the next drive without
    ''' changing entries already added.
    ''' </summary>
    Private Structure MappedDrive
        Dim Letter As String
        Dim Path As String
    End Structure
    ''' <summary>
    ''' Passed ByRef to ShellExecuteEx, which reads it as the native structure. A VB Structure is
    ''' laid out sequentially by default, so the order of these fields must stay as it is.
    ''' </summary>
    Private Structure SHELLEXECUTEINFO
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim hwnd As Integer
        Dim lpVerb As String
        Dim lpFile As String
        Dim lpParameters As String
        Dim lpDirectory As String
        Dim nShow As Integer
        Dim hInstApp As Integer
        Dim lpIDList As Integer
        Dim lpClass As String
        Dim hkeyClass As Integer
        Dim dwHotKey As Integer
        Dim hIcon As Integer
        Dim hProcess As Integer
    End Structure
#End Region

#Region "API"


    ''' <summary>
    ''' Functions brought in with Declare set the last-error value, so after a failed call
    ''' Err.LastDllError holds the Windows error code; Reboot relies on this.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Integer, ByVal dwMaximumWorkingSetSize As Integer) As Integer
    Private Declare Function InitiateSystemShutdown Lib "advapi32.dll" Alias "InitiateSystemShutdownA" (ByVal lpMachineName As String, ByVal lpMessage As String, ByVal dwTimeout As Integer, ByVal bForceAppsClosed As Boolean, ByVal bRebootAfterShutdown As Boolean) As Boolean
    ''' <summary>
    ''' Writes the ARP table into the buffer given ByRef. When the buffer is too small it puts the
    ''' size it needs into pdwSize, which MatchMacAddress uses by calling first with a size of 0.
    ''' </summary>
    Private Declare Function GetIpNetTable Lib "Iphlpapi" (ByRef pIpNetTable As Byte, ByRef pdwSize As Integer, ByVal bOrder As Integer) As Integer
    Private Declare Function ShellExecuteEx Lib "shell32.dll" (ByRef SEI As SHELLEXECUTEINFO) As Integer

    Private Const SEE_MASK_INVOKEIDLIST As Short = 12 '  Note SEE_MASK_INVOKEIDLIST(12) Or SEE_MASK_NOCLOSEPROCESS(64) 
    Private Const SEE_MASK_NOCLOSEPROCESS As Short = 64
    Private Const SEE_MASK_FLAG_NO_UI As Short = &H400

#End Region


    ''' <summary>
    ''' Deletes every printer on Computer whose WMI caption equals Printer, then reloads the list
    ''' with GetPrinters so the view matches the machine. Any error jumps to the handler, which
    ''' shows the error text in red and skips the reload.
    ''' </summary>
    Public Sub DeletePrinter(ByVal Computer As String, ByVal Printer As String)
        On Error GoTo DeletePrinterError
        'Functions sourced from http://www.activexperts.com/support/ofbook/682/
        Dim objClass As New ManagementClass("\\" & Computer & "\root\cimv2" & ":" & "Win32_Printer")
        Dim objPrinter As ManagementObject = Nothing
        ReportProgress("Connecting to WMI.", Color.Black)
        ' Each instance is compared and deleted in the same pass, so several printers sharing the
        ' caption are all removed.
        For Each objPrinter In objClass.GetInstances
            If objPrinter("caption") = Printer Then
                objPrinter.Delete()
            End If
        Next
        GetPrinters(Computer)
        ReportProgress("Ready", Color.Green)
        Exit Sub
DeletePrinterError:
        ReportProgress(Err.Description, Color.Red)

    End Sub

    ''' <summary>
    ''' Status-line writer used throughout the module. Black marks work in progress, red an error
    ''' and green "Ready". Some callers read ForeColor afterwards to decide whether to overwrite the
    ''' text, so the colour carries meaning. Refresh paints the strip at once, because the caller
    ''' usually keeps the UI thread busy.
    ''' </summary>
    Public Sub ReportProgress(ByVal Progress As String, ByVal Colour As Color)
        On Error Resume Next
        Formx.ToolStripStatusLabel1.ForeColor = Colour
        Formx.ToolStripStatusLabel1.Text = Progress
        Formx.StatusStrip1.Refresh()

    End Sub
    ''' <summary>
    ''' Puts assetdb.gif and OS.html from the program folder into %TEMP%\CSAssetDB, the folder
    ''' DebugLog also writes to. Copy is called with overwrite False, so files already there are
    ''' kept, and the exception File.Copy raises for them is passed over by On Error Resume Next.
    ''' </summary>
    Public Sub CopyFiles()
        On Error Resume Next
        System.IO.Directory.CreateDirectory(Environment.GetEnvironmentVariable("Temp") & "\CSAssetDB")
        System.IO.File.Copy(Application.StartupPath & "\" & "assetdb.gif", Environment.GetEnvironmentVariable("Temp") & "\CSAssetDB\assetdb.gif", False)
        System.IO.File.Copy(Application.StartupPath & "\" & "OS.html", Environment.GetEnvironmentVariable("Temp") & "\CSAssetDB\OS.html", False)
    End Sub
    ''' <summary>
    ''' Adds each domain or workgroup the WinNT provider lists to cmb. Any exception ends the
    ''' enumeration quietly, and names added before it stay in the combo.
    ''' </summary>
    Public Sub GetBrowserDomains(ByVal cmb As ComboBox)
        'http://www.virtual-cd.net/2004/03/29/retrieving-domains-from-active-directory-using-adsi/
        Dim Domain As DirectoryEntry = Nothing
        Dim DomainNode As DirectoryEntry = Nothing
        Dim Domains As DirectoryEntries = Nothing
        Dim Path As String

        Try
            ' Get the domains this machine can see.
            Domain = New DirectoryEntry("WinNT:")

            ' Enumerate the domains.
            Domains = Domain.Children
            For Each DomainNode In Domains
                cmb.Items.Add(DomainNode.Path.ToString.Substring(8))
            Next
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the current Active Directory domain and the target of each of its trusts, all in upper
    ''' case. Nothing removes duplicates. On a machine that is not in a domain GetCurrentDomain
    ''' throws, and the catch leaves the combo unchanged.
    ''' </summary>
    Public Sub GetADDomains(ByVal cmb As ComboBox)
        'Based on sample at
        '    http://www.dreamincode.net/vbdotnetforums/showtopic3030.htm
        'And with info from
        '    http://msdn.microsoft.com/en-us/library/system.directoryservices.activedirectory.activedirectorytrusts_members.aspx

        Try
            Dim objDom As Domain = Domain.GetCurrentDomain
            cmb.Items.Add(UCase(objDom.Name))

            Dim objTrusts As TrustRelationshipInformationCollection = objDom.GetAllTrustRelationships

            For Each objTrust As TrustRelationshipInformation In objTrusts
                cmb.Items.Add(UCase(objTrust.TargetName))
            Next
        Catch ex As Exception

        End Try
    End Sub
    'Note SEE_MASK_INVOKEIDLIST(12) Or SEE_MASK_NOCLOSEPROCESS(64) Or SEE_MASK_FLAG_NO_UI(1024) = 1100


    Public Sub ShowProperties(ByRef FileName As String, ByRef OwnerhWnd As Integer)
        ' Opens the shell Properties dialog for FileName, owned by the window OwnerhWnd. The
        ' properties verb needs the INVOKEIDLIST mask, and NO_UI keeps the shell from showing its
        ' own error dialogs. Errors are passed over by On Error Resume Next.
        Dim SEI As SHELLEXECUTEINFO
        Dim lExecInfo As Integer
        On Error Resume Next
        'fill in the structure
        SEI.cbSize = Len(SEI)
        SEI.fMask = SEE_MASK_INVOKEIDLIST Or SEE_MASK_NOCLOSEPROCESS Or SEE_MASK_FLAG_NO_UI
        SEI.hwnd = OwnerhWnd
        SEI.lpVerb = "properties"
        SEI.lpFile = FileName
        SEI.lpParameters = vbNullChar
        SEI.lpDirectory = vbNullChar
        SEI.nShow = 0
        SEI.hInstApp = 0
        SEI.lpIDList = 0
        ' Perform the call

        lExecInfo = ShellExecuteEx(SEI)
    End Sub


    ''' <summary>
    ''' Asks Windows on Computer to restart, naming the current user in the reason text. On failure
    ''' it turns the Windows error code into a red status message; on success the status returns to
    ''' green "Ready".
    ''' </summary>
    Public Sub Reboot(ByVal Computer As String)
        Dim ret As Boolean
        Dim RebootReason As String
        On Error Resume Next
        ReportProgress("Rebooting Computer", Color.Black)
        RebootReason = "Remote Reboot Initiated by: " & Environment.UserName
        ' Arguments are the machine, the message, a 5-second timeout, closing applications without
        ' asking, and rebooting after the shutdown.
        ret = InitiateSystemShutdown(Computer, RebootReason, 5, True, True)
        If ret = False Then
            ' LastDllError is valid here because the Declare function set the last-error value.
            ' Codes 1115 and 53 get their own messages, and any other code is shown as a number.
            Select Case Err.LastDllError
                Case 1115
                    ReportProgress("A system shutdown is in progress.", Color.Red)
                    Exit Sub
                Case 53
                    ReportProgress("The network path was not found.", Color.Red)
                    Exit Sub
                Case Else
                    ReportProgress("Error : " & Err.LastDllError, Color.Red)
                    Exit Sub
            End Select
        End If
        ReportProgress("Ready", Color.Green)
    End Sub

    ''' <summary>
    ''' Blanks every user label before a lookup, so a field the next user lacks does not keep the
    ''' previous user's value.
    ''' </summary>
    Public Sub ClearUserLabels()
        On Error Resume Next
        Formx.lblLoginName.Text = ""
        Formx.lblFirstName.Text = ""
        Formx.lblLastName.Text = ""
        Formx.lblDisplayName.Text = ""
        Formx.lblJobTitle.Text = ""
        Formx.lblDivision.Text = ""
        Formx.lblDepartment.Text = ""
        Formx.lblManager.Text = ""
        Formx.lblPhoneNumber.Text = ""
        Formx.lblMobilePhoneNumber.Text = ""
        Formx.lblEmailAddress.Text = ""
        Formx.lblLastName.Text = ""
        Formx.lblAccountLocked.Text = ""
        Formx.lblAccountDisabled.Text = ""
        Formx.lblLastLogon.Text = ""
        Formx.lblProxyBypass.Text = ""
        Formx.lblProxyEnabled.Text = ""
        Formx.lblProxyServer.Text = ""
        Formx.Refresh()

    End Sub

    ''' <summary>
    ''' Label controls treat &amp; as a mnemonic marker and hide it, so each &amp; is doubled to
    ''' show literally: "R&amp;D" becomes "R&amp;&amp;D" and displays as R&amp;D. It must run once
    ''' per fill, since running it again would double the ampersands again; UserInfo clears the
    ''' labels first. Only these eight labels are handled.
    ''' </summary>
    Private Sub ReplaceAmps()
        On Error Resume Next
        With Formx
            If InStr(.lblLoginName.Text, "&") > 0 Then
                .lblLoginName.Text = ReplaceAmp(.lblLoginName.Text)
            End If
            If InStr(.lblFirstName.Text, "&") > 0 Then
                .lblFirstName.Text = ReplaceAmp(.lblFirstName.Text)
            End If
            If InStr(.lblLastName.Text, "&") > 0 Then
                .lblLastName.Text = ReplaceAmp(.lblLastName.Text)
            End If
            If InStr(.lblDisplayName.Text, "&") > 0 Then
                .lblDisplayName.Text = ReplaceAmp(.lblDisplayName.Text)
            End If
            If InStr(.lblJobTitle.Text, "&") > 0 Then
                .lblJobTitle.Text = ReplaceAmp(.lblJobTitle.Text)
            End If
            If InStr(.lblDivision.Text, "&") > 0 Then
                .lblDivision.Text = ReplaceAmp(.lblDivision.Text)
            End If
            If InStr(.lblDepartment.Text, "&") > 0 Then
                .lblDepartment.Text = ReplaceAmp(.lblDepartment.Text)
            End If
            If InStr(.lblManager.Text, "&") > 0 Then
                .lblManager.Text = ReplaceAmp(.lblManager.Text)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Doubles every ampersand in Inny: "A&amp;B&amp;C" gives "A&amp;&amp;B&amp;&amp;C".
    ''' </summary>
    Public Function ReplaceAmp(ByVal Inny As String) As String
        On Error Resume Next
        ReplaceAmp = Replace(Inny, "&", "&&")
        Exit Function
    End Function

    ''' <summary>
    ''' Sets a new password for DOMAIN\name or a bare name, unlocks the account and writes
    ''' pwdLastSet. An empty InputBox answer, Cancel included, skips SetPassword, but the unlock and
    ''' pwdLastSet change are still written.
    ''' </summary>
    Public Sub ResetPassword(ByVal LoginName As String)
        On Error Resume Next
        Dim DBCS As String
        Dim posn As String
        Dim binny As String
        Dim NP As String
        Dim Password As Object

        Formx.Cursor = Cursors.WaitCursor

        NP = InputBox("Please enter new password")

        ReportProgress("Resetting Password", Color.Black)
        ' posn is the 1-based position of the backslash, or 0. For "SALES\jsmith" (12 characters)
        ' posn is 6, so the right 6 characters give "jsmith" and the left 5 give "SALES". For
        ' "jsmith" posn is 0, the whole name is kept and the domain is empty. posn is a String, so
        ' the test compares text with "0" and the arithmetic converts it back to a number.
        posn = InStr(LoginName, "\")

        binny = Microsoft.VisualBasic.Right(LoginName, Microsoft.VisualBasic.Len(LoginName) - posn)

        If posn <> "0" Then
            DBCS = Microsoft.VisualBasic.Left(LoginName, posn - 1)
        Else
            DBCS = ""
        End If


        ' The object is late-bound, so SetPassword, IsAccountLocked, Put and SetInfo are resolved
        ' at run time. A member that does not exist fails only when its line runs, and On Error
        ' Resume Next then moves on.
        Password = GetObject("WinNT://" & DBCS & "/" & binny) ' gets the object’s ADSpath
        If NP <> "" Then Password.SetPassword(NP) ' sets the new password
        Password.IsAccountLocked = False
        'After much investiagating, it seems a "NOT FACT" that changing the password unexpires it.

        'It simply doesn’t.  The queries have been around for a long time.  Try “ADSIEDIT”.
        'Take a user and change his Expiration date.  Then “Force Password on next logon.
        'You will see that the Ex. Date changes.  Change the password via some other tool and
        'you will see that the Time is just canceled.

        'So how does MS change their password spokes?

        'Reset Password.

        'Set Attrib pwdLastSet to  =0  pwdLastSet 1st is expired, 0 is next logon reset.
        Password.Put("pwdLastSet", 0) 'sets PwdLastSet to "0" forcing a password change at next logon
        ' Property changes stay in the object's cache until SetInfo writes them to the directory.
        Password.SetInfo()
        Formx.Cursor = Cursors.Default
        ' Err still holds any error raised earlier in the routine, so this one test reports a
        ' failure of GetObject, SetPassword or SetInfo alike.
        If Err.Number <> 0 Then
            ReportProgress("Error resetting password : " & Err.Description, Color.Red)
        Else
            ReportProgress("Ready", Color.Green)
        End If
    End Sub

    ''' <summary>
    ''' Clears the disabled flag on the account named by LoginName, split as in ResetPassword, and
    ''' writes it with SetInfo. The status line shows the last error, if any.
    ''' </summary>
    Public Sub EnableAccount(ByVal LoginName As String)
        On Error Resume Next
        Dim DBCS As String
        Dim posn As String
        Dim binny As String
        Dim account As Object

        Formx.Cursor = Cursors.WaitCursor
        ReportProgress("Enabling account", Color.Black)
        posn = InStr(LoginName, "\")
        binny = Microsoft.VisualBasic.Right(LoginName, Microsoft.VisualBasic.Len(LoginName) - posn)
        If posn <> "0" Then
            DBCS = Microsoft.VisualBasic.Left(LoginName, posn - 1)
        Else
            DBCS = ""
        End If
        account = GetObject("WinNT://" & DBCS & "/" & binny)
        account.AccountDisabled = False
        account.SetInfo()
        Formx.Cursor = Cursors.Default
        If Err.Number <> 0 Then
            ReportProgress("Error enabling account : " & Err.Description, Color.Red)
        Else
            ReportProgress("Ready", Color.Green)
        End If

    End Sub

    ''' <summary>
    ''' Turns the main input areas on or off while a long routine runs. DoEvents lets the new state
    ''' paint before the caller blocks. Each routine that passes False must pass True on every exit
    ''' path, or the form stays locked.
    ''' </summary>
    Public Sub EnableFormx(ByVal Enable As Boolean)
        On Error Resume Next
        Formx.GroupBox1.Enabled = Enable
        Formx.TabControl1.Enabled = Enable
        Formx.MenuStrip1.Enabled = Enable
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows a user's details. It looks the account up by sAMAccountName under LDAP and, if nothing
    ''' is found, falls back to the WinNT provider. When a computer is entered and reachable it then
    ''' reads that computer's proxy settings and the user's mapped drives there. Labels are cleared
    ''' first and ampersands doubled last.
    ''' </summary>
    Public Sub UserInfo(ByVal LoginName As String)
        Dim DBCS As String
        Dim posn As String
        Dim binny As String
        Dim User As Object
        Dim DE As DirectoryServices.DirectoryEntry
        Dim DirSearch As DirectoryServices.DirectorySearcher
        Dim SearchResults As DirectoryServices.SearchResultCollection
        Dim i As Integer
        Dim DN As String
        Dim LastLogon As Date
        Dim objResult As DirectoryServices.SearchResult
        Dim AccountDisabled As Boolean
        Dim AccountLocked As Boolean
        On Error Resume Next

        Formx.Cursor = Cursors.WaitCursor
        ' Paired with EnableFormx(True) on the last line. With On Error Resume Next no error
        ' leaves the routine early, so the form is re-enabled.
        EnableFormx(False)
        ReportProgress("Fetching user details from Active Directory / NT4", Color.Black)
        ' Clearing first matters because on the LDAP path a missing attribute makes Item(...)(0)
        ' raise an error that Resume Next skips, leaving that label as it was.
        ClearUserLabels()

        posn = InStr(LoginName, "\")
        binny = Microsoft.VisualBasic.Right(LoginName, Microsoft.VisualBasic.Len(LoginName) - posn)
        If posn <> "0" Then
            DBCS = Microsoft.VisualBasic.Left(LoginName, posn - 1)
        Else
            DBCS = ""
        End If

        ' The search base is the domain named before the backslash. Computer accounts also have
        ' objectClass user, so objectCategory=person is what keeps them out of the results.
        DE = New DirectoryServices.DirectoryEntry("LDAP://" & DBCS)
        DirSearch = New DirectoryServices.DirectorySearcher(DE)
        DirSearch.Filter = "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & binny & "))"

        SearchResults = DirSearch.FindAll()
        ' No LDAP match sends the lookup to the WinNT provider, whose user object exposes the same
        ' fields as late-bound properties such as FirstName, Title and LastLogin.
        If SearchResults.Count = 0 Then
            User = GetObject("WinNT://" & DBCS & "/" & binny)

            With User
                Formx.lblLoginName.Text = LoginName
                Formx.lblFirstName.Text = .FirstName
                Formx.lblLastName.Text = .LastName
                Formx.lblDisplayName.Text = .FullName
                Formx.lblJobTitle.Text = .Title
                Formx.lblDivision.Text = .Division
                Formx.lblDepartment.Text = .Department
                Formx.lblManager.Text = .Manager
                Formx.lblEmailAddress.Text = .EmailAddress
                If Formx.lblEmailAddress.Text <> "" Then
                    Formx.lblEmailAddress.Cursor = Cursors.Hand
                Else
                    Formx.lblEmailAddress.Cursor = Cursors.Default
                End If
                Formx.lblLastLogon.Text = .LastLogin
                Formx.lblMobilePhoneNumber.Text = .TelephoneMobile
                Formx.lblPhoneNumber.Text = .TelephoneNumber

                ' CBool turns the late-bound value into a Boolean. True is shown red with a hand
                ' cursor and False black with the default cursor; the locked flag and the e-mail
                ' label follow the same pattern.
                AccountDisabled = CBool(User.AccountDisabled)
                Formx.lblAccountDisabled.Text = AccountDisabled.ToString
                If AccountDisabled = True Then
                    Formx.lblAccountDisabled.ForeColor = Color.Red
                    Formx.lblAccountDisabled.Cursor = Cursors.Hand
                Else
                    Formx.lblAccountDisabled.ForeColor = Color.Black
                    Formx.lblAccountDisabled.Cursor = Cursors.Default

                End If

                AccountLocked = CBool(User.IsAccountLocked)
                Formx.lblAccountLocked.Text = AccountLocked.ToString
                If AccountLocked = True Then
                    Formx.lblAccountLocked.ForeColor = Color.Red
                    Formx.lblAccountLocked.Cursor = Cursors.Hand
                Else
                    Formx.lblAccountLocked.ForeColor = Color.Black
                    Formx.lblAccountLocked.Cursor = Cursors.Default
                End If
            End With

        Else


            ' Each result overwrites the labels, so with several matches the last one is what
            ' remains shown.
            For Each objResult In SearchResults
                Formx.lblLoginName.Text = LoginName
                Formx.lblFirstName.Text = objResult.Properties.Item("GivenName")(0)
                Formx.lblLastName.Text = objResult.Properties.Item("SN")(0)
                Formx.lblDisplayName.Text = objResult.Properties.Item("displayName")(0)
                ' On this path the job-title label takes the description attribute, while the
                ' WinNT path uses Title.
                Formx.lblJobTitle.Text = objResult.Properties.Item("description")(0)
                Formx.lblDivision.Text = objResult.Properties.Item("division")(0)
                Formx.lblDepartment.Text = objResult.Properties.Item("department")(0)
                Formx.lblManager.Text = objResult.Properties.Item("manager")(0)
                Formx.lblPhoneNumber.Text = objResult.Properties.Item("TelephoneNumber")(0)
                Formx.lblMobilePhoneNumber.Text = objResult.Properties.Item("mobile")(0)
                Formx.lblEmailAddress.Text = objResult.Properties.Item("mail")(0)
                If Formx.lblEmailAddress.Text <> "" Then
                    Formx.lblEmailAddress.Cursor = Cursors.Hand
                Else
                    Formx.lblEmailAddress.Cursor = Cursors.Default
                End If
                ' lastLogon is a Windows file time, in 100-nanosecond ticks since 1601 UTC, and
                ' FromFileTime converts it to local time. Each domain controller keeps its own
                ' lastLogon, so the value is the one held by the controller that answered.
                LastLogon = Date.FromFileTime((objResult.Properties.Item("LastLogon")(0)))
                Formx.lblLastLogon.Text = LastLogon.ToShortDateString & " " & LastLogon.ToLongTimeString
                DN = objResult.Properties.Item("DistinguishedName")(0)

                ' Binding by distinguished name gives the ADSI user object, whose AccountDisabled
                ' and IsAccountLocked properties are read below.
                User = GetObject("LDAP://" & DN)

                AccountDisabled = CBool(User.AccountDisabled)
                Formx.lblAccountDisabled.Text = AccountDisabled.ToString
                If AccountDisabled = True Then
                    Formx.lblAccountDisabled.ForeColor = Color.Red
                    Formx.lblAccountDisabled.Cursor = Cursors.Hand
                Else
                    Formx.lblAccountDisabled.ForeColor = Color.Black
                    Formx.lblAccountDisabled.Cursor = Cursors.Default

                End If

                AccountLocked = CBool(User.IsAccountLocked)
                Formx.lblAccountLocked.Text = AccountLocked.ToString
                If AccountLocked = True Then
                    Formx.lblAccountLocked.ForeColor = Color.Red
                    Formx.lblAccountLocked.Cursor = Cursors.Hand
                Else
                    Formx.lblAccountLocked.ForeColor = Color.Black
                    Formx.lblAccountLocked.Cursor = Cursors.Default
                End If
            Next

        End If

        ' The proxy and mapped-drive checks need a reachable computer; an empty computer box or a
        ' red IP label skips them, the same two tests CheckLive makes.
        If Formx.txtComputer.Text.Length > 0 Then
            If Formx.lblIPAddress.ForeColor <> Color.Red Then
                ReportProgress("Checking users proxy settings", Color.Black)
                Application.DoEvents()
                CheckUsersProxySettings(Formx.txtComputer.Text)
                ReportProgress("Checking users mapped drives", Color.Black)
                Application.DoEvents()
                ' The name passed is the LoginName shown in lblLoginName, and GetUsersMappedDrives
                ' compares it with SID translations, so it must be in DOMAIN\name form to match.
                GetUsersMappedDrives(Formx.txtComputer.Text, Formx.lblLoginName.Text)
            End If
        End If
        ' Runs after all labels are filled, so each ampersand is doubled exactly once.
        ReplaceAmps()
        Formx.Cursor = Cursors.Default
        ReportProgress("Ready", Color.Green)

        EnableFormx(True)
    End Sub


    ''' <summary>
    ''' Lists the home drive and mapped network drives of Username's session on Computer by reading
    ''' HKEY_USERS through the remote registry. Only SIDs that have a Volatile Environment key and
    ''' whose translated account name matches Username, ignoring case, are read. Any exception ends
    ''' the scan without a message.
    ''' </summary>
    Private Sub GetUsersMappedDrives(ByVal Computer As String, ByVal Username As String)
        Formx.lvwMappedDrives.Items.Clear()
        Dim reg As Microsoft.Win32.RegistryKey = Nothing
        Dim reg2 As Microsoft.Win32.RegistryKey = Nothing
        Dim MD As MappedDrive
        Dim MDD As New ArrayList
        Dim ThisSID As String 'variable used for holding name of thi slevel sids
        Dim ThisSub As String 'holds each mapped drive letter in turn
        Dim MappedDriveHomeDrive As String 'Volatile Environment - variable used to hold Home Drive designation'
        Dim MappedDriveSharePath As String 'Volatile Environment - variable used to hold Shared Home Path'
        Dim LogonServer As String 'Volatile Environment - variable used to hold Logon Server'
        Dim MappedDriveLetter As String 'Network Drive Letter under sub Network'
        Dim MappedDrivePath As String 'Network drive letter Remote Path'
        Dim MSubKeys As String 'Sub Keys under each sid - used to check if Network key exists
        Dim lvi As ListViewItem 'subitem for listview

        Try 'Opens Remote Registry
            reg = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
            reg = reg.OpenSubKey("", False)
            If Not reg Is Nothing Then

                For Each ThisSID In reg.GetSubKeyNames 'Loops through all level 1 keys
                    If RegistryKeyExists(Computer, ThisSID & "\Volatile Environment") Then 'only process sids which have Volatile env key
                        If LCase(AccountFromSID(ThisSID)) = LCase(Username) Then 'check to see if sub key sid matches the current user
                            ''''''''''''''''''''Start HOMESHARE''''''''''''''''''''''''''''''''''''''''''''''''
                            MappedDriveHomeDrive = GetString(Computer, Microsoft.Win32.RegistryHive.Users, ThisSID & "\Volatile Environment", "HOMEDRIVE", False) 'get definition
                            ' HOMEDRIVE holds a value like "H:", so only "H" is kept; the network
                            ' subkeys read below are already named by the letter alone.
                            MD.Letter = MappedDriveHomeDrive.ToString.Substring(0, 1) 'only use the first character
                            MappedDriveSharePath = GetString(Computer, Microsoft.Win32.RegistryHive.Users, ThisSID & "\Volatile Environment", "HOMESHARE", False) 'Registry query
                            MD.Path = MappedDriveSharePath
                            LogonServer = GetString(Computer, Microsoft.Win32.RegistryHive.Users, ThisSID & "\Volatile Environment", "LOGONSERVER", False) 'Registry query
                            Formx.lblLogonServer.Text = LogonServer ' write value to screen 
                            MDD.Add(MD) 'adds string to array

                            ''''''''''''''''''''End HOMESHARE: adds HOME drive''''''''''''''''''''''''''''''''''''''''''''''''

                            ''''''''''''''''''''Start NETWORK: Adds more mapped drives'''''''''''''''''''''''''''''''''
                            ''Remote drives such as the IT Share are added to the list here. 
                            ''normally, thses items reside within the HKEY_CURRENT_USER portion of the active directory,
                            ''but while summary information is fine for the workstation itself, for more information about other users, we must
                            ''revert to viewing the information in the HKEY_USERS hive. In this case, however, we want to analyse the []\Network registry key.

                            reg2 = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
                            reg2 = reg2.OpenSubKey(ThisSID & "\Network", False) 'Opens the network subkey which might not exist.
                            If Not reg2 Is Nothing Then ' if it exists...
                                ' Each subkey under Network is a drive letter such as "P", and its
                                ' RemotePath value is the path that letter maps to.
                                For Each MSubKeys In reg2.GetSubKeyNames() 'loop through all sub keys
                                    MappedDriveLetter = MSubKeys 'assigns variable to subkey
                                    MD.Letter = MappedDriveLetter 'writes letter to structure
                                    MappedDrivePath = GetString(Computer, Microsoft.Win32.RegistryHive.Users, ThisSID & "\Network\" & MappedDriveLetter, "RemotePath", False) 'registry query the remotepath value
                                    MD.Path = MappedDrivePath
                                    MDD.Add(MD)
                                Next

                            End If


                            ' MDD holds the home drive and then the network drives; the list view
                            ' is filled from it, and the columns are resized once after the last
                            ' row.
                            Dim MDC As MappedDrive
                            For Each MDC In MDD
                                MD = MDC
                                lvi = Formx.lvwMappedDrives.Items.Add(UCase(MD.Letter)) 'writes mapped drive letter
                                lvi.SubItems.Add(MD.Path) 'writes mapped drive path

                            Next
                            Formx.lvwMappedDrives.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent) 'resize list


                        End If
                    End If
                Next
            End If
        Catch ex As Exception 'Exception if issues with either reg query - never know if a key may not exist. 
        Finally
            If reg IsNot Nothing Then
                reg.Close()
            End If
            If reg2 IsNot Nothing Then
                reg2.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Opens its own remote HKEY_USERS connection, tries Key read-only, and closes whatever it
    ''' opened. An exception such as an unreachable registry falls through to the end of the
    ''' function, which then gives the default False.
    ''' </summary>
    Private Function RegistryKeyExists(ByVal Computer As String, ByVal Key As String) As Boolean
        Dim reg As Microsoft.Win32.RegistryKey = Nothing

        Try
            reg = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
            reg = reg.OpenSubKey(Key, False)
            If Not reg Is Nothing Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception

        Finally
            If reg IsNot Nothing Then
                reg.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Translates a SID string, here a key name under HKEY_USERS, into DOMAIN\name. A key name that
    ''' is not a valid SID makes the constructor throw, and a SID that cannot be resolved makes
    ''' Translate throw; both give "".
    ''' </summary>
    Private Function AccountFromSID(ByVal sSid As String) As String
        Dim account As String = ""
        Try
            Dim sclass_Username As New System.Security.Principal.SecurityIdentifier(sSid)
            Dim account1 As String = sclass_Username.Translate(GetType(System.Security.Principal.NTAccount)).ToString()
            account = account1

        Catch ex As Exception

        End Try
        Return account
    End Function

    ''' <summary>
    ''' Reads every IP-enabled adapter of Computer from WMI into netarray, adds the switch details
    ''' stored in the NetworkAdapters table for the same MAC and computer, and lists the adapter
    ''' descriptions in cmbNetAdapt. If the IP label is red or the computer box is empty it returns
    ''' at once, re-enabling the form.
    ''' </summary>
    Public Sub NetAdapters(ByVal Computer As String)
        ' The combo is cleared before the early exits, so an unreachable computer leaves it empty.
        Formx.cmbNetAdapt.Items.Clear()
        On Error Resume Next
        EnableFormx(False)
        Application.DoEvents()
        If Formx.lblIPAddress.ForeColor = Color.Red Then EnableFormx(True) : Exit Sub
        If Formx.txtComputer.Text = "" Then EnableFormx(True) : Exit Sub
        Dim netMac As String
        Dim WMIPath As String
        Dim i As Integer
        Dim h As Integer
        Dim count As Integer
        Dim j As Integer
        Dim k As Integer

        Formx.Cursor = Cursors.WaitCursor
        ReportProgress("Connecting to WMI for network adapter information", Color.Black)
        Application.DoEvents()
        WMIPath = "\\" & Computer & "\root\cimv2:Win32_NetworkAdapterConfiguration"

        Dim objClass As New ManagementClass(WMIPath)
        Dim objPC As ManagementObject = Nothing
        Dim intCount As Integer = 0


        i = 0
        ReportProgress("Obtaining network adapter information.", Color.Black)
        Application.DoEvents()


        ' 101 slots, indices 0 to 100; intCount counts the filled ones.
        ReDim netarray(100)
        For Each objPC In objClass.GetInstances
            Application.DoEvents()

            ' Only adapters with IP enabled are stored, so netarray and the combo skip the others.
            If objPC("IPEnabled") = True Then
                netarray(intCount).netHostname = objPC("DNSHostName").ToString ' PC Hostname, like "WS083"
                If objPC("DNSDomain") IsNot DBNull.Value Then netarray(intCount).netDNS = objPC("DNSDomain").ToString ' DNS Domainname, like "contoso.com"
                If objPC("Description") IsNot DBNull.Value Then netarray(intCount).netDescription = objPC("Description").ToString ' Name of NIC
                If objPC("MACAddress") IsNot DBNull.Value Then netarray(intCount).netMAC = objPC("MACAddress").ToString ' MAC Address of WLAN NIC
                If objPC("DHCPEnabled") IsNot DBNull.Value Then netarray(intCount).netDHCP = objPC("DHCPEnabled").ToString ' DHCP boolean True or False



                'IP
                For i = LBound(objPC("IPAddress")) To UBound(objPC("IPAddress"))
                    ' Each address is followed by " ; "; the separator after the last one is cut
                    ' off further down.
                    netarray(intCount).netIP += objPC("IPAddress")(i) & " ; "
                Next i

                'Subnet
                For i = LBound(objPC("IPSubnet")) To UBound(objPC("IPSubnet"))
                    netarray(intCount).netSubnet += objPC("IPSubnet")(i) & " ; "
                Next i

                'Gateway
                For i = LBound(objPC("DefaultIPGateway")) To UBound(objPC("DefaultIPGateway"))
                    netarray(intCount).netGateway += objPC("DefaultIPGateway")(i) & " ; "
                Next i
                'DHCP Server
                If objPC("DHCPServer") IsNot DBNull.Value Then netarray(intCount).netDHCPServer = CStr(objPC("DHCPServer"))

                'DNS Servers
                For i = LBound(objPC("DNSServerSearchOrder")) To UBound(objPC("DNSServerSearchOrder"))
                    netarray(intCount).netDNSServer += objPC("DNSServerSearchOrder")(i) & " ; "
                Next i

                'WINS
                If objPC("WINSPrimaryServer") IsNot DBNull.Value Then netarray(intCount).netWINS1 = objPC("WINSPrimaryServer").ToString
                If objPC("WINSSecondaryServer") IsNot DBNull.Value Then netarray(intCount).netWINS2 = objPC("WINSSecondaryServer").ToString


                netarray(intCount).netIP = Left(netarray(intCount).netIP, Len(netarray(intCount).netIP) - 3)
                netarray(intCount).netSubnet = Left(netarray(intCount).netSubnet, Len(netarray(intCount).netSubnet) - 3)
                netarray(intCount).netGateway = Left(netarray(intCount).netGateway, Len(netarray(intCount).netGateway) - 3)
                netarray(intCount).netDNSServer = Left(netarray(intCount).netDNSServer, Len(netarray(intCount).netDNSServer) - 3)
                ' Four separate queries read the switch IP, switch name, switch port and VLAN from
                ' the row matching this adapter's MAC and the name typed in txtComputer, not the
                ' Computer argument.
                netarray(intCount).NetSwitchIP = GetSQLField("Select SwitchIP from NetworkAdapters where MACAddress= '" & DoubleQuoteIt(netarray(intCount).netMAC) & "' and computer = '" & DoubleQuoteIt(Formx.txtComputer.Text) & "'") 'From SQL DB - Need code in Formx itself for network device settings if they have not been added (not currently possible)
                netarray(intCount).NetSwitchName = GetSQLField("Select SwitchName from NetworkAdapters where MACAddress= '" & DoubleQuoteIt(netarray(intCount).netMAC) & "' and computer = '" & DoubleQuoteIt(Formx.txtComputer.Text) & "'") 'As no method of collecting the required information is present in WMI, this has to be done through an external utility (Radware's IPFabric)
                netarray(intCount).NetSwitchPort = GetSQLField("Select SwitchPort from NetworkAdapters where MACAddress= '" & DoubleQuoteIt(netarray(intCount).netMAC) & "' and computer = '" & DoubleQuoteIt(Formx.txtComputer.Text) & "'") 'call to SQL to obtain value
                netarray(intCount).VLAN = GetSQLField("Select VLAN from NetworkAdapters where MACAddress= '" & DoubleQuoteIt(netarray(intCount).netMAC) & "' and computer = '" & DoubleQuoteIt(Formx.txtComputer.Text) & "'") 'call to SQL to obtain value
                ' Raised only for IP-enabled adapters, so it is always the next free slot and,
                ' after the loop, the number of adapters stored.
                intCount += 1
            End If
        Next
        If objPC IsNot Nothing Then objPC.Dispose()
        If objClass IsNot Nothing Then objClass.Dispose()

        'insert into combo box

        For j = 0 To intCount - 1
            Formx.cmbNetAdapt.Items.Add(netarray(j).netDescription)
            Application.DoEvents()
        Next

        ' Selects the first adapter's text. With no IP-enabled adapter the combo is empty, and
        ' Items(0) raises an error that On Error Resume Next passes over.
        Formx.cmbNetAdapt.Text = Formx.cmbNetAdapt.Items(0).ToString

        Formx.Cursor = Cursors.Default

        ReportProgress("Ready", Color.Green)
        EnableFormx(True)
    End Sub
    ''' <summary>
    ''' Fills lvwPrinters for Computer. When the IP label is red the list comes from the Printers
    ''' column of the stored Asset row; otherwise it is read live from Win32_Printer over WMI. The
    ''' list is hidden and its updates batched while it fills, and each exit path restores it, the
    ''' cursor and the form.
    ''' </summary>
    Public Sub GetPrinters(ByVal Computer As String)
        EnableFormx(False)
        Formx.lvwPrinters.BeginUpdate()
        Formx.lvwPrinters.Visible = False
        Formx.Cursor = Cursors.WaitCursor
        Formx.lvwPrinters.Items.Clear()
        Dim PrinterLV As ListViewItem
        Dim z As Integer
        Dim QueryResults As Object
        Dim ComputerObject As Object
        Dim ComputerObjects As Object
        Dim PString() As String
        Dim lvi As ListViewItem
        Dim i As Integer

        If Formx.lblIPAddress.ForeColor = Color.Red Then
            ReportProgress("Loading printer details from database", Color.Black)
            ' The shared SQLSelect is set for RSTAsset and then given back its saved value, so a
            ' query that other code left there survives this call.
            OldSelect = SQLSelect
            SQLSelect = "select * from asset WHERE (Computer = '" & DoubleQuoteIt(Formx.txtComputer.Text) & "')"
            RSTAsset()
            myDataReader.Read()
            ' Printers holds a name and a second value alternately, separated by "¬". The & ""
            ' turns a database null into an empty string before Split.
            PString = Split(myDataReader.Item("Printers") & "", "¬")
            SQLSelect = OldSelect
            Try
                ' Values are read two at a time: "P1¬A¬P2¬B" gives rows P1/A and P2/B. With an odd
                ' count PString(i + 1) is out of range on the last pass; the exception ends the
                ' loop after that row was added without its second column.
                For i = 0 To UBound(PString) Step 2
                    lvi = Formx.lvwPrinters.Items.Add(PString(i))
                    lvi.SubItems.Add(PString(i + 1))
                Next
            Catch ex As Exception

            End Try
            
        Else
            ReportProgress("Connecting to WMI", Color.Black)

            Try
                ' Late-bound WMI moniker with impersonation, so the query runs with the caller's
                ' credentials on the remote machine.
                ComputerObject = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & Computer & "\root\cimv2")

                QueryResults = ComputerObject.ExecQuery("Select * From Win32_Printer")
                For Each ComputerObjects In QueryResults
                    PrinterLV = Formx.lvwPrinters.Items.Add(ComputerObjects.Caption)

                    ' Six empty subitems are added first so columns 1 to 6 can be set by index,
                    ' and a property that is skipped leaves its column empty.
                    For z = 1 To 6
                        PrinterLV.SubItems.Add("")
                    Next

                    If ComputerObjects.DriverName IsNot DBNull.Value Then PrinterLV.SubItems(1).Text = ComputerObjects.DriverName
                    If ComputerObjects.Description IsNot DBNull.Value Then PrinterLV.SubItems(2).Text = ComputerObjects.Description
                    If ComputerObjects.Location IsNot DBNull.Value Then PrinterLV.SubItems(3).Text = ComputerObjects.Location
                    If ComputerObjects.PortName IsNot DBNull.Value Then PrinterLV.SubItems(4).Text = ComputerObjects.PortName
                    If ComputerObjects.HorizontalResolution IsNot DBNull.Value Then PrinterLV.SubItems(5).Text = ComputerObjects.HorizontalResolution
                    If ComputerObjects.VerticalResolution IsNot DBNull.Value Then PrinterLV.SubItems(6).Text = ComputerObjects.VerticalResolution

                Next
            Catch ex As Exception
                ' The catch path repeats the clean-up of the normal end but leaves the red error
                ' on the status line instead of "Ready".
                ReportProgress("Error enumerating printers: " & Err.Description, Color.Red)
                Formx.lvwPrinters.EndUpdate()

                Formx.lvwPrinters.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                Formx.lvwPrinters.Visible = True
                Formx.Cursor = Cursors.Default
                EnableFormx(True)
                Exit Sub
            End Try
        End If
        Formx.lvwPrinters.EndUpdate()

        Formx.lvwPrinters.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Formx.lvwPrinters.Visible = True
        Formx.Cursor = Cursors.Default
        ReportProgress("Ready", Color.Green)
        EnableFormx(True)

    End Sub
    ''' <summary>
    ''' Fills LV from a packed software list: records are separated by "^" and each has six fields
    ''' separated by "§". A record whose first field is empty, such as the piece after a trailing
    ''' "^", is skipped. A record with fewer than six fields raises an out-of-range error that
    ''' Resume Next passes over, leaving its missing columns out. The list is then sorted ascending
    ''' by its first column.
    ''' </summary>
    Public Sub SplitSoftware(ByVal LV As ListView, ByVal Software As String)
        Dim i As Integer
        Dim ssoftware() As String
        Dim lvi As ListViewItem
        Dim item() As String


        On Error Resume Next
        LV.BeginUpdate()
        ssoftware = Split(Software, "^")

        For i = 0 To UBound(ssoftware)
            item = Split(ssoftware(i), "§")
            If (item(0) <> "") Then

                lvi = LV.Items.Add(item(0))
                lvi.SubItems.Add(item(1))
                lvi.SubItems.Add(item(2))
                lvi.SubItems.Add(item(3))
                lvi.SubItems.Add(item(4))
                lvi.SubItems.Add(item(5))
            End If
        Next
        LV.EndUpdate()
        LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        LV.Sorting = SortOrder.Ascending
        LV.Sort()
        LV.Visible = True

    End Sub

    ''' <summary>
    ''' Returns the part after "~" in a DriveHistory key: "PC01~C" gives "C". A string with no
    ''' tilde, or with more than one, comes back unchanged.
    ''' </summary>
    Private Function SplitAtTilde(ByVal InString As String) As String 'used to remove computername from drive 
        Dim strArr() As String
        Dim outstring As String


        outstring = InString
        Try

            strArr = Split(InString, "~")
            If strArr.Length = 2 Then outstring = strArr(1)
        Catch ex As Exception

        End Try

        Return outstring


    End Function

    ''' <summary>
    ''' Lists the DriveHistory rows of Computer in LV. The first column shows only the drive letter
    ''' cut from the computer~letter key, and the full key is kept in Tag so the item can be matched
    ''' back to its row. The reader is closed in Finally on every path.
    ''' </summary>
    Public Sub GetDriveInfo(ByVal Computer As String, ByVal LV As ListView)
        Dim sr As SqlClient.SqlDataReader = Nothing
        Try
            LV.Items.Clear()
            LV.BeginUpdate()
            sr = GetSQLDataReader("Select * from DriveHistory WHERE DriveComputer ='" & DoubleQuoteIt(Computer) & "'")
            If SafeDataReader(sr) Then

                While sr.Read
                    Dim lvi As ListViewItem


                    lvi = LV.Items.Add(SplitAtTilde(sr("DiskComputer")))
                    ' Eight columns in all: seven empty subitems are added so each can then be set
                    ' by index.
                    For z = 1 To 7
                        lvi.SubItems.Add("")
                    Next
                    lvi.SubItems(1).Text = SafeDataItem(sr, "Description")
                    lvi.SubItems(2).Text = SafeDataItem(sr, "Size")
                    lvi.SubItems(3).Text = SafeDataItem(sr, "Free")
                    lvi.SubItems(4).Text = SafeDataItem(sr, "VolumeName")
                    lvi.SubItems(5).Text = SafeDataItem(sr, "FileSystem")
                    lvi.SubItems(6).Text = SafeDataItem(sr, "SerialNumber")
                    lvi.Tag = ""
                    lvi.Tag = SafeDataItem(sr, "DiskComputer")
                    lvi.SubItems(7).Text = SafeDataItem(sr, "BitlockerStatus")

                End While
            End If
            LV.EndUpdate()
            LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            LV.Visible = True
        Catch ex As Exception
            ReportProgress("GetDriveInfo : " & Err.Description, Color.Red)
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads every logical disk of Computer through WMI and writes its size and free space in MB to
    ''' DriveHistory, updating the row keyed computer~letter or inserting one. Network drives are
    ''' skipped. BitLocker state is written last, after all rows exist, because that step only
    ''' updates rows already there.
    ''' </summary>
    Public Sub UpdateWMIDriveInfo(ByVal Computer As String)
        ' this code originally from the excellent http://www.freevbcode.com/ShowCode.Asp?ID=733 - recoded to make it faster.
        On Error Resume Next
        'Lovely piece of code that obtains info from mapped drives etc as well as giving people the option to find out 
        'if bitlocker is turned on for the windows drive.
        Dim strCaption, strComputer, strDriveID, strFile, strSizeMachine As String
        Dim dblFreeSpaceMachine, dblSizeMachine As Double
        Dim strVolumeNameMachine, strFileSystem As String
        Dim dblFreeSpaceMachineMB, dblSizeMachineGB As Double
        Dim strSerialNumber As String

        Dim sql As New System.Text.StringBuilder

        Dim objWmiServiceLocal As System.Management.ManagementClass
        Dim colLogicalDisksLocal As System.Management.ManagementObjectCollection
        Dim objLogicalDiskLocal As System.Management.ManagementObject
        Dim strDescriptionLocal As String

        Dim StrD As String

        '--------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------
        objWmiServiceLocal = New System.Management.ManagementClass("\\" & Computer & "\root\cimv2" & ":" & "Win32_LogicalDisk")
        colLogicalDisksLocal = objWmiServiceLocal.GetInstances()
        objLogicalDiskLocal = Nothing

        ' Every field is reset at the start of each disk, so a value that fails to read and is
        ' passed over by Resume Next cannot carry over from the previous disk.
        For Each objLogicalDiskLocal In colLogicalDisksLocal
            StrD = ""
            strCaption = ""
            strDriveID = ""
            strSizeMachine = ""
            dblFreeSpaceMachine = 0
            dblSizeMachine = 0
            strVolumeNameMachine = ""
            strFileSystem = ""
            dblFreeSpaceMachineMB = 0
            dblSizeMachineGB = 0
            strSerialNumber = ""
            strDescriptionLocal = ""

            strCaption = objLogicalDiskLocal.Item("Caption")
            ' Caption is like "C:", so drive C on PC01 gets the key "PC01~C"; GetDriveInfo,
            ' ReportDiskHist and the BitLocker updates all build or read this same form.
            strDriveID = Computer & "~" & strCaption.Substring(0, 1)
            If objLogicalDiskLocal.Item("Description") <> "Network Connection" Then
                If objLogicalDiskLocal.Item("size") > 0 Then
                    ' Bytes become whole MB: 10,737,418,240 bytes / 1024 / 1024 = 10240. A size or
                    ' free space of zero stays 0.
                    dblSizeMachine = Int(objLogicalDiskLocal.Item("size") / 1024 / 1024)
                End If
                If objLogicalDiskLocal.Item("freespace") > 0 Then
                    dblFreeSpaceMachine = Int(objLogicalDiskLocal.Item("freespace") / 1024 / 1024)
                End If
                strVolumeNameMachine = objLogicalDiskLocal.Item("volumename")
                strFileSystem = objLogicalDiskLocal.Item("FileSystem")
                strSerialNumber = objLogicalDiskLocal.Item("volumeserialnumber")
                strDescriptionLocal = objLogicalDiskLocal.Item("Description")
                ' Only a count of exactly 1 takes the UPDATE branch; any other count inserts a new
                ' row. UpdateDriveHistory runs only on the UPDATE branch, with the drive letter
                ' and the free MB.
                If GetSQLField("SELECT COUNT(DiskComputer) FROM DriveHistory WHERE (DiskComputer = '" & DoubleQuoteIt(strDriveID) & "')") = 1 Then
                    sql.Length = 0
                    ' Numbers are written inside quotes like the text values, and text values go
                    ' through DoubleQuoteIt.
                    sql.Append("UPDATE DriveHistory SET [Size] = '" & dblSizeMachine)
                    sql.Append("',[Free] = '" & dblFreeSpaceMachine)
                    sql.Append("',[VolumeName] = '" & DoubleQuoteIt(strVolumeNameMachine))
                    sql.Append("',[FileSystem] = '" & DoubleQuoteIt(strFileSystem))
                    sql.Append("',[SerialNumber] = '" & DoubleQuoteIt(strSerialNumber))
                    sql.Append("',[Description] = '" & DoubleQuoteIt(strDescriptionLocal))
                    sql.Append("' WHERE [DiskComputer] ='" & DoubleQuoteIt(strDriveID) & "'")
                    SingleCommand(sql.ToString)
                    UpdateDriveHistory(Computer, strCaption.Substring(0, 1), dblFreeSpaceMachine)
                Else
                    sql.Length = 0
                    sql.Append("INSERT INTO DriveHistory ([DiskComputer],[DriveComputer],[Size],[Free],[VolumeName],[FileSystem],[SerialNumber],[Description]) VALUES ('")
                    sql.Append(DoubleQuoteIt(strDriveID) & "','")
                    sql.Append(DoubleQuoteIt(Computer) & "','")
                    sql.Append(dblSizeMachine & "','")
                    sql.Append(dblFreeSpaceMachine & "','")
                    sql.Append(DoubleQuoteIt(strVolumeNameMachine) & "','")
                    sql.Append(DoubleQuoteIt(strFileSystem) & "','")
                    sql.Append(DoubleQuoteIt(strSerialNumber) & "','")
                    sql.Append(DoubleQuoteIt(strDescriptionLocal) & "')")
                    SingleCommand(sql.ToString)
                End If
            End If
        Next
        '--------------------------------------------------------------------------------------
        '--------------------------------------------------------------------------------------

        UpdateBitlockerStatus(Computer) 'runs function to obtain bitlocker info

        If objLogicalDiskLocal IsNot Nothing Then objLogicalDiskLocal.Dispose()
        If objWmiServiceLocal IsNot Nothing Then objWmiServiceLocal.Dispose()
        objLogicalDiskLocal = Nothing
        objWmiServiceLocal = Nothing

        sql.Length = 0
        sql = Nothing
    End Sub


    ''' <summary>
    ''' Writes BitLocker state for Computer's drives. When BitLockerCapable finds at least one
    ''' encryptable volume, each volume's state is written by GetBitlockerStatus; otherwise every
    ''' DriveHistory row of the computer is set to "Not Capable". Exceptions are ignored.
    ''' </summary>
    Private Sub UpdateBitlockerStatus(ByVal Computer As String)
        'only works on Vista or higher
        Try
            ' BitLockerCapable opens the same namespace and runs the same query that
            ' GetBitlockerStatus then repeats to read the values.
            If BitLockerCapable(Computer) = True Then GetBitlockerStatus(Computer) Else SingleCommand("update drivehistory set BitlockerStatus='Not Capable' where DriveComputer='" & DoubleQuoteIt(Computer) & "'")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the MicrosoftVolumeEncryption namespace with packet privacy and impersonation.
    ''' For each Win32_EncryptableVolume it calls GetConversionStatus and writes a text for the
    ''' conversion state to that drive's DriveHistory row. It returns the collected array, or
    ''' Nothing when no volume was read or an exception occurred. An exception whose message is
    ''' exactly "Invalid namespace " is ignored; any other is shown in a message box.
    ''' </summary>
    Private Function GetBitlockerStatus(ByVal Computer As String) As Object
        'Retrives Bitlocker values on windows drives if available - does not check or install Bitlocker!
        ' based on but significantly modified from a published sample script on calling the BitLocker WMI provider methods
        'No Bitlocker - you get an error that you're not even using Vista on the server,
        'Vista with Bitlocker off gets bitlocker status info
        'Vista with Bitlocker on gets bitlocker status info
        '"Mock" test clients are actually all Vista with bitlocker off!

        Dim ConversionStatus As Object
        Dim objOutParams As ManagementBaseObject
        Dim Bitlock As ManagementObject
        Dim bLockStatus() As BitLockerStatus = Nothing
        Dim bLStatus As BitLockerStatus
        Dim Bitscope As System.Management.ManagementScope = Nothing
        Dim BitObj As ManagementObject = Nothing
        Dim Bitquery As ObjectQuery
        Dim Bitsearch As ManagementObjectSearcher
        Dim Bitobjects As ManagementObjectCollection
        Dim sql As String

        Dim connection As New ConnectionOptions()
        connection.Authentication = AuthenticationLevel.PacketPrivacy
        connection.Impersonation = ImpersonationLevel.Impersonate


        Bitsearch = Nothing
        Bitobjects = Nothing

        Try
            'The following wmiscope and bitquery are pretty much guessed as I don't actually have bitlocker running anywhere.
            Bitscope = New ManagementScope("\\" & Computer & "\Root\CIMV2\Security\MicrosoftVolumeEncryption", connection)
            Bitscope.Connect()
            Bitquery = New ObjectQuery("Select * from Win32_EncryptableVolume")
            Bitsearch = New ManagementObjectSearcher(Bitscope, Bitquery)
            Bitobjects = Bitsearch.Get()

            For Each Bitlock In Bitobjects
                ' The array grows by one per volume: ReDim Preserve to the current Length adds a
                ' slot at index Length - 1 of the new array, which the lines below fill.
                If bLockStatus Is Nothing Then
                    ReDim bLockStatus(0)
                Else
                    ReDim Preserve bLockStatus(bLockStatus.Length) 'this increases the size of the previously existing array

                End If
                ' "C:" becomes "C", so Computer & "~" & letter matches the DriveHistory key.
                bLockStatus(bLockStatus.Length - 1).DriveLetter = Replace(Bitlock("DriveLetter"), ":", "") 'this adds drives into the previously existing array
                bLockStatus(bLockStatus.Length - 1).ProtectionStatus = Bitlock("ProtectionStatus") 'status regarding if bitlocker is on (0) or off (1)


                objOutParams = Bitlock.InvokeMethod("GetConversionStatus", Nothing, Nothing) 'extracts bitlocker details for each drive WMI:Volume reports status


                Console.WriteLine("Out parameters:")
                ' Values 0 to 5 each map to a fixed status text; any other value leaves the column
                ' as it was.
                ConversionStatus = objOutParams("ConversionStatus") 'converts status into 0 to 5 decode in next few lines
                If ConversionStatus = 0 Then 'turns value into definition then writes to DB
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Not Enrypted' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                ElseIf ConversionStatus = 1 Then
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Enrypted' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                ElseIf ConversionStatus = 2 Then
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Encryption in progress' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                ElseIf ConversionStatus = 3 Then
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Decryption in progress' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                ElseIf ConversionStatus = 4 Then
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Encryption paused' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                ElseIf ConversionStatus = 5 Then
                    SingleCommand("Update DriveHistory set BitlockerStatus = 'Decryption paused' where DiskComputer = '" & DoubleQuoteIt(Computer & "~" & bLockStatus(bLockStatus.Length - 1).DriveLetter) & "'")
                End If
                bLockStatus(bLockStatus.Length - 1).ConversionPercent = objOutParams("EncryptionPercentage")
            Next

            Return bLockStatus
        Catch ex As Exception
            If ex.Message = "Invalid namespace " Then
            Else
                MsgBox(ex.Message)
            End If
        Finally
            If BitObj IsNot Nothing Then BitObj.Dispose()
            If Bitsearch IsNot Nothing Then Bitsearch.Dispose()
            If Bitobjects IsNot Nothing Then Bitobjects.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the History column of Computer's DriveHistory row for the drive whose letter starts
    ''' Disk, and opens it in a new, visible Excel workbook, one row per history entry with
    ''' computer, drive, the Size passed in, date and free space. Excel is driven through late-bound
    ''' COM, so it must be installed; errors are passed over by Resume Next.
    ''' </summary>
    Public Sub ReportDiskHist(ByVal Computer As String, ByVal Disk As String, ByVal Size As String)
        Dim msg As String
        Dim myDate As Date
        Dim myFreeSpace As Integer
        Dim mySplit() As String
        Dim temp As String
        Dim objWB As Object
        Dim objWS As Object
        Dim objXL As Object
        Dim i As Integer
        Dim myDateArray() As String
        On Error Resume Next

        Formx.Cursor = Cursors.WaitCursor

        ' SQLSelect is saved here and put back only after the workbook is built.
        OldSelect = SQLSelect
        SQLSelect = "Select * from DriveHistory WHERE DiskComputer = '" & DoubleQuoteIt(Computer & "~" & Microsoft.VisualBasic.Left(Disk, 1)) & "'"
        RSTAsset()
        myDataReader.Read()
        msg = myDataReader("DiskComputer")
        msg = Microsoft.VisualBasic.Left(Disk, 1) & ":"
        ' History is "^"-separated entries of "date,free". The "^" put in front gives an empty
        ' first element, so entry i from 1 goes to row i + 1. "A,500^B,450" gives rows for A and B,
        ' where A and B are dates CDate can read.
        mySplit = Split("^" & myDataReader("History"), "^")

        ReportProgress("Generating Disk History - Please Wait", Color.Black)

        objXL = CreateObject("Excel.application")
        objWB = objXL.Workbooks.Add
        objWS = objWB.Worksheets.Item(1)
        objWS.Cells(1, 1).Value = "Computer"
        objWS.Cells(1, 2).Value = "Drive"
        objWS.Cells(1, 3).Value = "Size"
        objWS.Cells(1, 4).Value = "Date"
        objWS.Cells(1, 5).Value = "Free Space"

        For i = 1 To UBound(mySplit)
            If mySplit(i).Length > 0 Then
                ' The Computer column takes txtComputer.Text rather than the Computer argument.
                objWS.Cells(i + 1, 1).Value = Formx.txtComputer.Text
                objWS.Cells(i + 1, 2).Value = msg
                objWS.Cells(i + 1, 3).Value = Size


                myDateArray = Split(mySplit(i), ",")
                ' CDate reads the date text in the current culture's format, and CInt reads the
                ' free space.
                myDate = CDate(myDateArray(0))
                myFreeSpace = CInt(myDateArray(1))
                objWS.Cells(i + 1, 4).Value = myDate
                objWS.Cells(i + 1, 5).Value = myFreeSpace

            End If
        Next
        objWS.Columns().autofit()
        ' With DisplayAlerts off Excel does not prompt when the workbook is later closed without
        ' saving; Visible hands the workbook to the user, and the references below are dropped
        ' without closing Excel.
        objXL.displayalerts = False
        objXL.Visible = True

        SQLSelect = OldSelect
        objXL = Nothing
        objWB = Nothing
        objWS = Nothing

        ' Green "Ready" is set only if nothing turned the status red while the report ran.
        If Formx.ToolStripStatusLabel1.ForeColor <> Color.Red Then ReportProgress("Ready", Color.Green)
        Formx.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets up eleven user tools, each shown twice: slot i drives Tool(i+1)ToolStripMenuItem and
    ''' CMTool(i+1). Values named Tool&lt;i&gt;Enabled, Tool&lt;i&gt;Caption and
    ''' Tool&lt;i&gt;Command under the program's key in HKEY_CURRENT_USER decide visibility, text
    ''' and command. The command goes into the menu item's Tag only, not the context item's.
    ''' </summary>
    Public Sub GetToolCommands()
        Dim i As Integer
        Dim strEnabled As String
        Dim strCaption As String
        Dim strCommand As String

        On Error Resume Next

        ' i is the zero-based slot: the registry value names use i, the control names i + 1.
        For i = 0 To 10

            'read all the necessary registry values from the registry into variables
            strEnabled = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & i & "Enabled", False)

            ' A missing value, or one whose Val is 0, hides both items. "1" shows them, as does
            ' any text starting with a nonzero number, while text such as "yes" gives Val 0 and
            ' hides them.
            If (Val(strEnabled) = 0) Or (strEnabled = "") Then
                Select Case i

                    Case 0
                        Formx.Tool1ToolStripMenuItem.Visible = False
                        Formx.CMTool1.Visible = False
                    Case 1
                        Formx.Tool2ToolStripMenuItem.Visible = False
                        Formx.CMTool2.Visible = False
                    Case 2
                        Formx.Tool3ToolStripMenuItem.Visible = False
                        Formx.CMTool3.Visible = False
                    Case 3
                        Formx.CMTool4.Visible = False
                        Formx.Tool4ToolStripMenuItem.Visible = False
                    Case 4
                        Formx.CMTool5.Visible = False
                        Formx.Tool5ToolStripMenuItem.Visible = False
                    Case 5
                        Formx.CMTool6.Visible = False
                        Formx.Tool6ToolStripMenuItem.Visible = False
                    Case 6
                        Formx.CMTool7.Visible = False
                        Formx.Tool7ToolStripMenuItem.Visible = False
                    Case 7
                        Formx.CMTool8.Visible = False
                        Formx.Tool8ToolStripMenuItem.Visible = False
                    Case 8
                        Formx.CMTool9.Visible = False
                        Formx.Tool9ToolStripMenuItem.Visible = False
                    Case 9
                        Formx.CMTool10.Visible = False
                        Formx.Tool10ToolStripMenuItem.Visible = False
                    Case 10
                        Formx.CMTool11.Visible = False
                        Formx.Tool11ToolStripMenuItem.Visible = False
                End Select
            Else

                ' strEnabled is reused from here on to hold the caption.
                strEnabled = ""
                strEnabled = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & i & "Caption", False)
                strCommand = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "Tool" & i & "Command", False)
                Select Case i

                    Case 0
                        Formx.Tool1ToolStripMenuItem.Visible = True
                        Formx.CMTool1.Visible = True
                        Formx.CMTool1.Text = strEnabled
                        Formx.Tool1ToolStripMenuItem.Text = strEnabled
                        Formx.Tool1ToolStripMenuItem.Tag = strCommand
                    Case 1
                        Formx.CMTool2.Text = strEnabled
                        Formx.CMTool2.Visible = True
                        Formx.Tool2ToolStripMenuItem.Visible = True
                        Formx.Tool2ToolStripMenuItem.Text = strEnabled
                        Formx.Tool2ToolStripMenuItem.Tag = strCommand
                    Case 2
                        Formx.CMTool3.Text = strEnabled
                        Formx.CMTool3.Visible = True
                        Formx.Tool3ToolStripMenuItem.Visible = True
                        Formx.Tool3ToolStripMenuItem.Text = strEnabled
                        Formx.Tool3ToolStripMenuItem.Tag = strCommand
                    Case 3
                        Formx.CMTool4.Text = strEnabled
                        Formx.CMTool4.Visible = True
                        Formx.Tool4ToolStripMenuItem.Visible = True
                        Formx.Tool4ToolStripMenuItem.Text = strEnabled
                        Formx.Tool4ToolStripMenuItem.Tag = strCommand
                    Case 4
                        Formx.CMTool5.Text = strEnabled
                        Formx.CMTool5.Visible = True
                        Formx.Tool5ToolStripMenuItem.Visible = True
                        Formx.Tool5ToolStripMenuItem.Text = strEnabled
                        Formx.Tool5ToolStripMenuItem.Tag = strCommand
                    Case 5
                        Formx.CMTool6.Text = strEnabled
                        Formx.CMTool6.Visible = True
                        Formx.Tool6ToolStripMenuItem.Visible = True
                        Formx.Tool6ToolStripMenuItem.Text = strEnabled
                        Formx.Tool6ToolStripMenuItem.Tag = strCommand
                    Case 6
                        Formx.CMTool7.Text = strEnabled
                        Formx.CMTool7.Visible = True
                        Formx.Tool7ToolStripMenuItem.Visible = True
                        Formx.Tool7ToolStripMenuItem.Text = strEnabled
                        Formx.Tool7ToolStripMenuItem.Tag = strCommand
                    Case 7
                        Formx.CMTool8.Text = strEnabled
                        Formx.CMTool8.Visible = True
                        Formx.Tool8ToolStripMenuItem.Visible = True
                        Formx.Tool8ToolStripMenuItem.Text = strEnabled
                        Formx.Tool8ToolStripMenuItem.Tag = strCommand
                    Case 8
                        Formx.CMTool9.Text = strEnabled
                        Formx.CMTool9.Visible = True
                        Formx.Tool9ToolStripMenuItem.Visible = True
                        Formx.Tool9ToolStripMenuItem.Text = strEnabled
                        Formx.Tool9ToolStripMenuItem.Tag = strCommand
                    Case 9
                        Formx.CMTool10.Text = strEnabled
                        Formx.CMTool10.Visible = True
                        Formx.Tool10ToolStripMenuItem.Visible = True
                        Formx.Tool10ToolStripMenuItem.Text = strEnabled
                        Formx.Tool10ToolStripMenuItem.Tag = strCommand
                    Case 10
                        Formx.CMTool11.Text = strEnabled
                        Formx.CMTool11.Visible = True
                        Formx.Tool11ToolStripMenuItem.Visible = True
                        Formx.Tool11ToolStripMenuItem.Text = strEnabled
                        Formx.Tool11ToolStripMenuItem.Tag = strCommand

                End Select
            End If
        Next
    End Sub

    Public Function SaveMemory() As Integer
        ' Passing -1 for both sizes asks Windows to trim the working set. Pages come back as they
        ' are touched. A nonzero result means success; where the call is missing (Mono) it is 0.
        On Error Resume Next
        Return SetProcessWorkingSetSize(System.Diagnostics.Process.GetCurrentProcess.Handle, -1, -1)
    End Function

    ''' <summary>
    ''' Runs a full garbage collection first and then asks SaveMemory to trim the working set, so
    ''' pages the collection no longer needs can be trimmed.
    ''' </summary>
    Public Sub FreeMemory()
        GC.Collect()
        SaveMemory()
    End Sub

    ''' <summary>
    ''' Counts running processes named machineinfo; GetProcessesByName takes the name without the
    ''' .exe extension.
    ''' </summary>
    Public Function GetMIProcessCount() As Integer
        Dim MIProcesses As Array = Process.GetProcessesByName("machineinfo")
        Return MIProcesses.Length
    End Function

    ''' <summary>
    ''' Kills every process named machineinfo, compared in upper case so case differences do not
    ''' matter. Kill does not wait for the process to exit.
    ''' </summary>
    Public Sub ForceMIStop()
        Dim Processes As Object = Process.GetProcesses()
        Dim Proc As Process
        For Each Proc In Processes
            If UCase(Proc.ProcessName) = UCase("machineinfo") Then
                Proc.Kill()
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only when a computer is entered and the IP label is not red; other routines use the
    ''' same two tests before contacting the machine.
    ''' </summary>
    Public Function CheckLive() As Boolean
        On Error Resume Next
        If Formx.txtComputer.Text = "" Then Return False
        If Formx.lblIPAddress.ForeColor = Color.Red Then Return False
        Return True
    End Function
#Region "UnUsed code"

    ''' <summary>
    ''' Looks IPAddress up in the local ARP table and returns its MAC as colon-separated hex, or ""
    ''' when the call fails or the address is not there. The table is the local machine's, so the
    ''' MAC is of whatever answered on the local segment, as UpdateHTTPDetails warns in its
    ''' Processor1 text.
    ''' </summary>
    Private Function MatchMacAddress(ByVal IPAddress As String) As String

        Dim result As Integer
        Dim size As Integer
        Dim payload() As Byte 'Byte array that stores retrieved info from API
        Dim skiplen As Integer 'length of skip to next valid subkey
        Dim numarray As Integer
        Dim Temp() As Object
        Dim RMac As String ' variable used to return macaddress
        Dim i, j As Integer 'variables used for array loop designation
        Dim RIPAddress As String 'Variable used to hold IPAddress.
        Dim a, b As Integer 'iteration count for ipaddress/macaddress bytes
        On Error Resume Next

        RIPAddress = "" 'releases rmac, rIP numarray for empty value
        RMac = ""
        numarray = 0

        size = 0
        ' Offsets follow the MIB_IPNETTABLE layout: a 4-byte count, then 24-byte rows of index,
        ' address length, 8 address bytes, IPv4 address and type. The first MAC byte is at 4 + 4 +
        ' 4 = 12.
        skiplen = &HC

        Dim wrappedBuffer As Byte

        wrappedBuffer = Nothing
        ' The first call, with size 0, only learns the buffer size needed; the second fills
        ' payload, passed through its first element.
        result = GetIpNetTable(wrappedBuffer, size, 0)
        ReDim payload(size - 1)

        result = GetIpNetTable(payload(0), size, 0)
        If (result <> 0) Then
            Return ""
        End If
        ' The table starts with its entry count, and numarray takes the first byte of it.
        numarray = payload(0)

        ReDim Temp(numarray - 1)

        For j = 0 To numarray - 1
            RMac = ""
            RIPAddress = ""
            For a = 1 To 6 'assigns macaddress to RMAC
                ' Each byte becomes two hex digits; bytes 0, 21, 93 give "00:15:5D:" before the
                ' trailing colon is cut.
                RMac = RMac & DecToHexString(payload(skiplen)) & ":"
                skiplen = skiplen + 1
            Next a

            ' Skips the last two of the eight address bytes, which a 6-byte MAC does not use,
            ' reaching the IPv4 address.
            skiplen = skiplen + 2

            For a = 1 To 4 'assigns ipaddress to RIPAddress
                RIPAddress = RIPAddress & payload(skiplen) & "."
                skiplen = skiplen + 1
            Next a

            RMac = RMac.Substring(0, RMac.Length - 1)

            RIPAddress = RIPAddress.Substring(0, RIPAddress.Length - 1)

            ' Twelve more bytes pass this row's type and the next row's index and length, landing
            ' on the next MAC: 24 + 12 = 36 for the second row.
            skiplen = skiplen + 12

            If RIPAddress = IPAddress Then Return RMac 'If the RIPAddress obtained matches the computerIP - returns value


        Next j

        Return ""

    End Function

    ''' <summary>
    ''' Hex of a byte, padded to two digits: 10 gives "0A", 255 gives "FF".
    ''' </summary>
    Private Function DecToHexString(ByVal xDecimal As String) As Object
        'Converts a decimal to string - takes into account single character values
        On Error Resume Next

        DecToHexString = Hex(xDecimal)
        If Len(DecToHexString) = 1 Then DecToHexString = "0" & DecToHexString

    End Function

#End Region

    Public Function GetLocation(ByVal Computer As String, ByVal Domain As String, ByVal HTMLReport As Boolean) As String
        Dim entry As DirectoryEntry
        Dim retval As String
        Dim deSearch As DirectorySearcher
        Dim resLocation As SearchResultCollection
        Dim resTemp As SearchResult

        ' In HTML mode "&nbsp;" stands in for an empty value so the table cell still renders.
        If HTMLReport Then
            retval = "&nbsp;"
        Else
            retval = ""
        End If

        entry = New DirectoryEntry("LDAP://" & Domain)
        deSearch = New DirectorySearcher(entry)
        ' SmallComputerName drops any domain suffix, so "pc01.example.com" is searched as pc01.
        deSearch.Filter = "(&(objectClass=computer)(Name=" & SmallComputerName(Computer) & "))"

        resLocation = Nothing

        Try
            resLocation = deSearch.FindAll


            If resLocation.Count = 0 Then
                If HTMLReport = True Then
                    retval = "&nbsp;"
                Else
                    retval = ""
                End If
            Else
                For Each resTemp In resLocation
                    retval = CStr(resTemp.Properties.Item("Location")(0))
                    If retval = "" Then
                        If HTMLReport = True Then
                            retval = "&nbsp;"
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try


        ' Disposal comes after the Try, so it happens on both the success and the exception path.
        If Not entry Is Nothing Then entry.Dispose()
        If Not deSearch Is Nothing Then deSearch.Dispose()
        If Not resLocation Is Nothing Then resLocation.Dispose()

        Return retval

    End Function

    ''' <summary>
    ''' True when the MicrosoftVolumeEncryption namespace on Computer can be reached and returns at
    ''' least one Win32_EncryptableVolume; the Return inside the loop fires on the first one. A
    ''' failed connection, including a namespace that does not exist, gives False.
    ''' </summary>
    Private Function BitLockerCapable(ByVal Computer As String) As Boolean
        'Based on the following code - http://www.activexperts.com/support/ofbook/720/:
        ' But highly modified to remove unncessary VB6 and COM calls
        Dim Bitscope As System.Management.ManagementScope = Nothing
        Dim BitObj As ManagementObject = Nothing
        Dim Bitquery As ObjectQuery
        Dim Bitsearch As ManagementObjectSearcher
        Dim Bitobjects As ManagementObjectCollection
        Dim Bitlock As ManagementObject

        Dim connection As New ConnectionOptions()
        connection.Authentication = AuthenticationLevel.PacketPrivacy
        connection.Impersonation = ImpersonationLevel.Impersonate


        Bitsearch = Nothing
        Bitobjects = Nothing

        Try
            'The following wmiscope and bitquery are pretty much guessed as I don't actually have bitlocker running anywhere.
            Bitscope = New ManagementScope("\\" & Computer & "\Root\CIMV2\Security\MicrosoftVolumeEncryption", connection)
            Bitscope.Connect()
            Bitquery = New ObjectQuery("Select * from Win32_EncryptableVolume")
            Bitsearch = New ManagementObjectSearcher(Bitscope, Bitquery)
            Bitobjects = Bitsearch.Get()
            For Each Bitlock In Bitobjects
                Return True
            Next
            Return False
        Catch ex As Exception
            Return False
        Finally
            If BitObj IsNot Nothing Then BitObj.Dispose()
            If Bitsearch IsNot Nothing Then Bitsearch.Dispose()
            If Bitobjects IsNot Nothing Then Bitobjects.Dispose()
        End Try

    End Function


    Public Function GetDepartment(ByVal LoginName As String, ByVal Domain As String, ByVal HTML As Boolean) As String
        Dim entry As DirectoryEntry
        Dim retval As String
        Dim deSearch As DirectorySearcher
        Dim resLocation As SearchResultCollection
        Dim resTemp As SearchResult

        If HTML = True Then
            retval = "&nbsp;"
        Else
            retval = ""
        End If

        entry = New DirectoryEntry("LDAP://" & Domain)
        deSearch = New DirectorySearcher(entry)
        deSearch.Filter = "(&(objectClass=user)(sAMAccountName=" & LoginName & "))"

        resLocation = Nothing

        Try
            resLocation = deSearch.FindAll


            If resLocation.Count = 0 Then
                If HTML = True Then
                    retval = "&nbsp;"
                Else
                    retval = ""
                End If
            Else
                For Each resTemp In resLocation
                    retval = CStr(resTemp.Properties.Item("Department")(0))
                    If retval = "" Then
                        If HTML = True Then
                            retval = "&nbsp;"
                        Else
                            retval = ""
                        End If


                    End If
                Next
            End If
        Catch ex As Exception
        End Try


        If Not entry Is Nothing Then entry.Dispose()
        If Not deSearch Is Nothing Then deSearch.Dispose()
        If Not resLocation Is Nothing Then resLocation.Dispose()

        Return retval

    End Function

    ''' <summary>
    ''' Resolves Computer to an address string. A value that already looks like a dotted IPv4
    ''' address comes back unchanged. Otherwise DNS is asked for the full name, and if that gives
    ''' nothing and the name contains a dot, for the first label PreDomainName returns. Lookup
    ''' errors go to DebugLog, and "" is returned when both attempts fail.
    ''' </summary>
    Public Function GetIPAddress(ByVal Computer As String) As String
        'Obtains real IP address of a machine in all sorts of appaling environments
        DebugLog("Resolving IP Address of Server : " & Computer)

        If AlreadyIsIPAddress(Computer) Then Return Computer

        Dim RIPAddress As String = "" 'Variable used to hold IPAddress.

        Try
            Dim hostEntry As IPHostEntry = Dns.GetHostEntry(Computer)
            ' The loop stops at the first address it accepts and jumps to DoneLookup, skipping the
            ' second attempt.
            For Each IP As IPAddress In hostEntry.AddressList
                If IP.AddressFamily = Sockets.AddressFamily.InterNetwork Or Sockets.AddressFamily.InterNetworkV6 Then
                    RIPAddress = IP.ToString
                    GoTo DoneLookup
                End If
            Next
        Catch myex As Exception
            DebugLog("Error in GetIPAddress : " & myex.Message)
        End Try


        If RIPAddress.Length = 0 Then 'last ditch attempt using preDomainName - only ever copes with Servers - no point on clients!
            If InStr(Computer, ".") > 0 Then
                Try

                    Dim hostEntry As IPHostEntry = Dns.GetHostEntry(PreDomainName(Computer))
                    For Each IP As IPAddress In hostEntry.AddressList
                        If IP.AddressFamily = Sockets.AddressFamily.InterNetwork Or Sockets.AddressFamily.InterNetworkV6 Then
                            RIPAddress = IP.ToString
                            GoTo DoneLookup
                        End If
                    Next
                Catch myex As Exception
                    DebugLog("Error in GetIPAddress (2) : " & myex.Message)

                End Try
            End If

        End If
DoneLookup:
        Return RIPAddress

    End Function

    Public Function AlreadyIsIPAddress(ByVal Computer As String) As Boolean
        'Tests the string passed for a computer to see if it is in fact an IP Address.
        On Error Resume Next
        Dim array() As String
        AlreadyIsIPAddress = False

        array = Split(Computer, ".")

        If UBound(array) = 3 Then
            For z = 0 To 3
                If CheckIfInteger(array(z)) = False Then Return False
            Next
            AlreadyIsIPAddress = True
            Return AlreadyIsIPAddress
        Else
            AlreadyIsIPAddress = False
            Return AlreadyIsIPAddress
        End If

    End Function

    ''' <summary>
    ''' True when Inny is numeric and converts to a value from 0 to 255: "0" and "255" pass, "256"
    ''' and "-1" fail, and text that is not numeric returns False at once.
    ''' </summary>
    Public Function CheckIfInteger(ByVal Inny As String) As Boolean
        'Checks if the string passed is a valid number between 0 and 255 - duplicated with clsIPRange
        On Error Resume Next
        Dim temp As Integer
        If IsNumeric(Inny) Then
            temp = Convert.ToInt32(Inny)
        Else
            Return False
        End If
        If temp >= 0 And temp <= 255 Then
            CheckIfInteger = True
            Exit Function
        Else
            CheckIfInteger = False
        End If
    End Function

#Region "Strings"

    ''' <summary>
    ''' Drops one leading "^": "^abc" gives "abc". Any other string, including one with "^" further
    ''' in, is returned unchanged.
    ''' </summary>
    Public Function RemoveTilde(ByVal Inny As String) As String
        'used to convert tilde delimited scan results into svp scans results.
        ' Local scan results obtained by files are used for testing purposes only. At serverside the input of scan results of a browser scan changes

        On Error Resume Next

        If Inny.StartsWith("^") Then
            RemoveTilde = Inny.Substring(1, Inny.Length - 1)

            Exit Function
        Else
            RemoveTilde = Inny
        End If
    End Function

    ''' <summary>
    ''' "pc01.example.com" gives "pc01"; a name without a dot is returned as is.
    ''' </summary>
    Public Function SmallComputerName(ByVal ComputerName As String) As String
        'returns the hostname part of a fully qualified name
        On Error Resume Next
        Dim strArr() As String
        If InStr(ComputerName, ".") > 0 Then
            strArr = Split(ComputerName, ".")
            SmallComputerName = strArr(0)
            Exit Function
        Else
            SmallComputerName = ComputerName
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Asks the machine itself for its name. For an address containing ":" (IPv6) it tries the
    ''' remote registry on the host part of Computer, then WMI at the address. Otherwise it tries
    ''' the remote registry at the address, WMI at the address, then the WMI registry provider on
    ''' the host name. The first two results are upper-cased, the last is not, and "" means every
    ''' attempt failed.
    ''' </summary>
    Public Function CheckComputerName(ByVal Computer As String, ByVal IPAddress As String) As String
        Dim TempComputer As String
        TempComputer = ""
        On Error Resume Next
        Dim Cursor_To As String
        Dim strArr() As String

        'Checks to see if Computer holds some form of fully qualified domain name - returns only hostname.
        If InStr(Computer, ".") > 0 Then
            strArr = Split(Computer, ".")
            Computer = strArr(0) 'assigns computer to cursor_to narrower than Computer
        End If

        If InStr(IPAddress, ":") > 0 Then ' if IPV6 address do it with a static (slow) method as the other methods fail.
            TempComputer = UCase(GetString(Computer, Microsoft.Win32.RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName", False)) 'Attempts to get computer name from local responsive computer
            If TempComputer = "" Then TempComputer = UCase(GetWMIComputerName(Computer, IPAddress)) 'if no value then return the value here using WMI
            Return TempComputer

        End If

        TempComputer = UCase(GetString(IPAddress, Microsoft.Win32.RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName", False)) 'Attempts to get computer name from local responsive computer
        If TempComputer = "" Then TempComputer = UCase(GetWMIComputerName(Computer, IPAddress)) 'if no value then return the value here using WMI

        If TempComputer = "" Then TempComputer = GetWMIRegistryComputerName(Computer) 'last ditch attempt using WMIRegistry Provider
        Return TempComputer 'Returns the computer name to the main routine to attempt to fix the problem and reperform the registry scan.

    End Function

    ''' <summary>
    ''' Reads Name from Win32_ComputerSystem at IPAddress; the Computer argument is not used. A
    ''' connection failure is caught and gives "".
    ''' </summary>
    Private Function GetWMIComputerName(ByVal Computer As String, ByVal IPAddress As String) As String
        Dim ScanDBCS As String = ""
        Dim UserObject As New ManagementClass("\\" & IPAddress & "\root\cimv2:Win32_ComputerSystem") 'WMI Win32_ComputerSystem object
        Dim User As ManagementObject = Nothing

        Try
            'retrieves only the computer name as well as other info as a bonus.
            For Each User In UserObject.GetInstances()
                ScanDBCS = User.Item("Name")
            Next
        Catch ex As Exception
        Finally
            If User IsNot Nothing Then User.Dispose()
            If UserObject IsNot Nothing Then UserObject.Dispose()

            User = Nothing
            UserObject = Nothing
        End Try

        Return ScanDBCS

    End Function

    ''' <summary>
    ''' Reads ActiveComputerName through the WMI StdRegProv class rather than the remote registry.
    ''' An empty Computer means the local machine, ".". Any failure gives "".
    ''' </summary>
    Public Function GetWMIRegistryComputerName(ByVal Computer As String) As String
        'changes Dword to long - always the classic mistake  &H String $H A long
        'The following was originally two separate subs which was badly explained considering the complexity of the problem. In this code 
        'they are combined to make
        'overall code easier and easier to read.

        'Function originally based on a published StdRegProv example,
        'which was then significantly recoded to remove unnecessary method to speed up delivery. The code is an absolute godsend in allowing then collecting
        'of registry values that would not normally be returnable due to Registry not responding on remote computers.

        Dim Scan As String = ""
        Dim oClass As ManagementClass = Nothing
        Dim oInParams As ManagementBaseObject = Nothing
        Dim oOutParams As ManagementBaseObject = Nothing
        Try 'the following gets the computername from win32:computersystem

            Scan = "" 'empties scan value prior to starting

            If Computer = "" Then Computer = "." 'assume local scan if none.
            oClass = New ManagementClass("\\" & Computer & "\root\default:StdRegProv")

            ' Get the parameters object and create the object
            oInParams = oClass.GetMethodParameters("GetStringValue")
            oInParams("hDefKey") = CLng("&H" & Hex(&H80000002)) ' HKEY_LOCAL_MACHINE as a long. List of HKEY constants: http://msdn.microsoft.com/library/en-us/sysinfo/base/predefined_keys.asp.
            oInParams("sSubKeyName") = "System\CurrentControlSet\Control\ComputerName\ActiveComputerName" 'subkey to look at for information
            oInParams("sValueName") = "ComputerName" 'key to obtain. 

            ' Execute the method
            oOutParams = oClass.InvokeMethod("GetStringValue", oInParams, Nothing)

            Scan = oOutParams("sValue") 'this is the value for the computer name
        Catch
            Scan = "" 'if anything in try statement fails, assumes that we have no value.
        Finally 'releases variables for next scan require.
            If oClass IsNot Nothing Then oClass.Dispose()
            If oInParams IsNot Nothing Then oInParams.Dispose()
            If oOutParams IsNot Nothing Then oOutParams.Dispose()
        End Try

        Return Scan ' Return either value or Zero length string.
    End Function

    ''' <summary>
    ''' Appends one line to AssetLog.txt in %TEMP%\CSAssetDB, creating the folder if needed. The
    ''' file is opened and closed on each call, and any failure is ignored, so logging never
    ''' interrupts the caller.
    ''' </summary>
    Public Sub DebugLog(ByVal LogString As String)
        Dim objWrite As StreamWriter = Nothing

        Try
            If System.IO.Directory.Exists(Environ("TEMP") & "\CSAssetDB") = False Then System.IO.Directory.CreateDirectory(Environ("TEMP") & "\CSAssetDB")
            objWrite = New StreamWriter(Environ("TEMP") & "\CSAssetDB\AssetLog.txt", True)
            objWrite.WriteLine(LogString)
        Catch ex As Exception

        Finally
            If objWrite IsNot Nothing Then
                objWrite.Close()
                objWrite.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' First dot-separated label of Name, or all of Name when it has no dot. A result longer than
    ''' 50 characters is cut to its first 49; one of exactly 50 is kept whole. GetIPAddress uses it
    ''' for its second DNS attempt.
    ''' </summary>
    Public Function PreDomainName(ByVal Name As String) As String
        Dim arr() As String
        On Error Resume Next
        If InStr(Name, ".") > 0 Then
            arr = Split(Name, ".")
            If arr(0).Length > 50 Then arr(0) = arr(0).Substring(0, 49)
            PreDomainName = arr(0)
            Exit Function

        End If
        If Name.Length > 50 Then Name = Name.Substring(0, 49)
        PreDomainName = Name
        Exit Function
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal: "O'Neil" becomes
    ''' "O''Neil". Callers add the enclosing quotes. No return type is declared, so the result is an
    ''' Object holding a String.
    ''' </summary>
    Public Function DoubleQuoteIt(ByVal Inny As String)
        On Error Resume Next
        DoubleQuoteIt = Replace(Inny, "'", "''")
    End Function
#End Region

#Region "HTTP"

    ''' <summary>
    ''' Downloads url as UTF-8 text, reading 256 characters at a time and appending each chunk. If
    ''' GetResponse throws, Resume Next leaves response as Nothing and the function returns "".
    ''' </summary>
    Public Function GetHTTPPage(ByVal url As String) As String
        On Error Resume Next
        Dim count As Integer
        Dim enc As Encoding
        GetHTTPPage = ""
        Dim buffer() As Char
        Dim responseStream As Stream
        Dim request As WebRequest = WebRequest.Create(url)
        Dim reader As StreamReader
        Dim response As WebResponse = request.GetResponse()
        If response Is Nothing Then Return ""
        responseStream = response.GetResponseStream()
        enc = Encoding.GetEncoding("utf-8")
        reader = New StreamReader(responseStream, enc)
        ReDim buffer(256)
        count = reader.Read(buffer, 0, 256)
        Do While count > 0
            Dim chunk As New String(buffer, 0, count)
            GetHTTPPage &= chunk
            count = reader.Read(buffer, 0, 256)
        Loop
        response.Close()
    End Function

    Public Function GetHTTPDescription(ByVal IPAddress As String) As String
        On Error Resume Next
        Dim StartPos As Integer
        Dim EndPos As Integer
        Dim Page As String = GetHTTPPage("http://" & IPAddress)
        If Page = "" Then Return ""
        StartPos = InStr(UCase(Page), "<TITLE>")
        Page = Page.Substring(StartPos + 6, Page.Length - StartPos - 6)
        EndPos = InStr(UCase(Page), "</TITLE>")
        Return Page.Substring(0, EndPos - 1)
    End Function

#End Region

#Region "Admin"

    ''' <summary>
    ''' Unlocks the account through the WinNT provider, using the same DOMAIN\name split as
    ''' ResetPassword.
    ''' </summary>
    Public Sub UnlockAccount(ByVal LoginName As String)
        On Error Resume Next
        Dim DBCS As String
        Dim posn As String
        Dim binny As String
        Dim user As Object

        Formx.Cursor = Cursors.WaitCursor

        ReportProgress("Unlocking account", Color.Black)
        posn = InStr(LoginName, "\")
        binny = Microsoft.VisualBasic.Right(LoginName, Microsoft.VisualBasic.Len(LoginName) - posn)
        If posn <> "0" Then
            DBCS = Microsoft.VisualBasic.Left(LoginName, posn - 1)
        Else
            DBCS = ""
        End If
        ' Only IsAccountLocked is changed, and SetInfo writes it back. A failure shows in red in
        ' the status line.
        user = GetObject("WinNT://" & DBCS & "/" & binny)
        user.IsAccountLocked = False
        user.SetInfo()
        If Err.Number <> 0 Then
            ReportProgress("Error unlocking account : " & Err.Description, Color.Red)
        Else
            ReportProgress("Ready", Color.Green)
        End If
        Formx.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Unlocks an Active Directory account: it finds the account by sAMAccountName under the domain
    ''' before the backslash and sets lockoutTime to 0, which clears the lockout. vPos first holds
    ''' the backslash position and is then reused for the domain name. If no account matches,
    ''' FindOne returns Nothing and the next line throws; every error goes to a message box.
    ''' </summary>
    Public Sub Unlock2(ByVal LoginName As String)

        'purpose of this from here on in is to be useful only for AD, not NT4 as the bloody thing evidentially does not seem to work.
        Dim vPos As String
        Dim DirUserName As String
        Dim User As DirectoryEntry
        Dim Searcher As DirectorySearcher
        Dim Results As SearchResult

        Try

            vPos = InStr(LoginName, "\")
            DirUserName = Microsoft.VisualBasic.Right(LoginName, Microsoft.VisualBasic.Len(LoginName) - vPos)

            'Setting the bindto space domain
            If vPos <> "0" Then
                vPos = Microsoft.VisualBasic.Left(LoginName, vPos - 1)
            Else
                vPos = ""
            End If

            User = New DirectoryEntry("LDAP://" & vPos)
            Searcher = New DirectorySearcher(User)
            Searcher.Filter = "(SAMAccountName=" & DirUserName & ")"
            Searcher.CacheResults = False
            Results = Searcher.FindOne
            Dim objAuthUser As DirectoryEntry = Results.GetDirectoryEntry
            With objAuthUser
                .Properties("LockOutTime").Value = 0
            End With
            objAuthUser.CommitChanges()


        Catch myex As Exception
            MsgBox("Error unlocking account : " & myex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Lists Computer's shares with path and current user count, read through the WinNT provider's
    ''' LanmanServer object. Each share moves a one-to-three-dot animation on the status line,
    ''' picked by comparing the label's current text, and DoEvents lets it paint. Finally sets
    ''' "Ready" only while the status is still black, so an error shown in red stays visible.
    ''' </summary>
    Public Sub GetShares(ByVal Computer As String)
        Formx.lvwShares.Items.Clear()
        EnableFormx(False)
        Dim Server As DirectoryEntry
        Dim lvi As ListViewItem
        Dim Share As DirectoryEntry
        Dim Shares As DirectoryEntries = Nothing
        Dim ShareName As String
        Dim SharePath As String
        Dim ShareUsers As String
        Share = Nothing
        Server = Nothing
        Formx.lvwShares.BeginUpdate()
        ReportProgress("Enumerating Shares - Please Wait.", Color.Black)
        Try
            Server = New DirectoryEntry("WinNT://" & Computer & "/LanmanServer")
            Shares = Server.Children
            For Each Share In Shares
                Select Case Formx.ToolStripStatusLabel1.Text
                    Case "Enumerating Shares - Please Wait."
                        ReportProgress("Enumerating Shares - Please Wait..", Color.Black)
                    Case "Enumerating Shares - Please Wait.."
                        ReportProgress("Enumerating Shares - Please Wait...", Color.Black)
                    Case "Enumerating Shares - Please Wait..."
                        ReportProgress("Enumerating Shares - Please Wait.", Color.Black)
                End Select
                Application.DoEvents()
                ShareName = Share.Properties("Name").Value
                SharePath = Share.Properties("Path").Value
                ShareUsers = Share.Properties("CurrentUserCount").Value
                lvi = Formx.lvwShares.Items.Add(ShareName)
                lvi.SubItems.Add("")
                lvi.SubItems.Add("")
                lvi.SubItems(1).Text = SharePath
                lvi.SubItems(2).Text = ShareUsers
            Next
        Catch ex As Exception
            ReportProgress(Err.Description, Color.Red)
        Finally
            If Share IsNot Nothing Then Share.Dispose()
            If Server IsNot Nothing Then Server.Dispose()
            Formx.lvwShares.EndUpdate()
            Formx.lvwShares.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            If Formx.ToolStripStatusLabel1.ForeColor = Color.Black Then ReportProgress("Ready", Color.Green)
        End Try
        EnableFormx(True)
    End Sub

    ''' <summary>
    ''' True if any mscorlib.dll found recursively under the admin$ share's Microsoft.NET\Framework
    ''' folder has a file major version of 2 or more. When none does, the function ends without
    ''' Return and gives False.
    ''' </summary>
    Public Function IsDotNet2Present(ByVal Computer As String) As Boolean
        On Error Resume Next
        Dim fi As FileInfo
        Dim fvi As FileVersionInfo
        Dim i As Integer
        Dim Files As Array = System.IO.Directory.GetFiles("\\" & Computer & "\admin$\Microsoft.NET\Framework", "mscorlib.dll", SearchOption.AllDirectories)
        For i = 0 To Files.Length - 1
            Application.DoEvents()
            fi = New FileInfo(Files(i).ToString)
            fvi = FileVersionInfo.GetVersionInfo(Files(i).ToString)
            If fvi.FileMajorPart >= 2 Then Return True
        Next
    End Function

    ''' <summary>
    ''' Each delete runs on its own with Resume Next, so a failing table does not stop the rest.
    ''' Nothing rolls back earlier deletes. Returns the Asset delete's error text, "" when it succeeded.
    ''' </summary>
    Public Function DeletePC(ByVal Computer As String) As String
        On Error Resume Next
        DeletePC = SingleCommand("Delete from Asset where computer ='" & DoubleQuoteIt(Computer) & "'")
        ' Each table names the computer column differently: DriveHistory uses DriveComputer,
        ' Services uses ServComputer, Software and xSoftware use SoftComputer, and the rest use
        ' Computer.
        SingleCommand("DELETE FROM DriveHistory WHERE (DriveComputer = '" & DoubleQuoteIt(Computer) & "')")
        SingleCommand("DELETE from NetworkAdapters where Computer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from NewServices where computer ='" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from Services where ServComputer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from Software where Softcomputer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from xSoftware where SoftComputer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from CheckForAdditionalFileResults where Computer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from InstallHistory where Computer = '" & DoubleQuoteIt(Computer) & "'")
        SingleCommand("Delete from ComputerSoftware where Computer ='" & DoubleQuoteIt(Computer) & "'")
    End Function

    ''' <summary>
    ''' Deletes rows for computers that have no Asset row from seven tables: DriveHistory,
    ''' NetworkAdapters, NewServices, Services, Software, ComputerSoftware and xSoftware. Each table
    ''' is read for its distinct computer names, and each name not in the Asset list is deleted with
    ''' its own statement. Every table has its own Try, so a failure in one does not stop the rest.
    ''' </summary>
    Public Sub TidyDatabase()
        Dim Computers As New ArrayList
        Dim sr As SqlClient.SqlDataReader = Nothing
        Try
            sr = GetSQLDataReader("Select computer from asset")
            Dim Computer As String
            If SafeDataReader(sr) Then
                While sr.Read
                    Computer = SafeDataItem(sr, "Computer")
                    Computers.Add(Computer)
                End While
            End If
            If sr IsNot Nothing Then sr.Close()

            ' Nothing is deleted unless more than 10 computers were read; with an empty Asset
            ' table, or a failed read giving an empty list, every row would otherwise count as
            ' having no asset.
            If Computers.Count > 10 Then
                Try
                    sr = GetSQLDataReader("Select distinct (DriveComputer) from DriveHistory")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "DriveComputer")
                            ' ArrayList.Contains compares with String.Equals, so names must match
                            ' exactly, case included, for their rows to be kept.
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from DriveHistory where DriveComputer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (Computer) from NetworkAdapters")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "Computer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from NetworkAdapters where Computer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (Computer) from NewServices")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "Computer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from NewServices where Computer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (ServComputer) from Services")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "ServComputer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from Services where ServComputer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (SoftComputer) from Software")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "SoftComputer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from Software where SoftComputer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (Computer) from ComputerSoftware")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "Computer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from ComputerSoftware where Computer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try

                Try
                    sr = GetSQLDataReader("Select distinct (SoftComputer) from xSoftware")
                    If SafeDataReader(sr) Then
                        While sr.Read
                            Computer = SafeDataItem(sr, "SoftComputer")
                            If Not Computers.Contains(Computer) Then
                                SingleCommand("Delete from xSoftware where SoftComputer ='" & DoubleQuoteIt(Computer) & "'")
                            End If
                        End While
                    End If
                Catch ex As Exception
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try
            End If
        Catch ex As Exception
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Records a device found by its web page as an Asset row: MAC from the local ARP table, name
    ''' from reverse DNS, and fixed texts for the OS and Processor1 fields. Any Asset row with that
    ''' name is replaced, and the Software and Services tables each get one row holding only the
    ''' name.
    ''' </summary>
    Public Sub UpdateHTTPDetails(ByVal IPAddress As String, ByVal Scan As xScanDetails)
        Scan.NetMac = MatchMacAddress(IPAddress)
        Try
            Scan.Computer = System.Net.Dns.GetHostEntry(IPAddress).HostName
        Catch ex As Exception

        End Try
        ' A failed reverse lookup leaves Scan.Computer as it was; when it is empty a scan error is
        ' reported, but the routine goes on to the insert.
        If Scan.Computer = "" Then ReportScanError("", IPAddress, "Unknown web device (needs a DNS entry)", "", "")

        Scan.OperatingSystem = "Web Discovery"

        Scan.Processor1 = "Please note that the MAC address of this item may be of a router NOT the device."

        If Scan.Computer = "Timeout/No Value" Then Exit Sub
        SingleCommand("delete from Asset where computer='" & DoubleQuoteIt(Scan.Computer) & "'")

        ' The shared SQLSelect is used to build the insert and keeps that text afterwards. The
        ' eight columns take the scan fields, the current time as yyyy-MM-dd HH:mm:ss, and an
        ' empty Service Pack.
        SQLSelect = "insert into Asset (Computer,Model,Processor1,OS,[IP Address],NetMac,Updated, [Service Pack]) Values ('"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.Computer) & "','"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.Model) & "','"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.Processor1) & "','"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.OperatingSystem) & "','"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.IPAddress) & "','"
        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.NetMac) & "','"
        SQLSelect = SQLSelect & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','"
        SQLSelect = SQLSelect & "')"
        SingleCommand(SQLSelect)

        ' reset the Software line
        SingleCommand("delete from Software where softcomputer='" & DoubleQuoteIt(Scan.Computer) & "'")
        SingleCommand("insert into Software (SoftComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')")
        ' reset the Service lines
        SingleCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'")
        SingleCommand("insert into Services (ServComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')")

    End Sub

End Module
