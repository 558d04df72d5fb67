Imports Microsoft.Win32
Imports NPOI.XSSF.UserModel
Imports NPOI.XWPF.UserModel
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' Fills Excel and Word templates from a form, then exports or saves them, and imports articles
''' from a sheet. Each template is built here with NPOI, so the tests control its exact cells.
''' </summary>
Public Class OfficeTests
    Private Shared ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "ralmero-office")

    Public Sub New()
        Database.Apri()
        Directory.CreateDirectory(Cartella)
        ' Excel's and Word's installers register these keys; the tests do it for the stand-ins.
        Registry.ClassesRoot.CreateSubKey("Excel.Application").Close()
        Registry.ClassesRoot.CreateSubKey("Word.Application").Close()
    End Sub

    ''' <summary>A form with a caption, a text field, a check box and a grid of three rows.</summary>
    Private Shared Function Modulo() As Form
        ' The caption "Fattura 12" fills <<me.text>>. AllowUserToAddRows is off, so the grid
        ' contributes exactly three rows.
        Dim f As New Form With {.Text = "Fattura 12"}
        f.Controls.Add(New TextBox With {.Name = "ragione", .Text = "Rossi"})
        f.Controls.Add(New CheckBox With {.Name = "pagato", .Checked = True})
        Dim g As New DataGridView With {.Name = "righe", .AllowUserToAddRows = False}
        g.Columns.Add("codice", "Codice") : g.Columns.Add("descrizione", "Descrizione")
        g.Rows.Add("A1", "Vite") : g.Rows.Add("A2", "Dado") : g.Rows.Add("A3", "Rondella")
        f.Controls.Add(g)
        Return f
    End Function

    Private Shared Function Testo(pdf As String) As String
        ' With "-" as the output file, pdftotext writes to standard output. The output is read to
        ' its end before WaitForExit, so a full pipe cannot stall the process.
        Using p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim t As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Runs of spaces, line feeds and form feeds collapse to single spaces, so "Cliente:
            ' Rossi" plus a newline becomes "Cliente: Rossi" and page layout does not matter.
            Return String.Join(" ", t.Split({" "c, vbLf(0), vbFormFeed(0)}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Function

    <Fact>
    Public Sub ExcelTemplateFilledFromAFormAndExportedToPdf()
        Dim modello As String = Path.Combine(Cartella, "modello.xlsx")
        Dim libro As New XSSFWorkbook
        Dim foglio = libro.CreateSheet("Fattura")
        ' Each tuple is row, column and text. Row 4 holds two tags, so the existing row is reused
        ' rather than created a second time.
        For Each c In {(0, 0, "<<me.text>>"), (1, 0, "Cliente: <<ragione>>"), (2, 0, "Pagato: <<pagato>>"), (4, 0, "<<righe_00>>"), (4, 1, "<<righe_01>>"), (5, 0, "Totale")}
            If foglio.GetRow(c.Item1) Is Nothing Then foglio.CreateRow(c.Item1)
            foglio.GetRow(c.Item1).CreateCell(c.Item2).SetCellValue(c.Item3)
        Next
        Using f As FileStream = File.Create(modello)
            libro.Write(f)
        End Using
        Dim pdf As String = Path.Combine(Cartella, "fattura.pdf")
        If File.Exists(pdf) Then File.Delete(pdf)
        ' The expected text shows the row 4 tags expanded into one sheet row per grid row, with
        ' "Totale" following after them.
        Stampaxlsx(modello, Modulo(), Nothing, "", True, pdf)
        Assert.Equal("Fattura 12 Cliente: Rossi Pagato: SI A1 Vite A2 Dado A3 Rondella Totale", Testo(pdf))
        ' Reading the template again shows that it still holds its tags, so the fill was written
        ' only to the PDF.
        Using f As FileStream = File.OpenRead(modello)
            Assert.Equal("Cliente: <<ragione>>", New XSSFWorkbook(f).GetSheetAt(0).GetRow(1).GetCell(0).StringCellValue)
        End Using

        ' An empty .xls is not a workbook. The call must show exactly one MessageBox, counted by
        ' the handler, and return without throwing.
        File.WriteAllText(Path.Combine(Cartella, "modello.xls"), "")
        Dim messaggi As Integer = 0
        Dialoghi.Poi(("MessageBox", Sub(m)
                                        messaggi += 1
                                        Dialoghi.Rispondi(m, DialogResult.OK)
                                    End Sub))
        Stampaxlsx(Path.Combine(Cartella, "modello.xls"), Modulo(), Nothing, "", True, pdf)
        Assert.Equal(1, messaggi)
    End Sub

    <Fact>
    Public Sub WordTemplateFilledFromAFormAndSaved()
        Dim modello As String = Path.Combine(Cartella, "modello.docx")
        Dim documento As New XWPFDocument
        documento.CreateParagraph().CreateRun().SetText("<<me.text>>")
        documento.CreateParagraph().CreateRun().SetText("Cliente <<ragione>>")
        Dim tabella As XWPFTable = documento.CreateTable(2, 2)
        tabella.GetRow(0).GetCell(0).SetText("Codice") : tabella.GetRow(0).GetCell(1).SetText("Descrizione")
        ' As the expected rows show, a tag's number counts the grid columns from 1 in Word:
        ' righe_01 gives the code and righe_02 the description. In the Excel test, 00 gives the
        ' code.
        tabella.GetRow(1).GetCell(0).SetText("<<righe_01>>") : tabella.GetRow(1).GetCell(1).SetText("<<righe_02>>")
        Using f As FileStream = File.Create(modello)
            documento.Write(f)
        End Using
        Dim uscita As String = Path.Combine(Cartella, "lettera.docx")
        StampaWord(modello, Modulo(), Nothing, "", False, uscita, True, 1, False, True)
        Using f As FileStream = File.OpenRead(uscita)
            Dim letto As New XWPFDocument(f)
            ' Empty paragraphs are dropped, so only the two filled ones are compared.
            Assert.Equal({"Fattura 12", "Cliente Rossi"}, letto.Paragraphs.Where(Function(p) p.Text <> "").Select(Function(p) p.Text).ToArray())
            ' The tag row is repeated once per grid row under the fixed header row: one header row
            ' plus three filled rows.
            Assert.Equal({"Codice Descrizione", "A1 Vite", "A2 Dado", "A3 Rondella"}, letto.Tables(0).Rows.Select(Function(r) String.Join(" ", r.GetTableCells().Select(Function(c) c.GetText()))).ToArray())
        End Using

        ' A table whose first row holds the tags grows to the grid's rows; a tag past the visible columns is left alone.
        documento = New XWPFDocument
        tabella = documento.CreateTable(1, 2)
        tabella.GetRow(0).GetCell(0).SetText("<<righe_02>>") : tabella.GetRow(0).GetCell(1).SetText("<<righe_09>>")
        Using f As FileStream = File.Create(modello)
            documento.Write(f)
        End Using
        StampaWord(modello, Modulo(), Nothing, "", False, uscita, True, 1, False, True)
        Using f As FileStream = File.OpenRead(uscita)
            Assert.Equal({"Vite", "Dado", "Rondella"}, New XWPFDocument(f).Tables(0).Rows.Select(Function(r) r.GetCell(0).GetText()).ToArray())
        End Using

        Dim messaggi As Integer = 0
        Dialoghi.Poi(("MessageBox", Sub(m)
                                        messaggi += 1
                                        Dialoghi.Rispondi(m, DialogResult.OK)
                                    End Sub))
        File.WriteAllText(Path.Combine(Cartella, "modello.txt"), "")
        ' A .txt template is refused with a single MessageBox.
        StampaWord(Path.Combine(Cartella, "modello.txt"), Modulo(), Nothing, "", False, uscita, True, 1, False, True)
        Assert.Equal(1, messaggi)
    End Sub

    <Fact>
    Public Sub ArticlesImportedFromASheet()
        ' Only this test's codes are deleted, so other articles survive and a rerun starts from
        ' the same state.
        Conn.Execute("delete from magazz where codice in ('N18', 'E18', 'T18')")
        Conn.Execute("insert into magazz (codice, descrizione, prezzo1, costo) values ('E18', 'Esistente', 10, 5), ('T18', 'Con taglie', 1, 1)")
        Dim foglio As String = Path.Combine(Cartella, "articoli.xlsx")
        Dim libro As New XSSFWorkbook
        Dim s = libro.CreateSheet("Articoli")
        ' The import accepts these headers in mixed case. Renaming the first one to ARTICOLO at
        ' the end makes it return False.
        Dim righe As Object()() = {New Object() {"Codice", "DESCRIZIONE", "PREZZO1", "COSTO", "TAGLIA"}, New Object() {"N18", "Nuovo", 12.5, 6.0, Nothing}, New Object() {"E18", "Esistente", 11.0, 5.0, Nothing}, New Object() {"T18", "Con taglie", 1.0, 1.0, "S,M"}}
        For r As Integer = 0 To righe.Length - 1
            Dim riga = s.CreateRow(r)
            For c As Integer = 0 To righe(r).Length - 1
                If TypeOf righe(r)(c) Is String Then riga.CreateCell(c).SetCellValue(CStr(righe(r)(c)))
                ' A Nothing entry creates no cell, so N18 and E18 have no TAGLIA cell at all.
                If TypeOf righe(r)(c) Is Double Then riga.CreateCell(c).SetCellValue(CDbl(righe(r)(c)))
            Next
        Next
        Using f As FileStream = File.Create(foglio)
            libro.Write(f)
        End Using
        Dim cambiati As Integer
        ' Answers the import's dialogs: Yes to one MessageBox and OK to another. For the FrmElenco
        ' list, the handler counts its grid rows and closes it.
        Dialoghi.Poi(("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.Yes)),
                     ("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.OK)),
                     ("FrmElenco", Sub(x)
                                       cambiati = CType(Dialoghi.Campo(x, "griglia"), DataGridView).RowCount
                                       x.Close()
                                   End Sub))
        Assert.True(CreaAnagraficaDaFileExcel(foglio, New ProgressBar))
        ' Only E18 changes (price 10 to 11), so the list holds one row. N18 is new and T18's
        ' values are unchanged.
        Assert.Equal(1, cambiati)
        Assert.Equal("E18 Esistente 11.0000 5.0000|N18 Nuovo 12.5000 6.0000|T18 Con taglie 1.0000 1.0000", Database.Valore("select group_concat(concat_ws(' ', codice, descrizione, prezzo1, costo) order by codice separator '|') from magazz where codice in ('N18', 'E18', 'T18')"))
        ' "S,M" becomes one magazztaglie row per size, numbered from 1: S1 and M2.
        Assert.Equal("S1,M2", Database.Valore("select group_concat(concat(taglia, riga) order by riga) from magazztaglie where idarticolo=(select id from magazz where codice='T18')"))

        s.GetRow(0).GetCell(0).SetCellValue("ARTICOLO")
        Using f As FileStream = File.Create(foglio)
            libro.Write(f)
        End Using
        Assert.False(CreaAnagraficaDaFileExcel(foglio, New ProgressBar))
    End Sub
End Class
