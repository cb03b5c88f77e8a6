' A progress bar control that paints itself into a bitmap shown by PictureBox1. Setting Progress1
' or Progress2 stores the value and calls Redraw, which makes a new bitmap the size of the
' PictureBox and passes the sum of both values to DrawData. Resize stretches the PictureBox and
' paints an empty bar. Both painting routines swap the new bitmap into the PictureBox, dispose the
' previous one, then call DoEvents. Set Computer before a progress value, because the label takes
' the computer text at the moment a value is set.
Imports System.Drawing
Public Class CSProgress

#Region " Properties "
    Private Value1 As Double = 0
    Private Value2 As Double = 0
    Private XComputer As String = ""

    ''' <summary>
    ''' Width in pixels of the left margin, painted in a background colour; the bar, its border and
    ''' the centred label all start at this x position.
    ''' </summary>
    Private StartLeft As Integer = 10
    Private xMainComplete As Boolean
    Dim xSoftwareComplete As Boolean

    Property MainComplete() As Boolean
        Get
            Return xMainComplete
        End Get
        Set(ByVal Value As Boolean)
            xMainComplete = Value
        End Set
    End Property
    Property SoftwareComplete() As Boolean
        Get
            Return xSoftwareComplete
        End Get
        Set(ByVal Value As Boolean)
            xSoftwareComplete = Value
        End Set
    End Property

    Property Computer() As String
        Get
            Return XComputer
        End Get
        Set(ByVal Value As String)
            XComputer = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting either progress value repaints at once, and the bar shows Progress1 + Progress2
    ''' rather than either value alone.
    ''' </summary>
    Property Progress1() As Double
        Get
            Return Value1
        End Get
        Set(ByVal Value As Double)
            Value1 = Value
            Redraw(Value1, Value2, XComputer)
        End Set
    End Property
    Property Progress2() As Double
        Get
            Return Value2
        End Get
        Set(ByVal Value As Double)
            Value2 = Value
            Redraw(Value1, Value2, XComputer)
        End Set
    End Property


#End Region


#Region " Redraw Methods "

    Private Sub UserControl1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Me.Tag = "Free"

        ' The PictureBox keeps its Left offset and fills the remaining width and the full height.
        PictureBox1.Width = Me.ClientRectangle.Width - PictureBox1.Left
        PictureBox1.Height = Me.ClientRectangle.Height
        Dim Img1 As New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)


        ' Resizing paints an empty bar, so the current progress is not shown again until a
        ' progress value is next set.
        DrawBackGround(Img1, PictureBox1)


    End Sub
    Sub Redraw(ByVal Value1 As Double, ByVal Value2 As Double, ByVal Computer As String)

        Dim Img1 As New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)

        ' The label text is Int of the sum, turned into a string. For example, 40.6 + 20.7 gives a
        ' fill of 61.3 and the label "61".
        Me.DrawData(Img1, Me.PictureBox1, Me.Progress1 + Me.Progress2, Int(Value1 + Value2), Computer)


    End Sub


#End Region

