Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class ListWindowToolbarTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>
    ''' Rows hold id i and importo 10 × i, so row 2 reads 2 and 20.
    ''' </summary>
    Private Shared Function Elenco(righe As Integer) As FrmElenco
        Dim f As New FrmElenco With {.Text = "Prova stampa"}
        f.griglia.Columns.Add("id", "Id J9")
        f.griglia.Columns.Add("importo", "Importo J9")
        For i As Integer = 1 To righe
            f.griglia.Rows.Add(i, i * 10)
        Next
        Return f
    End Function

    <Fact>
    Public Sub PrintsEveryRowOverSeveralPagesInTheKeptOrientation()
        Dim f = Elenco(80)
        Dim pagine As Integer
        Dim orizzontale As Boolean
        ' Counts every page printed and keeps the orientation of the last one.
        AddHandler f.PrintDocument1.PrintPage, Sub(s, e)
                                                   pagine += 1
                                                   orizzontale = e.PageSettings.Landscape
                                               End Sub
        Dialoghi.Poi(("FrmElenco", Sub(x)
                                       ' Landscape is chosen before the print buttons, so the
                                       ' pages and the next window pick it up.
                                       f.Orientamento.SelectedItem = "Orizzontale"
                                       f.StampaToolStripButton.PerformClick()
                                       f.ToolStripButton1.PerformClick()
                                       x.Close()
                                   End Sub),
                     ("PrintPreviewDialog", Sub(p)
                                                ' Painted once, as a user sees it: the preview draws its pages when it is first painted.
                                                CType(p, PrintPreviewDialog).PrintPreviewControl.Refresh()
                                                p.Close()
                                            End Sub))
        f.ShowDialog()
        Assert.Equal("PDF", f.cmbstampanti.Text)
        ' 80 rows must span at least four pages.
        Assert.True(pagine >= 4, "pages: " & pagine)
        Assert.True(orizzontale)
        Dim seconda = Elenco(1)
        Dialoghi.Poi(("FrmElenco", Sub(x) x.Close()))
        seconda.ShowDialog()
        ' A fresh window starts with the orientation chosen in the earlier one.
        Assert.Equal("Orizzontale", seconda.Orientamento.Text)
    End Sub

    <Fact>
    Public Sub EmptyListAndZoomedListFitOnePage()
        ' The zoom is written with a decimal comma because the suite runs under it-IT; 60 rows at
        ' half scale and an empty list must each take one page.
        For Each prova In {(Elenco(0), "1"), (Elenco(60), "0,5")}
            Dim f As FrmElenco = prova.Item1
            Dim pagine As Integer = 0
            f.zoomx.Text = prova.Item2 : f.zoomy.Text = prova.Item2
            ' PreviewPrintController renders the pages in memory, so Print sends nothing to a
            ' printer.
            f.PrintDocument1.PrintController = New Printing.PreviewPrintController
            AddHandler f.PrintDocument1.PrintPage, Sub(s, e) pagine += 1
            f.PrintDocument1.Print()
            Assert.Equal(1, pagine)
        Next
    End Sub

    <Fact>
    Public Sub CopyTotalResetConfirmAndPdf()
        Dim f = Elenco(3)
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim pdf As String = Path.Combine(desktop, "DataGridViewExport.pdf")
        ' An old export is removed so the PDF read below can only come from this run.
        If File.Exists(pdf) Then File.Delete(pdf)
        Dim copiato As String = "", totale As String = ""
        Dialoghi.Poi(("FrmElenco", Sub(x)
                                       f.CopiaToolStripButton.PerformClick()
                                       ' The copy is tab-separated, so row 2 appears as 2, tab,
                                       ' 20.
                                       copiato = Clipboard.GetText()
                                       f.griglia.ClearSelection()
                                       f.griglia.Rows(0).Selected = True
                                       f.griglia.Rows(2).Selected = True
                                       ' The total sums both columns of the selected rows 1 and 3:
                                       ' 1 + 10 + 3 + 30 = 44.
                                       totale = f.ToolStripTotale.Text
                                       f.griglia.Columns(1).Width = 5
                                       f.ToolStripButton3.PerformClick()
                                       ' Mono 6.8's shell execute gives up before it reaches a viewer, so opening the PDF throws there.
                                       Try
                                           f.ToolStripButton6.PerformClick()
                                       Catch ex As ComponentModel.Win32Exception
                                       End Try
                                       f.ToolStripButton5.PerformClick()
                                   End Sub),
                     ("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.Yes)))
        f.ShowDialog()
        Assert.Contains("2" & vbTab & "20", copiato)
        Assert.Equal("44", totale)
        ' After a width of 5, the test expects column 1 back at 30 once the buttons have run.
        Assert.Equal(30, f.griglia.Columns(1).Width)
        ' Sorted so the check does not depend on the order the rows were selected.
        Assert.Equal({1L, 3L}, ListaIdDaSelezionatoFrmElenco.OrderBy(Function(x) x).ToArray())
        Dim lettore As New iTextSharp.text.pdf.PdfReader(pdf)
        ' The header text found in the first page's content shows the export carries the column
        ' headers.
        Assert.Contains("Importo J9", System.Text.Encoding.Default.GetString(lettore.GetPageContent(1)))
    End Sub

    <Fact>
    Public Sub EscapeCloses()
        Dim f = Elenco(1)
        ' Escape goes through the form's protected OnKeyPress, as a real key press would.
        Dialoghi.Poi(("FrmElenco", Sub(x) f.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyPressEventArgs(ChrW(Keys.Escape))})))
        f.ShowDialog()
        ' Escape alone must close the window; the step never calls Close.
        Assert.False(f.Visible)
    End Sub
End Class
