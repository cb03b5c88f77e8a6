Option Strict Off
Option Explicit On
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Builds SNMPv1 GetNext requests for the interface table byte by byte, one datagram per interface,
''' and parses each reply into rows of the given ListView.
''' </summary>
Module modGenerateSNMPInterfacePacket

    ''' <summary>
    ''' Socket and walk position are module-wide, so two walks running at once would replace each
    ''' other's socket and NextInterfaceFrom.
    ''' </summary>
    Private UDP As Socket
    Private Waiting As Boolean
    Private LocalIP As IPAddress
    Private IPRemote As IPEndPoint
    Private RecvBytes() As Byte
    Private GlobalReturn As String
    Private NextInterfaceFrom As Integer

    Public Sub GetSNMPInterfaceDetails(ByVal Listview As ListView, _
                    ByVal IPAddress As String, _
                    ByVal InterfaceNumber As Integer, _
                    ByVal Community As String _
                    )

        Dim MaxInterfaceNumber As Integer
        Try
            ' ifNumber. If the query or conversion fails, MaxInterfaceNumber stays 0 and no rows
            ' are requested.
            MaxInterfaceNumber = CInt(modGetSNMPResponse.GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.1.0", False).ReturnValue)
        Catch ex As Exception
        End Try

        ' Starting at 0 makes the first GetNext return the lowest existing ifIndex.
        NextInterfaceFrom = 0
        ' One request per interface reported by ifNumber. If a request gets no reply,
        ' NextInterfaceFrom is unchanged and the next pass asks for the same row again.
        For loopcount As Integer = 1 To MaxInterfaceNumber
            Dim Packet() As Byte = GenerateSNMPInterfacePacket(NextInterfaceFrom, Community)
            SendSNMPPacket(IPAddress, Packet, Listview, Community)
            Threading.Thread.Sleep(50)
        Next
    End Sub

    Private Function GenerateSNMPInterfacePacket(ByVal InterfaceNumber As Integer, ByVal Community As String) As Byte()
        Dim Packet() As Byte = Nothing
        Try

            Dim OIDBytes() As Byte = GenerateSNMPInterfacePacket(InterfaceNumber)
            Dim CommunityBytes() As Byte = GenerateCommunityPacket(Community)
            Dim VersionBytes() As Byte = GenerateSNMPVersion()

            ' Only the low length byte is filled. Example: a 162-byte PDU, community "public" (8
            ' bytes) and version (3) give 173, a 177-byte datagram. Above 255 CByte throws; with
            ' small interface numbers that happens once the community passes 88 characters.
            Dim MessageHeader() As Byte = GenerateSNMPMessageHeader(OIDBytes.Length + CommunityBytes.Length + VersionBytes.Length)

            '   Building up entire message....
            Dim FullPacket(OIDBytes.Length + CommunityBytes.Length + VersionBytes.Length + MessageHeader.Length - 1) As Byte
            Dim Pos As Integer = 0
            For Each A As Byte In MessageHeader
                FullPacket(Pos) = A
                Pos = Pos + 1
            Next
            For Each A As Byte In VersionBytes
                FullPacket(Pos) = A
                Pos = Pos + 1
            Next
            For Each A As Byte In CommunityBytes
                FullPacket(Pos) = A
                Pos = Pos + 1
            Next
            For Each A As Byte In OIDBytes
                FullPacket(Pos) = A
                Pos = Pos + 1
            Next
            Packet = FullPacket
        Catch ex As Exception
            MsgBox("Error in GenerateSNMPPacket (InterfaceNumber=" & InterfaceNumber & " : Community=" & Community & " : " & ex.Message)
        End Try

        Return Packet
    End Function

    Private Function GenerateSNMPMessageHeader(ByVal LengthOfOtherBits) As Byte()
        Dim Bytes() As Byte = Nothing
        Try
            Dim NewBytes(3) As Byte
            NewBytes(0) = &H30
            NewBytes(1) = &H82
            NewBytes(2) = &H0
            ' An overflowing length makes CByte throw; the message box is shown and Nothing is
            ' returned, which then fails the caller's concatenation as well.
            NewBytes(3) = CByte(LengthOfOtherBits)

            Bytes = NewBytes
        Catch ex As Exception
            MsgBox("Error in GenerateSNMPMessageHeader (Length=" & LengthOfOtherBits & ") : " & ex.Message)
        End Try
        Return Bytes
    End Function

    Private Function GenerateSNMPVersion() As Byte()
        Dim Bytes() As Byte = Nothing
        Try
            Dim NewBytes(2) As Byte
            ' INTEGER 0, meaning SNMP version 1.
            NewBytes(0) = &H2
            NewBytes(1) = &H1
            NewBytes(2) = &H0

            Bytes = NewBytes
        Catch ex As Exception
            MsgBox("Error in GenerateSNMPVersion : " & ex.Message)
        End Try
        Return Bytes
    End Function

    Private Function GenerateCommunityPacket(ByVal Community As String) As Byte()
        Dim Bytes() As Byte = Nothing
        Try
            ' Tag, one-byte length, then one byte per character, so more than 255 characters makes
            ' CByte throw.
            Dim NewBytes(Community.Length + 1) As Byte
            NewBytes(0) = &H4
            NewBytes(1) = CByte(Community.Length)
            For CommunityCount As Integer = 1 To Community.Length Step 1
                NewBytes(CommunityCount + 1) = Asc(Community.Substring(CommunityCount - 1, 1))
            Next
            Bytes = NewBytes
        Catch ex As Exception
            MsgBox("Error generating SNMP community information (" & Community & "): " & ex.Message)
        End Try
        Return Bytes
    End Function

    Private Function GenerateSNMPInterfacePacket(ByVal IntNumber) As Byte()
        Dim Bytes() As Byte = Nothing
        Try

            Dim MainArrayList As New ArrayList
            Dim VBBytes() As Byte
            For loopcount As Integer = 1 To 8
                ' Columns 1 to 8 of ifTable: index, description, type, MTU, speed, physical
                ' address, admin status, oper status.
                VBBytes = GenerateVariableBind("1.3.6.1.2.1.2.2.1." & loopcount & "." & IntNumber)
                MainArrayList.Add(VBBytes)
            Next

            Dim MainArrayListLen As Integer = 0
            For Each TBytes() As Byte In MainArrayList
                MainArrayListLen = MainArrayListLen + TBytes.Length
            Next

            Dim Packet(MainArrayListLen + 17) As Byte
            ' A1 is GetNextRequest, so each varbind names column N at the previous ifIndex and the
            ' agent answers with column N of the following row.
            Packet(0) = &HA1
            Packet(1) = &H82
            Packet(2) = &H0
            ' PDU length counts everything after these four header bytes: 14 fixed bytes plus the
            ' varbinds. Example: interface 3 gives eight 18-byte varbinds, 144 bytes, so this byte
            ' is 158 and the PDU is 162 bytes.
            Packet(3) = CByte(MainArrayListLen + 14)
            Packet(4) = &H2
            Packet(5) = &H2
            ' Request-id is fixed at 35 BD; ParseSNMPPacket skips exactly four bytes for it, so
            ' changing its length means changing that skip too.
            Packet(6) = &H35
            Packet(7) = &HBD
            Packet(8) = &H2
            Packet(9) = &H1
            Packet(10) = &H0
            Packet(11) = &H2
            Packet(12) = &H1
            Packet(13) = &H0
            Packet(14) = &H30
            Packet(15) = &H82
            Packet(16) = &H0
            Packet(17) = CByte(MainArrayListLen)
            Dim SBCount As Integer = 18
            For Each TBytes() As Byte In MainArrayList
                For Each Value As Byte In TBytes
                    Packet(SBCount) = Value
                    SBCount = SBCount + 1
                Next
            Next

            Bytes = Packet
        Catch ex As Exception
            MsgBox("Error generating SNMP packet in 'GenerateSNMPInterfacePacket' IntNumber (" & IntNumber & "): " & ex.Message)
        End Try
        Return Bytes
    End Function

    Private Function GenerateVariableBind(ByVal OID As String) As Byte()
        Dim Bytes() As Byte = Nothing
        Try

            Dim ArrayList As New ArrayList

            '   Build up main OID
            ArrayList.Add(0)        ' Main Null pointer
            ArrayList.Add(5)        ' No idea - but works( Oh yeah - taken from Wireshark captures :) )

            ' The input must begin with "1.3." and no leading dot: the first three characters are
            ' dropped and replaced by 2B, the BER encoding of the first two arcs (40 * 1 + 3 =
            ' 43).
            OID = "2B" + OID.Substring(3)

            Dim OIDNum() As String = Split(OID, ".")
            Dim OIDLen As Integer = 0
            ' Arcs are pushed last-first and the list is reversed at the end, so a multi-byte arc
            ' is also pushed in reverse to come out most significant byte first. "2B" is tested
            ' first because CDbl cannot convert it.
            For loopcount As Integer = OIDNum.Length - 1 To 0 Step -1
                If OIDNum(loopcount) = "2B" Then
                    OIDLen = OIDLen + 1
                    ArrayList.Add(&H2B)
                ElseIf CDbl(OIDNum(loopcount)) > 128 Then
                    Dim IByte() As Byte = GetExtraSNMP(CInt(OIDNum(loopcount)))
                    For loopcount2 As Integer = IByte.Length - 1 To 0 Step -1
                        OIDLen = OIDLen + 1
                        ArrayList.Add(IByte(loopcount2))
                    Next
                Else
                    OIDLen = OIDLen + 1
                    ArrayList.Add(OIDNum(loopcount))
                End If
            Next
            ArrayList.Add(OIDLen)   ' Length of OID...
            ArrayList.Add(&H6)
            ArrayList.Add(OIDLen + 4)
            ArrayList.Add(0)
            ArrayList.Add(&H82)
            ArrayList.Add(&H30)

            Dim Packet(ArrayList.Count - 1) As Byte
            Dim Pos As Integer = 0
            For loopcount As Integer = ArrayList.Count - 1 To 0 Step -1
                Packet(Pos) = CByte(ArrayList(loopcount))
                Pos = Pos + 1
            Next

            Bytes = Packet
        Catch ex As Exception
            MsgBox("Error in 'GenerateVariableBind' (OID=" & OID & "): " & ex.Message)
        End Try
        Return Bytes
    End Function

    ''' <summary>
    ''' Base-128 encoding of one OID arc: every byte but the last has bit 7 set, and each carries
    ''' seven bits. Two bytes cover up to 16383, three up to 2097151. Example: 200 is 1 1001000 in
    ''' binary, giving 81 48.
    ''' </summary>
    Private Function GetExtraSNMP(ByVal Value As Integer) As Byte()
        Dim NBytes() As Byte = Nothing
        Dim Byte1 As Short = 0
        Dim Byte2 As Short = 0
        Dim Byte3 As Short = 0

        Try
            If Value > 16383 Then
                ReDim NBytes(2)

                '   Convert to binary...
                Dim Tstr As String = Convert.ToString(Value, 2)
                Dim PreLen As Short = 21 - Tstr.Length
                Dim LoopCount As Short
                If PreLen > 0 Then
                    For LoopCount = 1 To PreLen
                        Tstr = "0" & Tstr
                    Next
                End If

                '   Byte 1
                Byte1 = Byte1 + 128
                If Tstr.Substring(0, 1) = 1 Then
                    Byte1 = Byte1 + 64
                End If
                If Tstr.Substring(1, 1) = 1 Then
                    Byte1 = Byte1 + 32
                End If
                If Tstr.Substring(2, 1) = 1 Then
                    Byte1 = Byte1 + 16
                End If
                If Tstr.Substring(3, 1) = 1 Then
                    Byte1 = Byte1 + 8
                End If
                If Tstr.Substring(4, 1) = 1 Then
                    Byte1 = Byte1 + 4
                End If
                If Tstr.Substring(5, 1) = 1 Then
                    Byte1 = Byte1 + 2
                End If
                If Tstr.Substring(6, 1) = 1 Then
                    Byte1 = Byte1 + 1
                End If

                '   Byte 2
                Byte2 = Byte2 + 128
                If Tstr.Substring(7, 1) = 1 Then
                    Byte2 = Byte2 + 64
                End If
                If Tstr.Substring(8, 1) = 1 Then
                    Byte2 = Byte2 + 32
                End If
                If Tstr.Substring(9, 1) = 1 Then
                    Byte2 = Byte2 + 16
                End If
                If Tstr.Substring(10, 1) = 1 Then
                    Byte2 = Byte2 + 8
                End If
                If Tstr.Substring(11, 1) = 1 Then
                    Byte2 = Byte2 + 4
                End If
                If Tstr.Substring(12, 1) = 1 Then
                    Byte2 = Byte2 + 2
                End If
                If Tstr.Substring(13, 1) = 1 Then
                    Byte2 = Byte2 + 1
                End If

                '   Byte 3
                If Tstr.Substring(14, 1) = 1 Then
                    Byte3 = Byte3 + 64
                End If
                If Tstr.Substring(15, 1) = 1 Then
                    Byte3 = Byte3 + 32
                End If
                If Tstr.Substring(16, 1) = 1 Then
                    Byte3 = Byte3 + 16
                End If
                If Tstr.Substring(17, 1) = 1 Then
                    Byte3 = Byte3 + 8
                End If
                If Tstr.Substring(18, 1) = 1 Then
                    Byte3 = Byte3 + 4
                End If
                If Tstr.Substring(19, 1) = 1 Then
                    Byte3 = Byte3 + 2
                End If
                If Tstr.Substring(20, 1) = 1 Then
                    Byte3 = Byte3 + 1
                End If

            Else
                ReDim NBytes(1)

                '   Convert to binary...
                Dim Tstr As String = Convert.ToString(Value, 2)
                Dim PreLen As Short = 14 - Tstr.Length
                Dim LoopCount As Short
                If PreLen > 0 Then
                    For LoopCount = 1 To PreLen
                        Tstr = "0" & Tstr
                    Next
                End If

                '   Byte 1
                Byte1 = Byte1 + 128
                If Tstr.Substring(0, 1) = 1 Then
                    Byte1 = Byte1 + 64
                End If
                If Tstr.Substring(1, 1) = 1 Then
                    Byte1 = Byte1 + 32
                End If
                If Tstr.Substring(2, 1) = 1 Then
                    Byte1 = Byte1 + 16
                End If
                If Tstr.Substring(3, 1) = 1 Then
                    Byte1 = Byte1 + 8
                End If
                If Tstr.Substring(4, 1) = 1 Then
                    Byte1 = Byte1 + 4
                End If
                If Tstr.Substring(5, 1) = 1 Then
                    Byte1 = Byte1 + 2
                End If
                If Tstr.Substring(6, 1) = 1 Then
                    Byte1 = Byte1 + 1
                End If

                '   Byte 2
                If Tstr.Substring(7, 1) = 1 Then
                    Byte2 = Byte2 + 64
                End If
                If Tstr.Substring(8, 1) = 1 Then
                    Byte2 = Byte2 + 32
                End If
                If Tstr.Substring(9, 1) = 1 Then
                    Byte2 = Byte2 + 16
                End If
                If Tstr.Substring(10, 1) = 1 Then
                    Byte2 = Byte2 + 8
                End If
                If Tstr.Substring(11, 1) = 1 Then
                    Byte2 = Byte2 + 4
                End If
                If Tstr.Substring(12, 1) = 1 Then
                    Byte2 = Byte2 + 2
                End If
                If Tstr.Substring(13, 1) = 1 Then
                    Byte2 = Byte2 + 1
                End If
            End If

            Dim NBytes2(NBytes.Length - 1) As Byte
            For LoopCount As Short = 0 To NBytes.Length - 1
                If LoopCount = 0 Then
                    NBytes2(LoopCount) = Byte1
                End If
                If LoopCount = 1 Then
                    NBytes2(LoopCount) = Byte2
                End If
                If LoopCount = 2 Then
                    NBytes2(LoopCount) = Byte3
                End If
            Next
            NBytes = NBytes2
        Catch ex As Exception
            MsgBox("Error in SNMPExtraCode (Value = " & Value & ") : " & ex.Message)
        End Try

        Return NBytes
    End Function

    Private Sub SendSNMPPacket(ByVal IP As String, ByVal SNMPPacket() As Byte, ByVal Listview As ListView, ByVal Community As String)
        Dim Tries As Integer = 1
        Try

TryAgain:
            '   Sets up the UDP Object
            If Not UDP Is Nothing Then
                If UDP.Connected Then
                    UDP.Close()
                End If
            End If
            UDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            LocalIP = GetLocalIPAddress()
            Dim LocalPort As Integer
            Do Until 1 = 0
                Try
                    LocalPort = GetRandomPort()
                    UDP.Bind(New IPEndPoint(LocalIP, LocalPort))
                    Exit Do
                Catch ex As Exception
                    ' Only a disposed-socket failure, matched on the English message text, gets a
                    ' new socket; any other Bind failure retries on the same socket with another
                    ' random port. The loop exits only when Bind succeeds.
                    If ex.Message.Substring(0, 32) = "Cannot access a disposed object." Then
                        UDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                    End If
                End Try
            Loop

            Dim S As String = IP
            ' 161 is the SNMP agent port.
            IPRemote = New IPEndPoint(Net.IPAddress.Parse(S), 161)
            Try
                UDP.Connect(IPRemote)
                UDP.Send(SNMPPacket)
                ReDim RecvBytes(1024)
                ' With one retry, an agent that never answers costs about ten seconds per
                ' interface.
                UDP.ReceiveTimeout = 5000
                UDP.ReceiveFrom(RecvBytes, 0, RecvBytes.Length, SocketFlags.None, IPRemote)
                ParseSNMPPacket(Listview, RecvBytes, Community, IP)
            Catch ex As Exception
                ' One retry with a fresh socket after any connect, send or receive failure. Parse
                ' errors do not count, since ParseSNMPPacket catches its own.
                If Tries = 1 Then
                    Tries = 2
                    GoTo TryAgain
                End If
            End Try
        Catch ex As Exception
        End Try

    End Sub

    Private Function GetRandomPort() As Integer
        Dim NewNum As Integer
        ' Local port 5000 to 5499.
        NewNum = Int(Rnd() * 500) + 5000
        Return NewNum
    End Function

    Private Sub ParseSNMPPacket(ByVal Listview As ListView, ByVal Bytes() As Byte, ByVal Community As String, ByVal IPAddress As String)

        Try
            Dim Pos As Integer = 0
            Pos = Pos + 1           ' Points at start of header
            If Bytes(Pos) = &H81 Then
                Pos = Pos + 1       ' Points at ...
            ElseIf Bytes(Pos) = &H82 Then
                Pos = Pos + 2       ' Points at ...
            End If

            ' Shrinks the 1025-byte receive buffer to the last length byte plus three elements, so
            ' the varbind loop ends with the message instead of running into unused zero bytes.
            ' For a length in the 81 form this is exactly the message size; only the low byte of
            ' an 82 length is used.
            ReDim Preserve Bytes(Bytes(Pos) + 2)

            Pos = Pos + 1           ' points at start of Version pos
            Pos = Pos + 3           ' points at start of community pos
            Pos = Pos + 1           ' points at length of community
            Pos = Pos + (Bytes(Pos) + 1)
            Pos = Pos + 1           ' Points at length of OID list
            If Bytes(Pos) = &H81 Then
                Pos = Pos + 1
            ElseIf Bytes(Pos) = &H82 Then
                Pos = Pos + 2
            End If            ' Points at start of OID list
            Pos = Pos + 1

            ' These fixed skips match the request this module sends: a four-byte request-id (02 02
            ' 35 BD) and one-byte error-status and error-index values. A longer field in the reply
            ' would shift every later offset.
            Pos = Pos + 4       ' Points at start of OID length..
            Pos = Pos + 3       ' Skips an unknown....
            Pos = Pos + 3       ' Skips over 06 NN 30 ?
            Pos = Pos + 1
            If Bytes(Pos) = &H81 Then
                Pos = Pos + 1
            ElseIf Bytes(Pos) = &H82 Then
                Pos = Pos + 2
            End If
            Pos = Pos + 1

            ' Loops while there is information to read
            Dim AL As New ArrayList
            Dim Parsed As SNMPMultiParsed
            Dim TB() As Byte
            Dim OBytes As Integer
            Dim ValLen As Integer = 0
            Dim ValType As Integer = 0
            Dim SubType As String = ""
            Dim xInterface As String = ""
            Dim Value As String = ""
            Dim OIDNum() As String
            ' Each pass reads one varbind, starting at its 30 tag; varbind, OID and value lengths
            ' must all be in one-byte short form.
            While Pos < Bytes.Length - 1
                Dim OID As String = ""
                Pos = Pos + 1       ' Points at coming bytes length
                ValLen = Bytes(Pos)
                Pos = Pos + 1       ' Points at total OID return length
                Pos = Pos + 1       ' Points at OID length
                OBytes = Bytes(Pos)
                Pos = Pos + 1       ' Points at start of OID
                ReDim TB(OBytes - 1)
                For loopcount As Integer = 0 To OBytes - 1
                    TB(loopcount) = Bytes(Pos)
                    Pos = Pos + 1
                Next
                OID = DecodeOID(TB)
                OIDNum = Split(OID, ".")
                ' The OID ends in column.ifIndex; both are taken from the reply, not the request.
                SubType = OIDNum(OIDNum.Length - 2)
                xInterface = OIDNum(OIDNum.Length - 1)
                ValType = GetValType(Bytes(Pos))
                Pos = Pos + 1           ' Points at length of value
                ValLen = Bytes(Pos)
                Pos = Pos + 1           ' Points at the first byte of the  value
                Value = ""
                ' Only types 1, 2 and 4 move Pos past the value; for any other type the next pass
                ' starts reading at the value's first byte.
                Select Case ValType
                    Case 1, 2
                        ReDim TB(ValLen - 1)
                        For loopcount As Integer = 1 To ValLen
                            TB(loopcount - 1) = Bytes(Pos)
                            Pos = Pos + 1
                        Next
                        Value = GetInteger(TB)
                    Case 3
                        Value = GetTimeTicks(Bytes)
                    Case 4
                        ReDim TB(ValLen - 1)
                        For loopcount As Integer = 1 To ValLen
                            TB(loopcount - 1) = Bytes(Pos)
                            Pos = Pos + 1
                        Next
                        Value = GetOctetString(TB)
                End Select
                Parsed.SubType = CInt(SubType)
                Parsed.Value = Value
                Parsed.xInterface = CInt(xInterface)
                Parsed.Community = Community
                Parsed.IPAddress = IPAddress
                ' Parsed is reused across passes; adding a Structure to an ArrayList boxes a copy,
                ' so earlier entries are unaffected.
                AL.Add(Parsed)
            End While

            UpdateSNMPInterfaceListView(Listview, AL)
        Catch ex As Exception

        End Try

    End Sub

    Public Delegate Sub ChangeSNMPInterfaceListViewControlDelegate(ByVal ListView As ListView, ByVal PA As ArrayList)
    Private Sub UpdateSNMPInterfaceListView(ByVal Listview As ListView, ByVal PA As ArrayList)
        ' Invoke blocks until the UI thread has updated the list.
        If Listview.InvokeRequired Then
            Dim d As New ChangeSNMPInterfaceListViewControlDelegate(AddressOf RealUpdateSNMPInterfaceListView)
            Listview.Invoke(d, New Object() {Listview, PA})
        Else
            RealUpdateSNMPInterfaceListView(Listview, PA)
        End If
    End Sub
    Private Sub RealUpdateSNMPInterfaceListView(ByVal ListView As ListView, ByVal PA As ArrayList)
        On Error Resume Next
        Dim P As SNMPMultiParsed
        Dim lvw As ListViewItem = Nothing
        For Each P In PA
            ' Subtype 1 (ifIndex) starts a new row with ten empty sub-items, giving the eleven
            ' columns the Case arms below index into.
            If P.SubType = 1 Then
                lvw = ListView.Items.Add(P.xInterface)
                For Count As Integer = 1 To 10
                    lvw.SubItems.Add("")
                Next
            Else
                '   Need to create LVW if one doesn't exist.....
                If lvw Is Nothing Then
                    lvw = ListView.Items.Add(P.xInterface)
                    For Count As Integer = 1 To 10
                        lvw.SubItems.Add("")
                    Next
                End If
                ' Sub-items: 1 admin status, 2 oper status, 3 description, 4 IP address, 5 type
                ' name, 6 speed, 7 physical address; subtype 4 (MTU) is not shown.
                Select Case P.SubType
                    Case 2
                        lvw.SubItems(3).Text = P.Value
                    Case 3
                        Dim TypeCode As Int16 = CShort(P.Value)
                        Dim TypeString As String = GetInterfaceTypeString(TypeCode)
                        P.Value = CStr(TypeCode)
                        lvw.SubItems(5).Text = TypeString
                    Case 4

                    Case 5
                        lvw.SubItems(6).Text = P.Value
                    Case 6
                        lvw.SubItems(7).Text = P.Value
                    Case 7
                        lvw.SubItems(1).Text = P.Value
                    Case 8
                        lvw.SubItems(2).Text = P.Value
                    Case 28     ' IP Address
                        lvw.SubItems(4).Text = P.Value
                End Select
            End If

            ' Colour is re-evaluated after every varbind, so the final colour comes from sub-items
            ' 1 and 2 (subtypes 7 and 8), which arrive last: 1/1 green, 2/any grey, 1/2 salmon;
            ' any other pair keeps the earlier colour.
            If lvw.SubItems(1).Text = "1" And lvw.SubItems(2).Text = "1" Then
                lvw.BackColor = Color.LightGreen
            End If
            If lvw.SubItems(1).Text = "2" Then
                lvw.BackColor = Color.LightGray
            End If
            If lvw.SubItems(1).Text = "1" And lvw.SubItems(2).Text = "2" Then
                lvw.BackColor = Color.LightSalmon
            End If

            Dim Ret As String
            ' Runs inside the loop, so every parsed varbind costs a further blocking request,
            ' eight per reply, on the thread that owns the ListView. A "Timeout" answer blanks
            ' column 4; an "Error" answer leaves it unchanged.
            Dim Result As SNMPWalkResult = modGetSNMPResponse.GetSNMPResponse(P.IPAddress, P.Community, ".1.3.6.1.4.1.9.2.2.1.1.28." & P.xInterface, False)
            Ret = Result.ReturnValue
            If Ret = "Timeout" Then
                Ret = ""
            End If
            If Ret <> "Error" Then
                lvw.SubItems(4).Text = Ret
            End If
        Next
        ListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        ListView.Visible = True
        Application.DoEvents()
    End Sub

    Friend Structure SNMPMultiParsed
        Public xInterface As Integer
        Public SubType As Integer
        Public Value As String
        Public Community As String
        Public IPAddress As String
    End Structure

    Private Function DecodeOID(ByVal Bytes() As Byte) As String
        On Error Resume Next
        Dim SB As New StringBuilder
        For loopcount As Integer = 0 To Bytes.Length - 1
            ' The first byte is always shown as "1.3" whatever its value.
            If loopcount = 0 Then
                SB.Append("1.3")
            Else
                ' An arc with bit 7 set is read as exactly two bytes, covering arcs up to 16383.
                If TestBit(Bytes(loopcount), 7) Then
                    SB.Append("." & DecodeBigByte(Bytes(loopcount), Bytes(loopcount + 1)))
                    loopcount = loopcount + 1
                Else
                    SB.Append("." & Bytes(loopcount))
                End If
            End If
        Next

        Dim Values() As String = Split(SB.ToString, ".")
        ' Side effect: the walk position becomes the last arc of the most recently decoded OID.
        ' Every varbind in a reply belongs to one row, so after a reply for ifIndex 3 the next
        ' GetNext asks for the rows after 3, and gaps in interface numbering are skipped.
        NextInterfaceFrom = CInt(Values(Values.Length - 1))

        Return SB.ToString
    End Function

    ''' <summary>
    ''' Inverse of the two-byte case of GetExtraSNMP: 81 48 gives 128 + 72 = 200.
    ''' </summary>
    Private Function DecodeBigByte(ByVal Byte1 As Byte, ByVal Byte2 As Byte)
        Dim Value As Integer

        If TestBit(Byte1, 6) Then
            Value = Value + 8192
        End If
        If TestBit(Byte1, 5) Then
            Value = Value + 4096
        End If
        If TestBit(Byte1, 4) Then
            Value = Value + 2048
        End If
        If TestBit(Byte1, 3) Then
            Value = Value + 1024
        End If
        If TestBit(Byte1, 2) Then
            Value = Value + 512
        End If
        If TestBit(Byte1, 1) Then
            Value = Value + 256
        End If
        If TestBit(Byte1, 0) Then
            Value = Value + 128
        End If

        If TestBit(Byte2, 6) Then
            Value = Value + 64
        End If
        If TestBit(Byte2, 5) Then
            Value = Value + 32
        End If
        If TestBit(Byte2, 4) Then
            Value = Value + 16
        End If
        If TestBit(Byte2, 3) Then
            Value = Value + 8
        End If
        If TestBit(Byte2, 2) Then
            Value = Value + 4
        End If
        If TestBit(Byte2, 1) Then
            Value = Value + 2
        End If
        If TestBit(Byte2, 0) Then
            Value = Value + 1
        End If

        Return Value

    End Function

    Private Function GetTimeTicks(ByVal Bytes() As Byte) As String
        On Error Resume Next

        Dim Result As String = ""
        Dim Temp As String = ""
        For loopcount As Integer = 0 To Bytes.Length - 1
            Temp = Hex(Bytes(loopcount))
            If Temp.Length = 1 Then
                Result = Result & "0" & Temp
            Else
                Result = Result & Temp
            End If
        Next
        Dim LResult As Long = CLng("&H" & Result)

        Return CStr(LResult)
    End Function

    Private Function GetInteger(ByVal Bytes() As Byte) As String
        On Error Resume Next
        Dim Temp As String
        Dim Result As String = ""

        For loopcount As Integer = 0 To Bytes.Length - 1
            Temp = Hex(Bytes(loopcount))
            ' Padding keeps every byte at two hex digits: without it 05 00 would read as "50"
            ' instead of 0x0500 = 1280.
            If Temp.Length = 1 Then
                Result = Result & "0" & Temp
            Else
                Result = Result & Temp
            End If
        Next

        ' Bytes are read unsigned and big-endian. Example: ifSpeed 05 F5 E1 00 gives "05F5E100",
        ' which is 100000000.
        Dim LResult As Long = CLng("&H" & Result)
        Return CStr(LResult)
    End Function

    Private Function GetOctetString(ByVal Bytes() As Byte) As String
        On Error Resume Next
        Dim IsHex As Boolean
        Dim SB As New StringBuilder
        ' Text or hex is decided from the first byte alone: a value starting with a non-printable
        ' byte, such as 00 1A 2B, is shown as "00:1A:2B", anything else as characters.
        If Bytes(0) < 32 Or Bytes(0) > 126 Then
            IsHex = True
        End If
        For loopcount As Integer = 0 To Bytes.Length - 1
            If IsHex Then
                Dim Tstr As String = Hex(Bytes(loopcount))
                If Tstr.Length = 1 Then
                    SB.Append("0" & Tstr & ":")
                Else
                    SB.Append(Tstr & ":")
                End If
            Else
                SB.Append(Chr(Bytes(loopcount)))
            End If
        Next
        ' Drops the colon after the last hex byte.
        If SB.ToString.Substring(SB.Length - 1) = ":" Then
            SB.Remove(SB.Length - 1, 1)
        End If

        Return SB.ToString
    End Function

    Private Function GetValType(ByVal InByte As Byte) As Integer
        On Error Resume Next

        Dim V As Integer
        ' Keeps the low five bits of the BER tag: INTEGER 02 gives 2, OCTET STRING 04 gives 4,
        ' Counter32 41 gives 1, Gauge32 42 gives 2, TimeTicks 43 gives 3.
        If TestBit(InByte, 4) Then
            V = V + 16
        End If
        If TestBit(InByte, 3) Then
            V = V + 8
        End If
        If TestBit(InByte, 2) Then
            V = V + 4
        End If
        If TestBit(InByte, 1) Then
            V = V + 2
        End If
        If TestBit(InByte, 0) Then
            V = V + 1
        End If

        Return V
    End Function

    Private Function TestBit(ByVal InByte As Byte, _
            Optional ByVal Bit As Integer = 7 _
            ) As Boolean
        On Error Resume Next
        ' Bit 0 is the least significant bit.
        Dim iBitSet As Byte = CByte(Math.Pow(2, Bit))
        Dim Result As Byte = CByte(InByte And iBitSet)
        If Result > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
