''' <summary>
''' Draws a bar graph of network throughput samples into a PictureBox and sets up the performance
''' counters behind it. NetworkCounter points the shared NetworkUsage counter at an interface's
''' Bytes Total/sec on a given machine and then enables Formx.tmrNetworkMonitor. NetGraph is only
''' read in this module. GetNetworkSpeed reads the interface's Current Bandwidth once and stores it
''' in NetworkSpeed as bytes per second, which DrawData prints back as Mbps. CreateNetGraph makes a
''' bitmap the size of the PictureBox and hands it to DrawData, which paints the gradient, bars,
''' grid and labels, then swaps the bitmap in as the control's image.
''' </summary>
Module modNetworkMonitor

    Public NetworkUsage As New PerformanceCounter
    ''' <summary>
    ''' Link speed in bytes per second, set by GetNetworkSpeed. A counter reading of 100,000,000
    ''' bits/s is stored as 12,500,000 and shown by DrawData as 100 Mbps.
    ''' </summary>
    Public NetworkSpeed As Double

    ''' <summary>
    ''' DrawData plots indexes 1 to UBound and never draws index 0. The upper bound sets how many
    ''' columns the width is split into.
    ''' </summary>
    Public NetGraph() As Double
    Public OldNetGraph() As Double

    Public Sub CreateNetGraph(ByRef piccy As System.Windows.Forms.PictureBox)

        On Error Resume Next

        ' A zero width or height would make the Bitmap constructor throw, so nothing is drawn and
        ' the current image stays.
        If piccy.Width = 0 Then Exit Sub
        If piccy.Height = 0 Then Exit Sub

        Dim bmp As New System.Drawing.Bitmap(piccy.Width, piccy.Height)

        ' DrawData takes ownership of the bitmap: it becomes piccy.Image there, and the previous
        ' image is disposed.
        Call DrawData(bmp, piccy)

    End Sub

    Public Sub DrawData(ByVal img As System.Drawing.Image, piccy As PictureBox)

        On Error Resume Next

        Dim tMediaChor As Double
        Dim Pixel1 As Double
        Dim nRange As Double
        Dim lCounter As Integer
        Dim lPixel As Integer
        Dim a As System.Drawing.Graphics
        Dim MC As Integer
        Dim tBytes As Integer

        a = System.Drawing.Graphics.FromImage(img)

        Dim og As Color

        Dim Red As Double
        Dim RedAdd As Double


        Dim Green As Double
        Dim GreenAdd As Double

        Dim Blue As Double

        Dim max As Double

        ' Each channel moves by 510/Height per row, so it covers 0 to 255 over half the height.
        ' For Height 100 the step is 5.1: green reaches 255 at row 50, and red is back to 0 at row
        ' 100.
        GreenAdd = 255 / piccy.Height * 2
        RedAdd = 255 / piccy.Height * 2

        Red = 255
        Green = 0
        Blue = 0

        Dim sh As Pen

        sh = New Pen(Color.Black, 1)

        For lCounter = 0 To Int(piccy.Height / 2)

            sh.Color = og.FromArgb(Red, Green, Blue)

            a.DrawLine(sh, 0, lCounter, piccy.Width, lCounter)

            Green += GreenAdd

        Next

        ' Yellow fades to green in the bottom half. Green leaves the first loop one step above 255
        ' and red can round below 0, so both are clamped to keep the colour values in range.
        For lCounter = Int(piccy.Height / 2) To piccy.Height

            If Red < 0 Then Red = 0
            If Green > 255 Then Green = 255

            sh.Color = og.FromArgb(Red, Green, Blue)

            a.DrawLine(sh, 0, lCounter, piccy.Width, lCounter)

            Red -= RedAdd

        Next

        ' The scale top is the next whole number above the largest sample. Samples 3.2 then 7.9
        ' give 4 then 8, and a later 8.0 is not above 8, so the top stays 8. If no sample exceeds
        ' 0, max and nRange stay 0.
        For lCounter = 1 To UBound(NetGraph)
            If NetGraph(lCounter) > max Then
                max = (Int(NetGraph(lCounter)) + 1)
            End If
        Next

        ' nRange is pixels per unit. With max 8 in a 120-pixel box, each unit is 15 pixels.
        If max > 0 Then nRange = piccy.Height / max
        tMediaChor = UBound(NetGraph)
        Pixel1 = (piccy.Width / tMediaChor)

        sh.Color = Color.LightSkyBlue

        ' Blue is painted from the top down to each sample's height, so the gradient left showing
        ' below is the bar itself; with nRange 0 every column is covered. tBytes carries the x
        ' position across samples. With width 200 and 100 samples, Pixel1 is 2, so sample 1 paints
        ' x 0 to 2 and sample 2 paints x 3 and 4.
        For lCounter = 1 To UBound(NetGraph)

            For lPixel = tBytes To (Pixel1 * lCounter)
                MC = NetGraph(lCounter) * nRange
                a.DrawLine(sh, tBytes, 0, tBytes, piccy.Height - MC)
                tBytes += 1
            Next lPixel
        Next lCounter

        sh.Color = Color.Blue
        MC = CInt(piccy.Height * 0.25)
        a.DrawLine(sh, 0, MC, piccy.Width, MC)
        MC = CInt(piccy.Height * 0.5)
        a.DrawLine(sh, 0, MC, piccy.Width, MC)
        MC = CInt(piccy.Height * 0.75)
        a.DrawLine(sh, 0, MC, piccy.Width, MC)

        Dim f As Font
        Dim bf As Font

        f = New Font("Trebuchet MS", 8, FontStyle.Regular)

        ' Because y grows downward, the max*0.25 label sits on the line at 75% of the height. Each
        ' label is centred on its line by half the measured text height.
        a.DrawString(Format(max, "00.00"), f, Brushes.Black, 0, 0)
        a.DrawString(Format(max * 0.25, "00.00"), f, Brushes.Black, 0, piccy.Height * 0.75 - a.MeasureString("0.0", f).Height / 2)
        a.DrawString(Format(max * 0.5, "00.00"), f, Brushes.Black, 0, piccy.Height * 0.5 - a.MeasureString("0.0", f).Height / 2)
        a.DrawString(Format(max * 0.75, "00.00"), f, Brushes.Black, 0, piccy.Height * 0.25 - a.MeasureString("0.0", f).Height / 2)

        bf = New Font("Trebuchet MS", 8, FontStyle.Bold)

        a.DrawString((NetworkSpeed * 8 / 1000000) & " Mbps", bf, Brushes.Black, piccy.Width / 2 - a.MeasureString((NetworkSpeed * 8 / 1000000) & " Mbps", bf).Width / 2, 0)

        If Not f Is Nothing Then f.Dispose()
        If Not bf Is Nothing Then bf.Dispose()

        ' The new bitmap is attached before the old one is disposed. The identity check stops the
        ' routine from disposing the image it has just assigned.
        Dim oldImg As System.Drawing.Image = piccy.Image

        piccy.Image = img

        If Not oldImg Is Nothing AndAlso Not oldImg Is img Then oldImg.Dispose()

        If Not a Is Nothing Then a.Dispose()
        If Not sh Is Nothing Then sh.Dispose()
        If piccy.Visible = False Then piccy.Visible = True

    End Sub

    Public Function GetNetworkSpeed(ByVal Computer As String, ByVal xInterface As String) As Double

        Formx.Cursor = Cursors.WaitCursor

        Try

            ReportProgress("Getting network card speed", Color.Black)

            Application.DoEvents()

            Dim NetworkSpeedCounter As New PerformanceCounter

            NetworkSpeedCounter.CategoryName = "Network Interface"
            NetworkSpeedCounter.CounterName = "Current Bandwidth"
            NetworkSpeedCounter.InstanceName = xInterface
            NetworkSpeedCounter.MachineName = Computer

            Try
                ' Dividing by 8 turns bits per second into bytes per second. The Finally closes
                ' the counter even when the read throws; the function then returns 0 after the
                ' error is shown.
                NetworkSpeed = NetworkSpeedCounter.NextValue / 8
            Finally
                NetworkSpeedCounter.Close()
            End Try

            GetNetworkSpeed = NetworkSpeed

            Formx.Cursor = Cursors.Default

            Exit Function

        Catch ex As Exception

            MsgBox(Err.Description)
            ReportProgress(Err.Description, Color.Red)

        End Try

        Formx.Cursor = Cursors.Default

    End Function

    Public Sub NetworkCounter(ByVal Computer As String, ByVal xInterface As String)

        Formx.Cursor = Cursors.WaitCursor

        Try

            NetworkUsage.CategoryName = "Network Interface"
            NetworkUsage.CounterName = "Bytes Total/sec"
            NetworkUsage.InstanceName = xInterface
            NetworkUsage.MachineName = Computer

            ' The timer is enabled only after all four properties are set, so an exception on any
            ' of them leaves it untouched.
            Formx.tmrNetworkMonitor.Enabled = True

        Catch ex As Exception

            ReportProgress(Err.Description, Color.Red)

        End Try

        ' Ready is reported only while Formx.ToolStripStatusLabel1 is not showing red text.
        If Not Formx.ToolStripStatusLabel1.ForeColor = Color.Red Then ReportProgress("Ready", Color.Green)
        Formx.Cursor = Cursors.Default

    End Sub

End Module
