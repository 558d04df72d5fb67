Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Text
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' Tests of the mail senders. The constructor points RALMERO_OUTBOX at a temp folder where the sent
''' .eml files are read back, and lists the two accounts the Outlook sender may choose from.
''' </summary>
Public Class MailTests
    Public Sub New()
        Database.Apri()
        Environment.SetEnvironmentVariable("RALMERO_OUTBOX", Uscita)
        Environment.SetEnvironmentVariable("RALMERO_OUTLOOK_ACCOUNTS", "ufficio@studio.it;pec@studio.it")
        ' Emptying the outbox before each test keeps mails from earlier tests out of the counts
        ' and Single() calls below.
        If Directory.Exists(Uscita) Then Directory.Delete(Uscita, True)
    End Sub

    Private Shared ReadOnly Uscita As String = Path.Combine(Path.GetTempPath(), "ralmero-outbox")
    Private Shared ReadOnly Applicazione As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Documenti As String = Path.Combine(Path.GetTempPath(), "ralmero-documenti")

    ''' <summary>The mails in the outbox, each as its whole text with the transfer encodings undone.</summary>
    Private Shared Function Posta() As List(Of String)
        ' Ordering by write time gives the mails in the order they were sent, which the indexed
        ' assertions depend on. GetFiles throws if nothing created the folder.
        Return Directory.GetFiles(Uscita, "*.eml").OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Select(Function(f) Decodifica(File.ReadAllText(f))).ToList()
    End Function

    Private Shared Function Decodifica(eml As String) As String
        Dim testo As New StringBuilder(eml)
        ' Each base64 part, ended by a blank line, a MIME boundary or the end of the text, is
        ' decoded as UTF-8. It is appended after the raw text, so an assertion can match either
        ' the headers or the decoded body.
        For Each parte As Match In Regex.Matches(eml, "content-transfer-encoding: base64.*?\r\n\r\n([A-Za-z0-9+/=\r\n]+?)(\r\n\r\n|\r\n--|$)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            testo.Append(Encoding.UTF8.GetString(Convert.FromBase64String(parte.Groups(1).Value)))
        Next
        ' Undoes only quoted-printable soft line breaks and "=3D"; any other quoted-printable
        ' escape stays encoded.
        Return testo.ToString().Replace("=" & vbCrLf, "").Replace("=3D", "=")
    End Function

    <Fact>
    Public Sub ProtocolDocumentsSentToLawyersAndOutgoingAddresses()
        Directory.CreateDirectory(Documenti)
        File.WriteAllText(Path.Combine(Documenti, "ricorso.pdf"), "%PDF ricorso")
        File.WriteAllText(Path.Combine(Documenti, "lettera.pdf"), "%PDF lettera")
        ' percorsofile.txt names the folder holding the protocol files. corpoe.htm is the body for
        ' incoming records (entrata 1) and corpot.htm the body for outgoing ones, as the
        ' assertions show.
        File.WriteAllText(Path.Combine(Applicazione, "percorsofile.txt"), Documenti)
        ' The sample words are replaced per record, e.g. "Gentile avvocato, prot. 000 del
        ' gg/mm/aaaa" becomes "Gentile Avv. Rossi, prot. 57 del 01/12/2026".
        File.WriteAllText(Path.Combine(Applicazione, "corpoe.htm"), "<p>Gentile avvocato, prot. 000 del gg/mm/aaaa</p>")
        File.WriteAllText(Path.Combine(Applicazione, "corpot.htm"), "<p>In allegato la lettera</p>")
        Conn.Execute("delete from protocollo") : Conn.Execute("delete from avvocati") : Conn.Execute("delete from avvocatiindirizzi") : Conn.Execute("delete from protocollooggetti")
        Conn.Execute("insert into avvocati (id, titolo, nominativo) values (1, 'Avv.', 'Rossi')")
        Conn.Execute("insert into avvocati (id, titolo, nominativo) values (2, 'Avv.', 'Bianchi')")
        ' Rossi's two pec addresses both go into To, and his plain email is not used. Bianchi's
        ' pec address is the one behind the failed send of no. 60.
        Conn.Execute("insert into avvocatiindirizzi (idavvocato, tipo, indirizzo) values (1, 'pec', 'rossi@pec.it'), (1, 'pec', 'rossi2@pec.it'), (1, 'email', 'rossi@mail.it'), (2, 'pec', 'bianchi@')")
        Conn.Execute("insert into protocollooggetti (id, oggetto) values (1, 'Ricorso'), (2, 'Lettera')")
        ' A send that fails (no. 60) leaves the rest of the batch going; no. 61 has no subject.
        Conn.Execute("insert into protocollo (id, idoggetto, idavvocato, data, progressivo, entrata, nomefile, email) values " &
                     "(1, 1, 1, '2026-12-01', 57, 1, 'ricorso.pdf', ''), (2, 2, 0, '2026-12-02', 58, 0, 'lettera.pdf', 'cliente@example.it'), (3, 1, 1, '2026-12-03', 59, 1, 'manca.pdf', ''), " &
                     "(4, 1, 2, '2026-12-04', 60, 1, 'ricorso.pdf', ''), (5, 9, 1, '2026-12-05', 61, 1, 'ricorso.pdf', '')")
        ' A copy of sleep named OUTLOOK runs for 30 seconds, so OutlookAperto finds a process with
        ' that name. It is killed even when the send throws.
        Dim nome As String = Path.Combine(Path.GetTempPath(), "OUTLOOK")
        File.Copy("/bin/sleep", nome, True)
        Using outlook As Process = Process.Start(nome, "30")
            Try
                Assert.True(OutlookAperto())
                InviaEmailoutlook()
            Finally
                outlook.Kill()
            End Try
        End Using
        Dim mail = Posta()
        ' Three mails are expected, for nos. 57, 61 and 58 in that order. No. 59's file is not in
        ' the folder and no. 60 fails.
        Assert.Equal(3, mail.Count)
        Assert.Contains("To: rossi@pec.it, rossi2@pec.it", mail(0))
        Assert.Contains("Subject: Ricorso", mail(0))
        Assert.Contains("Gentile Avv. Rossi, prot. 57 del 01/12/2026", mail(0))
        Assert.Contains("%PDF ricorso", mail(0))
        Assert.Contains("prot. 61 del 05/12/2026", mail(1))
        Assert.Contains("To: cliente@example.it", mail(2))
        Assert.Contains("In allegato la lettera", mail(2))
        ' EmailInviata for ids 1 to 5 marks only the records whose mail went out: 57, 58 and 61.
        Assert.Equal("1,1,0,0,1", Database.Valore("select group_concat(EmailInviata order by id) from protocollo"))
    End Sub

    <Fact>
    Public Sub OneMailThroughOutlookFromAChosenAccount()
        Dim allegato As String = Path.Combine(Path.GetTempPath(), "preventivo.txt")
        File.WriteAllText(allegato, "preventivo 12")
        ' The last argument picks the sending account, which appears as From. It is one of the
        ' RALMERO_OUTLOOK_ACCOUNTS entries.
        Assert.True(InviaEmailoutlook2("cliente@example.it", "Preventivo", "<b>Salve</b>", allegato, "pec@studio.it"))
        Dim mail = Posta().Single()
        Assert.Contains("From: pec@studio.it", mail)
        Assert.Contains("preventivo 12", mail)
        ' An address without "@" returns False, while an account not in the list throws. Neither
        ' adds a mail, so the outbox still holds exactly one.
        Assert.False(InviaEmailoutlook2("senza-chiocciola", "x", "x", ""))
        Assert.ThrowsAny(Of Exception)(Function() InviaEmailoutlook2("cliente@example.it", "x", "x", "", "ignoto@studio.it"))
        Assert.Single(Posta())
    End Sub

    <Fact>
    Public Sub MapiMailWithFilledPlaceholdersAndAttachment()
        Dim f As New Form
        f.Controls.Add(New TextBox With {.Name = "Cliente", .Text = "Rossi"})
        f.Controls.Add(New CheckBox With {.Name = "pagato", .Checked = True})
        Dim g As New DataGridView With {.Name = "righe", .AllowUserToAddRows = False}
        g.Columns.Add("a", "a")
        g.Rows.Add("vite") : g.Rows.Add("dado")
        f.Controls.Add(g)
        Dim allegato As String = Path.Combine(Path.GetTempPath(), "sollecito.txt")
        File.WriteAllText(allegato, "sollecito 3")
        ' "<<cliente>>" matches the control "Cliente" whatever the case, and the checked box gives
        ' "SI". "<<righe_00>>" becomes column 0 of every grid row joined by CRLF; the missing
        ' second attachment does not stop the mail.
        InvioEmailFileMessaggio("rossi@example.it;", "Sollecito", "Cliente <<cliente>>, pagato <<pagato>>: <<righe_00>>", f, "", {allegato, "/non/esiste.txt"}, True)
        Dim mail = Posta().Single()
        Assert.Contains("To: rossi@example.it", mail)
        Assert.Contains("Cliente Rossi, pagato SI: vite" & vbCrLf & "dado", mail)
        Assert.Contains("sollecito 3", mail)
    End Sub

    <Fact>
    Public Sub SmtpMailThroughStartTls()
        Dim f As New Form
        f.Controls.Add(New TextBox With {.Name = "numero", .Text = "42"})
        Dim allegato As String = Path.Combine(Path.GetTempPath(), "fattura42.txt")
        File.WriteAllText(allegato, "fattura 42")
        Dialoghi.Poi(("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.OK)))
        ' With no server listening and a missing attachment, the call returns False. The queued
        ' handler answers the MessageBox it shows with OK.
        Assert.False(invioemailSmtpDiretta("ufficio@studio.it", "u", "p", "localhost", "cliente@example.it", "x", "x", f, "", "/non/esiste.pdf"))
        Dim ricevuta As String
        Using smtp As New SmtpLocale()
            Assert.True(invioemailSmtpDiretta("ufficio@studio.it", "ufficio", "segreta", "localhost", "cliente@example.it", "Fattura", "<p>Fattura n. <<numero>></p>", f, "", allegato))
            ' Disposing inside the Using waits for the server's session to finish, so Utente and
            ' Ricevuto are complete before they are read here.
            smtp.Dispose()
            Assert.Equal("ufficio", smtp.Utente)
            ' The server keeps the DATA text with its transfer encodings, so it goes through the
            ' same decoding as the outbox files.
            ricevuta = Decodifica(smtp.Ricevuto)
        End Using
        Assert.Contains("Subject: Fattura", ricevuta)
        Assert.Contains("<p>Fattura n. 42</p>", ricevuta)
        Assert.Contains("fattura 42", ricevuta)
    End Sub
End Class
