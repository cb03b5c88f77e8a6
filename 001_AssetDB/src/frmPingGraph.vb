Public Class frmPingGraph

    ''' <summary>
    ''' Holds one entry per ping, oldest first: the round-trip time in ms, or 9999 when the ping
    ''' failed.
    ''' </summary>
    Dim PingGraph As New ArrayList
    Dim PingHostName As String

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next

        'Stop button pressed change the caption to ping, disable timer1
        'Empty textbox reset form
        Select Case Button1.Text
            ' The button caption doubles as the form's state, so these strings must match the
            ' captions set below and in the designer.
            Case "Ping"

                'Convert host name to ip address
                PingHostName = GetIPAddress(TextBox1.Text)
                TextBox1.Text = TextBox1.Text & " (" & PingHostName & ")"

                'Check there is an entry in the hostname text box
                If PingHostName.Length > 0 Then
                    ' An empty result means the lookup found no IPv4 address, so no pings are
                    ' sent.
                    Timer1.Enabled = True
                End If

                'Change button caption
                Button1.Text = "Stop"
                TextBox1.Enabled = False

            Case "Stop"

                PingHostName = ""
                Timer1.Enabled = False
                TextBox1.Text = ""
                Button1.Text = "Ping"
                PictureBox1.Image = Nothing
                ' Emptying the list means the next host's graph starts without old samples.
                PingGraph.Clear()
                TextBox1.Enabled = True

        End Select

    End Sub
    Public Sub CreatePingGraph(ByRef piccy As PictureBox)
        'Creates an image graph into which the data is stored.
        On Error Resume Next

        'If picturebox is zero width exit sub
        If piccy.Width = 0 Then Exit Sub
        ' Bitmap throws on a zero width or height.
        If piccy.Height = 0 Then Exit Sub

        'Create image
        Dim img As New System.Drawing.Bitmap(piccy.Width, piccy.Height)

        'Draw Data
        Call DrawData(img, piccy)

    End Sub
    Public Sub DrawData(ByVal img As Image, ByVal piccy As System.Windows.Forms.PictureBox)
        'Draws data onto the created image graph to allow the data to plot on a picture box.
        On Error Resume Next
        Dim g As Graphics = Graphics.FromImage(img)

        Dim red As Double
        Dim blue As Double
        Dim green As Double

        Dim i As Integer
        Dim PingGraphMax As Double
        Dim hh As Integer

        Dim jJ As Double
        Dim k As Integer

        Dim dataSpacer As Double
        Dim dataDrawer As Double

        Dim y As Integer
        Dim yy As Integer

        Dim startingX As Integer

        Dim minHeight As Double
        Dim myPen As Pen

        Dim pingGraphCount As Short
        Dim sglY As Integer

        Dim pingGraphResults As Short

        ' This is the colour step per row, so a channel sweeps 0 to 255 over half the height. For
        ' a 200 px box the step is 2.55.
        jJ = 255 / piccy.Height * 2
        red = 255
        green = 0

        blue = 0

        myPen = New System.Drawing.Pen(System.Drawing.Color.Black, 1) 'does not actually draw anything
        'Draw top half of graph, red to yellow
        For i = 0 To Int(piccy.Height / 2)
            ' With red fixed at 255 and green rising, the top rows go from red to yellow.
            myPen.Color = System.Drawing.Color.FromArgb(red, green, blue)
            g.DrawLine(myPen, 0, i, piccy.Width, i)

            green = green + jJ
        Next

        'Draw bottom half of graph, yellow to green
        For hh = Int(piccy.Height / 2) To piccy.Height
            ' The clamps are needed because each half loop runs Height/2 + 1 rows. At 200 px, green
            ' ends at 257.55, and FromArgb rejects values above 255.
            If red < 0 Then red = 0
            If green > 255 Then green = 255
            myPen.Color = System.Drawing.Color.FromArgb(red, green, blue)
            g.DrawLine(myPen, 0, hh, piccy.Width, hh)

            red = red - jJ
        Next

        'Scan threw the collection to determine the highest result
        For k = 0 To PingGraph.Count - 1
            pingGraphResults = PingGraph.Item(k)
            ' Failures are left out of the scale. The maximum is set to the RTT plus one, so bars
            ' never reach the top and a run of 0 ms replies still gives a non-zero scale. Replies
            ' of 3, 7 and 12 ms give 13.
            If pingGraphResults <> 9999 Then
                If PingGraph.Item(k) >= PingGraphMax Then
                    PingGraphMax = Int(PingGraph.Item(k)) + 1
                End If
            End If
        Next k

        'Take the number of bars
        dataSpacer = PingGraph.Count - 1

        'Take the new width and divide success the by the number of bars
        dataDrawer = piccy.Width / dataSpacer

        'Take the new height and divide success the by the number of bars
        If PingGraphMax > 0 Then
            ' Pixels per millisecond; this stays 0 when every entry is a failure.
            minHeight = piccy.Height / PingGraphMax
        End If

        For k = 0 To PingGraph.Count - 1

            'Draw the data   PingGraph(k) * minHeight
            pingGraphCount = PingGraph.Item(k)
            If pingGraphCount = 9999 Then
                myPen.Color = System.Drawing.Color.Chocolate
            Else
                myPen.Color = System.Drawing.Color.LightSkyBlue
            End If

            ' startingX carries over between samples, so each bar fills the columns from where the
            ' previous bar stopped up to dataDrawer * k, and bar 0 is one column wide.
            For yy = startingX To dataDrawer * k

                If pingGraphCount = 9999 Then
                    ' Each line runs from the top down to Height - sglY and covers the gradient
                    ' above the bar. A failure leaves nothing uncovered, so the whole column shows
                    ' Chocolate.
                    sglY = 0 * minHeight 'minimum height
                    g.DrawLine(myPen, startingX, 0, startingX, piccy.Height - sglY)
                    startingX = startingX + 1
                Else
                    ' The gradient stays visible for the bottom sglY pixels. At 200 px high with a
                    ' maximum of 51, a 25 ms reply leaves 98 px showing.
                    sglY = PingGraph.Item(k) * minHeight 'actual height
                    g.DrawLine(myPen, startingX, 0, startingX, piccy.Height - sglY)
                    startingX = startingX + 1
                End If

            Next yy

        Next k

        myPen.Color = System.Drawing.Color.Blue
        y = piccy.Height * 0.25
        g.DrawLine(myPen, 0, y, piccy.Width, y)

        y = piccy.Height * 0.5
        g.DrawLine(myPen, 0, y, piccy.Width, y)

        y = piccy.Height * 0.75
        g.DrawLine(myPen, 0, y, piccy.Width, y)

        Dim txtFont As Font = New Font("Trebuchet MS", 8, FontStyle.Regular)
        g.DrawString(Format(PingGraphMax, "0"), txtFont, Brushes.Black, 0, 0)

        ' y grows downward, so the line at 75% of the height carries a quarter of the maximum.
        ' Each label is centred on its line by half a text height.
        g.DrawString(Format(PingGraphMax * 0.25, "0"), txtFont, Brushes.Black, 0, piccy.Height * 0.75 - g.MeasureString("0.0", txtFont).Height / 2)
        g.DrawString(Format(PingGraphMax * 0.5, "0"), txtFont, Brushes.Black, 0, piccy.Height * 0.5 - g.MeasureString("0.0", txtFont).Height / 2)
        g.DrawString(Format(PingGraphMax * 0.75, "0"), txtFont, Brushes.Black, 0, piccy.Height * 0.25 - g.MeasureString("0.0", txtFont).Height / 2)

        Dim txtFont_big As Font = New Font("Trebuchet MS", 8, FontStyle.Bold)

        If Not txtFont Is Nothing Then
            txtFont.Dispose()
        End If
        If Not txtFont_big Is Nothing Then
            txtFont_big.Dispose()
        End If

        Dim oldImage As Image = piccy.Image
        piccy.Image = img
        If Not oldImage Is Nothing Then
            oldImage.Dispose()
        End If

        If Not g Is Nothing Then
            g.Dispose()
        End If
        If Not myPen Is Nothing Then
            myPen.Dispose()
        End If

        If piccy.Visible = False Then
            piccy.Visible = True
        End If

    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'Remove excess results from graph
        While PingGraph.Count > 0 AndAlso PingGraph.Count >= PictureBox1.Width
            PingGraph.Remove(PingGraph.Item(0))
        End While

        Dim pingSender As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping
        ' Send is synchronous and runs on the UI thread, so the window does not respond until a
        ' reply or timeout arrives.
        Dim reply As System.Net.NetworkInformation.PingReply = pingSender.Send(PingHostName)
        pingSender.Dispose()

        Select Case reply.Status

            Case System.Net.NetworkInformation.IPStatus.Success
                PingGraph.Add(reply.RoundtripTime)
            Case Else
                ' This marks a failed or timed-out ping, and DrawData recognises this exact value.
                PingGraph.Add(9999)
        End Select

        Call CreatePingGraph(PictureBox1)

    End Sub
    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        PictureBox1.Width = Me.Width - 30
        PictureBox1.Height = Me.Height - 80
    End Sub
    Private Function GetIPAddress(ByVal Computer As String) As String
        'Converts Computer hostname to IP Address, or returns the existing address.
        'Returns String
        Dim strComputerIPAddress As String
        Dim ipList() As System.Net.IPAddress
        Dim Result As System.Net.IPAddress
        strComputerIPAddress = ""
        ' A dotted IPv4 string is returned as typed, without a DNS lookup.
        If AlreadyIsIPAddress(Computer) Then
            Return Computer
        Else
            'Perform lookup
            Try
                ipList = System.Net.Dns.GetHostEntry(Computer).AddressList()
                ' The loop does not stop at the first match, so the last IPv4 address in the list
                ' is returned. An empty string means none was found or the lookup failed.
                For Each Result In ipList
                    'Only return an IPv4 Format Address, not IPv6
                    If Result.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        strComputerIPAddress = Result.ToString
                    End If
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        Return strComputerIPAddress
    End Function
    Private Function AlreadyIsIPAddress(ByVal Computer As String) As Boolean
        'Checks to see if the string is an IP Address or not.
        'Returns Boolean. Does not check for IPv6 Addresses. 
        On Error Resume Next
        Dim pieces() As String
        Dim intCounter As Integer

        AlreadyIsIPAddress = False
        pieces = Split(Computer, ".")

        ' Exactly four dot-separated parts are needed, so "10.0.0" is treated as a host name.
        If UBound(pieces) = 3 Then
            For intCounter = 0 To 3
                'Check each number is numeric and in range of 0 to 255
                If CheckIfInteger(pieces(intCounter)) = False Then
                    Return False
                End If
            Next
            AlreadyIsIPAddress = True
            Return AlreadyIsIPAddress
        Else
            'There is no "." or more than 4 numbers so it is computer alias
            AlreadyIsIPAddress = False
            Return AlreadyIsIPAddress
        End If

    End Function
    Private Function CheckIfInteger(ByVal Inny As String) As Boolean
        'Returns boolean, for whether string is integer or not
        Dim Outtie As Integer

        On Error Resume Next

        If IsNumeric(Inny) Then
            'Return true if number is integer and between 0 and 255
            Outtie = Convert.ToInt32(Inny)
        Else
            Return False
        End If

        If Outtie >= 0 And Outtie <= 255 Then
            CheckIfInteger = True
            Return CheckIfInteger
        Else
            CheckIfInteger = False
            Return CheckIfInteger
        End If

    End Function

End Class
