Imports System.Drawing.Printing
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class LabelTests
    Public Sub New()
        Database.Apri()
    End Sub

    ' Code 128 bar and space widths of the symbols 0 to 106, from the specification.
    Private Shared ReadOnly Simboli As String() = "212222 222122 222221 121223 121322 131222 122213 122312 132212 221213 221312 231212 112232 122132 122231 113222 123122 123221 223211 221132 221231 213212 223112 312131 311222 321122 321221 312212 322112 322211 212123 212321 232121 111323 131123 131321 112313 132113 132311 211313 231113 231311 112133 112331 132131 113123 113321 133121 313121 211331 231131 213113 213311 213131 311123 311321 331121 312113 312311 332111 314111 221411 431111 111224 111422 121124 121421 141122 141221 112214 112412 122114 122411 142112 142211 241211 221114 413111 241112 134111 111242 121142 121241 114212 124112 124211 411212 421112 421211 212141 214121 412121 111143 111341 131141 114113 114311 411113 411311 113141 114131 311141 411131 211412 211214 211232 2331112".Split(" "c)

    ''' <summary>Reads the bars crossed by row y from x0 on back into set C digits; the start symbol's first bar is two modules wide.</summary>
    Private Shared Function Decodifica(b As Bitmap, x0 As Integer, y As Integer) As String
        Dim larghezze As New List(Of Integer)
        Dim x As Integer = x0
        While b.GetPixel(x, y).GetBrightness() >= 0.5 : x += 1 : End While
        Dim fine As Integer = x
        While b.GetPixel(fine, y).GetBrightness() < 0.5 : fine += 1 : End While
        Dim px As Double = (fine - x) / 2
        Dim scuro As Boolean = True, corsa As Integer = 0, chiari As Integer = 0
        While chiari < 12 * px
            Dim s As Boolean = b.GetPixel(x, y).GetBrightness() < 0.5
            If s = scuro Then
                corsa += 1
            Else
                larghezze.Add(CInt(Math.Round(corsa / px))) : scuro = s : corsa = 1
            End If
            chiari = If(s, 0, chiari + 1)
            x += 1
        End While
        Dim valori As New List(Of Integer)
        For i As Integer = 0 To larghezze.Count - 7 Step 6
            valori.Add(Array.IndexOf(Simboli, String.Concat(larghezze.Skip(i).Take(If(i + 7 >= larghezze.Count, 7, 6)))))
        Next
        Assert.Equal(105, valori.First())
        Assert.Equal(106, valori.Last())
        Dim somma As Integer = valori(0)
        For k As Integer = 1 To valori.Count - 3
            somma += k * valori(k)
        Next
        Assert.Equal(somma Mod 103, valori(valori.Count - 2))
        Return String.Concat(valori.Skip(1).Take(valori.Count - 3).Select(Function(v) v.ToString("00")))
    End Function

    <Fact>
    Public Sub LabelSheetOverTwoPagesWithACode128()
        PercorsoArchivio = Path.Combine(Path.GetTempPath(), "ralmero-etichette")
        Directory.CreateDirectory(PercorsoArchivio)
        ' Margins 5 mm, 2 x 2 labels 70 x 40 mm apart, EAN 100 pt wide, three text lines,
        ' price 12 pt at 65 mm right and 30 mm down, no extra line, the logo 10 mm wide at 30 mm right and 25 mm down.
        File.WriteAllText(Path.Combine(PercorsoArchivio, "parameti"), "5" & vbCrLf & "5" & vbCrLf & "2" & vbCrLf & "2" & vbCrLf & "70" & vbCrLf & "40" & vbCrLf & "100" & vbCrLf & """x""" & vbCrLf & "8,8,8,0,0,0,0,0,0,0" & vbCrLf & "65" & vbCrLf & "30" & vbCrLf & "12" & vbCrLf & "1" & vbCrLf & "0,0,0,0" & vbCrLf & "30,25,10,0" & vbCrLf)
        Using logo As New Bitmap(100, 50)
            Graphics.FromImage(logo).Clear(Color.Red)
            logo.Save(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logoetichetta.png"), Imaging.ImageFormat.Png)
        End Using
        Conn.Execute("delete from etichettetemp1")
        Conn.Execute("insert into etichettetemp1 (codice, riga0, prezzo) values ('96385074', 'Vite', '1,50'), ('4006381333931', 'Dado', '0,20'), ('J15-3', 'Rondella', '0,10'), ('J15-4', 'Bullone', '2,00'), ('J15-5', 'Chiodo', '0,05')")
        Dim pagine As New List(Of Bitmap)
        Dim altre As Boolean = True
        While altre AndAlso pagine.Count < 5
            Dim b As New Bitmap(1200, 800)
            b.SetResolution(384, 384)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                Dim e As New PrintPageEventArgs(g, New Rectangle(0, 0, 827, 1169), New Rectangle(0, 0, 827, 1169), New PageSettings)
                StampaEtichette(Nothing, e, 1, 1)
                altre = e.HasMorePages
            End Using
            pagine.Add(b)
        End While
        Assert.Equal(2, pagine.Count)
        ' The first label's bars start after 5 mm (14 pt), 75 pixels at this page's 384 dpi.
        Assert.Equal("96385074", Decodifica(pagine(0), 60, 90))
        ' The logo of the first label: 28 x 14 pt from (99, 85) pt, so its middle is near pixel (603, 491).
        Assert.Equal(Color.Red.ToArgb(), pagine(0).GetPixel(603, 491).ToArgb())
    End Sub
End Class
