''' <summary>
''' Reads a target computer and database connection settings from a comma-separated command line and
''' the registry, then starts a scan of that computer and closes itself when the scan is done. Load
''' chooses among three argument forms, puts the connection string into shared module state and
''' enables Timer1, whose tick hands the computer name to ScanComputerNewThread. Timer2 polls
''' completion flags in modPublic and closes the form once all are set or a time limit passes.
''' </summary>
Public Class frmMachineInfo
    Private Comp As String
    Private SQL As String
    Private UserOnly As Boolean

    Private Sub frmMachineInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With On Error Resume Next, a failing line, such as a missing argument index in the
        ' five-argument form, is skipped and the next line runs.
        On Error Resume Next

        Dim Debug As String
        Dim Scan As ScanDetails
        Dim Commands As String()
        Dim Password As String
        Dim Username As String
        Dim DBServer As String
        Dim ConnectType As String

        Call DeleteDebugFiles()

        ' Setting the DEBUGMI environment variable to true, in any letter case, turns debug output
        ' on.
        Debug = UCase(Environ("DEBUGMI"))
        If Debug = "TRUE" Then
            DebugMI = True
        End If
		SoftwareInstallComplete = True
		' Arguments are split on commas, so a single argument is just the computer name, and a
		' connection string passed as an argument cannot itself contain a comma.
		Commands = Split(Command(), ",")

        If Commands.Length = 1 Then
            Comp = Commands(0)
            ListWindows = 0
            ComputerNumber = 0
            DBServer = GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", False, "", Scan)
            ConnectType = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", False, "", Scan)
            If ConnectType.Length = 0 Then
                ConnectType = GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", False, "", Scan)
            End If

            ' Any type other than the exact text "SQL Authenication" uses Windows integrated
            ' security and needs DBServer. The SQL-login form reads the user name and password
            ' from the current user's registry hive and does not check DBServer.
            If ConnectType <> "SQL Authenication" Then
                If DBServer.Length = 0 Then
                    If modPublic.DebugMI = True Then Call modPublic.DebugOut(Comp, "DBServer is not specified, cannot continue")
                    Me.Close()
                    Exit Sub
                End If
                ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes;Application Name=AssetDB-MachineInfo"
            Else
                Username = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", False, "", Scan)
                Password = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", False, "", Scan)
                ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;User Id=" & Username & ";Password=" & Password & ";"
            End If
            Me.Text = Comp


            Timer1.Enabled = True
            ' Called directly so the scan starts at once. The handler disables Timer1 itself, so
            ' the timer does not fire again.
            Call Timer1_Tick(Nothing, Nothing)

        ElseIf Commands.Length = 2 Then

			Comp = Commands(0)
			' A second argument of any value switches debug output on.
			modPublic.DebugMI = True
            ListWindows = 0
            ComputerNumber = 0
            DBServer = GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", False, "", Scan)
            ConnectType = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", False, "", Scan)
            If ConnectType.Length = 0 Then
                ConnectType = GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", False, "", Scan)
            End If

            If ConnectType <> "SQL Authenication" Then
                If DBServer.Length = 0 Then
                    If modPublic.DebugMI = True Then Call modPublic.DebugOut(Comp, "DBServer is not specified, cannot continue")
                    Me.Close()
                    Exit Sub
                End If
                ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes;Application Name=AssetDB-MachineInfo"
            Else
                Username = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", False, "", Scan)
                Password = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", False, "", Scan)
                ConnectString = "Data Source=" & DBServer & ";Initial Catalog=CompulsionAsset;User Id=" & Username & ";Password=" & Password & ";Application Name=AssetDB-MachineInfo"
            End If
            Me.Text = Comp


            Timer1.Enabled = True
        Else
            ' Five-argument form: return handle, computer, full connection string, "-u" for a
            ' user-only scan, and computer number.
            ListWindows = CInt(Commands(0))

            Comp = Commands(1)
            ConnectString = Commands(2)
			System.Diagnostics.EventLog.WriteEntry("AssetDB - MachineInfo", "ConnectString = " & HidePassword(modPublic.ConnectString))
			' If the database host does not answer a ping, the main and software flags are set so
			' that Timer2 closes the form without scanning.
			If CheckSQLServer(ConnectString) = False Then
				SoftwareComplete = True
				MainComplete = True
				Exit Sub
			End If
            If Commands(3) = "-u" Then UserOnly = True
            ComputerNumber = CInt(Commands(4))
            If modPublic.DebugMI = True Then
                System.IO.Directory.CreateDirectory(Environment.GetEnvironmentVariable("TEMP") & "\CSAssetDB")
                If System.IO.File.Exists(Environment.GetEnvironmentVariable("Temp") & "\CSAssetDB\" & Comp & ".html") Then System.IO.File.Delete(Environment.GetEnvironmentVariable("Temp") & "\CSAssetDB\" & Comp & ".html")
                Call modPublic.DebugOut(Comp, "Initialisation Settings")
                Call modPublic.DebugOut(Comp, "Return Handle = " & CStr(ListWindows))
                Call modPublic.DebugOut(Comp, "Computer = " & Me.Comp)
                Call modPublic.DebugOut(Comp, "Connectstring = " & HidePassword(ConnectString))
                Call modPublic.DebugOut(Comp, "User Only = " & CStr(UserOnly))
                Call modPublic.DebugOut(Comp, "Computer Number = " & CStr(ComputerNumber))
            End If

            Me.Text = Comp

            Timer1.Enabled = True

        End If

	End Sub
	''' <summary>
	''' Clears earlier debug output from the CSAssetDB folder under the temp path. Any error, such
	''' as the folder not existing, is swallowed and stops the remaining deletes.
	''' </summary>
	Private Sub DeleteDebugFiles()
		Dim K As String
		Dim Files() As String
		Dim Folder As String

		Try
			Folder = System.IO.Path.GetTempPath & "CSAssetDB\"
			Files = System.IO.Directory.GetFiles(Folder)
			For Each K In Files
				System.IO.File.Delete(K)
			Next K
		Catch ex As Exception
		End Try
    End Sub
    ''' <summary>
    ''' Takes the host from the first segment of the connection string by dropping its first 12
    ''' characters (the length of "Data Source=") and any instance name after a backslash, then
    ''' pings that host. For example, "Data Source=srv01\SQLEXPRESS;..." pings srv01. An exception
    ''' leaves the return value at its default of False.
    ''' </summary>
    Private Function CheckSQLServer(ByVal ConnectString As String) As Boolean
        Try
            Dim IPAddress As String
            Dim split1() As String
            split1 = Split(ConnectString, ";")
            IPAddress = split1(0).Substring(12)
            IPAddress = Split(IPAddress, "\")(0)
            Dim PingSender As New System.Net.NetworkInformation.Ping
            Dim PingReply As System.Net.NetworkInformation.PingReply = PingSender.Send(IPAddress)
            If PingReply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Masks the value of any password or pwd key, matched case-insensitively after trimming. For
    ''' example, "Data Source=x;Password=abc" becomes "Data Source=x;Password=*****".
    ''' </summary>
    Private Function HidePassword(ByVal Value As String) As String
        Dim Parts() As String = Split(Value, ";")
        For i As Integer = 0 To Parts.Length - 1
            Dim Key As String = LCase(Trim(Split(Parts(i), "=")(0)))
            If Key = "password" OrElse Key = "pwd" Then Parts(i) = Split(Parts(i), "=")(0) & "=*****"
        Next
        Return Join(Parts, ";")
    End Function
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If ConnectString.Length = 0 Then
            If DebugMI = True Then DebugOut(Comp, "SQL Connection string is blank, please check the parameters")
            Me.Timer1.Enabled = False
            Me.Close()
        End If
        If modPublic.DebugMI = True Then DebugOut(Comp, "SQL Connection string : " & HidePassword(ConnectString))

        ' Disabled before scanning so the scan is started only once per enabled timer.
        Me.Timer1.Enabled = False
        If Comp = vbNullString Then
            Me.Close()
        Else
            ScanComputerNewThread(Comp, UserOnly)
        End If
    End Sub
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Dim p As Process = Process.GetCurrentProcess()
        ' Uses the minutes component of the time elapsed since the process started.
        If (Now - p.StartTime).Minutes >= 20 Then Me.Close()
        ' Load sets SoftwareInstallComplete to true, so in practice this waits on SoftwareComplete
        ' and MainComplete.
        If SoftwareComplete = True And MainComplete = True AndAlso SoftwareInstallComplete = True Then
            Me.Close()
        End If
    End Sub

End Class
