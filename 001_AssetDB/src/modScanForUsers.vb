' Looks up who is logged on to each computer row of a list view, one background thread per
' computer, and writes the answer into the row and the Asset table's LoggedOn column.
' FindUserNewThread puts its arguments in a UserParameters object, raises the shared
' MultiScanThreadCount and starts a thread that runs ScanComputer. ScanComputer resolves and pings
' the address, checks remote registry access and that the remote active computer name matches,
' then asks GetUserName. GetUserName tries the Winlogon defaults, then the per-user Volatile
' Environment values, then WMI. Results reach the UI through UpdateListView, and every
' ScanComputer exit calls ReduceThreads, so the status label counts down.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Management
Imports System.Net
Imports System.DirectoryServices
Imports System.Security
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Threading


Module modScanForUsers

    Delegate Sub ChangeMultiScanThreadCount(ByVal Label As System.Windows.Forms.Label, ByVal Count As Integer)
    Delegate Sub DelUpdateListView(ByVal Computer As String, ByVal UserName As String, ByVal IPAddress As String, _
                    ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
    Delegate Sub StartCounterDelegate(ByVal Computer As String, _
                        ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                        ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)

    ''' <summary>
    ''' Raised on the caller's thread before each worker starts and lowered by ReduceThreads when
    ''' ScanComputer finishes.
    ''' </summary>
    Public MultiScanThreadCount As Integer           'count the # of threads hitting the computer db

    ''' <summary>
    ''' Carries the four scan arguments to the worker thread, since a thread entry point takes at
    ''' most one state object; StartCounting matches ParameterizedThreadStart, ignores state and
    ''' forwards the fields to startDelegate.
    ''' </summary>
    Public Class UserParameters
        Public Computer As String
        Public Label As System.Windows.Forms.ToolStripStatusLabel
        Public ListView As System.Windows.Forms.ListView
        Public Item As System.Windows.Forms.ListViewItem
        Public startDelegate As StartCounterDelegate
        Public Sub StartCounting(ByVal state As Object)
            startDelegate(Computer, Label, ListView, Item)
        End Sub
    End Class

    ''' <summary>
    ''' The count is raised and shown before Start, so the worker's ReduceThreads always follows it.
    ''' Clearing the locals afterwards doesn't stop the background thread, because its delegate
    ''' still refers to clsParameters.
    ''' </summary>
    Public Sub FindUserNewThread(ByVal Computer As String, ByVal Label As System.Windows.Forms.ToolStripStatusLabel, ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
        On Error Resume Next
        Dim clsParameters As New UserParameters
        clsParameters.Computer = Computer
        clsParameters.Label = Label
        clsParameters.ListView = ListView
        clsParameters.Item = Item
        clsParameters.startDelegate = AddressOf ScanComputer
        Dim t As New Thread(AddressOf clsParameters.StartCounting)
        t.IsBackground = True
        MultiScanThreadCount = MultiScanThreadCount + 1
        ChangeMDThreadCountxx(Label, MultiScanThreadCount)
        t.Start()
        clsParameters = Nothing
        t = Nothing

    End Sub

    ''' <summary>
    ''' Writes nothing when GetIPAddress returns an empty string, and clears the user cell when the
    ''' ping fails. A reachable machine whose registry can't be opened is left untouched. A machine
    ''' whose reported name differs from SmallComputerName(Computer) is skipped, so a user read from
    ''' that address is never recorded against this row.
    ''' </summary>
    Public Sub ScanComputer(ByVal Computer As String, _
                    ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                    ByVal ListView As System.Windows.Forms.ListView, _
                    ByVal Item As System.Windows.Forms.ListViewItem)

        On Error Resume Next
        Dim IPAddress As String
        Dim RestulStatus As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping()
        IPAddress = GetIPAddress(Computer)
        Dim PingState As System.Net.NetworkInformation.PingReply
        Dim RegistryAccess As Boolean = False
        Dim UserName As String = ""
        If IPAddress.Length > 0 Then
            PingState = RestulStatus.Send(IPAddress, 3000)
            If PingState.Status = NetworkInformation.IPStatus.Success Then
                RegistryAccess = CheckRegistryAccess(Computer, IPAddress, ListView)
                If RegistryAccess = True Then
                    ' Read through the IP address; a failed read gives an empty string, which
                    ' fails the comparison below unless SmallComputerName also returns empty.
                    Dim sComputerName As String = VB.UCase(GetString(Computer, Microsoft.Win32.RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName", True, IPAddress))
                    If VB.UCase(sComputerName) <> VB.UCase(SmallComputerName(Computer)) Then
                        ReduceThreads(Label)
                        Exit Sub
                    Else
                        If Computer = "" Then
                            ReduceThreads(Label)
                            Exit Sub
                        End If
                    End If
                End If
                If RegistryAccess = True Then
                    ' Both branches write the result, so an empty name still clears the user cell
                    ' and sets LoggedOn to an empty string.
                    UserName = GetUserName(Computer, RegistryAccess, IPAddress)
                    If UserName.Length > 0 Then
                        UpdateListView(Computer, UserName, IPAddress, ListView, Item)
                    Else
                        UpdateListView(Computer, UserName, IPAddress, ListView, Item)
                    End If
                End If
            Else
                ' The ping status text goes in the IPAddress argument; the user cell is cleared.
                UpdateListView(Computer, "", PingState.Status.ToString, ListView, Item)
            End If
        End If
        ' Reached on every path that didn't exit early, pairing with the increment in
        ' FindUserNewThread.
        ReduceThreads(Label)
    End Sub

    Private Function GetUserName(ByVal Computer As String, _
                    ByVal RegistryAccess As Boolean, _
                    ByVal IPAddress As String) As String
        Dim cKeys() As String
        Dim cKey() As String
        Dim UserName As String = ""
        Dim ii As Integer
        Dim Processes() As Process
        Try
            Try
                Processes = Process.GetProcessesByName("explorer", Computer)
                If Processes.Length = 0 Then
                    UserName = ""
                    Return UserName
                End If
            Catch ex As Exception

            End Try
            Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
            Dim http As Microsoft.Win32.RegistryKey = rk.OpenSubKey("")
            cKeys = http.GetSubKeyNames()
            For ii = 0 To cKeys.Length - 1
                Dim temp As String = cKeys(ii).ToString
                If temp = ".DEFAULT" Then Continue For
                If temp = "S-1-5-18" Then Continue For
                If temp = "S-1-5-19" Then Continue For
                If temp = "S-1-5-20" Then Continue For
                ' A key name shorter than seven characters makes Substring throw; the outer Catch
                ' then ends the loop and the call returns an empty string.
                If cKeys(ii).Substring(cKeys(ii).Length - 7) = "Classes" Then Continue For
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
                Try

                    Dim rk2 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.Users, Computer)
                    Dim http2 As Microsoft.Win32.RegistryKey = rk2.OpenSubKey(cKeys(ii) & "\Volatile Environment")
                    ' When the profile has no Volatile Environment key, http2 is Nothing, so this
                    ' line throws and the Catch below moves on to the next SID.
                    cKey = http2.GetSubKeyNames

                    'Get the domain name from the registry
                    'check for an Active domain
                    Try
                        Dim sDomain As String = GetString(Computer, Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultDomainName", False, IPAddress)
                        If sDomain.Length > 0 Then
                            Dim sUser As String = GetString(Computer, Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", "DefaultUserName", False, IPAddress)
                            If sUser.Length > 0 Then
                                UserName = sDomain & "\" & sUser
                                cKeys = Nothing
                                cKey = Nothing
                                Return UserName
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        Dim sDomain As String = GetString(Computer, Microsoft.Win32.RegistryHive.Users, cKeys(ii) & "\Volatile Environment", "USERDOMAIN", False, IPAddress)
                        If sDomain.Length > 0 Then
                            Dim sUser As String = GetString(Computer, Microsoft.Win32.RegistryHive.Users, cKeys(ii) & "\Volatile Environment", "USERNAME", False, IPAddress)
                            If sUser.Length > 0 Then
                                UserName = sDomain & "\" & sUser
                                cKeys = Nothing
                                cKey = Nothing
                                Return UserName
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    ' Reached when neither registry source gave both parts, so later SIDs are
                    ' never examined.
                    UserName = GetWMIUserName(Computer)
                    cKeys = Nothing
                    cKey = Nothing
                    Return UserName
                Catch ex As Exception

                End Try
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
            Next
        Catch ex As Exception

        End Try
        Return UserName
    End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

    'Get user WindowsXP and Server 2003
    Private Function GetWMIUserName(ByVal Computer As String) As String
        ' Reads UserName from each Win32_ComputerSystem instance under \\Computer\root\cimv2 and
        ' keeps the last one. WMI gives Nothing when no user is logged on, which becomes an empty
        ' string below. Any WMI failure is swallowed, leaving whatever was read before it.
        Dim UserName As String = ""
        Dim managementClass As ManagementClass = New ManagementClass("\\" & Computer & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Dim managementObject As ManagementObject = Nothing
        Try
            For Each managementObject In managementClass.GetInstances
                UserName = managementObject.Item("UserName")
            Next
        Catch ex As Exception

        Finally
            ' make sure these disposables are really freed
            If Not (managementObject) Is Nothing Then
                managementObject.Dispose()
            End If
            If Not (managementClass) Is Nothing Then
                managementClass.Dispose()
            End If
            managementObject = Nothing
            managementClass = Nothing
        End Try
        If UserName Is Nothing Then UserName = ""
        Return UserName
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' True only when HKLM\Software\Microsoft\Windows NT\CurrentVersion at the address opens with
    ''' write access requested; a missing key or any exception gives False.
    ''' </summary>
    Private Function CheckRegistryAccess(ByVal Computer As String, ByVal IPAddress As String, _
                    ByVal ListView As System.Windows.Forms.ListView) As Boolean
        Dim rkKey As Microsoft.Win32.RegistryKey
        Dim fKey As String = "Software\Microsoft\Windows NT\CurrentVersion"
        rkKey = Nothing
        Try
            rkKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, IPAddress).OpenSubKey(fKey, True)
            If rkKey Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads one string value from the remote hive at IPAddress. A missing subkey, a missing value
    ''' (GetValue's default) and every exception all return an empty string, so callers can't tell
    ''' them apart; Scanning only picks which Return runs.
    ''' </summary>
    Private Function GetString(ByVal Computer As String, _
                            ByVal Hive As Microsoft.Win32.RegistryHive, _
                            ByVal SubKey As String, _
                            ByVal Value As String, _
                            ByVal Scanning As Boolean, ByVal IPAddress As String) As String
        Dim retStringx As String = ""
        Dim rkKey As Microsoft.Win32.RegistryKey
        Try
            rkKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Hive, IPAddress).OpenSubKey(SubKey, False)
            If rkKey IsNot Nothing Then
                retStringx = rkKey.GetValue(Value, "")
                rkKey.Close()
                Return retStringx
            Else
                Return ""
            End If
        Catch ex As Exception
            If Scanning = False Then
                Return ""
            End If
            If Err.Description <> "Object reference not set to an instance of an object." Then
            Else

            End If
            Return ""
        End Try
    End Function

    Private Sub ChangeMDThreadCount(ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                    ByVal ThreadCount As Integer)
        On Error Resume Next
        ChangeMDThreadCountxx(Label, ThreadCount)

    End Sub
    ''' <summary>
    ''' Negative counts aren't shown; for example, ThreadCount 3 sets the label to "Scanning (3)
    ''' Threads".
    ''' </summary>
    Private Sub ChangeMDThreadCountxx(ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                        ByVal ThreadCount As Integer)
        On Error Resume Next
        If ThreadCount >= 0 Then
            Label.Text = "Scanning (" & CStr(ThreadCount) & ") Threads"
        End If
    End Sub

    ''' <summary>
    ''' Lowers the count only from zero or above, so it stops at -1. For example, 1 becomes 0 and
    ''' shows "Scanning (0) Threads", while 0 becomes -1 and leaves the label unchanged.
    ''' </summary>
    Private Sub ReduceThreads(ByVal Label As System.Windows.Forms.ToolStripStatusLabel)
        On Error Resume Next
        If MultiScanThreadCount >= 0 Then
            MultiScanThreadCount = MultiScanThreadCount - 1
            ChangeMDThreadCount(Label, MultiScanThreadCount)
        End If
    End Sub

    ''' <summary>
    ''' Runs UpdateListViewxx on the list view's UI thread; Invoke blocks the scan thread until the
    ''' row and database updates finish.
    ''' </summary>
    Public Sub UpdateListView(ByVal Computer As String, ByVal UserName As String, ByVal IPAddress As String, _
                        ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
        On Error Resume Next
        If ListView.InvokeRequired = True Then
            ListView.Invoke(New DelUpdateListView(AddressOf UpdateListViewxx), New Object() {Computer, UserName, IPAddress, ListView, Item})
        Else
            UpdateListViewxx(Computer, UserName, IPAddress, ListView, Item)
        End If
    End Sub

    ''' <summary>
    ''' Rows for which AlreadyIsIPAddress(Computer) is True are left alone. Otherwise UserName goes
    ''' in sub-item 1 and in Asset.LoggedOn, with single quotes doubled so a'b becomes a''b inside
    ''' the SQL literal.
    ''' </summary>
    Private Sub UpdateListViewxx(ByVal Computer As String, ByVal UserName As String, ByVal IPAddress As String, _
                    ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
        On Error Resume Next
        If AlreadyIsIPAddress(Computer) = True Then
            Exit Sub
        Else
            ListView.BeginUpdate()
            Item.SubItems(1).Text = UserName
            ' Resizing sets every column from its content, so column 3 is hidden only afterwards;
            ' swapping these two lines would show it again.
            ListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            ListView.Columns(3).Width = 0
            ListView.EndUpdate()
            SingleCommand("Update Asset Set LoggedOn ='" & Replace(UserName, "'", "''") & "' " & _
                "Where Computer ='" & Replace(Computer, "'", "''") & "'")
        End If
    End Sub

End Module
