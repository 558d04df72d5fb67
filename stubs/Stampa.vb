' What the Excel and Word stand-ins do when they print or export: a print writes the filled file into
' the folder that RALMERO_PRINT_DIR names (by default "print" in the temporary folder), in a folder
' named after the printer; a PDF export writes the text of the filled cells or paragraphs through
' the iTextSharp port.
Friend Module Stampa
    Friend Sub Salva(stampante As String, nome As String, scrivi As Action(Of Stream))
        Dim cartella As String = Path.Combine(If(Environment.GetEnvironmentVariable("RALMERO_PRINT_DIR"), Path.Combine(Path.GetTempPath(), "print")), If(String.IsNullOrEmpty(stampante), "default", stampante))
        Directory.CreateDirectory(cartella)
        Using f As FileStream = File.Create(Path.Combine(cartella, nome))
            scrivi(f)
        End Using
    End Sub

    ''' <summary>One table a page for each list of rows.</summary>
    Friend Sub Pdf(nome As String, pagine As IEnumerable(Of List(Of String())))
        Using f As FileStream = File.Create(nome)
            Dim documento As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
            iTextSharp.text.pdf.PdfWriter.GetInstance(documento, f)
            documento.Open()
            For Each righe As List(Of String()) In pagine
                documento.NewPage()
                Dim colonne As Integer = Math.Max(1, righe.Select(Function(r) r.Length).DefaultIfEmpty(1).Max())
                Dim tabella As New iTextSharp.text.pdf.PdfPTable(colonne)
                For Each r As String() In righe
                    For c As Integer = 0 To colonne - 1
                        tabella.AddCell(If(c < r.Length AndAlso r(c) <> "", r(c), " "))
                    Next
                Next
                documento.Add(tabella)
            Next
            documento.Close()
        End Using
    End Sub
End Module
