' Runs as a hidden form that installs one deployment package on one computer, driven by a
' tilde-separated command line. On load it parses the command and builds a database connection
' string, either from a service's registry parameters when the target is local or from per-user
' and machine registry settings. It then reads the package's steps from the SoftwareDeployment
' table into a package object and hands it to a ClassPackageDeployer. The deployer's progress
' events are forwarded through ProgRep along with the list index from the command line. A
' one-second timer closes the form once the shared FullComplete flag is true.
Imports Microsoft.Win32
Public Class AssetDBRemoteInstaller
    Private Package As ClassPackageDeployer.Package

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Visible = False
            'Command is
            ' 1 - Listview Index
            ' 2 - Computer Name
            ' 3 - PackageName
            Dim CommandParts() As String
            ' Parts are read by zero-based position: "3~PC01~Office" gives list index "3",
            ' computer "PC01" and package "Office". Any other number of parts closes the form
            ' without installing.
            CommandParts = Split(Command(), "~")
            If CommandParts.Length = 3 Then
                RemoteComputer = CommandParts(1)
                System.Diagnostics.EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "Remote Computer = " & RemoteComputer, EventLogEntryType.Information)
                ListWindows = CommandParts(0)
                Dim Packagename As String
                Packagename = CommandParts(2)

                System.Diagnostics.EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "Package Name = " & Packagename, EventLogEntryType.Information)

                ' A local target reuses the service's own connect string and changes only the
                ' application name, so this connection can be told apart from the service's.
                If IsRunningOnLocal(RemoteComputer) Then
                    Connectstring = CStr(GetString("", RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters", "ConnectString"))
                    Connectstring = Replace(Connectstring, ";Application Name=AssetDB", ";Application Name=AssetDB-RemoteInstaller")
                Else
                    Dim SQLServer As String = ""
                    ' Lookup order is current user first, then local machine when the user value
                    ' is empty.
                    SQLServer = CStr(GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer"))
                    If SQLServer.Length = 0 Then
                        SQLServer = CStr(GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer"))
                    End If
                    If SQLServer.Length = 0 Then
                        SQLServer = CStr(GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer"))
                    End If
                    System.Diagnostics.EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "SQL Server = " & SQLServer, EventLogEntryType.Information)
                    Dim ConnectStringType As String
                    ConnectStringType = CStr(GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType"))
                    If ConnectStringType.Length = 0 Then
                        ConnectStringType = CStr(GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType"))
                    End If
                    Dim NewConnectString As String
                    ' Any value other than this exact string, including an empty one, produces an
                    ' integrated-security connection.
                    If ConnectStringType <> "SQL Authenication" Then
                        NewConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes;Application Name=AssetDB-RemoteInstaller"
                    Else
                        Dim SQLUserName As String
                        Dim SQLPassword As String
                        SQLUserName = CStr(GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName"))
                        SQLPassword = CStr(GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword"))
                        NewConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;User Id=" & SQLUserName & ";Password=" & SQLPassword & ";"
                    End If
                    Connectstring = NewConnectString
                End If
                Dim LoggedConnectstring As String = Connectstring
                ' InStr is 1-based and compares without case here, so Mid(...,1,pos-1) keeps
                ' everything before ";Password=". For example, "Data Source=S;User
                ' Id=u;Password=p;" finds position 24 and is logged as "Data Source=S;User
                ' Id=u;Password=*****".
                Dim PasswordPosition As Integer = InStr(LoggedConnectstring, ";Password=", CompareMethod.Text)
                If PasswordPosition > 0 Then
                    LoggedConnectstring = Mid(LoggedConnectstring, 1, PasswordPosition - 1) & ";Password=*****"
                End If
                System.Diagnostics.EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "SQL Connection String = " & LoggedConnectstring, EventLogEntryType.Information)

                Dim Deployer As ClassPackageDeployer
                Deployer = New ClassPackageDeployer()
                ' The handler is attached before RunPackage so that progress raised during the run
                ' reaches ProgressReport.
                AddHandler Deployer.Progress, AddressOf ProgressReport


                Deployer.Computer = RemoteComputer
                Deployer.xPackage = CreatePackage(Packagename)
                Package.PackageName = Packagename
                Deployer.RunPackage(Nothing)
            Else
                Me.Close()
            End If
        Catch ex As Exception
            ' An exception anywhere in loading marks the run complete, so the timer closes the
            ' form instead of leaving it hidden and open.
            FullComplete = True
        Finally
            ' The Finally block starts the timer on every path, including the branch that already
            ' called Me.Close.
            Dim t As New Timer
            t.Interval = 1000
            AddHandler t.Tick, AddressOf T_Interval
            t.Enabled = True

        End Try


    End Sub
    ''' <summary>
    ''' The timer polls once a second, and the form stays open until FullComplete becomes true.
    ''' </summary>
    Private Sub T_Interval(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If FullComplete Then
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Sub ProgressReport(ByVal Computer As String, ByVal text As String, ByVal BackColour As System.Drawing.Color)
        Try
            ' Both branches forward the message to ProgRep. A local target also writes each
            ' progress message to the event log.
            If IsRunningOnLocal(Computer) Then
                ProgRep(ListWindows, Computer, text, BackColour, Package.PackageName)
                System.Diagnostics.EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "Installation Progress : " & text)
            Else
                ProgRep(ListWindows, Computer, text, BackColour, Package.PackageName)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds the step list by reading the package's rows in StepOrder, skipping rows with a null
    ''' StepType, and running a second query per row through GetMethod. If a query fails, the steps
    ''' collected so far are returned, and Methods is still Nothing when no row was read.
    ''' </summary>
    Private Function CreatePackage(ByVal PackageName As String) As ClassPackageDeployer.Package
        Dim Package As New ClassPackageDeployer.Package
        Dim Rs As SqlClient.SqlDataReader = Nothing
        Try
            ' Single quotes in the package name are doubled so it stays inside the SQL literal.
            Rs = GetSQLDataReader("SELECT * FROM SoftwareDeployment WHERE (PackageName = '" & Replace(PackageName, "'", "''") & "') AND (NOT (StepType IS NULL)) ORDER BY StepOrder")
            If SafeDataReader(Rs) Then
                While Rs.Read
                    If Package.Methods Is Nothing Then
                        ReDim Package.Methods(0)
                    Else
                        ' ReDim Preserve to the current Length raises the upper bound by one,
                        ' which adds exactly one empty slot at the end for the next step.
                        ReDim Preserve Package.Methods(Package.Methods.Length)
                    End If
                    Package.Methods(Package.Methods.Length - 1) = GetMethod(PackageName, SafeDataItem(Rs, "StepOrder"))
                End While
            End If
        Catch ex As Exception

        Finally
            If Rs IsNot Nothing Then
                Rs.Close()
            End If
        End Try

        Return Package

    End Function
    ''' <summary>
    ''' Re-queries by package name and step number. If several rows match, each one overwrites the
    ''' fields, so the last row wins. If none match, a default Method is returned.
    ''' </summary>
    Private Function GetMethod(ByVal PackageName As String, ByVal StepNumber As Integer) As ClassPackageDeployer.Method
        Dim Method As New ClassPackageDeployer.Method
        Dim Rs As SqlClient.SqlDataReader = Nothing
        Try

            Rs = GetSQLDataReader("Select * from SoftwareDeployment Where PackageName ='" & Replace(PackageName, "'", "''") & "' and StepOrder ='" & StepNumber & "'")
            If SafeDataReader(Rs) Then
                While Rs.Read

                    Method.PackageName = PackageName
                    Method.StepOrder = StepNumber
                    Method.Type = SafeDataItem(Rs, "StepType")
                    Method.DirectoryPath = SafeDataItem(Rs, "Directory")
                    ' The working directory always starts out equal to the step's directory.
                    Method.WorkingDirectory = Method.DirectoryPath
                    Method.FileSource = SafeDataItem(Rs, "FileSource")
                    Method.FileDestination = SafeDataItem(Rs, "FileDestination")
                    Method.FileName = SafeDataItem(Rs, "Filename")
                    Method.Arguments = SafeDataItem(Rs, "Arguments")
                    Method.Domain = SafeDataItem(Rs, "Domain")
                    Method.UserName = SafeDataItem(Rs, "Username")
                    Method.Password = SafeDataItem(Rs, "Password")
                    Method.RegistryHive = SafeDataItem(Rs, "RegistryHive")
                    Method.RegistrySubKey = SafeDataItem(Rs, "RegistrySubkey")
                    Method.RegistryItem = SafeDataItem(Rs, "RegistryItem")
                    Method.RegistryValue = SafeDataItem(Rs, "RegistryValue")
                    Method.RegistryValueTye = SafeDataItem(Rs, "RegistryValueType")

                    ' The password column holds an encrypted value and is decrypted only when it
                    ' is non-empty.
                    If Method.Password.Length > 0 Then
                        Method.Password = DecryptPassword(Method.Password)
                    End If

                    ' An empty column falls back to not waiting. Likewise, an empty WindowStyle
                    ' below falls back to Hidden.
                    If SafeDataItem(Rs, "WaitForProgramCompletion").Length > 0 Then
                        Method.WaitForProgramCompletion = SafeDataItem(Rs, "WaitForProgramCompletion")
                    Else
                        Method.WaitForProgramCompletion = False
                    End If
                    If SafeDataItem(Rs, "WindowStyle").Length > 0 Then
                        Method.WindowStyle = SafeDataItem(Rs, "WindowStyle")
                    Else
                        Method.WindowStyle = ProcessWindowStyle.Hidden
                    End If

                End While
            End If
        Catch ex As Exception

        Finally
            If Rs IsNot Nothing Then
                Rs.Close()
            End If
        End Try

        Return Method

    End Function

    Private Sub txtReturnBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReturnBox.TextChanged
        Try
            ' Every text change writes a fixed entry to the event log, using "Text has changed" as
            ' both the source and the message.
            System.Diagnostics.EventLog.WriteEntry("Text has changed", "Text has changed")
        Catch ex As Exception

        End Try
    End Sub

End Class
