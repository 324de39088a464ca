Option Explicit On

Imports System.Drawing

Namespace Utils
    Friend Class ColorPaletteItem
        Inherits ObjListItemBase

        ''' <summary>
        ''' Uppercase RRGGBB hex with each channel padded to two digits, e.g. R 10, G 255, B 0 gives
        ''' 0AFF00; alpha is ignored, and the result is the color's lookup key.
        ''' </summary>
        Shared Function NameByColor(ByVal theColor As Color) As String
            Dim n As String
            Dim O As String
            n = Hex(theColor.R)
            If n.Length = 1 Then n = "0" & n
            O = n
            n = Hex(theColor.G)
            If n.Length = 1 Then n = "0" & n
            O = O & n
            n = Hex(theColor.B)
            If n.Length = 1 Then n = "0" & n
            O = O & n
            Return O
        End Function

        ''' <summary>
        ''' Starts at 1 so the pixel that creates the item is counted.
        ''' </summary>
        Public UseCount As Integer = 1
        Public EntryColor As Color

        Friend Sub New(ByVal theColor As Color)
            EntryColor = theColor
            Name = NameByColor(theColor)
        End Sub

    End Class
End Namespace
