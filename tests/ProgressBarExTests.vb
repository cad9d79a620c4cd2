''' <summary>
''' Hosts one ProgressBarEx on a shown form, as a program would, and reads back what its Paint
''' handler draws. Under Mono, DrawToBitmap paints the client area from (0, 0) without the border,
''' so the 201 x 23 bar has a client width of 199.
''' </summary>
Public Class ProgressBarExTests
    Implements IDisposable

    Private ReadOnly form As New Form()
    Private ReadOnly bar As New AutoUpdate.ProgressBarEx() With {.Width = 201, .Height = 23}

    Public Sub New()
        form.Controls.Add(bar)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Function Snap() As Bitmap
        Dim bmp As New Bitmap(bar.Width, bar.Height)
        bar.DrawToBitmap(bmp, New Rectangle(0, 0, bar.Width, bar.Height))
        Return bmp
    End Function

    Private Function Pixels() As Color()
        Dim bmp = Snap()
        Return (From y In Enumerable.Range(0, bmp.Height) From x In Enumerable.Range(0, bmp.Width) Select bmp.GetPixel(x, y)).ToArray()
    End Function

    ''' <summary>The red channel of the top rows at x = 2, clear of the centred text.</summary>
    Private Function TopRows(ByVal count As Integer) As Integer()
        Dim bmp = Snap()
        Return Enumerable.Range(0, count).Select(Function(y) CInt(bmp.GetPixel(2, y).R)).ToArray()
    End Function

    <Fact>
    Public Sub FillsValuesShareOfTheRange()
        ' (199 + 1) / (250 - 50) is one pixel per unit, so Value 150 fills pixels 0 to 99.
        bar.Maximum = 250 : bar.Minimum = 50 : bar.Value = 150 : bar.ProgressBarColor = Color.Blue
        Dim bmp = Snap()
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(99, 20).ToArgb())
        Assert.Equal(Color.LightGray.ToArgb(), bmp.GetPixel(100, 20).ToArgb())
    End Sub

    <Fact>
    Public Sub RefusesNegativeBounds()
        bar.Minimum = 0
        Dim ex = Assert.Throws(Of Exception)(Sub() bar.Minimum = -1)
        Assert.Equal("O valor '-1' não é válido para 'Minimum'. 'Minimum' deve ser maior ou igual a 0." & vbNewLine & "Nome do parâmetro: 'Minimum'", ex.Message)
        ex = Assert.Throws(Of Exception)(Sub() bar.Maximum = -5)
        Assert.Equal("O valor '-5' não é válido para 'Maximum'. 'Maximum' deve ser maior ou igual a 0." & vbNewLine & "Nome do parâmetro: 'Maximum'", ex.Message)
        Assert.Equal(0, bar.Minimum)
        Assert.Equal(100, bar.Maximum)
    End Sub

    <Fact>
    Public Sub RefusesValueOutsideTheRangeWithBothBoundsInclusive()
        bar.Minimum = 10 : bar.Maximum = 20
        bar.Value = 10 : bar.Value = 20
        For Each outside In {9, 21}
            Dim ex = Assert.Throws(Of Exception)(Sub() bar.Value = outside)
            Assert.Equal("O valor '" & outside & "' não é válido para 'Value'. 'Value' deve estar entre 'Minimum' e 'Maximum'." & vbNewLine & "Nome do parâmetro: 'Value'", ex.Message)
        Next
        Assert.Equal(20, bar.Value)
    End Sub

    <Fact>
    Public Sub PerformStepAdvancesByOneAndStopsSilentlyAtMaximum()
        bar.Maximum = 2
        bar.PerformStep()
        Assert.Equal(1, bar.Value)
        bar.PerformStep() : bar.PerformStep()
        Assert.Equal(2, bar.Value)
    End Sub

    <Fact>
    Public Sub ShowsTheTruncatedPercentageFromMinimumInProgressTextColor()
        ' With a light grey fill and no reflection, the text is all that is painted.
        bar.ProgressBarColor = Color.LightGray : bar.ShowReflection = False : bar.ProgressTextColor = Color.Red
        bar.Maximum = 1050 : bar.Minimum = 50 : bar.Value = 389 ' 33.9% from Minimum, 37% from 0.
        Dim shown = Pixels()
        Assert.Contains(shown, Function(c) c.R > 200 AndAlso c.G < 100 AndAlso c.B < 100)
        bar.Minimum = 0 : bar.Maximum = 100 : bar.Value = 33
        Assert.Equal(shown, Pixels())
        bar.Value = 34
        Assert.NotEqual(shown, Pixels())
        bar.ShowProgressText = False
        Assert.All(Pixels(), Sub(c) Assert.Equal(Color.LightGray.ToArgb(), c.ToArgb()))
    End Sub

    <Fact>
    Public Sub ReflectsInTwoBandsFrom13PixelsHighAndInOneHalfBandBelow()
        Dim grey As Integer = Color.LightGray.R
        bar.Height = 13
        Dim rows = TopRows(7)
        Assert.Equal({rows(0), rows(0), rows(0), rows(3), rows(3), rows(3), grey}, rows)
        Assert.True(rows(0) > rows(3) AndAlso rows(3) > grey)
        bar.Height = 12 ' One band of (12 - 2) \ 2 = 5 rows.
        rows = TopRows(6)
        Assert.Equal({rows(0), rows(0), rows(0), rows(0), rows(0), grey}, rows)
        Assert.True(rows(0) > grey)
        bar.ShowReflection = False
        Assert.Equal(grey, TopRows(1)(0))
    End Sub

    <Fact>
    Public Sub IgnoresWritesToTheBackground()
        Dim before = Pixels()
        Dim image As New Bitmap(4, 4)
        Graphics.FromImage(image).Clear(Color.Red)
        bar.BackColor = Color.Red : bar.BackgroundImage = image : bar.BackgroundImageLayout = ImageLayout.Tile
        Assert.Equal(before, Pixels())
    End Sub

    <Fact>
    Public Sub RainbowModeLeavesProgressBarColor()
        ' The random channels run from 0 to 254, so pure red is never drawn.
        bar.ProgressBarColor = Color.Red : bar.Value = 50 : bar.RainbowMode = True
        Assert.NotEqual(Color.Red.ToArgb(), Snap().GetPixel(20, 20).ToArgb())
    End Sub
End Class
