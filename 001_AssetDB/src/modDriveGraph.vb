' Draws the free-space history of one drive into a bitmap shown in a PictureBox. Callers fill the
' shared GraphEntry array and then call CreateDriveGraph, which clears the image, writes the
' titles and hands off to DrawBackground. DrawBackground draws two stacked charts and then rotated
' date labels along the bottom: an absolute chart scaled from zero to Size, and a relative chart
' scaled between the smallest and largest recorded values. Each helper opens its own Graphics on
' the same image and disposes it afterwards. RemoveFirstDriveHistoryEntry trims the oldest item
' from a caret-separated history string.
Imports System.Text
Module modDriveGraph

    ''' <summary>
    ''' One history sample. ConvertedDate is the numeric day value used for x positions and turned
    ''' back into a date with Date.FromOADate; Space is the plotted amount.
    ''' </summary>
    Public Structure TypeGraphEntry
        Dim xDate As Date
        Dim ConvertedDate As Double
        Dim Space As Double
    End Structure
    ''' <summary>
    ''' Module-wide samples read by DrawBackground. Index 0 supplies the left edge and the last
    ''' index the right edge, and any segment whose next point is not further right is skipped.
    ''' </summary>
    Public GraphEntry() As TypeGraphEntry

    ''' <summary>
    ''' Centres the text across the control. x is half the client width, minus half the measured
    ''' text width, plus HorizontalOffset; for example a 400-pixel client and 100-pixel text give x
    ''' = 150 before the offset.
    ''' </summary>
    Private Sub DrawNormalText(ByVal Text As String, ByVal Piccy As PictureBox, ByVal img As Image, ByVal VerticalOffset As Double, ByVal HorizontalOffset As Double)
        On Error Resume Next
        Dim g As Graphics
        Dim fnt As Font

        g = Graphics.FromImage(img)

        fnt = New Font("ms san serif", 10, FontStyle.Regular)
        g.DrawString(Text, fnt, Brushes.Black, CSng(Piccy.ClientSize.Width / 2 - g.MeasureString(Text, fnt).Width / 2 + HorizontalOffset), _
        CSng(VerticalOffset), StringFormat.GenericTypographic)

        If Not g Is Nothing Then g.Dispose()
        If Not fnt Is Nothing Then fnt.Dispose()

    End Sub


    ''' <summary>
    ''' Splits on "^" and rebuilds the string from the second piece onward, adding a caret after
    ''' every piece. For example "a^b^c" becomes "b^c^".
    ''' </summary>
    Public Function RemoveFirstDriveHistoryEntry(ByVal History As String) As String
        On Error Resume Next
        Dim s As New StringBuilder
        Dim NewString As String = ""
        Dim OriginalStrings() As String = Split(History, "^")
        Dim i2 As Integer


        'returns the array lower bound, First Position....  
        For i2 = LBound(OriginalStrings) + 1 To UBound(OriginalStrings)
            s.Append(OriginalStrings(i2) & "^")
        Next
        NewString = s.ToString
        Return NewString

    End Function
    ''' <summary>
    ''' Renders both charts, their axis labels and the date axis onto img. It needs at least two
    ''' GraphEntry samples with different first and last ConvertedDate values.
    ''' </summary>
    Private Sub DrawBackground(ByVal Piccy As PictureBox, ByVal img As Image, ByVal Size As Double)
        On Error Resume Next
        Const TopStartOffset As Integer = 40
        Dim g As Graphics
        Dim fnt As Font
        Dim MaxSpace As Double, MinSpace As Double
        Dim ConvertedDate As Double, Dat As Date
        Dim NumPoints As Integer, i As Integer, tmp As Double, PositionPerPoint As Double
        Dim xVal As Integer, NextVal As Integer
        Dim GraphMaxVal As Short, Str As String
        Dim px As Integer, OldX As Integer
        Dim TotalVisibleDays As Double, LeftOffset As Short, OnePixelInDays As Double
        Dim DayOffset As Integer
        Dim xDate As Date, LabelDate As Double
        Dim myPen As Pen
        Dim FirstGraphTopOffset As Integer
        Dim FirstColor As Double, SecondColor As Double, iNumColors As Double
        Dim Rate As Double, GraphHeight As Integer
        Dim EndOldDate As Integer, SecondGraphBottom As Integer, Space As Double
        Dim WidthPerDateLabel As Integer
        Dim Delta As Double, DeltaPerPixel As Double

        ' A zero Size leaves only the titles, and it also keeps the absolute scale below from
        ' dividing by zero.
        If Size = 0 Then Exit Sub
        g = Graphics.FromImage(img)

        'Draw two graphs -- first to last
        GraphHeight = (Piccy.Height - 120) / 2
        'For FIRST GRAPH
        iNumColors = (255 / GraphHeight) * 2
        FirstColor = 0
        SecondColor = 255
        Space = 0

        'Draw background for first graph
        myPen = New Pen(Color.Black, 1)

        'DRIVE BACKGROUND... fading from bottom to center
        For i = TopStartOffset To TopStartOffset + Int(GraphHeight) / 2
            If FirstColor > 255 Then FirstColor = 255
            myPen.Color = Color.FromArgb(150, CInt(FirstColor), CInt(SecondColor), CInt(Space))
            g.DrawLine(myPen, 80, i, Piccy.Width - 20, i)
            FirstColor += iNumColors
        Next
        'Draw background for second... fading from center to top
        For i = TopStartOffset + Int(GraphHeight / 2) To TopStartOffset + GraphHeight
            If SecondColor < 0 Then SecondColor = 0
            If FirstColor > 255 Then FirstColor = 255
            myPen.Color = Color.FromArgb(150, CInt(FirstColor), CInt(SecondColor), CInt(Space))
            g.DrawLine(myPen, 80, i, Piccy.Width - 20, i)
            SecondColor -= iNumColors
        Next

        DrawNormalText("Relative", Piccy, img, TopStartOffset + GraphHeight + 5, 40)

        'DRIVE BACKGROUND
        'Relative Part
        FirstGraphTopOffset = TopStartOffset + GraphHeight + 25
        FirstColor = 0
        SecondColor = 255
        Space = 0
        For i = FirstGraphTopOffset To FirstGraphTopOffset + Int(GraphHeight) / 2
            If FirstColor > 255 Then FirstColor = 255
            myPen.Color = Color.FromArgb(150, CInt(FirstColor), CInt(SecondColor), CInt(Space))
            g.DrawLine(myPen, 80, i, Piccy.Width - 20, i)
            FirstColor += iNumColors
        Next
        For i = FirstGraphTopOffset + Int(GraphHeight / 2) To FirstGraphTopOffset + GraphHeight
            If FirstColor > 255 Then FirstColor = 255
            If SecondColor < 0 Then SecondColor = 0
            myPen.Color = Color.FromArgb(150, CInt(FirstColor), CInt(SecondColor), CInt(Space))
            g.DrawLine(myPen, 80, i, Piccy.Width - 20, i)
            SecondColor -= iNumColors
        Next


        ' MinSpace starts very large so that any sample lowers it. MaxSpace starts at its default
        ' of 0.
        MinSpace = 1.0E+31
        For i = LBound(GraphEntry) To UBound(GraphEntry)
            If GraphEntry(i).Space > MaxSpace Then MaxSpace = GraphEntry(i).Space
            If GraphEntry(i).Space < MinSpace Then MinSpace = GraphEntry(i).Space
        Next
        If GraphEntry(UBound(GraphEntry)).Space < MinSpace Then MinSpace = GraphEntry(UBound(GraphEntry)).Space
        ' When every sample is equal, the relative chart falls back to a range of 0 to the
        ' maximum, so its scale below does not divide by zero.
        If MinSpace = MaxSpace Then MinSpace = 0
        ' Raises Size to the largest sample so the absolute chart never draws past its top edge.
        If MaxSpace > Size Then Size = MaxSpace

        'Draw the value labels of both graphs
        fnt = New Font("ms san serif", 8, FontStyle.Regular)
        '1\
        g.DrawString(Size.ToString, fnt, Brushes.Black, CSng(80 - g.MeasureString(Size.ToString, fnt).Width), CSng(TopStartOffset - g.MeasureString("a", fnt).Height / 2))
        ' Labels sit at two thirds and one third of Size, right-aligned to x = 80 and centred on
        ' the height of one letter. For example Size 90 gives 90, 59, 29 and 0.
        g.DrawString(Int((Size * 0.6666)).ToString, fnt, Brushes.Black, CSng(80 - g.MeasureString(Int((Size * 0.6666)).ToString, fnt).Width), CSng((TopStartOffset + GraphHeight * 0.333) - g.MeasureString("a", fnt).Height / 2))
        g.DrawString(Int((Size * 0.3333)).ToString, fnt, Brushes.Black, CSng(80 - g.MeasureString(Int((Size * 0.3333)).ToString, fnt).Width), CSng((TopStartOffset + GraphHeight * 0.666) - g.MeasureString("a", fnt).Height / 2))
        g.DrawString("0", fnt, Brushes.Black, CSng(80 - g.MeasureString("0", fnt).Width), CSng(TopStartOffset + GraphHeight - g.MeasureString("a", fnt).Height / 2))

        '2\ 
        g.DrawString(MaxSpace.ToString, fnt, Brushes.Black, CSng(80 - g.MeasureString(MaxSpace.ToString, fnt).Width), CSng(FirstGraphTopOffset - g.MeasureString("a", fnt).Height / 2))
        ' Relative labels interpolate between MinSpace and MaxSpace. For example a minimum of 10
        ' and a maximum of 40 give 40, 29, 19 and 10.
        Str = CStr(Int((MaxSpace - MinSpace) * 0.6666) + MinSpace)
        g.DrawString(Str, fnt, Brushes.Black, CSng(80 - g.MeasureString(Str, fnt).Width), CSng((FirstGraphTopOffset + GraphHeight * 0.333) - g.MeasureString("a", fnt).Height / 2))
        Str = CStr(Int((MaxSpace - MinSpace) * 0.3333) + MinSpace)
        g.DrawString(Str, fnt, Brushes.Black, CSng(80 - g.MeasureString(Str, fnt).Width), CSng((FirstGraphTopOffset + GraphHeight * 0.666) - g.MeasureString("a", fnt).Height / 2))

        g.DrawString(CStr(MinSpace), fnt, Brushes.Black, CSng(80 - g.MeasureString(CStr(MinSpace), fnt).Width), CSng(FirstGraphTopOffset + GraphHeight - g.MeasureString("a", fnt).Height / 2))


        ConvertedDate = GraphEntry(0).ConvertedDate
        TotalVisibleDays = GraphEntry(UBound(GraphEntry)).ConvertedDate - ConvertedDate

        ' Pixels per day across the plot width. For example a width of 502 and a span of 10 days
        ' gives 40 pixels per day.
        PositionPerPoint = (Piccy.Width - 102) / TotalVisibleDays
        Rate = GraphHeight / Size
        For i = 0 To UBound(GraphEntry) - 1

            'work out left side of graph and right side
            xVal = (GraphEntry(i).ConvertedDate - ConvertedDate) * PositionPerPoint
            NextVal = (GraphEntry(i + 1).ConvertedDate - ConvertedDate) * PositionPerPoint
            tmp = NextVal - xVal
            If tmp > 0 Then

                ' Difference in pixel height between this sample and the next, spread evenly over
                ' the segment's columns so the curve is interpolated linearly.
                Delta = GraphEntry(i).Space * Rate - GraphEntry(i + 1).Space * Rate
                DeltaPerPixel = Delta / tmp ' delta per pixel
                For px = Int(xVal) To Int(NextVal)
                    ' OldX holds a y coordinate, the curve height in this column. The sky-blue
                    ' line fills from the chart top down to it, leaving the gradient visible
                    ' below. For example height 140, Size 90 and a sample of 45 give 180 - 70 =
                    ' 110.
                    OldX = GraphHeight + TopStartOffset - (GraphEntry(i).Space * Rate) + (DeltaPerPixel * (px - xVal))
                    g.DrawLine(Pens.LightSkyBlue, px + 81, TopStartOffset + 1, px + 81, OldX)
                Next

            End If
        Next
        'DRAW LINE
        myPen.Color = Color.Black
        ' Black frame around the absolute chart, drawn after the fill so the fill does not cover
        ' it.
        g.DrawLine(myPen, 80, TopStartOffset, Piccy.Width - 20, TopStartOffset)
        EndOldDate = GraphHeight + TopStartOffset
        g.DrawLine(myPen, 80, TopStartOffset, 80, EndOldDate)
        g.DrawLine(myPen, Piccy.Width - 20, TopStartOffset, Piccy.Width - 20, EndOldDate)
        g.DrawLine(myPen, 80, EndOldDate, Piccy.Width - 20, EndOldDate)

        '2nd GRAPH---------------------------------------------------------------------
        Rate = GraphHeight / (MaxSpace - MinSpace)
        For i = 0 To UBound(GraphEntry) - 1
            'work out left side of graph and right side
            xVal = (GraphEntry(i).ConvertedDate - ConvertedDate) * PositionPerPoint
            NextVal = (GraphEntry(i + 1).ConvertedDate - ConvertedDate) * PositionPerPoint
            tmp = NextVal - xVal
            If tmp > 0 Then

                Delta = (GraphEntry(i).Space - GraphEntry(i + 1).Space) * Rate

                DeltaPerPixel = Delta / tmp ' delta per pixel
                For px = Int(xVal) To Int(NextVal)

                    ' Same column fill as the absolute chart, but heights are measured from
                    ' MinSpace instead of zero.
                    OldX = FirstGraphTopOffset + GraphHeight + 1 - ((GraphEntry(i).Space - MinSpace) * Rate) + (DeltaPerPixel * (px - xVal))
                    g.DrawLine(Pens.LightSkyBlue, px + 81, FirstGraphTopOffset + 1, px + 81, OldX)
                Next

            End If
        Next

        'DRAW LINE
        myPen.Color = Color.Black
        g.DrawLine(myPen, 80, FirstGraphTopOffset, Piccy.Width - 20, FirstGraphTopOffset)
        SecondGraphBottom = FirstGraphTopOffset + GraphHeight
        g.DrawLine(myPen, 80, FirstGraphTopOffset, 80, SecondGraphBottom)
        g.DrawLine(myPen, Piccy.Width - 20, FirstGraphTopOffset, Piccy.Width - 20, SecondGraphBottom)
        g.DrawLine(myPen, 80, SecondGraphBottom, Piccy.Width - 20, SecondGraphBottom)
        'So for up to 10 items
        TotalVisibleDays = GraphEntry(UBound(GraphEntry)).ConvertedDate - GraphEntry(LBound(GraphEntry)).ConvertedDate
        NumPoints = TotalVisibleDays
        If NumPoints > 10 Then NumPoints = 10

        Dat = GraphEntry(0).xDate

        ConvertedDate = GraphEntry(0).ConvertedDate
        OnePixelInDays = Piccy.Width / 2 / (NumPoints - 1)
        DayOffset = 25 'First pixel to draw

        OldX = Piccy.Width / 2
        LeftOffset = 52
        GraphMaxVal = Piccy.ClientRectangle.Width - 50
        ' Spacing between labels. For example a client width of 500 gives GraphMaxVal 450 and (450
        ' - 52) / 10, stored as 40.
        WidthPerDateLabel = (GraphMaxVal - LeftOffset) / NumPoints
        ' The earliest date is always labelled at the left edge.
        DrawDateText(Dat.ToShortDateString, Piccy, img, LeftOffset, Piccy.ClientRectangle.Height - 5)
        For i = 1 To NumPoints
            xVal = 25 + OnePixelInDays * i


            ' Evenly spaced dates: label i is the first date plus i / NumPoints of the total span.
            LabelDate = (GraphEntry(UBound(GraphEntry)).ConvertedDate - GraphEntry(0).ConvertedDate) / NumPoints * i
            'works out total visible difference in days divided by points to draw into which

            LabelDate += GraphEntry(0).ConvertedDate

            xDate = Date.FromOADate(LabelDate)
            ' The last label is pinned at GraphMaxVal. Other labels are drawn only when their
            ' value differs from the previous one, which ConvertedDate tracks.
            If i = NumPoints Then
                DrawDateText(xDate.ToShortDateString, Piccy, img, GraphMaxVal, Piccy.ClientRectangle.Height - 5)

            ElseIf ConvertedDate <> LabelDate Then
                'rotate text
                DrawDateText(xDate.ToShortDateString, Piccy, img, WidthPerDateLabel * i + LeftOffset, Piccy.ClientRectangle.Height - 5)
            End If
            ConvertedDate = LabelDate
        Next

        If Not g Is Nothing Then g.Dispose()
        If Not myPen Is Nothing Then myPen.Dispose()
        If Not fnt Is Nothing Then fnt.Dispose()
    End Sub

    ''' <summary>
    ''' Moves the origin to the bottom-left and rotates by 270 degrees, so the text reads upward
    ''' along the left edge, centred on the client height.
    ''' </summary>
    Private Sub DrawVerticalText(ByVal Text As String, ByVal Piccy As PictureBox, ByVal img As Image)
        On Error Resume Next
        Dim g As Graphics
        Dim fnt As Font


        g = Graphics.FromImage(img)
        g.TranslateTransform(0, Piccy.ClientSize.Height)
        fnt = New Font("ms san serif", 10, FontStyle.Regular)
        g.RotateTransform(270)
        g.DrawString(Text, fnt, Brushes.Black, CSng(Piccy.ClientSize.Height / 2 - g.MeasureString(Text, fnt).Width / 2), 0, StringFormat.GenericTypographic)
        Piccy.Image = img
        If Not g Is Nothing Then g.Dispose()
        If Not fnt Is Nothing Then fnt.Dispose()

    End Sub

    ''' <summary>
    ''' With Append order the text is rotated by -60 degrees about its own origin and then moved to
    ''' the given point, so each date slants upward from that point.
    ''' </summary>
    Private Sub DrawDateText(ByVal Text As String, ByVal Piccy As PictureBox, ByVal img As Image, ByVal HorizontalOffset As Integer, ByVal VerticalOffset As Integer)
        On Error Resume Next
        Dim fnt As Font
        Dim g As Graphics
        g = Graphics.FromImage(img)
        Dim mxImage As New System.Drawing.Drawing2D.Matrix()
        mxImage.Rotate(-60, Drawing2D.MatrixOrder.Append)
        mxImage.Translate(CSng(HorizontalOffset), CSng(VerticalOffset), Drawing2D.MatrixOrder.Append)
        g.Transform = mxImage
        fnt = New Font("ms san serif", 8, FontStyle.Regular)
        g.DrawString(Text, fnt, Brushes.Black, 0, 0, StringFormat.GenericTypographic)
        Piccy.Image = img
        g.Dispose()
        fnt.Dispose()
        mxImage.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a new bitmap the size of the control, fills it with AliceBlue, writes the titles and
    ''' delegates the charts to DrawBackground. The control is hidden while drawing and shown again
    ''' at the end, and a zero-sized control returns at once.
    ''' </summary>
    Public Sub CreateDriveGraph(ByVal Computer As String, ByVal Drive As String, ByRef piccy As PictureBox, ByVal Size As Double)
        On Error Resume Next
        Dim g As Graphics, img As Image
        piccy.Visible = True
        piccy.Visible = False


        If piccy.Height < 1 Then Exit Sub
        If piccy.Width < 1 Then Exit Sub
        Formx.Cursor = Cursors.WaitCursor
        Dim oldImg As Image = piccy.Image
        Dim bm As New Bitmap(piccy.Width, piccy.Height)
        img = bm

        g = Graphics.FromImage(img)

        Dim rct As New RectangleF
        rct.X = 0
        rct.Y = 0
        rct.Width = img.Width
        rct.Height = img.Height
        g.FillRectangle(Brushes.AliceBlue, rct)
        DrawVerticalText("Disk Space Remaining", piccy, img)
        DrawNormalText("Drive " & Drive & " on " & Computer, piccy, img, 0, 0)
        DrawNormalText("Absolute", piccy, img, 20, 40)
        DrawBackground(piccy, img, Size)
        ' The helpers assign the new bitmap to piccy.Image, so the previous image is disposed only
        ' after it has actually been replaced.
        If Not oldImg Is Nothing AndAlso Not oldImg Is piccy.Image Then oldImg.Dispose()
        piccy.Visible = True
        Formx.Cursor = Cursors.Default

        If Not g Is Nothing Then g.Dispose()
    End Sub


End Module
