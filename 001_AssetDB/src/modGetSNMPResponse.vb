''' <summary>
''' Sends one SNMP get or get-next request over UDP to port 161 and decodes the reply into an
''' SNMPWalkResult. GetSNMPResponse trims the OID and hands it to GetSNMP, which binds a socket on a
''' random local port, builds the BER-encoded request byte by byte in RecvBytes, sends it and waits
''' up to five seconds for a reply. ParseSNMPPacket then walks the reply using the module-level
''' Position cursor: every Get helper reads at Position and moves it forward, so they must run in
''' the order the fields appear in the packet. Only the last variable binding in the reply is
''' returned. Bind, send and receive failures are caught and give an empty SNMPWalkResult instead of
''' raising.
''' </summary>
Module modGetSNMPResponse

    Private RemoteEP As Net.EndPoint
    Private LocalIP As Net.IPAddress
    ''' <summary>
    ''' Holds the outgoing request while GetSNMP builds it, and is then resized and reused as the
    ''' receive buffer for the reply.
    ''' </summary>
    Private RecvBytes() As Byte
    Private IPRemote As Net.IPEndPoint
    ''' <summary>
    ''' One socket shared by the module; each GetSNMP call closes the previous one if it is
    ''' connected and replaces it.
    ''' </summary>
    Private UDP As Net.Sockets.Socket
    ''' <summary>
    ''' Read cursor into the packet being parsed; ParseSNMPPacket resets it to 0 and every parsing
    ''' helper advances it. GetSNMP declares a local of the same name, so building a request leaves
    ''' this one alone.
    ''' </summary>
    Private Position As Integer
    ''' <summary>
    ''' Highest index ParseSNMPPacket allows for the reply; the helpers that check it stop advancing
    ''' at MaxLength - 1.
    ''' </summary>
    Private MaxLength As Integer
    ''' <summary>
    ''' Set True when a request starts and False by BeginAcceptHandler after it parses.
    ''' </summary>
    Private Waiting As Boolean
    Private GlobalReturn As String

    ''' <summary>
    ''' One decoded variable binding: the OID as dotted text, the type label chosen by GetVariable,
    ''' and the value rendered as text.
    ''' </summary>
    Private Structure VariableResult

        Public OID As String
        Public ValueType As String
        Public Value As String

    End Structure

    ''' <summary>
    ''' Public entry point. Returns an empty result when the exchange fails, and Nothing when
    ''' Community is Nothing.
    ''' </summary>
    Public Function GetSNMPResponse(ByVal IPAddress As String, ByVal Community As String, ByVal OID As String, ByVal GetNext As Boolean) As SNMPWalkResult

        On Error Resume Next

        ' A leading dot would leave an empty first piece after the split in GetSNMP, so it is
        ' removed here.
        If OID.Substring(0, 1) = "." Then
            OID = OID.Substring(1)
        End If

        Return GetSNMP(IPAddress, Community, OID, GetNext)

    End Function

    ''' <summary>
    ''' Builds a request whose single variable binding carries the OID and a NULL value, sends it
    ''' and parses the reply. GetNext picks the get-next PDU instead of get.
    ''' </summary>
    Private Function GetSNMP(ByVal IPAddressString As String, ByVal Community As String, ByVal OID As String, ByVal GetNext As Boolean) As SNMPWalkResult

        Dim ExtrasCount As Integer
        Dim ExtraOIDBytes As Integer
        ' Shadows the module-level Position, so building a request does not disturb the parse
        ' cursor.
        Dim Position As Integer
        Dim OIDPieces() As String
        Dim SNMPRequestPacketLength As Integer
        Dim OIDValue As Long
        Dim ResultTemp As String
        Dim Extras() As Byte
        Dim ReturnValue As New SNMPWalkResult
        Dim i As Integer
        Dim b As Byte
        Dim BindTries As Integer

        If Community Is Nothing Then Return Nothing

        OIDPieces = Split(OID, ".")

        ExtrasCount = 0

        ' A piece above 127 needs a second base-128 byte and one above 16383 a third, matching the
        ' byte counts GetExtra produces.
        For Each Temp As String In OIDPieces

            OIDValue = CLng(Temp)

            If OIDValue > 127 Then ExtrasCount += 1
            If OIDValue > 16383 Then ExtrasCount += 1

        Next

        ExtraOIDBytes = 0

        Try

            ' Index of the last byte of the message. For OID 1.3.6.1.2.1.1.1.0 (9 pieces) and
            ' community "public" (6 characters) this is 8 + 6 + 26 + 0 = 40, so the message is 41
            ' bytes long. Pieces - 1 is the number of OID content bytes, because 1 and 3 share one
            ' byte.
            SNMPRequestPacketLength = OIDPieces.Length - 1 + Community.Length + 26 + ExtrasCount

            ReDim RecvBytes(SNMPRequestPacketLength)

            Waiting = True

            ' Only a connected socket is closed before a new one replaces it.
            If Not UDP Is Nothing Then
                If UDP.Connected Then UDP.Close()
            End If

            UDP = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)

            ' The socket is bound to the local address GetBestLocalIPAddress picks for reaching
            ' the target.
            LocalIP = modGetBestLocalIPAddress.GetBestLocalIPAddress(IPAddressString)

        Catch ex As Exception

        End Try

        ' Retries the bind on a new random port after each failure; Exit Do leaves the loop on the
        ' first successful bind.
        Do

            Try

                Dim portBind As Integer = GetRandomPort()

                UDP.Bind(New Net.IPEndPoint(LocalIP, portBind))

            Catch ex As Exception

                ' A disposed socket, or one rejected with an invalid-argument message, is replaced
                ' with a fresh socket before the next try.
                If ex.Message.Substring(0, 32) = "Cannot access a disposed object." Then
                    UDP = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
                End If

                If ex.Message = "An invalid argument was supplied" Then
                    UDP = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
                End If

                BindTries += 1
                ' Gives up after ten failed binds and returns the empty result.
                If BindTries = 10 Then Return ReturnValue
                GoTo SkipIt

            End Try

            Exit Do

