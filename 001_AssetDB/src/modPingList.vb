Option Explicit On
Imports Microsoft.Win32

''' <summary>
''' Pings a computer on a background thread and marks its row in a ListView: green with the
''' round-trip time and host name when it answers, salmon otherwise. CheckRangeNewThread wraps the
''' target and list in a PingParameters object, whose StartCounting calls PingBack on the new
''' thread. PingBack hands the result to SetDisplayText, through Invoke when it runs off the UI
''' thread. PingBack is public, so it can also be called directly; it then runs synchronously and
''' returns the ping outcome.
''' </summary>
Module modPingList

    Sub CheckRangeNewThread(ByVal Computer As String, ByVal ListView As ListView)
        On Error Resume Next
        Dim pp As New PingParameters
        Dim t As Threading.Thread
        pp.Computer = Computer
        pp.ListView = ListView
        pp.startDelegate = New StartCounterDelegate(AddressOf PingBack)

        t = New Threading.Thread(New Threading.ThreadStart(AddressOf pp.StartCounting))
        t.IsBackground = True
        t.Start()

        pp = Nothing
        t = Nothing
    End Sub

    'if the ping request comes back as success then update the matching list item.
    'This runs on a background thread, so an invoke is necessary to write back to the GUI. 
    Public Function PingBack(ByVal Computer As String, ByVal ListView As ListView) As Boolean
        Dim Success As Boolean = False
        Dim Pinger As New Net.NetworkInformation.Ping
        Dim Reply As Net.NetworkInformation.PingReply = Nothing
        Dim Hostname As String = ""

        Try
            Reply = Pinger.Send(Computer, 2000)
            If Reply.Status = Net.NetworkInformation.IPStatus.Success Then
                Success = True
            Else
                Success = False
            End If
        Catch ex As Exception
            Success = False
        End Try

        If Success Then
            'try to get the hostname
            Try
                ' A reverse DNS failure is swallowed. The host name stays empty, but the row is
                ' still marked as answering.
                Hostname = Net.Dns.GetHostEntry(Computer).HostName
            Catch
            End Try

            If ListView.InvokeRequired Then
                ' Arguments reach ChangeTextControlDelegate by position, so their order must
                ' follow its five parameters.
                ListView.Invoke(New ChangeTextControlDelegate(AddressOf SetDisplayText), New Object() {ListView, Computer, True, Hostname, Reply.RoundtripTime})
            Else
                SetDisplayText(ListView, Computer, True, Hostname, Reply.RoundtripTime)
            End If


        Else
            If ListView.InvokeRequired Then
                ListView.Invoke(New ChangeTextControlDelegate(AddressOf SetDisplayText), New Object() {ListView, Computer, False, "", 0})
            Else
                SetDisplayText(ListView, Computer, False, "", 0)
            End If
        End If

        Pinger.Dispose()

        Reply = Nothing
        Hostname = Nothing
        Return Success
    End Function

    Private Sub SetDisplayText(ByVal LV As ListView, ByVal IPAddress As String, ByVal Response As Boolean, ByVal Hostname As String, ByVal ResponseTime As Long)
        On Error Resume Next
        Dim TempListItem As ListViewItem
        TempListItem = LV.FindItemWithText(IPAddress)

        LV.BeginUpdate()
        If Response Then
            ' Response time and host name are appended after whatever subitems the row already
            ' holds, so their column position depends on how many subitems it had before.
            TempListItem.SubItems.Add(ResponseTime)
            TempListItem.SubItems.Add(Hostname)
            TempListItem.BackColor = Color.LightGreen
        Else
            TempListItem.BackColor = Color.Salmon
        End If
        LV.EndUpdate()

        TempListItem = Nothing
    End Sub

    Public Delegate Sub ChangeTextControlDelegate(ByVal aTextBox As ListView, ByVal IPAddress As String, ByVal Response As Boolean, ByVal Hostname As String, ByVal ResponseTime As Long)
    Public Delegate Function StartCounterDelegate(ByVal Computer As String, ByVal ListView As ListView) As Boolean

    Public Class PingParameters
        Public Computer As String
        Public ListView As ListView
        Public startDelegate As StartCounterDelegate

        Sub StartCounting()
            startDelegate(Me.Computer, Me.ListView)
        End Sub
    End Class

End Module
