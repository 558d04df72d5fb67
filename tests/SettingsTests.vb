Imports RalmeRo.Module1

Public Class SettingsTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so the database is opened before every test
        ' method runs.
        Database.Apri()
    End Sub

    <Fact>
    Public Sub DefaultValueWrittenAndReadBackForAPc()
        ' Writing the same code twice for one PC must leave a single row holding the last value,
        ' so a second write replaces the first rather than adding a row.
        ScriviValoredefault("prova_job1", "primo", 7)
        ScriviValoredefault("prova_job1", "secondo", 7)
        Assert.Equal("secondo", LeggiValoredefault("prova_job1", 7))
        ' Values are kept per PC identifier, so PC 8 reads back an empty string for a code written
        ' only for PC 7.
        Assert.Equal("", LeggiValoredefault("prova_job1", 8))
        Assert.Equal(1L, CLng(Database.Valore("select count(*) from valoridefault where codice='prova_job1' and identificativopc=7")))
    End Sub

    <Fact>
    Public Sub SettingsInFiles()
        Valoredefault("S", "stampante_j1", "PDF")
        ' The key differs from the one above only in case, and reading the lowercase key returns
        ' "PDF2", so keys match regardless of case.
        Valoredefault("S", "STAMPANTE_J1", "PDF2")
        Assert.Equal("PDF2", Valoredefault("L", "stampante_j1"))
        Assert.Equal("", Valoredefault("L", "mancante_j1"))
        ' The key matches "Chiave" regardless of case, and only the first '=' splits the line, so
        ' the value keeps its own '='.
        Assert.Equal("a=b", LeggiFileIni({"porta=COM3", "Chiave=a=b"}, "chiave"))
        Dim xml As String = Path.Combine(Path.GetTempPath(), "ralmero-impostazioni.xml")
        File.WriteAllText(xml, "<Impostazioni>" & vbCrLf & "  <Porta>COM3</Porta>" & vbCrLf & "</Impostazioni>")
        Assert.Equal("COM3", LEggiValoreXML(xml, "Porta"))
        Assert.Equal("", LEggiValoreXML(xml, "Velocita"))
        ' EstraiElementoStringaConnessione reads this shared field, matches element names
        ' regardless of case, and returns "" for an absent element.
        StringaConnessione = "Driver={MySQL};Server=127.0.0.1;Database=Ralmero"
        Assert.Equal("Ralmero", EstraiElementoStringaConnessione("database"))
        Assert.Equal("127.0.0.1", EstraiElementoStringaConnessione("SERVER"))
        Assert.Equal("", EstraiElementoStringaConnessione("port"))
    End Sub
End Class
