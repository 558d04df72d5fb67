Namespace Barcodes

    ''' <summary>
    ''' Draws Code 128 bar codes for the label sheet: digits in pairs with set C (a last odd digit in
    ''' set B), any other text in set B.
    ''' </summary>
    Public Class Barcode128

        ''' <summary>
        ''' Code128C is the only value. Texts that are not all digits, and single digits, still go
        ''' out in set B under it.
        ''' </summary>
        Public Enum BCEncoding
            Code128C
        End Enum

        ' Bar and space widths of the symbols 0 to 105, then the stop symbol.
        Private Shared ReadOnly Moduli As String() = (
            "212222 222122 222221 121223 121322 131222 122213 122312 132212 221213 " &
            "221312 231212 112232 122132 122231 113222 123122 123221 223211 221132 " &
            "221231 213212 223112 312131 311222 321122 321221 312212 322112 322211 " &
            "212123 212321 232121 111323 131123 131321 112313 132113 132311 211313 " &
            "231113 231311 112133 112331 132131 113123 113321 133121 313121 211331 " &
            "231131 213113 213311 213131 311123 311321 331121 312113 312311 332111 " &
            "314111 221411 431111 111224 111422 121124 121421 141122 141221 112214 " &
            "112412 122114 122411 142112 142211 241211 221114 413111 241112 134111 " &
            "111242 121142 121241 114212 124112 124211 411212 421112 421211 212141 " &
            "214121 412121 111143 111341 131141 114113 114311 411113 411311 113141 " &
            "114131 311141 411131 211412 211214 211232 2331112").Split(" "c)

        ''' <summary>
        ''' Pixel width of one module. Every bar, every space and the quiet zones are multiplied by
        ''' it.
        ''' </summary>
        Public Property BarWidth As Integer = 1
        Public Property ShowString As Boolean
        ''' <summary>
        ''' Bar height in pixels. When ShowString is set, the caption strip adds 14 pixels below it.
        ''' </summary>
        Private Const Height As Integer = 30
        Private ReadOnly Codifica As BCEncoding

        Public Sub New(codifica As BCEncoding, aggiungiMargine As Boolean)
            Me.Codifica = codifica
        End Sub

        ''' <summary>
        ''' Builds the symbol values in order: start code, data, check value, stop. For "12" the
        ''' list is 105, 12, 14, 106, because 105 + 1 × 12 = 117 and 117 mod 103 = 14.
        ''' </summary>
        Private Shared Function Valori(testo As String, codifica As BCEncoding) As List(Of Integer)
            Dim v As New List(Of Integer)
            Dim soloCifre As Boolean = testo <> "" AndAlso testo.All(Function(c) Char.IsDigit(c))
            Dim i As Integer = 0
            ' A single digit takes the set B branch, because pairing needs at least two digits. An
            ' empty text also lands there.
            If codifica = BCEncoding.Code128C AndAlso soloCifre AndAlso testo.Length > 1 Then
                v.Add(105)
                While i + 1 < testo.Length
                    v.Add(CInt(testo.Substring(i, 2)))
                    i += 2
                End While
                ' With an odd count, the last digit is left for the loop below, after value 100
                ' switches to set B. So "123" gives 105, 12, 100, 19.
                If i < testo.Length Then v.Add(100)
            Else
                v.Add(104)
            End If
            While i < testo.Length
                ' Set B values are the character code minus 32, so a space is 0 and "A" is 33.
                v.Add(AscW(testo(i)) - 32)
                i += 1
            End While
            ' Each value after the start is weighted by its position. For "123" the sum is 105 +
            ' 12 + 200 + 57 = 374, and 374 mod 103 gives the check value 65.
            Dim somma As Integer = v(0)
            For k As Integer = 1 To v.Count - 1
                somma += k * v(k)
            Next
            v.Add(somma Mod 103)
            v.Add(106)
            Return v
        End Function

        Public Function DrawBarCode(testo As String) As Image
            Dim barre As New System.Text.StringBuilder
            For Each simbolo As Integer In Valori(testo, Codifica)
                barre.Append(Moduli(simbolo))
            Next
            ' Starts at 20 to leave 10 empty modules on each side. x below starts at 10 modules
            ' for the same reason.
            Dim totale As Integer = 20
            For Each c As Char In barre.ToString
                totale += Val(c)
            Next
            Dim altezzaTesto As Integer = If(ShowString, 14, 0)
            Dim immagine As New Bitmap(totale * BarWidth, Height + altezzaTesto)
            Using g As Graphics = Graphics.FromImage(immagine)
                g.Clear(Color.White)
                Dim x As Integer = 10 * BarWidth
                For k As Integer = 0 To barre.Length - 1
                    Dim larghezza As Integer = CInt(Val(barre(k))) * BarWidth
                    ' Each symbol before the stop has an even number of widths, so bars stay on
                    ' the even positions of the joined string and spaces on the odd ones.
                    If k Mod 2 = 0 Then g.FillRectangle(Brushes.Black, x, 0, larghezza, Height)
                    x += larghezza
                Next
                If ShowString Then
                    Using carattere As New Font("Arial", 8)
                        ' The caption is centred in the strip under the bars, across the full
                        ' image width.
                        g.DrawString(testo, carattere, Brushes.Black, New RectangleF(0, Height, immagine.Width, altezzaTesto), New StringFormat With {.Alignment = StringAlignment.Center})
                    End Using
                End If
            End Using
            Return immagine
        End Function
    End Class

End Namespace
