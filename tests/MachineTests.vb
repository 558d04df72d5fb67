Imports Microsoft.Win32
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' The constructor opens the database before each test, because xUnit builds a new instance of the
''' class for every test method.
''' </summary>
Public Class MachineTests
    Public Sub New()
        Database.Apri()
    End Sub

    <Fact>
    Public Sub PrinterListedAndMadeDefault()
        ' Servizio.Esegui throws when lpadmin exits non-zero, so if the queue cannot be added the
        ' test stops before the Try and nothing needs undoing.
        Servizio.Esegui("lpadmin", "-p PDF2 -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd")
        Try
            Dim combo As New ComboBox
            RiempiStampanti(combo)
            ' The combo holds queue names as CUPS reports them, in upper case ("PDF2"). The
            ' lookups below pass "pdf2", so they must match whatever the case.
            Assert.Contains("PDF2", combo.Items.Cast(Of String))
            Assert.True(EsisteStampante("pdf2"))
            Assert.False(EsisteStampante("Nessuna"))
            Assert.False(SeEsisteMicrosoftPrinttoPDF())
            ' After a successful change, the default reported back is the upper-case queue name,
            ' not the text that was passed in.
            Assert.True(FnzImpostaStampanteDefault("pdf2"))
            Assert.Equal("PDF2", FnzAttualeStampanteDefault())
            ' Asking to make an unknown queue the default must return False and leave PDF2 as the
            ' default.
            Assert.False(FnzImpostaStampanteDefault("Nessuna"))
        Finally
            ' Restores PDF as the default and removes PDF2 even when an assertion above failed.
            ' The assertion after the block then confirms that the restore worked.
            Servizio.Esegui("lpoptions", "-d PDF")
            Servizio.Esegui("lpadmin", "-x PDF2")
        End Try
        Assert.Equal("PDF", FnzAttualeStampanteDefault())
    End Sub

    <Fact>
    Public Sub PdfCreatorAutosaveSetAndRestored()
        ' PDFCreator's installer makes its key; here the test does, under the name the library opens.
        Using chiave As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\PDFCreator\\Program")
            ' Every value starts out different from what the call should write, so each overwrite
            ' can be seen; the old file name "vecchio" is expected back under
            ' BartAutosaveFilename.
            chiave.SetValue("UseAutosave", "0")
            chiave.SetValue("UseAutosaveDirectory", "0")
            chiave.SetValue("AutosaveDirectory", "C:\Vecchia")
            chiave.SetValue("AutosaveFilename", "vecchio")
            chiave.SetValue("AutosaveFormat", "0")
        End Using
        Dim cartella As String = Path.Combine(Path.GetTempPath(), "ralmero-pdfcreator")
        Directory.CreateDirectory(cartella)
        Dim file As String = Path.Combine(cartella, "stampa.pdf")
        IO.File.WriteAllText(file, "vecchio")
        ' As asserted, the call turns autosave on, points it at the folder and file name, deletes
        ' a stale file of that name, and keeps the old file name.
        Assert.True(PdfcreatorModifyOpzion(cartella, "stampa.pdf"))
        Assert.False(IO.File.Exists(file))
        Using chiave As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\PDFCreator\\Program")
            Assert.Equal({"1", "1", cartella, "stampa.pdf", "vecchio"}, {chiave.GetValue("UseAutosave"), chiave.GetValue("UseAutosaveDirectory"), chiave.GetValue("AutosaveDirectory"), chiave.GetValue("AutosaveFilename"), chiave.GetValue("BartAutosaveFilename")})
        End Using
        ' The call above deleted the file, so it is not reported as created. Once "%PDF" is
        ' written it is, and the check resets UseAutosaveDirectory and AutosaveFilename.
        Assert.False(PdfcreatorFileCreato(file))
        IO.File.WriteAllText(file, "%PDF")
        Assert.True(PdfcreatorFileCreato(file))
        Using chiave As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\PDFCreator\\Program")
            Assert.Equal({"0", "<DateTime>"}, {chiave.GetValue("UseAutosaveDirectory"), chiave.GetValue("AutosaveFilename")})
        End Using

        ' A configuration that never had the autosave values still reports the finished file.
        Using chiave As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\PDFCreator\\Program", True)
            ' Removing every value leaves the key empty, so the second setup has no previous
            ' settings to save and must still succeed.
            For Each nome As String In chiave.GetValueNames()
                chiave.DeleteValue(nome)
            Next
        End Using
        Assert.True(PdfcreatorModifyOpzion(cartella, "stampa.pdf"))
        IO.File.WriteAllText(file, "%PDF")
        Assert.True(PdfcreatorFileCreato(file))
    End Sub

    <Fact>
    Public Sub MacSumAndDriveSerial()
        ' The first interface with an IPv4 address, loopback aside, as Windows lists its adapters.
        Dim scheda = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().First(Function(n) n.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback AndAlso n.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso n.GetIPProperties().UnicastAddresses.Any(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork))
        ' Reads the MAC address from sysfs as six hex pairs and turns each into its byte value.
        Dim byte6 = IO.File.ReadAllText("/sys/class/net/" & scheda.Name & "/address").Trim().Split(":"c).Select(Function(h) Convert.ToInt32(h, 16))
        ' MacAddress must equal the sum of the six bytes plus one. For example, 0a:00:00:00:00:01
        ' sums to 11 and gives 12.
        Assert.Equal(1 + byte6.Sum(), CInt(MacAddress()))

        ' The user's desktop, which Windows always has.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Dim seriale As String = GetDriveSerialNumber()
        ' stat -f -c %i prints the filesystem ID in hex. The test folds the high 32 bits into the
        ' low ones and masks off the sign bit.
        Dim fsid As ULong = Convert.ToUInt64(Servizio.Esegui("stat", "-f -c %i " & Environment.GetFolderPath(Environment.SpecialFolder.Desktop)), 16)
        ' For example, fsid &H100000002 shifted right 32 gives 1; the Xor gives &H100000003, the
        ' mask leaves 3, and "X2" formats it as "03".
        Assert.Equal(CInt((fsid Xor (fsid >> 32)) And &H7FFFFFFFUL).ToString("X2"), seriale)
        Assert.NotEqual("FFFFFFFF", seriale)
    End Sub

    <Fact>
    Public Sub AccessTableLookupReportsAFileThatIsNotAnAccessDatabase()
        Dim finto As String = Path.Combine(Path.GetTempPath(), "nonaccess.mdb")
        IO.File.WriteAllText(finto, "non un database")
        ' Any exception type passes, provided its message names the file that was not a database.
        Dim errore = Assert.ThrowsAny(Of Exception)(Function() SeEsisteTabella("clienti", finto))
        Assert.Contains("nonaccess.mdb", errore.Message)
    End Sub

    <Fact>
    Public Sub RichTextTurnedIntoHtml()
        Dim box As New RichTextBox
        box.Rtf = "{\rtf1\ansi{\fonttbl\f0\fswiss Arial;}\f0\fs24 a \b grassetto\b0  <b>}"
        Dim prima As String = box.Text
        Dim html As String = FromRtf(box)
        ' Spaces become &nbsp;, the bold run becomes <b>, and the literal "<b>" typed as text
        ' comes out escaped as &lt;b&gt;.
        Assert.Contains("a&nbsp;<b>grassetto</b>&nbsp;&lt;b&gt;</span></div>", html)
        ' Mono's RichTextBox ends pasted rich text with a paragraph mark.
        Assert.Equal(prima, box.Text.TrimEnd(ChrW(10)))
    End Sub
End Class