SkipIt:
        Loop


        ' SNMP agents listen on UDP port 161.
        IPRemote = New Net.IPEndPoint(Net.IPAddress.Parse(IPAddressString), 161)

        ' 48 is the BER SEQUENCE tag for the whole message. Its length byte is the total minus the
        ' two header bytes, 39 in the example above.
        RecvBytes(0) = 48

        Try : RecvBytes(1) = CByte(SNMPRequestPacketLength - 1) : Catch ex As Exception : End Try

        ' Version field: INTEGER, length 1, value 0. Then 4, the OCTET STRING tag, starts the
        ' community string.
        RecvBytes(2) = 2
        RecvBytes(3) = 1
        RecvBytes(4) = 0
        RecvBytes(5) = 4
        RecvBytes(6) = CByte(Community.Length)

        Position = 7

        For i = 1 To Community.Length

            RecvBytes(Position) = CByte(Asc(Community.Substring(i - 1, 1)))

            Position += 1

        Next

        ' 161 is the BER tag of a GetNextRequest PDU and 160 of a GetRequest PDU.
        If GetNext Then
            RecvBytes(Position) = 161
            Position += 1
        Else
            RecvBytes(Position) = 160
            Position += 1
        End If

        ' PDU length: in the example, 40 - 8 - 6 = 26 bytes follow this byte.
        RecvBytes(Position) = CByte(SNMPRequestPacketLength - 8 - Community.Length)
        Position += 1

        ' Request ID: INTEGER of length 2 followed by two fixed bytes.
        RecvBytes(Position) = 2
        Position += 1

        RecvBytes(Position) = 2
        Position += 1

        RecvBytes(Position) = 108
        Position += 1

        RecvBytes(Position) = 94
        Position += 1

        ' Error status and error index, each an INTEGER of length 1 holding 0.
        RecvBytes(Position) = 2
        Position += 1

        RecvBytes(Position) = 1
        Position += 1

        RecvBytes(Position) = 0
        Position += 1

        RecvBytes(Position) = 2
        Position += 1

        RecvBytes(Position) = 1
        Position += 1

        RecvBytes(Position) = 0
        Position += 1

        ' Variable-binding list SEQUENCE; in the example its length is 40 - 20 - 6 = 14.
        RecvBytes(Position) = 48
        Position += 1

        RecvBytes(Position) = CByte(SNMPRequestPacketLength - 20 - Community.Length)
        Position += 1

        ' The single variable binding SEQUENCE; in the example its length is 40 - 22 - 6 = 12.
        RecvBytes(Position) = 48
        Position += 1

        RecvBytes(Position) = CByte(SNMPRequestPacketLength - 22 - Community.Length)
        Position += 1

        ' OBJECT IDENTIFIER tag 6, and its content length (8 in the example).
        RecvBytes(Position) = 6
        Position += 1

        RecvBytes(Position) = CByte(SNMPRequestPacketLength - 26 - Community.Length)
        Position += 1

        ' 43 is the BER encoding of the first two arcs 1.3 (40 × 1 + 3). It is written whatever
        ' the first two pieces are, and the loop below starts at the third piece.
        RecvBytes(Position) = 43
        Position += 1

        ' Pieces above 127 are written as the base-128 bytes from GetExtra; the rest as one byte
        ' each.
        For i = 2 To OIDPieces.Length - 1

            If OIDPieces(i) > 127 Then

                Extras = GetExtra(OIDPieces(i))

                For Each b In Extras
                    RecvBytes(Position) = b
                    Position += 1
                Next

            Else

                RecvBytes(Position) = CByte(OIDPieces(i))
                Position += 1

            End If

        Next

        ' NULL value (tag 5, length 0), the placeholder value a get request carries.
        RecvBytes(Position) = 5
        Position += 1

        RecvBytes(Position) = 0
        Position += 1

        Try

            UDP.Connect(IPRemote)
            UDP.Send(RecvBytes)

            ' The send buffer is replaced with a 4097-byte receive buffer; ParseSNMPPacket trims
            ' it to the declared length.
            ReDim RecvBytes(4096)

            Dim IPRemoteT As Net.EndPoint = IPRemote

            ' A reply that does not arrive within five seconds raises, and the Catch leaves
            ' ReturnValue empty.
            UDP.ReceiveTimeout = 5000
            UDP.ReceiveFrom(RecvBytes, 0, RecvBytes.Length, 0, IPRemoteT)

            IPRemote = DirectCast(IPRemoteT, Net.IPEndPoint)

            ReturnValue = ParseSNMPPacket(RecvBytes)

        Catch ex As Exception

        End Try


        Return ReturnValue

    End Function

    ''' <summary>
    ''' Encodes one OID arc as base-128 bytes with the high bit set on every byte except the last.
    ''' Example: 300 is 00000100101100 in 14 bits, giving 128 + 2 = 130 and then 44, and 2 × 128 +
    ''' 44 = 300.
    ''' </summary>
    Public Function GetExtra(ByVal Value As Integer) As Byte()

        On Error Resume Next

        Dim iCount As Short
        Dim Byte1 As Short = 0
        Dim Byte2 As Short = 0
        Dim Byte3 As Short = 0
        Dim ReturnValue() As Byte
        Dim BinString As String
        Dim i As Short
        Dim szReturn() As Byte
        Dim NeedToAdd As Short

        ' Values above 16383 are padded to 21 bits and split into three 7-bit groups.
        If Value > 16383 Then

            ReDim ReturnValue(2)

            BinString = Convert.ToString(Value, 2)

            NeedToAdd = 21 - BinString.Length

            If NeedToAdd > 0 Then

                For iCount = 1 To NeedToAdd

                    BinString = "0" & BinString

                Next iCount

            End If

            ' The high bit marks that another byte of the same arc follows.
            Byte1 += 128

            If BinString.Substring(0, 1) = "1" Then Byte1 += 64
            If BinString.Substring(1, 1) = "1" Then Byte1 += 32
            If BinString.Substring(2, 1) = "1" Then Byte1 += 16
            If BinString.Substring(3, 1) = "1" Then Byte1 += 8
            If BinString.Substring(4, 1) = "1" Then Byte1 += 4
            If BinString.Substring(5, 1) = "1" Then Byte1 += 2
            If BinString.Substring(6, 1) = "1" Then Byte1 += 1

            Byte2 += 128

            If BinString.Substring(7, 1) = "1" Then Byte2 += 64
            If BinString.Substring(8, 1) = "1" Then Byte2 += 32
            If BinString.Substring(9, 1) = "1" Then Byte2 += 16
            If BinString.Substring(10, 1) = "1" Then Byte2 += 8
            If BinString.Substring(11, 1) = "1" Then Byte2 += 4
            If BinString.Substring(12, 1) = "1" Then Byte2 += 2
            If BinString.Substring(13, 1) = "1" Then Byte2 += 1

            ' The final byte keeps its high bit clear, which ends the arc.
            If BinString.Substring(14, 1) = "1" Then Byte3 += 64
            If BinString.Substring(15, 1) = "1" Then Byte3 += 32
            If BinString.Substring(16, 1) = "1" Then Byte3 += 16
            If BinString.Substring(17, 1) = "1" Then Byte3 += 8
            If BinString.Substring(18, 1) = "1" Then Byte3 += 4
            If BinString.Substring(19, 1) = "1" Then Byte3 += 2
            If BinString.Substring(20, 1) = "1" Then Byte3 += 1

        Else

            ' Values up to 16383 are padded to 14 bits and split into two 7-bit groups.
            ReDim ReturnValue(1)

            BinString = Convert.ToString(Value, 2)

            NeedToAdd = 14 - BinString.Length

            If NeedToAdd > 0 Then

                For iCount = 1 To NeedToAdd

                    BinString = "0" & BinString

                Next iCount

            End If

            Byte1 += 128

            If BinString.Substring(0, 1) = "1" Then Byte1 += 64
            If BinString.Substring(1, 1) = "1" Then Byte1 += 32
            If BinString.Substring(2, 1) = "1" Then Byte1 += 16
            If BinString.Substring(3, 1) = "1" Then Byte1 += 8
            If BinString.Substring(4, 1) = "1" Then Byte1 += 4
            If BinString.Substring(5, 1) = "1" Then Byte1 += 2
            If BinString.Substring(6, 1) = "1" Then Byte1 += 1

            If BinString.Substring(7, 1) = "1" Then Byte2 += 64
            If BinString.Substring(8, 1) = "1" Then Byte2 += 32
            If BinString.Substring(9, 1) = "1" Then Byte2 += 16
            If BinString.Substring(10, 1) = "1" Then Byte2 += 8
            If BinString.Substring(11, 1) = "1" Then Byte2 += 4
            If BinString.Substring(12, 1) = "1" Then Byte2 += 2
            If BinString.Substring(13, 1) = "1" Then Byte2 += 1

        End If

        ' Copies the one, two or three computed bytes into an array sized by the branch taken.
        ReDim szReturn(ReturnValue.Length - 1)

        For i = 0 To ReturnValue.Length - 1

            If i = 0 Then szReturn(i) = CByte(Byte1)
            If i = 1 Then szReturn(i) = CByte(Byte2)
            If i = 2 Then szReturn(i) = CByte(Byte3)

        Next

        Return szReturn

    End Function

    ''' <summary>
    ''' Rnd() * 500 lies in [0, 500), so the port is in 5000 to 5499.
    ''' </summary>
    Private Function GetRandomPort() As Integer

        GetRandomPort = CInt(Int(Rnd() * 500) + 5000)

    End Function

    ''' <summary>
    ''' Callback-style handler: parses the current RecvBytes, shuts the shared socket down with a
    ''' one-second close timeout, and clears Waiting.
    ''' </summary>
    Private Sub BeginAcceptHandler(ByVal ar As IAsyncResult)

        On Error Resume Next

        ParseSNMPPacket(RecvBytes)

        UDP.Disconnect(True)
        UDP.Close(1)

        Waiting = False

    End Sub

    ''' <summary>
    ''' Decodes a reply in field order: message header, version, community, PDU header, request ID,
    ''' error status, error index, binding list header, then each binding.
    ''' </summary>
    Public Function ParseSNMPPacket(ByVal Bytes() As Byte) As SNMPWalkResult

        On Error Resume Next

        Dim Result As New SNMPWalkResult

        ' All helpers below share this cursor, so it has to start from 0 for each packet.
        Position = 0

        GetASNType(Bytes(Position))

        ' Reads the outer length. A short-form length byte of 39 gives 42; values outside the
        ' buffer fall back to the last index of Bytes.
        Dim DeclaredLength As Long = CLng(GetASNLength(Bytes, False)) + 3

        If DeclaredLength < 0 OrElse DeclaredLength > Bytes.Length - 1 Then DeclaredLength = Bytes.Length - 1

        MaxLength = CInt(DeclaredLength)

        ' Trims the local copy so the zero padding left in the 4097-byte receive buffer is not
        ' read as bindings; the caller's array is unchanged.
        ReDim Preserve Bytes(MaxLength)

        ' These calls return descriptions that are not kept; they run to move Position past each
        ' header field in order.
        GetSNMPTrapVersion(Bytes)
        GetCommunityString(Bytes)

        GetASNType(Bytes(Position))

        GetASNLength(Bytes, True)

        GetRequestID(Bytes)

        GetErrorStatus(Bytes)
        GetErrorIndex(Bytes)

        GetASNType(Bytes(Position))
        GetASNLength(Bytes, True)

        Dim VarResult As New VariableResult

        ' Each pass overwrites VarResult, so when several bindings are present only the last one
        ' reaches Result.
        Do While Position + 2 <= MaxLength

            VarResult = GetVariable(Bytes)

        Loop

        Result.ReturnOID = VarResult.OID
        Result.ReturnType = VarResult.ValueType
        Result.ReturnValue = VarResult.Value

        Return Result

    End Function

    ''' <summary>
    ''' Decodes OidLength content bytes at Position into dotted text. OidIndex counts the bytes
    ''' consumed, and a first byte of 43 becomes "1.3.".
    ''' </summary>
    Private Function GetOID(ByVal Bytes() As Byte, ByVal OidLength As Integer) As String

        Dim ReturnValue As String = ""

        On Error Resume Next

        Dim OidIndex As Integer = 1
        Dim Temp As String = ""
        Dim iCount As Integer
        Dim strTemp As String

        If OidLength = 0 Then Return ReturnValue

        Do While OidIndex < OidLength + 1

            If OidIndex = 1 Then

                ' Any first byte other than 43 adds nothing to the text.
                If Bytes(Position) = 43 Then Temp = "1.3."

                ' Position is held below MaxLength - 1, so a short or cut-off packet keeps
                ' re-reading its last byte instead of running past it.
                If Position < MaxLength - 1 Then
                    Position += 1
                End If
                OidIndex += 1

            Else

                ' A byte with bit 7 set begins a multi-byte arc: the low 7 bits of each byte are
                ' collected until a byte with bit 7 clear, whose bits are added last. Bytes 130,
                ' 44 give "0000010" & "0101100", which decodes to 300.
                If TestBit(Bytes(Position), 7) Then

                    strTemp = ""

                    Do While TestBit(Bytes(Position), 7) AndAlso OidIndex < OidLength + 1

                        For Extras As Integer = 6 To 0 Step -1
                            If TestBit(Bytes(Position), Extras) Then
                                strTemp += "1"
                            Else
                                strTemp += "0"
                            End If

                        Next

                        If Position < MaxLength - 1 Then
                            Position += 1
                        End If
                        OidIndex += 1

                    Loop

                    For Extras As Integer = 6 To 0 Step -1
                        If TestBit(Bytes(Position), Extras) Then
                            strTemp += "1"
                        Else
                            strTemp += "0"
                        End If

                    Next

                    If Position < MaxLength - 1 Then
                        Position += 1
                    End If
                    OidIndex += 1

                    ' The collected bit string is turned into a number by ConvertStringToBinary.
                    Temp += CStr(ConvertStringToBinary(strTemp))

                    Temp += "."

                Else

                    Temp += CStr(Bytes(Position)) & "."

                    If Position < MaxLength - 1 Then
                        Position += 1
                    End If
                    OidIndex += 1

                End If

            End If

        Loop


        ' Each arc is followed by a dot, so the final one is dropped.
        If Temp.Substring(Temp.Length - 1) = "." Then
            Temp = Temp.Substring(0, Temp.Length - 1)
        End If

        ReturnValue = Temp

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Converts a string of 0 and 1 characters to a number. It reads from the right in groups of
    ''' eight bits, turns each group into two hex digits, and parses the joined hex.
    ''' "00000100101100" gives 2C and then 01, so "&amp;H012C" = 300.
    ''' </summary>
    Function ConvertStringToBinary(ByVal InString As String) As Long

        On Error Resume Next

        Dim MultBy As Integer
        Dim LongByte, tempStr, hexValue As String
        Dim i As Long
        Dim RetValue As Long

        RetValue = 0
        MultBy = 1

        LongByte = ""
        tempStr = ""

        For i = CInt(InString.Length - 1) To 0 Step -1

            RetValue = CLng(RetValue + (InString.Substring(i, 1) * MultBy))

            MultBy *= 2

            ' After eight bits MultBy reaches 256, so the finished byte is added to the front of
            ' LongByte and the next group starts.
            If MultBy > 128 Then

                MultBy = 1

                tempStr = Hex(RetValue)

                If tempStr.Length = 1 Then
                    LongByte = "0" & Hex(RetValue) & LongByte
                Else
                    LongByte = Hex(RetValue) & LongByte
                End If

                RetValue = 0

            End If

        Next i

        tempStr = Hex(RetValue)

        If tempStr.Length = 1 Then
            LongByte = "0" & Hex(RetValue) & LongByte
        Else
            LongByte = Hex(RetValue) & LongByte
        End If

        hexValue = "&H" & LongByte

        Return CLng(hexValue)
    End Function

    ''' <summary>
    ''' Reads one binding, a SEQUENCE of OID and value, at Position. The low five bits of the value
    ''' tag pick the case, so the class bits are ignored and, for example, tag 0x42 falls into case
    ''' 2 with tag 0x02.
    ''' </summary>
    Private Function GetVariable(ByVal Bytes() As Byte) As VariableResult

        On Error Resume Next

        Dim ReturnValue As New VariableResult

        Dim i As Integer

        GetASNType(Bytes(Position))

        ' A zero-length binding returns an empty result after its two header bytes have been
        ' consumed.
        If GetASNLength(Bytes, True) = 0 Then Return ReturnValue

        GetASNType(Bytes(Position))
        i = GetASNLength(Bytes, False)

        Dim Temp As String = ""

        ReturnValue.OID = GetOID(Bytes, i)
        ' GetValType also moves Position past the tag byte, so each case starts at the value's
        ' length byte.
        Dim ValType As Integer = GetValType(Bytes(Position))
        Select Case ValType

            Case 1
                ReturnValue.ValueType = "Counter 32"
                ReturnValue.Value = GetInteger(Bytes)

            Case 2
                ReturnValue.Value = GetInteger(Bytes)
                ReturnValue.ValueType = "Integer"

            Case 3
                ReturnValue.ValueType = "TimeTicks"
                ReturnValue.Value = GetTimeTicks(Bytes)

            Case 4

                ReturnValue.Value = GetOctetString(Bytes)
                ReturnValue.ValueType = "Octet String"

            ' A NULL value returns only the OID, with Value and ValueType left empty.
            Case 5

                Return ReturnValue

            Case 6

                ' An OID value has its own length byte, read here before decoding the arcs.
                i = GetASNLength(Bytes, False)

                ReturnValue.Value = GetOID(Bytes, i)
                ReturnValue.ValueType = "OID"

            Case Else

                Return ReturnValue


        End Select

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Reads the length, then joins that many bytes as two-digit hex and parses them as an unsigned
    ''' big-endian number: 04 00 01 E2 40 gives "0001E240" = 123456.
    ''' </summary>
    Private Function GetTimeTicks(ByVal Bytes() As Byte) As String

        On Error Resume Next

        Dim Retvalue As String
        Dim TCount As String = GetASNLength(Bytes, False)
        Dim tempReturn As String = ""
        Dim tempString As String = ""
        Dim i As Integer

        For i = 1 To CInt(TCount)

            tempString = Hex(Bytes(Position))

            If tempString.Length = 1 Then
                tempReturn += "0" & tempString
            Else
                tempReturn += tempString
            End If

            Position += 1

        Next

        Retvalue = CStr(CLng("&h" & tempReturn))

        Return Retvalue

    End Function

    ''' <summary>
    ''' Reads an OCTET STRING at Position. Printable data is returned as characters, and data whose
    ''' first byte is not printable is returned as colon-separated hex, such as 00:1A.
    ''' </summary>
    Private Function GetOctetString(ByVal Bytes() As Byte) As String

        On Error Resume Next

        Dim ReturnValue As String = ""
        Dim BinaryData As Boolean

        Dim iCount As Integer = GetASNLength(Bytes, False)

        If iCount = 0 Then
            Return ReturnValue
        End If

        Dim Temp As New System.Text.StringBuilder

        'check to see if it is binary data
        If Bytes(Position) < 32 Or Bytes(Position) > 126 Then BinaryData = True

        ' The mode chosen from the first byte applies to every byte of the string.
        For i As Integer = 1 To iCount

            If BinaryData Then

                Dim Temp2 As String = Hex(Bytes(Position))

                If Temp2.Length = 1 Then
                    Temp.Append("0" & Temp2 & ":")
                Else
                    Temp.Append(Temp2 & ":")
                End If

                If Position < MaxLength - 1 Then Position += 1

            Else

                Temp.Append(CStr(Chr(Bytes(Position))))

                If Position < MaxLength - 1 Then Position += 1

            End If

        Next

        ' Removes the separator left after the last hex pair.
        If Temp.ToString.Substring(Temp.Length - 1) = ":" Then Temp.Remove(Temp.Length - 1, 1)

        ReturnValue = Temp.ToString

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Same big-endian hex join as GetTimeTicks, but Position is held below MaxLength - 1; 02 02 01
    ''' 2C gives "012C" = 300.
    ''' </summary>
    Private Function GetInteger(ByVal Bytes() As Byte) As String

        On Error Resume Next

        Dim ReturnValue As String = ""
        Dim iCount As Integer = GetASNLength(Bytes, False)
        Dim Temp As String
        Dim LongByte As String = ""

        For i As Integer = 1 To iCount

            Temp = Hex(Bytes(Position))

            If Temp.Length = 1 Then
                LongByte += "0" & Temp
            Else
                LongByte += Hex(Bytes(Position))
            End If

            If Position < MaxLength - 1 Then Position += 1

        Next

        ReturnValue = CStr(CLng("&h" & LongByte))

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Skips the error-index INTEGER: the type byte, the length and that many value bytes.
    ''' </summary>
    Private Sub GetErrorIndex(ByVal Bytes() As Byte)

        Dim i As Integer
        Dim Temp As String
        Dim ReturnValue As String = ""

        On Error Resume Next

        GetASNType(Bytes(Position))

        Temp = "" : i = GetASNLength(Bytes, False)

        ' The upper bound is evaluated once from the length just read, so reusing i as the counter
        ' still runs that many times.
        For i = 1 To CShort(i)
            ReturnValue += Hex(Bytes(Position))
            Position += 1
        Next

    End Sub

    ''' <summary>
    ''' Reads the error-status INTEGER and returns its value; ParseSNMPPacket calls it to move
    ''' Position past that field.
    ''' </summary>
    Private Function GetErrorStatus(ByVal Bytes() As Byte) As Integer

        Dim i As Integer
        Dim Temp As String
        Dim ReturnValue As String = ""

        On Error Resume Next

        GetASNType(Bytes(Position))

        Temp = "" : i = GetASNLength(Bytes, False)

        For i = 1 To CShort(i)

            ReturnValue += Hex(Bytes(Position))

            Position += 1

        Next i

        Return CInt(CLng("&h" & ReturnValue))

    End Function

    ''' <summary>
    ''' Skips the request-ID INTEGER in the same way as GetErrorIndex.
    ''' </summary>
    Private Sub GetRequestID(ByVal Bytes() As Byte)

        Dim i As Integer
        Dim Temp As String
        Dim ReturnValue As String = ""

        On Error Resume Next

        GetASNType(Bytes(Position))

        Temp = "" : i = GetASNLength(Bytes, False)

        For i = 1 To CShort(i)

            ReturnValue += Hex(Bytes(Position))

            Position += 1

        Next

    End Sub

    ''' <summary>
    ''' Reads the community OCTET STRING and returns it after a label, leaving Position just past
    ''' its last character.
    ''' </summary>
    Private Function GetCommunityString(ByVal Bytes() As Byte) As String

        Dim i As Integer
        Dim Temp As String = "Community String : "
        Dim ReturnValue As String = ""

        On Error Resume Next

        GetASNType(Bytes(Position)) : ReturnValue = CStr(Val(GetASNLength(Bytes, False)))

        For i = 1 To CInt(ReturnValue)

            Temp += CStr(Chr(Bytes(Position)))

            Position += 1

        Next

        Return Temp

    End Function

    ''' <summary>
    ''' Describes a BER identifier byte: bits 7 and 6 give the class, bit 5 constructed or
    ''' primitive, and bits 4 to 0 the tag number. Only the Universal and Context Specific classes
    ''' get a class label.
    ''' </summary>
    Private Function GetASNType(ByVal InByte As Byte) As String

        Dim ReturnValue As String = "ASN ID: "
        Dim TempNum, TagValue As Short

        On Error Resume Next

        If Not TestBit(InByte, 7) Then
            If Not TestBit(InByte, 6) Then
                ReturnValue += "Class = Universal"
            End If
        Else

            If Not TestBit(InByte, 6) Then
                ReturnValue += "Class = Context Specific"
            End If

        End If

        If TestBit(InByte, 5) Then
            ReturnValue += ", Type = Constructed"
        Else
            ReturnValue += ", Type = Primative"
        End If

        TagValue = 0

        If TestBit(InByte, 4) Then TagValue += 16
        If TestBit(InByte, 3) Then TagValue += 8
        If TestBit(InByte, 2) Then TagValue += 4
        If TestBit(InByte, 1) Then TagValue += 2
        If TestBit(InByte, 0) Then TagValue += 1


        ReturnValue += ", Tag Value = " & TagValue

        ' Callers depend on this side effect to step past the identifier byte.
        Position += 1

        Return ReturnValue


    End Function

    ''' <summary>
    ''' Returns the tag number from the low five bits of a type byte, for example 2 for both 0x02
    ''' and 0x42, and steps Position past it.
    ''' </summary>
    Private Function GetValType(ByVal InByte As Byte) As Integer
        On Error Resume Next

        If TestBit(InByte, 4) Then GetValType += 16
        If TestBit(InByte, 3) Then GetValType += 8
        If TestBit(InByte, 2) Then GetValType += 4
        If TestBit(InByte, 1) Then GetValType += 2
        If TestBit(InByte, 0) Then GetValType += 1

        Position += 1

    End Function

    ''' <summary>
    ''' Masks InByte with 2 ^ Bit; bit 7 tests the value 128.
    ''' </summary>
    Private Function TestBit(ByVal InByte As Byte, Optional ByVal Bit As Integer = 7) As Boolean


        Dim TempVal As Byte

        On Error Resume Next

        TempVal = CByte(2 ^ Bit)

        Dim ReturnValue As Byte = CByte(InByte And TempVal)

        If ReturnValue > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads a BER length at Position and returns it as a decimal string, leaving Position on the
    ''' first content byte.
    ''' </summary>
    Private Function GetASNLength(ByVal Bytes() As Byte, ByVal StringBit As Boolean) As String

        Dim ReturnValue As String
        Dim TLength As Integer
        Dim iCount As Integer

        On Error Resume Next

        If TestBit(Bytes(Position), 7) Then

            ' Long form: the low digit of the byte's hex gives how many length bytes follow, so
            ' 0x82 means two. Then 82 01 F4 joins "1" and "F4" into &H1F4 = 500.
            TLength = CInt(Hex(Bytes(Position)).Substring(1))

            Position += 1

            Dim ret As String = ""

            For iCount = 1 To TLength

                ret += Hex(Bytes(Position))

                Position += 1

            Next

            If StringBit Then
                ReturnValue = CStr((CLng("&h" & ret)))
                Return ReturnValue
            Else
                ReturnValue = CStr((CLng("&h" & ret)))
                Return ReturnValue
            End If

        Else

            ' Short form: a byte below 128 is the length itself.
            If StringBit Then
                ReturnValue = CStr(Bytes(Position))
            Else
                ReturnValue = CStr(Bytes(Position))
            End If

            Position += 1

            Return ReturnValue

        End If

    End Function

    ''' <summary>
    ''' Steps Position over the three-byte version field (INTEGER, length 1, value). When the buffer
    ''' is shorter than four bytes it returns without moving Position.
    ''' </summary>
    Private Function GetSNMPTrapVersion(ByVal Bytes() As Byte) As String

        Dim ReturnValue As String = ""

        On Error Resume Next

        If Bytes.Length < 4 Then Return ReturnValue

        Dim Temp As String = CStr(Bytes(Position)) & "." & CStr(Bytes(Position + 1)) & "." & CStr(Bytes(Position + 2))

        If ReturnValue = "2.1.1" Then ReturnValue = "2c(1)"

        Position += 3

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns the first IPv4 address in the local host's DNS entry, or Nothing when there is none
    ''' or the lookup throws.
    ''' </summary>
    Public Function GetLocalIPAddress() As System.Net.IPAddress
        Dim RetVal As System.Net.IPAddress = Nothing
        Try
            For Each FoundIP As System.Net.IPAddress In System.Net.Dns.GetHostEntry("").AddressList
                If FoundIP.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    RetVal = FoundIP
                    Exit For
                End If
            Next
        Catch e As Exception

        End Try

        Return RetVal

    End Function

End Module
