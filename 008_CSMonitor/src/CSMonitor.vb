Imports System.Timers
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Collections

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CSMonitor
    Inherits System.ServiceProcess.ServiceBase

    Private Timer As New Timer
    Private xArr As ArrayList
    Private MaxSimultaneousScans As Integer
    Private FilePath as String
    Private SQLServer As String
    Private SQLConnectString As String

    'UserService overrides dispose to clean up the container.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New CSMonitor}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'CSMonitor
        '
        Me.ServiceName = "CSMonitor"

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        On Error Resume Next

        Timer.Interval = 5000
        AddHandler Timer.Elapsed, AddressOf TimerTick
        FilePath = GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "CSMonitor File Location")
        MaxSimultaneousScans = 10
        ' If the value is missing or not a number, the conversion fails and the limit stays at 10.
        MaxSimultaneousScans = CInt(GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "MaxSimultaneousScans"))
        SQLServer = ""
        SQLServer = GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer")


        If FilePath.Length = 0 Then
            EventLog.WriteEntry("CSMonitor", "No File location registry entry found - Exiting", EventLogEntryType.Error)
            Me.Stop()
        Else
            EventLog.WriteEntry("CSMonitor", "File location = " & FilePath, EventLogEntryType.Information)
            xArr = New ArrayList
            Timer.Enabled = True
        End If

        If SQLServer.Length = 0 Then
            EventLog.WriteEntry("CSMonitor", "No DBServer registry entry found - Exiting", EventLogEntryType.Error)
            Me.Stop()
        Else
            EventLog.WriteEntry("CSMonitor", "DBServer = " & SQLServer, EventLogEntryType.Information)

        End If

        Dim ConnectStringType As String
        ' The current user hive is that of the account the service runs under, and it wins over
        ' the machine-wide value.
        ConnectStringType = GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType")

        If ConnectStringType.Length = 0 Then
            ConnectStringType = GetString("", RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType")
        End If

        ' Any value other than this exact text, including an empty one, gives integrated Windows
        ' authentication.
        If Not ConnectStringType = "SQL Authenication" Then
            SQLConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes"
        Else
            Dim SQLUserName As String
            Dim SQLPassword As String

            ' The user name and password are read only from the current user hive, with no
            ' machine-wide fallback.
            SQLUserName = GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName")
            SQLPassword = GetString("", RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword")

            SQLConnectString = "Data Source=" & SQLServer & ";Initial Catalog=CompulsionAsset;User Id=" & SQLUserName & ";Password=" & SQLPassword & ";"

        End If

        EventLog.WriteEntry("CSMonitor", "Maximum simulataneous scans = " & CStr(MaxSimultaneousScans), EventLogEntryType.Information)

    End Sub

    Protected Overrides Sub OnStop()
        ' Queued names that have not been launched yet are dropped, and the drop file they came
        ' from is already gone.
        Timer.Enabled = False
        xArr = Nothing
    End Sub

    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)

        On Error GoTo ErrorHandler

        ' The whole drop file is read and deleted, and only then appended to the queue, so each
        ' name it held is queued once per drop.
        If File.Exists(FilePath) Then
            Dim Names As New ArrayList
            Dim sr As StreamReader
            sr = New StreamReader(FilePath)
            While Not sr.EndOfStream
                Names.Add(sr.ReadLine())
            End While
            sr.Close()
            sr.Dispose()
            sr = Nothing
            File.Delete(FilePath)
            xArr.AddRange(Names)
        End If


        ' Take the element at the top of the stack and remove it
        If xArr.Count > 0 Then
            If BelowMaxSimultaneousScans(MaxSimultaneousScans) Then
                ScanComputer(0, xArr.Item(0), SQLConnectString, 0)
                xArr.Remove(xArr.Item(0))
            End If
        End If

        Exit Sub

ErrorHandler:

        ' An access error on the drop file ends the tick without logging, and the file is tried
        ' again on the next tick.
        If Err.Description.Substring(0, 18) = "Access to the path" Then
            Exit Sub
        End If

        EventLog.WriteEntry("CSMonitor", Err.Description, EventLogEntryType.Error)

    End Sub

    Private Sub ScanComputer(ByVal ListWindow As Integer, ByVal Computer As String, ByVal SQL As String, ByVal UserOnly As Boolean)

        On Error Resume Next

        If Not IsComputerNameArgument(Computer) Then
            EventLog.WriteEntry("CSMonitor", "Skipping invalid computer name: " & Computer, EventLogEntryType.Warning)
            Exit Sub
        End If

        Dim StartInfo As New ProcessStartInfo()
        StartInfo.CreateNoWindow = True
        ' The computer name alone, so MachineInfo reads the same registry settings as this service
        ' and no password is on its command line. MachineInfo splits it on commas, which is why
        ' names with commas, quotes or spaces are rejected.
        StartInfo.Arguments = Computer
        StartInfo.FileName = "MachineInfo.exe"
        StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' MachineInfo.exe is started from the directory of the service executable.
        StartInfo.WorkingDirectory = ApplicationPath

        If UserOnly Then
            Process.Start(StartInfo)
        Else
            Process.Start(StartInfo)
        End If

        StartInfo = Nothing

    End Sub

    Private Function IsComputerNameArgument(ByVal Computer As String) As Boolean
        If String.IsNullOrEmpty(Computer) Then Return False
        For Each c As Char In Computer
            If c = ","c OrElse c = """"c OrElse Char.IsWhiteSpace(c) OrElse Char.IsControl(c) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Function ApplicationPath() As String
        Return Path.GetDirectoryName(Assembly.GetEntryAssembly.Location)
    End Function

    Private Function BelowMaxSimultaneousScans(ByVal Max As Integer) As Integer
        Dim ProcessList As Array
        ' This counts every machineinfo process on the machine, including ones this service did
        ' not start.
        ProcessList = Process.GetProcessesByName("machineinfo")
        ' A limit of zero or less means no scan ever starts.
        If ProcessList.Length >= Max Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Return a String from the Registry.
    ''' </summary>
    ''' <returns>The String Value</returns>
    Private Function GetString(ByVal Computer As String, ByVal Hive As Microsoft.Win32.RegistryHive, ByVal SubKey As String, ByVal Value As String) As String
        Try
            ' An empty computer name opens the local machine's registry.
            Dim RegKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)
            RegKey = RegKey.OpenSubKey(SubKey, False)
            If (Not (RegKey Is Nothing)) Then
                ' A missing value gives an empty string.
                GetString = CStr(RegKey.GetValue(Value, ""))
                RegKey.Close()
            Else
                Return ""
            End If
        Catch ex As Exception
            EventLog.WriteEntry("CSMonitor", "Registry Error : " & Err.Description, EventLogEntryType.Error)
            Return ""
        End Try

    End Function

End Class
