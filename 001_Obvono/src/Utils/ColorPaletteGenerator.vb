Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Utils
    Friend Class ColorPaletteGenerator
        Inherits ObjBaseList

        ''' <summary>
        ''' Builds an 8bpp palette from a bitmap's colors. Every pixel is counted into Res, and
        ''' To8bppOptimized keeps at most 256 of the most used colors. Their colors fill a palette
        ''' taken from a throwaway 1x1 indexed bitmap, since ColorPalette cannot be created
        ''' directly; entries past the kept count keep that palette's defaults. The returned
        ''' generator's index map matches palette positions, so GetColorIndex and SetTransparent
        ''' work on it.
        ''' </summary>
        Shared Function Get8bppPalette(ByVal src24bppBitmap As Bitmap) As ColorPaletteGenerator
            'Colores :D
            Dim Res As New ColorPaletteGenerator
            Dim Clases As ColorPaletteGenerator
            Dim T As New Bitmap(1, 1, PixelFormat.Format8bppIndexed)
            Dim tmpPalette As ColorPalette = T.Palette
            T.Dispose()

            Dim X As Integer, Y As Integer

            For X = 0 To src24bppBitmap.Width - 1
                For Y = 0 To src24bppBitmap.Height - 1
                    ' Alpha is not part of the name, so pixels differing only in alpha share one
                    ' entry whose color is the first one seen.
                    Res.AddItemByValues(src24bppBitmap.GetPixel(X, Y))
                Next
            Next

            Clases = Res.To8bppOptimized()

            For X = 0 To Clases.Count - 1
                tmpPalette.Entries(X) = CType(Clases(X), ColorPaletteItem).EntryColor
            Next

            Clases.Result8bppColorPalette = tmpPalette

            Return Clases

        End Function
        Public Result8bppColorPalette As ColorPalette
        Private FItemsHash As New Hashtable
        Private Sub New()
            MyBase.New(False, False, False)
            FItemsHash = New Hashtable()
            For x = 0 To 9
                FUsedCounts(x) = 0
            Next

        End Sub
        ''' <summary>
        ''' Records the item's position as the base list's Count minus one after adding;
        ''' Hashtable.Add throws on a name already present, so each color must be added once.
        ''' </summary>
        Public Overloads Sub AddItem(ByVal NewItem As ColorPaletteItem)
            MyBase.AddItem(NewItem)
            FItemsHash.Add(NewItem.Name, Count - 1)
        End Sub

        ''' <summary>
        ''' Histogram of use counts: slot k holds how many colors were seen exactly k+1 times, and
        ''' slot 9 holds those seen 10 or more times.
        ''' </summary>
        Private FUsedCounts(9) As Integer
        Public Overloads Sub AddItemByValues(ByVal theColor As Color)
            Dim theName As String = ColorPaletteItem.NameByColor(theColor)
            If FItemsHash.Contains(theName) Then
                Dim C As ColorPaletteItem
                Dim oldUseCount As Integer
                C = CType(Me(CInt(FItemsHash.Item(theName))), ColorPaletteItem)
                oldUseCount = C.UseCount
                C.UseCount = oldUseCount + 1
                ' A color already at 10 or more uses stays in slot 9. Items start at 1, so slot
                ' oldUseCount-1 is valid; going from 3 to 4 uses moves one color from slot 2 to
                ' slot 3.
                If oldUseCount < 10 Then
                    FUsedCounts(oldUseCount) = FUsedCounts(oldUseCount) + 1
                    FUsedCounts(oldUseCount - 1) = FUsedCounts(oldUseCount - 1) - 1
                End If
            Else
                Me.AddItem(New ColorPaletteItem(theColor))

                FUsedCounts(0) = FUsedCounts(0) + 1
            End If
        End Sub

        ''' <summary>
        ''' Walks the histogram from slot 9 down, taking whole slots while the total stays at most
        ''' 256. Lowest is the use count of the last slot that fit, and lowest2 that of the first
        ''' that did not. Example: 100 colors with 10+ uses and 200 with 9 give Lowest 10 and
        ''' lowest2 9. All 100 are kept, then the first 156 nine-use colors in list order. If every
        ''' slot fits, lowest2 stays -1.
        ''' </summary>
        Public Function To8bppOptimized() As ColorPaletteGenerator
            Dim QtdColores As Integer = 0
            Dim Lowest As Integer = -1
            Dim lowest2 As Integer = -1
            Dim X As Integer

            Dim result As New ColorPaletteGenerator
            For X = 0 To 9
                Dim newVal As Integer = QtdColores + FUsedCounts(9 - X)
                If newVal <= 256 Then
                    Lowest = 9 - X + 1
                    QtdColores = newVal
                Else
                    lowest2 = 9 - X + 1
                    Exit For
                End If
            Next

            If Lowest > -1 Then
                'Todos >= a Lowest deben ser incluidos
                For X = 0 To Count - 1
                    If CType(Me(X), ColorPaletteItem).UseCount >= Lowest Then
                        result.AddItem(CType(Me(X), ColorPaletteItem))
                    End If
                Next
            End If

            If lowest2 > -1 Then
                'Los del nivel Lowest2 (el nivel 10 cuenta 10 o más usos) hasta 256
                For X = 0 To Count - 1
                    If result.Count >= 256 Then
                        Exit For
                    End If
                    If Math.Min(CType(Me(X), ColorPaletteItem).UseCount, 10) = lowest2 Then
                        result.AddItem(CType(Me(X), ColorPaletteItem))
                    End If
                Next
            End If

            Return result
        End Function

        Public Function GetColorIndex(ByVal theColor As Color) As Integer
            Dim result As Integer = -1
            Dim theName As String = ColorPaletteItem.NameByColor(theColor)
            If FItemsHash.Contains(theName) Then
                result = CInt(FItemsHash.Item(theName))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Needs Result8bppColorPalette, which only Get8bppPalette sets; an unknown color is
        ''' ignored, otherwise its entry becomes fully transparent black.
        ''' </summary>
        Public Sub SetTransparent(ByVal theColor As Color)
            Dim idx As Integer = GetColorIndex(theColor)
            If idx > -1 Then
                Result8bppColorPalette.Entries(idx) = Color.FromArgb(0)
            End If
        End Sub

    End Class
End Namespace
