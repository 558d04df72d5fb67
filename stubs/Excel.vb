' Stand-in for Excel's interop (Microsoft.Office.Interop.Excel): Excel is a host program that
' doesn't run here. Only the members the library calls, working on the real .xlsx file through NPOI.
' The file opened is never written back; printing writes the filled workbook into the print folder
' (Stampa.vb) under the printer's name, and ExportAsFixedFormat writes a PDF of the filled cells.
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFixedFormatType
        xlTypePDF = 0
        xlTypeXPS = 1
    End Enum

    Public Class Application
        Friend ReadOnly Aperte As New List(Of Workbook)
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Aperte.Last().Worksheets(Aperte.Last().Libro.ActiveSheetIndex + 1)
            End Get
        End Property

        Public Sub Quit()
            Aperte.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public Function Open(Filename As String) As Workbook
            Using flusso As FileStream = File.OpenRead(Filename)
                Dim w As New Workbook(New XSSFWorkbook(flusso), Filename)
                App.Aperte.Add(w)
                Return w
            End Using
        End Function

        Public Sub Close()
            App.Aperte.Clear()
        End Sub
    End Class

    Public Class Workbook
        Friend ReadOnly Libro As IWorkbook
        Friend ReadOnly Nome As String
        Public Property Saved As Boolean
        Public ReadOnly Property Worksheets As Sheets

        Friend Sub New(libro As IWorkbook, nome As String)
            Me.Libro = libro
            Me.Nome = nome
            Worksheets = New Sheets(Enumerable.Range(0, libro.NumberOfSheets).Select(Function(i) New Worksheet(Me, libro.GetSheetAt(i))))
        End Sub

        ''' <summary>
        ''' Empty body: unlike Excel, activating changes nothing, and ActiveSheet always reads the
        ''' workbook opened last.
        ''' </summary>
        Public Sub Activate()
        End Sub

        ''' <summary>
        ''' Every argument but ActivePrinter is ignored, so page range, copies and preview have no
        ''' effect and nothing reaches a printer, unlike Excel.
        ''' </summary>
        Public Sub PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Stampa.Salva(CStr(ActivePrinter), Path.GetFileName(Nome), AddressOf Libro.Write)
        End Sub

        ''' <summary>
        ''' Type is ignored, so xlTypeXPS still goes to Stampa.Pdf, whereas Excel writes an XPS file
        ''' for it.
        ''' </summary>
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Stampa.Pdf(CStr(Filename), Worksheets.Cast(Of Worksheet).Select(Function(w) w.Testi()))
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly Fogli As List(Of Worksheet)

        Friend Sub New(fogli As IEnumerable(Of Worksheet))
            Me.Fogli = fogli.ToList()
        End Sub

        ''' <summary>A sheet by its number, from 1, or by its name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return Fogli.First(Function(w) w.Foglio.SheetName = CStr(Index))
                Return Fogli(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Fogli.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Libro As Workbook
        Friend ReadOnly Foglio As ISheet
        Friend Const MaxRighe As Integer = 1048576, MaxColonne As Integer = 16384

        Friend Sub New(libro As Workbook, foglio As ISheet)
            Me.Libro = libro
            Me.Foglio = foglio
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRighe, MaxColonne, False)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRighe, MaxColonne, True)
            End Get
        End Property

        ''' <summary>From A1 to the last row and column that hold a cell.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' The range always starts at A1, unlike Excel's, which starts at the first used
                ' cell.
                Dim colonne As Integer = 1
                For r As Integer = 0 To Foglio.LastRowNum
                    If Foglio.GetRow(r) IsNot Nothing Then colonne = Math.Max(colonne, Foglio.GetRow(r).LastCellNum)
                Next
                Return New Range(Me, 1, 1, Foglio.LastRowNum + 1, colonne, False)
            End Get
        End Property

        Public ReadOnly Property Pictures As Pictures
            Get
                Return New Pictures(Me)
            End Get
        End Property

        ''' <summary>
        ''' Prints the whole workbook, not only this sheet as Excel does.
        ''' </summary>
        Public Sub PrintOutEx(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Libro.PrintOutEx(ActivePrinter:=ActivePrinter)
        End Sub

        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing)
            Stampa.Pdf(CStr(Filename), {Testi()})
        End Sub

        ''' <summary>The used cells' text, row by row.</summary>
        Friend Function Testi() As List(Of String())
            Dim formato As New DataFormatter
            Dim area As Range = UsedRange
            Return Enumerable.Range(0, area.R2).Select(Function(r) Enumerable.Range(0, area.C2).Select(Function(c) formato.FormatCellValue(Foglio.GetRow(r)?.GetCell(c))).ToArray()).ToList()
        End Function
    End Class

    Public Class Range
        Private ReadOnly Foglio As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly Righe As Boolean
        Private ReadOnly Colonne As Boolean

        Friend Sub New(foglio As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, righe As Boolean, Optional colonne As Boolean = False)
            Me.Foglio = foglio
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            Me.Righe = righe : Me.Colonne = colonne
        End Sub

        ''' <summary>A cell counted from the range's corner, or with one index on Rows a whole row.</summary>
        Default Public ReadOnly Property Item(Row As Object, Optional Column As Object = Nothing) As Range
            Get
                ' One index on a range that isn't Rows counts down its first column (Item(2) of
                ' A1:C3 gives A2), where Excel counts across first (B1).
                Dim r As Integer = R1 + CInt(Row) - 1
                If Column Is Nothing AndAlso Righe Then Return New Range(Foglio, r, C1, r, C2, True)
                Dim c As Integer = C1 + If(Column Is Nothing, 0, CInt(Column) - 1)
                Return New Range(Foglio, r, c, r, c, False)
            End Get
        End Property

        Private Function Cella(crea As Boolean) As ICell
            Dim riga As IRow = Foglio.Foglio.GetRow(R1 - 1)
            If riga Is Nothing AndAlso crea Then riga = Foglio.Foglio.CreateRow(R1 - 1)
            If riga Is Nothing Then Return Nothing
            Dim c As ICell = riga.GetCell(C1 - 1)
            If c Is Nothing AndAlso crea Then c = riga.CreateCell(C1 - 1)
            Return c
        End Function

        Private Shared Function Valore(c As ICell) As Object
            If c Is Nothing Then Return Nothing
            Dim tipo As CellType = If(c.CellType = CellType.Formula, c.CachedFormulaResultType, c.CellType)
            Select Case tipo
                Case CellType.String : Return If(c.StringCellValue = "", Nothing, c.StringCellValue)
                Case CellType.Numeric : Return c.NumericCellValue
                Case CellType.Boolean : Return c.BooleanCellValue
                Case Else : Return Nothing
            End Select
        End Function

        Public Property Value As Object
            Get
                ' Reads only the top-left cell, where Excel returns a two-dimensional array for a
                ' range of several cells.
                Return Valore(Cella(False))
            End Get
            Set(v As Object)
                Dim c As ICell = Cella(True)
                If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                    c.SetBlank()
                ElseIf TypeOf v Is Boolean Then
                    c.SetCellValue(CBool(v))
                ElseIf TypeOf v Is String OrElse Not IsNumeric(v) Then
                    c.SetCellValue(CStr(v))
                Else
                    c.SetCellValue(CDbl(v))
                End If
            End Set
        End Property

        Public ReadOnly Property Address As String
            Get
                ' Only the top-left cell's address is built, where Excel gives "$A$1:$C$3" for a
                ' larger range.
                Dim lettere As String = ""
                Dim n As Integer = C1
                While n > 0
                    lettere = ChrW(65 + (n - 1) Mod 26) & lettere
                    n = (n - 1) \ 26
                End While
                Return "$" & lettere & "$" & R1
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Foglio, R1, C1, R2, C2, True)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Foglio, R1, C1, R2, C2, False, True)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If Righe Then Return R2 - R1 + 1
                If Colonne Then Return C2 - C1 + 1
                Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        ''' <summary>The text cells of the range, row by row, that fall inside it.</summary>
        Private Iterator Function CelleDiTesto() As IEnumerable(Of ICell)
            For r As Integer = R1 - 1 To Math.Min(R2 - 1, Foglio.Foglio.LastRowNum)
                Dim riga As IRow = Foglio.Foglio.GetRow(r)
                If riga Is Nothing Then Continue For
                For Each c As ICell In riga.Cells.ToList()
                    ' Only string cells pass, so Find and Replace never match a number, unlike
                    ' Excel.
                    If c.ColumnIndex >= C1 - 1 AndAlso c.ColumnIndex <= C2 - 1 AndAlso c.CellType = CellType.String Then Yield c
                Next
            Next
        End Function

        ''' <summary>The first cell whose text holds What, ignoring case, or Nothing.</summary>
        Public Function Find(What As Object) As Range
            Dim c As ICell = CelleDiTesto().FirstOrDefault(Function(x) x.StringCellValue.IndexOf(CStr(What), StringComparison.OrdinalIgnoreCase) >= 0)
            If c Is Nothing Then Return Nothing
            Return New Range(Foglio, c.RowIndex + 1, c.ColumnIndex + 1, c.RowIndex + 1, c.ColumnIndex + 1, False)
        End Function

        ''' <summary>Replaces What inside the cells' text (LookAt 2, xlPart) or whole cells (1, xlWhole).</summary>
        Public Function Replace(What As Object, Replacement As Object, Optional LookAt As Object = 2, Optional SearchOrder As Object = Nothing, Optional MatchCase As Object = False, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing, Optional ReplaceFormat As Object = Nothing) As Boolean
            Dim confronto As CompareMethod = If(CBool(MatchCase), CompareMethod.Binary, CompareMethod.Text)
            For Each c As ICell In CelleDiTesto()
                Dim testo As String = c.StringCellValue
                If CInt(LookAt) = 1 Then
                    If String.Compare(testo, CStr(What), Not CBool(MatchCase)) = 0 Then c.SetCellValue(CStr(Replacement))
                ElseIf InStr(testo, CStr(What), confronto) > 0 Then
                    c.SetCellValue(Strings.Replace(testo, CStr(What), CStr(Replacement), 1, -1, confronto))
                End If
            Next
            Return True
        End Function

        Public Function Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Return New Range(Foglio, R1, C1, R1 + If(RowSize Is Nothing, R2 - R1 + 1, CInt(RowSize)) - 1, C1 + If(ColumnSize Is Nothing, C2 - C1 + 1, CInt(ColumnSize)) - 1, Righe)
        End Function

        ''' <summary>Inserts the range's rows, pushing the rows from the first of them down.</summary>
        Public Function Insert() As Object
            ' Whole rows always shift down, where Excel moves only the range's own cells for a
            ' range narrower than the sheet.
            If R1 - 1 <= Foglio.Foglio.LastRowNum Then Foglio.Foglio.ShiftRows(R1 - 1, Foglio.Foglio.LastRowNum, R2 - R1 + 1)
            Return True
        End Function
    End Class

End Namespace
