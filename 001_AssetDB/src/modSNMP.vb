' Queries network devices over SNMP through GetSNMPResponse and turns the replies into text, bar
' graphics, ListView rows and database rows. The single-value getters each ask for one OID and
' turn the "Error" reply into an empty string. CheckForSNMP uses the description and name getters
' to try each configured community, and on the first one that answers it rewrites that device's
' Asset, Software and Services rows. CheckHPSNMP reads supply levels and draws one bar per supply
' through GraphCartridge; the two share the module-level TextLines counter, which stacks the bars
' and sizes the picture box. OLDCheckSNMPInterfaceDetails fills a ListView with one row per
' interface and names each type code with GetInterfaceTypeString. Every routine uses On Error
' Resume Next, so a failing step leaves its value unset instead of raising.
Option Explicit On

Module modSNMP

    ''' <summary>
    ''' Number of bar rows GraphCartridge has drawn since CheckHPSNMP last reset it; it gives each
    ''' bar's vertical position and the picture box's final height.
    ''' </summary>
    Dim TextLines As Integer
    ''' <summary>
    ''' Maps a numeric interface type code to a display name: codes 1 to 56 each have a name, e.g. 6
    ''' gives "ethernet-csmacd", and anything else, including 0 or negative codes, gives "Unknown".
    ''' </summary>
    Public Function GetInterfaceTypeString(ByRef xType As Short) As String
        On Error Resume Next
        Select Case xType
            Case 1
                GetInterfaceTypeString = "Other"
            Case 2
                GetInterfaceTypeString = "Regular1822"
            Case 3
                GetInterfaceTypeString = "hdh1822"
            Case 4
                GetInterfaceTypeString = "ddn-x25"
            Case 5
                GetInterfaceTypeString = "x25"
            Case 6
                GetInterfaceTypeString = "ethernet-csmacd"
            Case 7
                GetInterfaceTypeString = "IEEE802.3"
            Case 8
                GetInterfaceTypeString = "IEEE802.4"
            Case 9
                GetInterfaceTypeString = "IEEE802.5"
            Case 10
                GetInterfaceTypeString = "iso88026-man"
            Case 11
                GetInterfaceTypeString = "starLan"
            Case 12
                GetInterfaceTypeString = "proteon-10Mbit"
            Case 13
                GetInterfaceTypeString = "proteon-80Mbit"
            Case 14
                GetInterfaceTypeString = "hyperchannel"
            Case 15
                GetInterfaceTypeString = "FDDI"
            Case 16
                GetInterfaceTypeString = "lapb"
            Case 17
                GetInterfaceTypeString = "sdlc"
            Case 18
                GetInterfaceTypeString = "dsl"
            Case 19
                GetInterfaceTypeString = "el"
            Case 20
                GetInterfaceTypeString = "basicISDN"
            Case 21
                GetInterfaceTypeString = "primaryISDN"
            Case 22
                GetInterfaceTypeString = "propPointToPointSerial"
            Case 23
                GetInterfaceTypeString = "PPP"
            Case 24
                GetInterfaceTypeString = "softwareLoopback"
            Case 25
                GetInterfaceTypeString = "eon"
            Case 26
                GetInterfaceTypeString = "ethernet-3Mbit"
            Case 27
                GetInterfaceTypeString = "nsip"
            Case 28
                GetInterfaceTypeString = "slip"
            Case 29
                GetInterfaceTypeString = "ultra"
            Case 30
                GetInterfaceTypeString = "ds3"
            Case 31
                GetInterfaceTypeString = "sip"
            Case 32
                GetInterfaceTypeString = "frame-relay"
            Case 33
                GetInterfaceTypeString = "RS-232"
            Case 34
                GetInterfaceTypeString = "Parallel"
            Case 35
                GetInterfaceTypeString = "arcnet"
            Case 36
                GetInterfaceTypeString = "arcnet-plus"
            Case 37
                GetInterfaceTypeString = "atm"
            Case 38
                GetInterfaceTypeString = "MIOX25"
            Case 39
                GetInterfaceTypeString = "SONET"
            Case 40
                GetInterfaceTypeString = "x25ple"
            Case 41
                GetInterfaceTypeString = "iso88022llc"
            Case 42
                GetInterfaceTypeString = "localTalk"
            Case 43
                GetInterfaceTypeString = "smds-dxi"
            Case 44
                GetInterfaceTypeString = "frameRelayService"
            Case 45
                GetInterfaceTypeString = "v35"
            Case 46
                GetInterfaceTypeString = "hssi"
            Case 47
                GetInterfaceTypeString = "hippi"
            Case 48
                GetInterfaceTypeString = "modem"
            Case 49
                GetInterfaceTypeString = "aal5"
            Case 50
                GetInterfaceTypeString = "sonetPath"
            Case 51
                GetInterfaceTypeString = "sonetVT"
            Case 52
                GetInterfaceTypeString = "smds-icip"
            Case 53
                GetInterfaceTypeString = "propVirtual"
            Case 54
                GetInterfaceTypeString = "propMultiLink"
            Case 55
                GetInterfaceTypeString = "IEEE802.12"
            Case 56
                GetInterfaceTypeString = "fibre-channel"
            Case Else
                GetInterfaceTypeString = "Unknown"
        End Select
    End Function
    ''' <summary>
    ''' Asks for one scalar value and returns its text. Only the exact reply "Error" becomes an
    ''' empty string; other failure text, such as the "Timeout/No Value" that CheckForSNMP tests
    ''' for, is passed through unchanged.
    ''' </summary>
    Public Function GetSNMPDescription(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.1.0", False)
        GetSNMPDescription = SNMPWalkResult.ReturnValue
        If GetSNMPDescription = "Error" Then
            GetSNMPDescription = ""
        End If
    End Function
    ''' <summary>
    ''' Same pattern as GetSNMPDescription, applied to the contact OID.
    ''' </summary>
    Public Function GetSNMPContact(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.4.0", False)
        GetSNMPContact = SNMPWalkResult.ReturnValue
        If GetSNMPContact = "Error" Then
            GetSNMPContact = ""
        End If
    End Function
    ''' <summary>
    ''' Same pattern as GetSNMPDescription, applied to the name OID; CheckForSNMP uses the result as
    ''' the computer name.
    ''' </summary>
    Public Function GetSNMPName(ByRef IPAddress As String, ByRef Community As String) As String

        On Error Resume Next
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.5.0", False)
        GetSNMPName = SNMPWalkResult.ReturnValue
        If GetSNMPName = "Error" Then
            GetSNMPName = ""
        End If

    End Function
    ''' <summary>
    ''' Same pattern as GetSNMPDescription, applied to the location OID.
    ''' </summary>
    Public Function GetSNMPLocation(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.6.0", False)
        GetSNMPLocation = SNMPWalkResult.ReturnValue
        If GetSNMPLocation = "Error" Then
            GetSNMPLocation = ""
        End If
    End Function
    ''' <summary>
    ''' Reads the interface count, then each interface's physical address in index order. The first
    ''' reply that is exactly six characters long is treated as six raw bytes and returned as
    ''' colon-separated hex. If no interface gives such a reply, the last reply read is returned,
    ''' with "Error" turned into "".
    ''' </summary>
    Public Function GetSNMPMACAddress(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        Dim interfaceResult As String
        Dim interfaces As String = ""
        Dim j As Short
        Dim ifnr As Short
        ' Starts empty so that a device reporting zero interfaces returns an empty string.
        GetSNMPMACAddress = ""
        Dim macaddress As String = ""
        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.1.0", False)
        interfaceResult = SNMPWalkResult.ReturnValue
        On Error Resume Next
        If Int(interfaceResult) > 0 Then
            For ifnr = 1 To Int(interfaceResult)
                SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.6." & CStr(ifnr), False)
                GetSNMPMACAddress = SNMPWalkResult.ReturnValue
                If Len(GetSNMPMACAddress) = 6 Then
                    For j = 1 To 6
                        ' Converts one character's code to hex and appends a colon; the next step
                        ' pads single-digit values.
                        macaddress = Format(Hex(Asc(Mid(GetSNMPMACAddress, j, 1))), "00") & ":"
                        ' A single hex digit plus the colon is two characters long, so a zero is
                        ' prefixed, e.g. "A:" becomes "0A:".
                        If Len(macaddress) = 2 Then
                            macaddress = "0" & macaddress
                        End If
                        interfaces = interfaces & macaddress
                    Next j

                    ' Drops the trailing colon, e.g. "00:1A:2B:3C:4D:5E:" becomes
                    ' "00:1A:2B:3C:4D:5E". It then returns at once, so later interfaces are never
                    ' queried.
                    GetSNMPMACAddress = Left(interfaces, Len(interfaces) - 1)
                    Exit Function
                End If
            Next ifnr
            ' Reached only when no interface gave a six-character reply.
            If GetSNMPMACAddress = "Error" Then
                GetSNMPMACAddress = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Probes the device with one query. An empty or "Error" reply collapses DrawBox and returns
    ''' False. Otherwise it returns True, draws a bar for each of supply indices 1 to 10 that
    ''' answers, and appends the text fields to Texty. At the end DrawBox shrinks to exactly the
    ''' number of bar rows drawn.
    ''' </summary>
    Public Function CheckHPSNMP(ByRef IPAddress As String, ByRef Community As String, ByRef Texty As TextBox, ByRef DrawBox As PictureBox) As Boolean
        On Error Resume Next
        ' The height must be set before the bitmap below is created, because the bitmap takes the
        ' box's current size; 200 leaves room for the bars.
        DrawBox.Height = 200
        ' Resets the shared counter so the first bar GraphCartridge draws lands in the top row.
        TextLines = 0
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        Dim FPM As String
        Dim SerialNo As String
        Dim PageCount As String

        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.10.2.1.4.1.1", False)
        Dim Printer As String
        Printer = SNMPWalkResult.ReturnValue

        ' An empty or "Error" reply is taken to mean the device has none of these values, so
        ' nothing is drawn and the function result stays False.
        If Printer = "" Or Printer = "Error" Then
            DrawBox.Height = 0
            Exit Function
        Else
            CheckHPSNMP = True

        End If

        ' Each array has indices 0 to 10; only 1 to 10 are filled, matching the supply index used
        ' in each OID.
        Dim Colour(10) As String    'Names for ink colours and toner
        Dim Max(10) As Double       'Maximum Capacity
        Dim Current(10) As Double   'Current Capacity
        Dim Percent(10) As Double   'Percentage of capacity left

        On Error Resume Next
        Dim b As New System.Drawing.Bitmap(DrawBox.Width, DrawBox.Height)
        Dim Image As Image = b
        Dim g As Graphics = Graphics.FromImage(Image)
        Dim font As New System.Drawing.Font("Verdana", 8, _
            System.Drawing.FontStyle.Regular)
        For PrintUnit As Short = 1 To 10
            ' A supply whose name query returns "Error" is skipped, so gaps in the index range
            ' draw no bar.
            Colour(PrintUnit) = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.11.1.1.6.1." & PrintUnit, False).ReturnValue
            If Colour(PrintUnit) <> "Error" Then
                Max(PrintUnit) = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.11.1.1.8.1." & PrintUnit, False).ReturnValue
                Current(PrintUnit) = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.11.1.1.9.1." & PrintUnit, False).ReturnValue
                ' Fraction remaining, e.g. current 1500 and max 6000 give 0.25, which is labelled
                ' "25.00%".
                Percent(PrintUnit) = Current(PrintUnit) / Max(PrintUnit)
                ' Ratios above 1 are not drawn; the small tolerance still lets a full supply whose
                ' ratio is exactly 1 be drawn.
                If Percent(PrintUnit) < 1.0001 Then 'Current <= Max
                    Call GraphCartridge(Image, DrawBox, Percent(PrintUnit), Colour(PrintUnit) & " : " & Format(Percent(PrintUnit), "00.00%"), Color.Black)
                End If
            End If
        Next

        ' Each text field is appended to Texty only if its reply is not "Error"; the lines are
        ' added to any text Texty already holds.
        FPM = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.16.5.1.2.1.1", False).ReturnValue
        Dim Descr As String
        Descr = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.25.3.2.1.3.1", False).ReturnValue
        SerialNo = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.5.1.1.17.1", False).ReturnValue
        ' Same OID as the probe query above, shown here as the page count.
        PageCount = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.43.10.2.1.4.1.1", False).ReturnValue

        If FPM <> "Error" Then
            Texty.Text = Texty.Text & "Front Screen Message : " & FPM & vbCrLf
        End If
        If Descr <> "Error" Then
            Texty.Text = Texty.Text & "Description : " & Descr & vbCrLf
        End If
        If SerialNo <> "Error" Then
            Texty.Text = Texty.Text & "Serial Number : " & SerialNo & vbCrLf
        End If
        If PageCount <> "Error" Then
            Texty.Text = Texty.Text & "Page Count : " & PageCount & vbCrLf
        End If

        ' The height is the number of bars times the line height of the same Verdana 8 font
        ' GraphCartridge uses, so three bars give three line heights. Lines added to Texty do not
        ' count toward it.
        DrawBox.Height = TextLines * g.MeasureString("test", font).Height
        DrawBox.Visible = True
    End Function
    ''' <summary>
    ''' Draws Text centred across the box's client width and shifted by HorizontalOffset: x is half
    ''' the client width minus half the text width, so a 200-pixel box and 60-pixel text give x = 70
    ''' before the offset. The image is then assigned to Piccy.
    ''' </summary>
    Private Sub DrawNormalText(ByVal Text As String, ByVal Piccy As PictureBox, ByVal img As Image, ByVal VerticalOffset As Double, ByVal HorizontalOffset As Double)
        On Error Resume Next
        Dim g As Graphics = Graphics.FromImage(img)
        Dim font As New System.Drawing.Font("ms san serif", 10, System.Drawing.FontStyle.Regular)
        g.DrawString(Text, font, Brushes.Black, (Piccy.ClientSize.Width / 2) - (g.MeasureString(Text, font).Width / 2) + HorizontalOffset, VerticalOffset, System.Drawing.StringFormat.GenericTypographic)
        Piccy.Image = img
        g.Dispose()
        font.Dispose()
    End Sub
    ''' <summary>
    ''' Increments TextLines and draws one bar in that row, filled across Percent of the box width,
    ''' with the Supply label centred over it. The default brush is a grey gradient. A
    ''' case-insensitive match of "cyan", "magenta" or "yellow" in Supply picks a coloured gradient
    ''' instead; when several words match, the last check to match, yellow, wins.
    ''' </summary>
    Public Sub GraphCartridge(ByVal img As Image, ByRef Piccy As PictureBox, ByRef Percent As Double, ByRef Supply As String, ByRef Colour As System.Drawing.Color)
        On Error Resume Next
        ' The increment comes first, so the first bar occupies row 1 and its bottom edge sits one
        ' line height down.
        TextLines = TextLines + 1
        Dim narrow As New System.Drawing.Font("Verdana", 8, System.Drawing.FontStyle.Regular)


        Dim x As Short
        Dim y As Short
        Dim txtli As Short
        Dim DWidth As Short

        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)
        Dim MyPen As New Pen(System.Drawing.Color.Black, 1)
        MyPen.Color = Color.DarkGray

        MyPen.Brush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Rectangle(0, 0, Piccy.Width, Piccy.Height), System.Drawing.Color.FromArgb(100, 255, 255, 255), System.Drawing.Color.Gray, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)

        If InStr(LCase(Supply), "cyan") > 0 Then
            MyPen.Brush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Rectangle(0, 0, Piccy.Width, Piccy.Height), System.Drawing.Color.FromArgb(100, 0, 255, 255), System.Drawing.Color.Cyan, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
        End If
        If InStr(LCase(Supply), "magenta") > 0 Then
            MyPen.Brush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Rectangle(0, 0, Piccy.Width, Piccy.Height), System.Drawing.Color.FromArgb(100, 255, 0, 255), System.Drawing.Color.Magenta, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
        End If
        If InStr(LCase(Supply), "yellow") > 0 Then
            MyPen.Brush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Rectangle(0, 0, Piccy.Width, Piccy.Height), System.Drawing.Color.FromArgb(100, 255, 255, 0), System.Drawing.Color.Yellow, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
        End If

        DWidth = Piccy.ClientRectangle.Width
        ' y is the bottom of the current row and txtli its top, e.g. a 13-pixel line height in row
        ' 2 gives y = 26 and txtli = 13.
        y = Int(g.MeasureString(Supply, narrow).Height * TextLines)
        txtli = y - g.MeasureString(Supply, narrow).Height

        ' Draws one vertical line per pixel column, from x = 0 while x stays within DWidth ×
        ' Percent; e.g. a width of 200 and 0.25 fill columns 0 to 50.
        For x = 0 To Piccy.ClientRectangle.Width
            If x > DWidth * Percent Then
                Exit For
            End If
            g.DrawLine(MyPen, x, y, x, txtli)
        Next
        ' The label is centred horizontally and starts at the row's top, so it is drawn over the
        ' bar.
        g.DrawString(Supply, narrow, Brushes.Black, (Piccy.ClientRectangle.Width / 2) - (g.MeasureString(Supply, narrow).Width / 2), txtli)
        Piccy.Image = img
    End Sub

    ''' <summary>
    ''' Lists a device's interfaces in ListView, which is hidden while it fills and shown again at
    ''' the end. The interface count is read first; each interface index is then obtained from the
    ''' previous one, and the first comes from the count OID, with the final argument True. For each
    ''' index the function fills columns 1 to 13 and removes the row when certain replies come back.
    ''' It returns True only when the count is above zero.
    ''' </summary>
    Public Function OLDCheckSNMPInterfaceDetails(ByRef IPAddress As String, ByRef Community As String, ByRef ListView As ListView) As Boolean
        On Error Resume Next
        ListView.Items.Clear()
        ListView.Visible = False
        Dim SNMPWalkResult As modSNMPWalk.SNMPWalkResult
        Dim Device As String
        Dim PortID As String
        Dim PortType As String
        Dim InterfaceTotal As String
        Dim PoEStatus As String
        Dim AdminState As String

        Dim ListViewX As System.Windows.Forms.ListViewItem

        Dim j As Short    'Counter
        Dim i As Short
        Dim FoundInterfaces As Boolean

        SNMPWalkResult = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.1.0", False)    'Get No.Interfaces
        InterfaceTotal = SNMPWalkResult.ReturnValue

        If Int(InterfaceTotal) > 0 Then
            FoundInterfaces = True
            ' Sized to the reported count, so Pid holds indices 0 to count-1.
            Dim Pid(Int(InterfaceTotal) - 1) As String  'Initialise Pid array to use interface number upto n
            For j = 0 To Int(InterfaceTotal) - 1      'Get Port IDs (Interface no.)
                ' Waits 50 ms between successive index requests.
                System.Threading.Thread.Sleep(50)

                If j = 0 Then
                    Pid(j) = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.1.0", True).ReturnValue
                Else
                    Pid(j) = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.1." & Pid(j - 1), True).ReturnValue
                End If
            Next j
            For j = 0 To Int(InterfaceTotal) - 1
                ' Cycles the status text through one, two and three dots, once per interface, as a
                ' progress indicator; nothing changes unless the status already holds one of these
                ' three strings.
                Select Case AssetDB.formx.ToolStripStatusLabel1.Text
                    Case "Requesting SNMP interface details."
                        ReportProgress("Requesting SNMP interface details..", Color.Black)
                    Case "Requesting SNMP interface details.."
                        ReportProgress("Requesting SNMP interface details...", Color.Black)
                    Case "Requesting SNMP interface details..."
                        ReportProgress("Requesting SNMP interface details.", Color.Black)
                End Select

                ' An empty index produces no row.
                If Pid(j) = Nothing Then
                    GoTo NextFor
                End If

                ListViewX = ListView.Items.Add(Pid(j))  'Create Port no. Entry in LV
                ' Adds 13 blank subitems so that columns 1 to 13 exist before they are assigned by
                ' position.
                For i = 1 To 13
                    ListViewX.SubItems.Add("")                    'Add fields to LV
                Next
                ListViewX.SubItems(1).Text = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.2." & Pid(j), False).ReturnValue  'Add singles as Description
                PortType = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.3." & Pid(j), False).ReturnValue

                ' A type reply of "Error" removes the row; a "Timeout" reply leaves the type
                ' column blank but keeps the row.
                If PortType = "Error" Then GoTo deleteone

                If PortType <> "Timeout" Then
                    ListViewX.SubItems(3).Text = GetInterfaceTypeString(Int(PortType))
                End If

                ' The speed reply is divided by 1000, e.g. 100000000 gives "100000". A raw value
                ' of -1 gives -0.001, which removes the row.
                ListViewX.SubItems(4).Text = CDbl(GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.5." & Pid(j), False).ReturnValue / 1000)
                If CDbl(ListViewX.SubItems(4).Text) = -0.001 Then GoTo deleteone
                ' Values 1 and 2 become "Up" and "Down"; any other reply leaves column 5 blank,
                ' and the same holds for column 6 below.
                Select Case GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.7." & Pid(j), False).ReturnValue
                    Case 1
                        ListViewX.SubItems(5).Text = "Up"
                    Case 2
                        ListViewX.SubItems(5).Text = "Down"
                End Select

                Select Case GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.8." & Pid(j), False).ReturnValue
                    Case 1
                        ListViewX.SubItems(6).Text = "Up"
                    Case 2
                        ListViewX.SubItems(6).Text = "Down"
                End Select
                Device = ""

                ' Extra values from a vendor OID branch; an "Error" reply leaves the column blank.
                Device = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.4.1.9.2.2.1.1.1." & Pid(j), False).ReturnValue  'Device
                If Device <> "Error" Then
                    ListViewX.SubItems(7).Text = Device
                End If

                PortID = ""
                PortID = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.4.1.9.2.2.1.1.28." & Pid(j), False).ReturnValue
                If PortID <> "Error" Then
                    ListViewX.SubItems(2).Text = PortID    'PortID
                End If

                ' Columns 8 to 13 are filled only when column 5 reads "Up".
                If ListViewX.SubItems(5).Text = "Up" Then
                    ' The raw value is scaled against 255 and shown as a percentage, e.g. 51 gives
                    ' "20%".
                    ListViewX.SubItems(8).Text = Format(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.9.2.2.1.1.22." & Pid(j), False).ReturnValue / 255, "00%")
                    ListViewX.SubItems(9).Text = Format(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.9.2.2.1.1.24." & Pid(j), False).ReturnValue / 255, "00%")

                    PoEStatus = GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.9.2.2.1.1.6." & Pid(j), False).ReturnValue
                    If PoEStatus <> "Error" Then
                        ListViewX.SubItems(10).Text = PoEStatus
                    End If
                    AdminState = GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.9.2.2.1.1.8." & Pid(j), False).ReturnValue
                    If AdminState <> "Error" Then
                        ListViewX.SubItems(11).Text = AdminState
                    End If
                    ListViewX.SubItems(12).Text = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.2.2.1.14." & Pid(j), False).ReturnValue  'InErrors
                    ListViewX.SubItems(13).Text = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.2.2.1.20." & Pid(j), False).ReturnValue  'OutErrors
                End If
                ' Jumps past the removal step so a kept row stays in the list.
                GoTo NextFor
deleteone:
                ListView.Items.Remove(ListViewX)
NextFor:
            Next j
            ' Lets the UI process events once, after all interfaces are done.
            Application.DoEvents()
        End If

        ListView.Visible = True
        Return FoundInterfaces


    End Function
    ''' <summary>
    ''' Reads a semicolon-separated community list from the current user's registry and tries each
    ''' community in order. For each one it reads the description; the two failure texts move on to
    ''' the next community. Otherwise it marks the scan as an SNMP discovery and records the
    ''' community in BootDevice. If the device name, cut at the first dot, is non-empty and is not a
    ''' timeout, it replaces the device's database rows and returns. If no community succeeds, Scan
    ''' is returned with whatever the last attempt set.
    ''' </summary>
    Public Function CheckForSNMP(ByVal IPAddress As String, ByVal Scan As xScanDetails) As xScanDetails
        On Error Resume Next
        ' Sets the result at the start so the function returns Scan even when no community leads
        ' to a database write.
        CheckForSNMP = Scan
        Dim SNMPCommunities As String
        SNMPCommunities = GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SNMPCommunities", False)

        Dim j As Integer
        ' Each community of the setting is tried in order: "public;private" tries both.
        Dim MyComStrings() As String

        MyComStrings = Split(SNMPCommunities, ";")
        Dim ComputerName() As String
        ' Loops only when Split produced at least one element.
        If UBound(MyComStrings) >= 0 Then
            For j = 0 To UBound(MyComStrings)
                Scan.Comments = GetSNMPDescription(IPAddress, MyComStrings(j))
                If Scan.Comments = "Timeout/No Value" Then
                    GoTo NextOne
                End If
                If Scan.Comments = "An error other than one of those listed here occurred during the requested SNMP operation." Then
                    GoTo NextOne
                End If

                Scan.OperatingSystem = "SNMP Discovery"
                Scan.BootDevice = MyComStrings(j)
                Scan.Computer = GetSNMPName(IPAddress, MyComStrings(j))
                ' Keeps only the first dot-separated label of the name, e.g. "sw1.site.lan"
                ' becomes "sw1".
                ComputerName = Split(Scan.Computer, ".")
                Scan.Computer = ComputerName(0)

                If Scan.Computer.Length > 0 Then
                    If Scan.Computer <> "Timeout/No Value" Then
                        ' Deletes then inserts, so the Asset table ends with a single row for this
                        ' computer name. Each value passes through DoubleQuoteIt before it is
                        ' placed in the SQL text.
                        SingleCommand("delete from Asset where computer='" & DoubleQuoteIt(Scan.Computer) & "'")
                        SQLSelect = "insert into Asset (Computer,OS,[IP Address],[Boot Device],Updated, [Service Pack]) Values ('"
                        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.Computer) & "','"
                        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.OperatingSystem) & "','"
                        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.IPAddress) & "','"
                        SQLSelect = SQLSelect & DoubleQuoteIt(Scan.BootDevice) & "','"
                        ' The Updated column gets the current local time in yyyy-MM-dd HH:mm:ss
                        ' form, and the Service Pack column gets an empty string.
                        SQLSelect = SQLSelect & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "','"
                        SQLSelect = SQLSelect & "')"

                        SingleCommand(SQLSelect)
                        ' Replaces the device's Software and Services rows with one row each that
                        ' holds only the computer name.
                        SingleCommand("delete from Software where softcomputer='" & DoubleQuoteIt(Scan.Computer) & "'")
                        SingleCommand("insert into Software (SoftComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')")
                        SingleCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'")
                        SingleCommand("insert into Services (ServComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')")
                        CheckForSNMP = Scan
                        Exit Function
                    End If
                End If
' Reached after either failure reply, or when the name is empty or a timeout; the loop then tries
' the next community.
NextOne:

            Next j

        End If


        CheckForSNMP = Scan

    End Function


End Module
