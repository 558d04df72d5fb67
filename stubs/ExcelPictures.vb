' The pictures of a sheet, for the Excel stand-in (Excel.vb), through NPOI.
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports NPOI.OpenXmlFormats.Dml.Spreadsheet

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>The sheet's pictures, each with its name and its top left corner in points.</summary>
    Public Class Pictures
        Implements IEnumerable
        Private ReadOnly Foglio As Worksheet

        Friend Sub New(foglio As Worksheet)
            Me.Foglio = foglio
        End Sub

        Friend ReadOnly Property Disegno As XSSFDrawing
            Get
                Return CType(Foglio.Foglio, XSSFSheet).CreateDrawingPatriarch()
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Disegno.GetShapes().OfType(Of XSSFPicture)().Select(Function(p) New Picture(Me, p)).ToList().GetEnumerator()
        End Function

        ''' <summary>Adds the picture file at A1, at its own size.</summary>
        Public Function Insert(Filename As String) As Picture
            Dim indice As Integer = Foglio.Libro.Libro.AddPicture(File.ReadAllBytes(Filename), PictureType.PNG)
            ' Registered as PNG whatever the file's format, and anchored at A1; Excel reads the
            ' format from the file and places the picture at the active cell.
            Dim immagine As XSSFPicture = CType(Disegno.CreatePicture(New XSSFClientAnchor(0, 0, 0, 0, 0, 0, 1, 1), indice), XSSFPicture)
            immagine.Resize()
            Return New Picture(Me, immagine)
        End Function

        ''' <summary>Points from the sheet's top (righe) or left edge to the start of row or column n, from 0.</summary>
        Friend Function Punti(righe As Boolean, n As Integer) As Double
            Dim f As ISheet = Foglio.Foglio
            Return Enumerable.Range(0, n).Sum(Function(i) If(righe, If(f.GetRow(i)?.HeightInPoints, f.DefaultRowHeightInPoints), f.GetColumnWidthInPixels(i) * 0.75))
        End Function

        ''' <summary>The row or column, from 0, in which a point that far from the edge falls.</summary>
        Friend Function Indice(righe As Boolean, distanza As Double) As Integer
            Dim n As Integer = 0
            While Punti(righe, n + 1) <= distanza
                n += 1
            End While
            Return n
        End Function
    End Class

    Public Class Picture
        Private ReadOnly Elenco As Pictures
        Private ReadOnly Immagine As XSSFPicture

        Friend Sub New(elenco As Pictures, immagine As XSSFPicture)
            Me.Elenco = elenco
            Me.Immagine = immagine
        End Sub

        Private ReadOnly Property Ancora As XSSFClientAnchor
            Get
                Return CType(Immagine.GetAnchor(), XSSFClientAnchor)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Immagine.GetCTPicture().nvPicPr.cNvPr.name
            End Get
        End Property

        Public Property Top As Double
            Get
                Return Elenco.Punti(True, Ancora.Row1)
            End Get
            Set(v As Double)
                ' Top snaps to the start of the row that v falls in and keeps the height in rows,
                ' so it can read back lower than it was set; Excel keeps the exact points. Left
                ' does the same with columns.
                Dim righe As Integer = Ancora.Row2 - Ancora.Row1
                Ancora.Row1 = Elenco.Indice(True, v)
                Ancora.Row2 = Ancora.Row1 + righe
            End Set
        End Property

        Public Property Left As Double
            Get
                Return Elenco.Punti(False, Ancora.Col1)
            End Get
            Set(v As Double)
                Dim colonne As Integer = Ancora.Col2 - Ancora.Col1
                Ancora.Col1 = Elenco.Indice(False, v)
                Ancora.Col2 = Ancora.Col1 + colonne
            End Set
        End Property

        Public Sub Delete()
            Dim ct As CT_Picture = Immagine.GetCTPicture()
            Elenco.Disegno.GetCTDrawing().CellAnchors.RemoveAll(Function(a) TypeOf a Is CT_TwoCellAnchor AndAlso CType(a, CT_TwoCellAnchor).picture Is ct)
        End Sub
    End Class

End Namespace
