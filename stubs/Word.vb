' Stand-in for Word's interop (Microsoft.Office.Interop.Word): Word is a host program that doesn't
' run here. Only the members the library calls, working on the real .docx file through NPOI. As in
' Word, a table cell's Range.Text ends with the end-of-cell mark, Chr(13) & Chr(7). Printing writes
' the filled document into the print folder and ExportAsFixedFormat writes a PDF of its text (Stampa.vb).
Imports NPOI.XWPF.UserModel

Namespace Microsoft.Office.Interop.Word

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdReplace
        wdReplaceNone = 0
        wdReplaceOne = 1
        wdReplaceAll = 2
    End Enum

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
        wdExportFormatXPS = 18
    End Enum

    Public Class Application
        Friend ReadOnly Aperti As New List(Of Document)
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property Selection As New Selection(Me)

        Public Sub New()
            Documents = New Documents(Me)
        End Sub

        Public Sub PrintOut()
            ' The last document opened stands in for Word's active document, and the default
            ' printer's folder is always used.
            Dim d As Document = Aperti.Last()
            Stampa.Salva("", Path.GetFileName(d.Nome) & ".docx", AddressOf d.Documento.Write)
        End Sub

        Public Sub Quit()
            Aperti.Clear()
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public Function Open(FileName As Object) As Document
            Using flusso As FileStream = File.OpenRead(CStr(FileName))
                Dim d As New Document(New XWPFDocument(flusso), CStr(FileName))
                App.Aperti.Add(d)
                Return d
            End Using
        End Function

        Public Sub Close()
            App.Aperti.Clear()
        End Sub
    End Class

    Public Class Selection
        Public ReadOnly Property Find As Find

        Friend Sub New(app As Application)
            Find = New Find(app)
        End Sub
    End Class

    Public Class Replacement
        Public Property Text As String
        Public Sub ClearFormatting()
        End Sub
    End Class

    Public Class Find
        Private ReadOnly App As Application
        Public Property Text As String
        Public ReadOnly Property Replacement As New Replacement
        Public Property Forward As Boolean
        Public Property Wrap As WdFindWrap
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public Sub ClearFormatting()
        End Sub

        ''' <summary>With wdReplaceAll, replaces Text everywhere in the document's paragraphs, tables included.</summary>
        Public Function Execute(Optional Replace As Object = Nothing) As Boolean
            Dim trovato As Boolean = False
            ' Only MatchCase is honoured. Direction, wrap, whole-word and wildcard settings are
            ' ignored. Any Replace but wdReplaceAll changes nothing, while Word's wdReplaceOne
            ' replaces the first match. A replacement rewrites the whole paragraph into its first
            ' run and loses the other runs' formatting, which Word keeps.
            Dim confronto As CompareMethod = If(MatchCase, CompareMethod.Binary, CompareMethod.Text)
            For Each p As XWPFParagraph In App.Aperti.Last().Paragrafi()
                Dim testo As String = p.Text
                If InStr(testo, Text, confronto) = 0 Then Continue For
                trovato = True
                If CInt(Replace) = WdReplace.wdReplaceAll Then Document.Scrivi(p, Strings.Replace(testo, Text, If(Replacement.Text, ""), 1, -1, confronto))
            Next
            Return trovato
        End Function
    End Class

    Public Class Document
        Friend ReadOnly Documento As XWPFDocument
        Friend ReadOnly Nome As String
        Public Property Saved As Boolean

        Friend Sub New(documento As XWPFDocument, nome As String)
            Me.Documento = documento
            Me.Nome = nome
        End Sub

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(Documento.Tables.Select(Function(t) New Table(t)).ToList())
            End Get
        End Property

        Friend Iterator Function Paragrafi() As IEnumerable(Of XWPFParagraph)
            For Each p As XWPFParagraph In Documento.Paragraphs.ToList()
                Yield p
            Next
            For Each t As XWPFTable In Documento.Tables
                For Each r As XWPFTableRow In t.Rows
                    For Each c As XWPFTableCell In r.GetTableCells()
                        For Each p As XWPFParagraph In c.Paragraphs.ToList()
                            Yield p
                        Next
                    Next
                Next
            Next
        End Function

        ''' <summary>Puts the text into the paragraph's first run, lines split at line feeds, and drops the other runs.</summary>
        Friend Shared Sub Scrivi(p As XWPFParagraph, testo As String)
            While p.Runs.Count > 1
                p.RemoveRun(1)
            End While
            Dim run As XWPFRun = If(p.Runs.Count = 1, p.Runs(0), p.CreateRun())
            Dim righe As String() = testo.Replace(vbCr, "").Split(ChrW(10))
            run.SetText(righe(0), 0)
            For i As Integer = 1 To righe.Length - 1
                run.AddBreak()
                run.AppendText(righe(i))
            Next
        End Sub

        Public Sub SaveAs(FileName As Object)
            Using f As FileStream = File.Create(CStr(FileName))
                Documento.Write(f)
            End Using
        End Sub

        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            ' ExportFormat is ignored, so wdExportFormatXPS also yields a PDF.
            Dim righe As List(Of String()) = Documento.Paragraphs.Select(Function(p) {p.Text}).ToList()
            For Each t As XWPFTable In Documento.Tables
                righe.AddRange(t.Rows.Select(Function(r) r.GetTableCells().Select(Function(c) c.GetText()).ToArray()))
            Next
            Stampa.Pdf(OutputFileName, {righe})
        End Sub
    End Class

    Public Class Tables
        Private ReadOnly Tabelle As List(Of Table)

        Friend Sub New(tabelle As List(Of Table))
            Me.Tabelle = tabelle
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Tabelle.Count
            End Get
        End Property

        ''' <summary>A table by its number, from 1.</summary>
        Default Public ReadOnly Property Item(Index As Integer) As Table
            Get
                Return Tabelle(Index - 1)
            End Get
        End Property
    End Class

    Public Class Table
        Private ReadOnly Tabella As XWPFTable

        Friend Sub New(tabella As XWPFTable)
            Me.Tabella = tabella
        End Sub

        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(Tabella)
            End Get
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns With {.Count = Tabella.Rows.Max(Function(r) r.GetTableCells().Count)}
            End Get
        End Property

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return New Cell(Tabella.GetRow(Row - 1).GetCell(Column - 1))
        End Function
    End Class

    Public Class Rows
        Private ReadOnly Tabella As XWPFTable

        Friend Sub New(tabella As XWPFTable)
            Me.Tabella = tabella
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Tabella.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Row
            Get
                Return New Row(Tabella.GetRow(Index - 1))
            End Get
        End Property

        ''' <summary>Adds a row at the end with as many cells as the first.</summary>
        Public Function Add() As Row
            Return New Row(Tabella.CreateRow())
        End Function
    End Class

    Public Class Columns
        Public Property Count As Integer
    End Class

    Public Class Row
        Private ReadOnly Riga As XWPFTableRow

        Friend Sub New(riga As XWPFTableRow)
            Me.Riga = riga
        End Sub

        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(Riga)
            End Get
        End Property
    End Class

    Public Class Cells
        Private ReadOnly Riga As XWPFTableRow

        Friend Sub New(riga As XWPFTableRow)
            Me.Riga = riga
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As Cell
            Get
                Return New Cell(Riga.GetCell(Index - 1))
            End Get
        End Property
    End Class

    Public Class Cell
        Public ReadOnly Property Range As Range

        Friend Sub New(cella As XWPFTableCell)
            Range = New Range(cella)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly Cella As XWPFTableCell

        Friend Sub New(cella As XWPFTableCell)
            Me.Cella = cella
        End Sub

        Public Property Text As String
            Get
                Return Cella.GetText() & ChrW(13) & ChrW(7)
            End Get
            Set(v As String)
                While Cella.Paragraphs.Count > 1
                    Cella.RemoveParagraph(1)
                End While
                ' A Chr(13) inside the text is dropped and joins the lines, where Word starts a
                ' new paragraph; only line feeds become breaks, within the one paragraph.
                Document.Scrivi(If(Cella.Paragraphs.Count = 1, Cella.Paragraphs(0), Cella.AddParagraph()), If(v, "").TrimEnd(ChrW(7), ChrW(13)))
            End Set
        End Property
    End Class

End Namespace
