Imports RalmeRo.Module1

Public Class SettingsTests
    Public Sub New()
        Database.Apri()
    End Sub

    <Fact>
    Public Sub DefaultValueWrittenAndReadBackForAPc()
        ScriviValoredefault("prova_job1", "primo", 7)
        ScriviValoredefault("prova_job1", "secondo", 7)
        Assert.Equal("secondo", LeggiValoredefault("prova_job1", 7))
        Assert.Equal("", LeggiValoredefault("prova_job1", 8))
        Assert.Equal(1L, CLng(Database.Valore("select count(*) from valoridefault where codice='prova_job1' and identificativopc=7")))
    End Sub
End Class
