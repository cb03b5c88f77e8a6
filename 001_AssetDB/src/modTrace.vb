<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AssetDB.Tests")>
Module modTrace
    Public TraceComplete As Boolean
    Public SuccessCount As Integer
    Public Resized As Boolean
    Private ReachedHop As Integer

    Private Delegate Sub ShowHopDelegate(ByVal LV As ListView, ByVal Item As ListViewItem, ByVal Hop As Integer, ByVal Reply As Net.NetworkInformation.PingReply, ByVal HostName As String)

    ''' <summary>
    ''' Pings Address with a time-to-live of Hop on a new thread and fills Item (IP address, ms, name)
    ''' with the router that answered. The first hop that reaches the address ends the trace.
    ''' </summary>
    Public Sub TraceNewThread(ByVal Address As String, ByVal LV As ListView, ByVal Item As ListViewItem, ByVal Hop As Integer, ByVal NoNameLookup As Boolean, ByVal Destination As String)
        Dim t As New Threading.Thread(AddressOf TraceHopThread)
        t.IsBackground = True
        t.Start(New Object() {Address, LV, Item, Hop, NoNameLookup})
    End Sub

    Private Sub TraceHopThread(ByVal Parameters As Object)
        TraceHop(Parameters(0), Parameters(1), Parameters(2), Parameters(3), Parameters(4))
    End Sub

    Private Sub TraceHop(ByVal Address As String, ByVal LV As ListView, ByVal Item As ListViewItem, ByVal Hop As Integer, ByVal NoNameLookup As Boolean)
        Dim Reply As Net.NetworkInformation.PingReply = Nothing
        Dim HostName As String = ""
        Try
            Using Pinger As New Net.NetworkInformation.Ping
                Reply = Pinger.Send(Address, 2000, New Byte(31) {}, New Net.NetworkInformation.PingOptions(Hop, True))
            End Using
            If Not NoNameLookup Then HostName = Net.Dns.GetHostEntry(Reply.Address).HostName
        Catch ex As Exception
        End Try
        Try
            LV.Invoke(New ShowHopDelegate(AddressOf ShowHop), LV, Item, Hop, Reply, HostName)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowHop(ByVal LV As ListView, ByVal Item As ListViewItem, ByVal Hop As Integer, ByVal Reply As Net.NetworkInformation.PingReply, ByVal HostName As String)
        On Error Resume Next
        If Item.ListView Is Nothing Then Exit Sub
        If Reply Is Nothing OrElse (Reply.Status <> Net.NetworkInformation.IPStatus.Success And Reply.Status <> Net.NetworkInformation.IPStatus.TtlExpired) Then
            Item.SubItems(1).Text = "*"
        Else
            Item.SubItems(1).Text = Reply.Address.ToString
            Item.SubItems(2).Text = Reply.RoundtripTime
            Item.SubItems(3).Text = HostName
            If Reply.Status = Net.NetworkInformation.IPStatus.Success Then
                If SuccessCount = 0 Or Hop < ReachedHop Then ReachedHop = Hop
                SuccessCount += 1
                TraceComplete = True
            End If
        End If
        ' Hops sent past the one that reached the address are dropped.
        If SuccessCount > 0 Then
            Do While LV.Items.Count > ReachedHop
                LV.Items.RemoveAt(LV.Items.Count - 1)
            Loop
            If Not Resized Then
                LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                Resized = True
            End If
        End If
    End Sub

End Module
