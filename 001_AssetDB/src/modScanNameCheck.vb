' Prunes a list view of computer rows, one background thread per row, removing each computer that
' can't be confirmed as the machine its name points to. NameCheckNewThread puts the arguments in
' UserParameters, raises this module's MultiScanThreadCount and starts a thread running
' ScanComputer. ScanComputer resolves and pings the address, checks remote registry access and
' compares the remote active computer name with SmallComputerName(Computer). Any failure calls
' UpdateListView, which removes the row on the UI thread and refreshes the node count, and
' ReduceThreads then lowers the count shown in the status label.
Imports System.text.RegularExpressions
Imports VB = Microsoft.VisualBasic
Imports System.Net

Module modScanNameCheck
    Delegate Sub ChangeMultiScanThreadCount(ByVal Label As System.Windows.Forms.Label, ByVal Count As Integer)
    Delegate Sub DelUpdateListView(ByVal Computer As String, ByVal UserName As String, ByVal IPAddress As String, _
                       ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
    Delegate Sub StartCounterDelegate(ByVal Computer As String, _
                        ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                        ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)

    ''' <summary>
    ''' Separate from the field of the same name in modScanForUsers; unqualified references in this
    ''' module resolve to this one.
    ''' </summary>
    Public MultiScanThreadCount As Integer           'count the # of threads hitting the computer db

    ''' <summary>
    ''' Holds the scan arguments for the worker; StartCounting takes no parameter, so it matches
    ''' ThreadStart and forwards the fields to startDelegate.
    ''' </summary>
    Public Class UserParameters
        Public Computer As String
        Public Label As System.Windows.Forms.ToolStripStatusLabel
        Public ListView As System.Windows.Forms.ListView
        Public Item As System.Windows.Forms.ListViewItem
        Public startDelegate As StartCounterDelegate
        Public Sub StartCounting()
            startDelegate(Computer, Label, ListView, Item)
        End Sub
    End Class

    ''' <summary>
    ''' The count is raised and shown before Start, so the worker's ReduceThreads always follows it;
    ''' the background thread keeps running after the locals are cleared.
    ''' </summary>
    Public Sub NameCheckNewThread(ByVal Computer As String, ByVal Label As System.Windows.Forms.ToolStripStatusLabel, ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
        On Error Resume Next
        Dim clsParameters As New UserParameters
        clsParameters.Computer = Computer
        clsParameters.Label = Label
        clsParameters.ListView = ListView
        clsParameters.Item = Item
        clsParameters.startDelegate = AddressOf ScanComputer
        Dim t As New Threading.Thread(AddressOf clsParameters.StartCounting)
        t.IsBackground = True
        MultiScanThreadCount = MultiScanThreadCount + 1
        ChangeMDThreadCountxx(Label, MultiScanThreadCount)
        t.Start()
        clsParameters = Nothing
        t = Nothing

    End Sub

    ''' <summary>
    ''' A row survives only when the address resolves, the ping succeeds within 3000 ms, registry
    ''' access is granted and the names match. Every other outcome calls UpdateListView exactly
    ''' once, and ReduceThreads runs on every path.
    ''' </summary>
    Private Sub ScanComputer(ByVal Computer As String, _
                ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                ByVal ListView As System.Windows.Forms.ListView, _
                ByVal Item As System.Windows.Forms.ListViewItem)

        On Error Resume Next
        Dim IPAddress As String
        Dim RestulStatus As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping()
        IPAddress = GetIPAddress(Computer)
        Dim PingState As System.Net.NetworkInformation.PingReply
        Dim RegistryAccess As Boolean = False
        Dim LoggedIn As String = ""
        If IPAddress.Length > 0 Then
            PingState = RestulStatus.Send(IPAddress, 3000)
            If PingState.Status = NetworkInformation.IPStatus.Success Then
                RegistryAccess = CheckRegistryAccess(Computer, IPAddress, ListView)
                If RegistryAccess = True Then
                    ' A failed read returns an empty string, which counts as a mismatch unless
                    ' SmallComputerName(Computer) is empty too.
                    Dim sComputerName As String = VB.UCase(GetString(Computer, Microsoft.Win32.RegistryHive.LocalMachine, "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", "ComputerName", True, IPAddress))
                    If VB.UCase(sComputerName) <> VB.UCase(SmallComputerName(Computer)) Then
                        UpdateListView(Computer, "", PingState.Status.ToString, ListView, Item)
                    End If
                Else
                    UpdateListView(Computer, "", PingState.Status.ToString, ListView, Item)
                End If
            Else
                UpdateListView(Computer, "", "", ListView, Item)
            End If
        Else
            UpdateListView(Computer, "", "", ListView, Item)
        End If
        ReduceThreads(Label)
    End Sub

    ''' <summary>
    ''' True only if HKLM\Software\Microsoft\Windows NT\CurrentVersion at the address opens with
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
    ''' A missing subkey, a missing value and every exception all yield an empty string; Scanning
    ''' only selects which Return runs.
    ''' </summary>
    Private Function GetString(ByVal Computer As String, _
                        ByVal Hive As Microsoft.Win32.RegistryHive, _
                        ByVal SubKey As String, _
                        ByVal Value As String, _
                        ByVal Scanning As Boolean, _
                        ByVal IPAddress As String) As String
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
    ''' For example, a count of 4 shows "Scanning (4) Threads"; negative counts leave the label
    ''' unchanged.
    ''' </summary>
    Private Sub ChangeMDThreadCountxx(ByVal Label As System.Windows.Forms.ToolStripStatusLabel, _
                        ByVal ThreadCount As Integer)

        On Error Resume Next
        If ThreadCount >= 0 Then
            Label.Text = "Scanning (" & CStr(ThreadCount) & ") Threads"
        End If
    End Sub

    ''' <summary>
    ''' Lowers the count only from zero or above, so it stops at -1, which the label then ignores.
    ''' </summary>
    Private Sub ReduceThreads(ByVal Label As System.Windows.Forms.ToolStripStatusLabel)
        On Error Resume Next
        If MultiScanThreadCount >= 0 Then
            MultiScanThreadCount = MultiScanThreadCount - 1
            ChangeMDThreadCount(Label, MultiScanThreadCount)
        End If
    End Sub

    ''' <summary>
    ''' Marshals the removal onto the list view's thread; Invoke waits for it to finish.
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
    ''' Removes the row whatever the other arguments hold, then shows the remaining count on Formx;
    ''' for example, removing one of 10 rows shows "9 Node(s)".
    ''' </summary>
    Private Sub UpdateListViewxx(ByVal Computer As String, ByVal UserName As String, ByVal IPAddress As String, _
                ByVal ListView As System.Windows.Forms.ListView, ByVal Item As System.Windows.Forms.ListViewItem)
        On Error Resume Next
        Item.Remove()
        Formx.lblComputerCount.Text = ListView.Items.Count & " Node(s)"
    End Sub

End Module
