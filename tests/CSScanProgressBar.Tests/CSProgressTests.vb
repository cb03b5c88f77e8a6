Imports Xunit

Public Class CSProgressTests

    ' The bar fills in proportion to Progress1 + Progress2 and is capped at 100.
    <Fact>
    Public Sub BarFillsWithTheSumOfBothStagesCappedAtAHundred()
        Using Host As New Form
            Dim Bar As New CSScanProgressBar.CSProgress With {.Width = 430, .Height = 20}
            Host.Controls.Add(Bar)
            Dim Picture As PictureBox = Bar.Controls.OfType(Of PictureBox)().First()
            Dim Unfilled As Integer = Color.AliceBlue.ToArgb()

            Bar.Computer = "PC1"
            Bar.Progress1 = 20
            Bar.Progress2 = 30
            Dim Half As Bitmap = CType(Picture.Image, Bitmap)
            Assert.NotEqual(Unfilled, Half.GetPixel(Picture.Width \ 4, 2).ToArgb())
            Assert.Equal(Unfilled, Half.GetPixel(Picture.Width - 20, 2).ToArgb())

            Bar.Progress1 = 80
            Dim Full As Bitmap = CType(Picture.Image, Bitmap)
            Assert.NotEqual(Unfilled, Full.GetPixel(Picture.Width - 20, 2).ToArgb())
        End Using
    End Sub

End Class
