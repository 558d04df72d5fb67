Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class ConnectionTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>
    ''' Shared scratch folder for every test here; tests overwrite files in it rather than clearing
    ''' it.
    ''' </summary>
    Private Shared ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "ralmero-connessioni")

    <Fact>
    Public Sub FileUploadedByFtp()
        Directory.CreateDirectory(Path.Combine(Cartella, "ftp"))
        Dim sorgente As String = Path.Combine(Cartella, "listino.txt")
        File.WriteAllText(sorgente, New String("x"c, 20000))
        ' pyftpdlib serves the ftp subfolder on loopback to one user with write rights (-w). The
        ' arguments carry a {porta} placeholder, and the test reaches the server through
        ' ftp.Porta.
        Using ftp As New Servizio("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p {porta} -u cassa -P segreta -w -d " & Path.Combine(Cartella, "ftp"))
            indirizzoftp = "127.0.0.1:" & ftp.Porta : nomeutenteftp = "cassa" : passwordftp = "segreta"
            Dim barra As New ProgressBar
            Assert.True(ftpInviofile(sorgente, "listino.txt", barra))
            ' The bar ends at the file's size in bytes, 20000.
            Assert.Equal(20000, barra.Value)
            Assert.Equal(File.ReadAllText(sorgente), File.ReadAllText(Path.Combine(Cartella, "ftp", "listino.txt")))
            ' A missing source file gives False, and the progress bar argument can be left out.
            Assert.False(ftpInviofile(Path.Combine(Cartella, "manca.txt"), "manca.txt"))

            ' The global address now points at a closed port, so the next upload can succeed only
            ' through the PDaFTP settings in parametri.
            indirizzoftp = "127.0.0.1:1"
            Conn.Execute("update parametri set PDaFTPIndirizzo='127.0.0.1:" & ftp.Porta & "', PDaFTPNomeUtente='cassa', PDaFTPPassword='segreta'")
            Parametri.Open("select * from parametri", Conn, 3, 3)
            Assert.True(PDAftpInviofile(sorgente, "pda.txt"))
            Assert.True(File.Exists(Path.Combine(Cartella, "ftp", "pda.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub HttpCallsToALocalServer()
        Dim porta As Integer = Servizio.PortaLibera()
        Dim server As New HttpListener
        server.Prefixes.Add("http://127.0.0.1:" & porta & "/")
        server.Start()
        Dim risposte = Threading.Tasks.Task.Run(
            Sub()
                For i As Integer = 1 To 2
                    ' Serves exactly two requests, echoing the method, the stringasql query value
                    ' and the body.
                    Dim c As HttpListenerContext = server.GetContext()
                    Dim corpo As String = New StreamReader(c.Request.InputStream).ReadToEnd()
                    Dim testo As Byte() = Encoding.UTF8.GetBytes(c.Request.HttpMethod & " " & c.Request.QueryString("stringasql") & corpo)
                    c.Response.OutputStream.Write(testo, 0, testo.Length)
                    c.Response.Close()
                Next
            End Sub)
        Assert.Equal("POST {""a"":1}", SendRequest(New Uri("http://127.0.0.1:" & porta & "/api"), Encoding.UTF8.GetBytes("{""a"":1}"), "application/json", "POST"))
        ' The ampersand, quotes, hash, percent and accented letter all come back intact inside the
        ' stringasql value, so they must have been encoded in the URL.
        Assert.Equal("GET select 1 from città where a='x&y=1' and b like '#5%'", SqlRemoto("http://127.0.0.1:" & porta & "/servizio.asp", "archivio.mdb", "select 1 from città where a='x&y=1' and b like '#5%'"))
        ' Waiting ensures both requests were served before the listener stops.
        risposte.Wait()
        server.Stop()
        ' The test expects the machine running it to have no internet access.
        Assert.False(HaveInternetConnection())
    End Sub

    <Fact>
    Public Sub InvoiceXmlOutOfASignedFile()
        Directory.CreateDirectory(Cartella)
        Dim xml As String = "<?xml version=""1.0"" encoding=""UTF-8""?><p:FatturaElettronica versione=""FPR12""><Numero>15</Numero></p:FatturaElettronica>"
        ' Padded until its Base64 form ends with "=", as the code takes that for Base64, and the DER form doesn't.
        Do
            File.WriteAllText(Path.Combine(Cartella, "fattura.xml"), xml)
            ' A fresh self-signed certificate and key are made on every pass.
            Servizio.Esegui("openssl", "req -x509 -newkey rsa:2048 -nodes -keyout chiave.pem -out cert.pem -subj /CN=prova -days 1", Cartella)
            ' -nodetach embeds the XML in the signature and -binary keeps its bytes unaltered, so
            ' the extracted text can equal the source exactly.
            Servizio.Esegui("openssl", "smime -sign -binary -nodetach -in fattura.xml -signer cert.pem -inkey chiave.pem -outform DER -out fattura.xml.p7m", Cartella)
            Dim der As Byte() = File.ReadAllBytes(Path.Combine(Cartella, "fattura.xml.p7m"))
            ' 61 is the code of '='; the DER file itself must not end with it.
            If Convert.ToBase64String(der).EndsWith("=") AndAlso der.Last() <> 61 Then
                ' Base64 copy with line breaks, read back later in the OpenSSL mode.
                File.WriteAllText(Path.Combine(Cartella, "fattura64.xml.p7m"), Convert.ToBase64String(der, Base64FormattingOptions.InsertLineBreaks))
                Exit Do
            End If
            ' Each retry adds a space, changing the signed content and so the DER length.
            xml = xml.Replace("<Numero>", " <Numero>")
        Loop
        Dim p7m As String = Path.Combine(Cartella, "fattura.xml.p7m")
        ' Without OpenSSL the result is the XML after its declaration.
        Assert.Equal(xml.Substring(xml.IndexOf("?>") + 2), XmlDaP7m(p7m))
        ' The plain XML file beside the p7m is left as it was.
        Assert.Equal(xml, File.ReadAllText(Path.Combine(Cartella, "fattura.xml")))

        Conn.Execute("update parametri set XmlDaP7mOpenSSL=1")
        Parametri.Open("select * from parametri", Conn, 3, 3)
        Try
            ' In OpenSSL mode the declaration is kept, and the Base64 and unsigned files give the
            ' same XML. A missing file gives an empty string.
            Assert.Equal(xml, XmlDaP7m(p7m))
            Assert.Equal(xml, XmlDaP7m(Path.Combine(Cartella, "fattura64.xml.p7m")))
            Assert.Equal(xml, XmlDaP7m(Path.Combine(Cartella, "fattura.xml")))
            Assert.Equal("", XmlDaP7m(Path.Combine(Cartella, "manca.p7m")))
        Finally
            Conn.Execute("update parametri set XmlDaP7mOpenSSL=0")
            Parametri.Open("select * from parametri", Conn, 3, 3)
        End Try
    End Sub

    <Fact>
    Public Sub PdfFilesMergedInOrderKeepingARotatedPage()
        Directory.CreateDirectory(Cartella)
        Dim uno As String = Path.Combine(Cartella, "uno.pdf"), due As String = Path.Combine(Cartella, "due.pdf"), unito As String = Path.Combine(Cartella, "unito.pdf")
        ' Each tuple is path, page count and rotation in degrees.
        For Each f In {(uno, 2, 0), (due, 1, 90)}
            Using flusso As New FileStream(f.Item1, FileMode.Create)
                Dim doc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
                iTextSharp.text.pdf.PdfWriter.GetInstance(doc, flusso)
                doc.Open()
                For p As Integer = 1 To f.Item2
                    doc.NewPage()
                    doc.Add(New iTextSharp.text.Paragraph(Path.GetFileName(f.Item1) & " pagina " & p))
                Next
                doc.Close()
            End Using
            If f.Item3 <> 0 Then
                ' The bytes are read in full first, so the same path can be recreated for the
                ' stamped output.
                Dim lettore As New iTextSharp.text.pdf.PdfReader(File.ReadAllBytes(f.Item1))
                lettore.GetPageN(1).Put(iTextSharp.text.pdf.PdfName.Rotate, New iTextSharp.text.pdf.PdfNumber(f.Item3))
                Using flusso As New FileStream(f.Item1, FileMode.Create)
                    Dim stamper As New iTextSharp.text.pdf.PdfStamper(lettore, flusso)
                    stamper.Close()
                End Using
            End If
        Next
        If File.Exists(unito) Then File.Delete(unito)
        ' A single input is refused and no output file is written.
        Assert.False(MergePdfFiles({uno}, unito))
        Assert.False(File.Exists(unito))
        ' A second merge to the same path, over the longer file of the first.
        Assert.True(MergePdfFiles({uno, due, uno}, unito))
        ' The earlier 5-page output is fully replaced by 2 + 1 pages.
        Assert.True(MergePdfFiles({uno, due}, unito))
        Dim risultato As New iTextSharp.text.pdf.PdfReader(unito)
        Assert.Equal(3, risultato.NumberOfPages)
        ' The rotated page shows as it did in its file: landscape, the others portrait.
        Assert.Equal({False, False, True}, Enumerable.Range(1, 3).Select(Function(n) risultato.GetPageSizeWithRotation(n).Width > risultato.GetPageSizeWithRotation(n).Height).ToArray())
    End Sub

    <Fact>
    Public Sub ShopDatabaseFromThePcSettings()
        ' The shop connection is built from these PC settings, here pointed at the local test
        ' database, so its parametri table is readable.
        Valoredefault("S", "PrestashopServer", "127.0.0.1")
        Valoredefault("S", "PrestashopDatabase", "ralmero")
        Valoredefault("S", "PrestashopUser", "ralmero")
        Valoredefault("S", "PrestashopPassword", "ralmero")
        Dim negozio As ADODB.Connection = ConnettiAPrestashop()
        Dim rs As New ADODB.Recordset
        rs.Open("select Ragionesoc from parametri", negozio, 3, 3)
        Assert.Equal("Ditta Prova", rs!Ragionesoc.Value)
        Assert.Contains("server=127.0.0.1;", StringaConnessioneMySql)
        negozio.Close()
    End Sub
End Class