#Region " Draw and Draw Background "

    Sub DrawData(ByVal img As System.Drawing.Image, ByVal piccy As PictureBox, ByVal Value As Double, ByVal Progress As String, ByVal Computer As String)
        ' Any statement that raises an error is skipped, and drawing carries on with the next
        ' statement.
        On Error Resume Next

        ' Only the upper end is capped. A negative value gives a fill edge left of StartLeft, so
        ' every bar column is painted AliceBlue.
        If Value > 100 Then Value = 100

        Dim MainDraw As Graphics = Graphics.FromImage(img)
        Dim MainFont As New Font("Verdana", 8, FontStyle.Regular)

        Dim DrawingPen As New Pen(Color.Black, 1)

        ' Fill edge in pixels. With a width of 210 and a value of 50: (200 / 100) * 50 + 10 = 110,
        ' so columns 10 to 110 are coloured.
        Dim LeftWidthToFill As Integer = Int(((piccy.Width - Me.StartLeft) / 100) * Value) + Me.StartLeft

        Dim UpToRange As Integer

        Dim aColorMinusRedClr As Double
        Dim bColorMinusGreenClr As Double
        Dim cColorMinusBlueClr As Double


        ' Colour step per column: 256 / 200 = 1.28 at width 210. Green rises from 128 across the
        ' first half and is capped at 255. Red then falls about 128 across the second half.
        Dim X1 As Double = (128 / (piccy.Width - Me.StartLeft)) * 2
        Dim X2 As Double = (128 / (piccy.Width - Me.StartLeft)) * 2
        aColorMinusRedClr = 255
        bColorMinusGreenClr = 128
        cColorMinusBlueClr = 100

        DrawingPen.Color = Me.Parent.BackColor

        Dim i As Integer

        For i = 0 To Me.StartLeft Step 1
            MainDraw.DrawLine(DrawingPen, i, 0, i, piccy.Height)
        Next

        For i = Me.StartLeft To Int((piccy.Width - Me.StartLeft) / 2) + Me.StartLeft Step 1

            If i > LeftWidthToFill Then

                DrawingPen.Color = Color.AliceBlue

            Else
                If bColorMinusGreenClr > 255 Then bColorMinusGreenClr = 255
                DrawingPen.Color = Color.FromArgb(aColorMinusRedClr, bColorMinusGreenClr, cColorMinusBlueClr)

            End If
            MainDraw.DrawLine(DrawingPen, i, 0, i, piccy.Height)

            ' The colour changes on every column, filled or not, so each column's colour depends
            ' only on its position and not on the amount filled.
            bColorMinusGreenClr = bColorMinusGreenClr + X1

        Next

        ' A finished For loop leaves i one past its end value, 111 in the example, so the second
        ' half starts at the next column with no overlap.
        UpToRange = i


        For i = UpToRange To piccy.Width Step 1
            If i > LeftWidthToFill Then

                DrawingPen.Color = Color.AliceBlue

            Else
                If aColorMinusRedClr < 0 Then aColorMinusRedClr = 0
                
                If bColorMinusGreenClr > 255 Then bColorMinusGreenClr = 255

                DrawingPen.Color = Color.FromArgb(aColorMinusRedClr, bColorMinusGreenClr, cColorMinusBlueClr)
                
            End If

            MainDraw.DrawLine(DrawingPen, i, 0, i, piccy.Height)

            aColorMinusRedClr = aColorMinusRedClr - X2

        Next
        ' Progress is a string here and is compared numerically, so the label never reads above
        ' 100.
        If Progress > 100 Then

            Progress = 100

        End If

        ' No label is drawn below 1%. The text is centred in the area to the right of StartLeft.
        If Int(Value) > 0 Then
            MainDraw.DrawString(Computer & " : " & Progress & "%", MainFont, System.Drawing.Brushes.Black, ((piccy.Width - StartLeft) / 2) - (MainDraw.MeasureString(Computer & " : " & Progress & "%", MainFont).Width / 2) + Me.StartLeft, (piccy.Height / 2) - (MainDraw.MeasureString(Computer & " : " & Progress & "%", MainFont).Height / 2))
        End If

        MainDraw.DrawLine(Pens.Gray, StartLeft, 0, piccy.Width, 0)
        MainDraw.DrawLine(Pens.Gray, StartLeft, 0, StartLeft, piccy.Height)
        MainDraw.DrawLine(Pens.Gray, StartLeft, piccy.Height - 1, piccy.Width, piccy.Height - 1)
        MainDraw.DrawLine(Pens.Gray, piccy.Width - 1, 0, piccy.Width - 1, piccy.Height)

        ' Repaints the four corner pixels of the gray border in the parent's colour, so the
        ' corners look cut off.
        DrawingPen.Color = Me.Parent.BackColor
        MainDraw.DrawLine(DrawingPen, StartLeft - 1, 0, StartLeft, 0)
        MainDraw.DrawLine(DrawingPen, StartLeft - 1, piccy.Height - 1, StartLeft, piccy.Height - 1)
        MainDraw.DrawLine(DrawingPen, piccy.Width, 0, piccy.Width - 1, 0)
        MainDraw.DrawLine(DrawingPen, piccy.Width, piccy.Height - 1, piccy.Width - 1, piccy.Height - 1)


        MainDraw.Dispose()
        DrawingPen.Dispose()
        MainFont.Dispose()

        ' The old image is disposed only after the new one is assigned, and never when it is the
        ' same object.
        Dim OldImage As System.Drawing.Image = piccy.Image
        piccy.Image = img
        If OldImage IsNot Nothing AndAlso OldImage IsNot img Then OldImage.Dispose()
        ' Lets the control repaint even while the caller is in a long loop. Other queued events
        ' may also run here.
        Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub DrawBackGround(ByVal img As System.Drawing.Image, ByVal piccy As PictureBox)

        Dim DrawingPen As New Pen(Color.Black, 1)
        ' The margin uses this control's BackColor here, while DrawData uses the parent's.
        DrawingPen.Color = Me.BackColor

        Dim MainDraw As Graphics = Graphics.FromImage(img)

        For i As Integer = 0 To Me.StartLeft Step 1
            MainDraw.DrawLine(DrawingPen, i, 0, i, piccy.Height)
        Next

        DrawingPen.Color = Color.AliceBlue

        For i As Integer = Me.StartLeft To piccy.Width
            MainDraw.DrawLine(DrawingPen, i, 0, i, piccy.Height)
        Next

        
        MainDraw.DrawLine(Pens.Gray, StartLeft, 0, piccy.Width, 0)
        MainDraw.DrawLine(Pens.Gray, StartLeft, 0, StartLeft, piccy.Height)
        MainDraw.DrawLine(Pens.Gray, StartLeft, piccy.Height - 1, piccy.Width, piccy.Height - 1)
        MainDraw.DrawLine(Pens.Gray, piccy.Width - 1, 0, piccy.Width - 1, piccy.Height)


        ' The pen is still AliceBlue at this point, so the corner pixels are painted in the bar's
        ' empty colour, not a background colour.
        MainDraw.DrawLine(DrawingPen, StartLeft - 1, 0, StartLeft, 0)
        MainDraw.DrawLine(DrawingPen, StartLeft - 1, piccy.Height - 1, StartLeft, piccy.Height - 1)
        MainDraw.DrawLine(DrawingPen, piccy.Width, 0, piccy.Width - 1, 0)
        MainDraw.DrawLine(DrawingPen, piccy.Width, piccy.Height - 1, piccy.Width - 1, piccy.Height - 1)


        MainDraw.Dispose()
        DrawingPen.Dispose()
        Dim OldImage As System.Drawing.Image = piccy.Image
        piccy.Image = img
        If OldImage IsNot Nothing AndAlso OldImage IsNot img Then OldImage.Dispose()
        Windows.Forms.Application.DoEvents()
    End Sub


#End Region


End Class
