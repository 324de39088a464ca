Imports System.Drawing.Imaging

''' <summary>
''' Checks that ColorPaletteGenerator builds an 8-bit palette from the colours of a bitmap and can
''' mark entries transparent.
''' </summary>
Public Class PaletteTests

    <Fact>
    Public Sub G7_APaletteTakesTheBitmapsColours()
        Dim picture As New Bitmap(4, 1)
        picture.SetPixel(0, 0, Color.Red)
        picture.SetPixel(1, 0, Color.Lime)
        picture.SetPixel(2, 0, Color.Red)
        picture.SetPixel(3, 0, Color.Blue)

        Dim palette As ColorPaletteGenerator = ColorPaletteGenerator.Get8bppPalette(picture)
        ' Red is seen twice but listed once; entries follow first use, Red, Lime, Blue.
        Assert.Equal(3, palette.Count)
        Assert.Equal(1, palette.GetColorIndex(Color.Lime))
        Assert.Equal(-1, palette.GetColorIndex(Color.White))
        Assert.Equal(Color.Blue.ToArgb(), palette.Result8bppColorPalette.Entries(2).ToArgb())

        ' White is not in the palette, so marking it changes nothing, while Lime's entry becomes
        ' ARGB 0.
        palette.SetTransparent(Color.Lime)
        palette.SetTransparent(Color.White)
        Assert.Equal(0, palette.Result8bppColorPalette.Entries(1).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), palette.Result8bppColorPalette.Entries(0).ToArgb())
    End Sub

    <Fact>
    Public Sub G7_WithMoreThan256ColoursTheMostUsedComeFirst()
        ' 300 pixels: 299 colours, the last of them used twice; pixels are read column by column.
        Dim picture As New Bitmap(20, 15)
        For index As Integer = 0 To 299
            ' Shades 0 to 297 appear once and 298 twice; each shade gives red shade \ 256 and
            ' green shade Mod 256, so 298 is (1, 42, 7).
            Dim shade As Integer = Math.Min(index, 298)
            picture.SetPixel(index Mod 20, index \ 20, Color.FromArgb(shade \ 256, shade Mod 256, 7))
        Next

        Dim palette As ColorPaletteGenerator = ColorPaletteGenerator.Get8bppPalette(picture)
        Assert.Equal(256, palette.Count)
        Assert.Equal(0, palette.GetColorIndex(Color.FromArgb(1, 42, 7)))
        Assert.Equal(1, palette.GetColorIndex(Color.FromArgb(0, 0, 7)))
        ' Shade 279 is (1, 23, 7) and sits in column 19, the last to be read, so it is among the
        ' once-used colours left out after 256 entries.
        Assert.Equal(-1, palette.GetColorIndex(Color.FromArgb(1, 23, 7)))

        ' 257 colours used eleven times each: the tier of ten or more uses fills the palette.
        Dim crowded As New Bitmap(257, 11)
        For index As Integer = 0 To 257 * 11 - 1
            Dim colour As Integer = index Mod 257
            crowded.SetPixel(colour, index \ 257, Color.FromArgb(colour \ 256, colour Mod 256, 9))
        Next
        Assert.Equal(256, ColorPaletteGenerator.Get8bppPalette(crowded).Count)
    End Sub

End Class
