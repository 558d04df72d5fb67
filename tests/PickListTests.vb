Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' The constructor replaces tab_iva with three rates, so every test sees exactly three rows.
''' </summary>
Public Class PickListTests
    Public Sub New()
        Database.Apri()
        Conn.Execute("delete from tab_iva")
        Conn.Execute("insert into tab_iva (codice, descrizione, Aliquota) values (4, 'Iva 4%', 4), (10, 'Iva 10%', 10), (22, 'Iva 22%', 22)")
    End Sub

    <Fact>
    Public Sub ChosenRowGoesIntoTheCallersField()
        Dim campo As New TextBox
        Dim righe As Integer
        Dialoghi.Poi(("FrmListaGen", Sub(f)
                                         Dim lista As DataGridView = Dialoghi.Campo(f, "Lista")
                                         righe = lista.RowCount
                                         ' Row 1 is the second of the rows, listed by code as 4,
                                         ' 10 and 22. Pressing Enter on it copies "10" into the
                                         ' field.
                                         lista.CurrentCell = lista(0, 1)
                                         Dialoghi.Premi(lista, Keys.Enter)
                                     End Sub))
        TabellaCodiciiva(campo)
        Assert.Equal(3, righe)
        Assert.Equal("10", campo.Text)
    End Sub

    <Fact>
    Public Sub EscapeLeavesTheFieldAsItWas()
        Dim campo As New TextBox With {.Text = "Iva"}
        ' Escape closes the list without a choice, so the field keeps "Iva" even though "Iva 2"
        ' was passed to the lookup.
        Dialoghi.Poi(("FrmListaGen", Sub(f) Dialoghi.Premi(f, Keys.Escape)))
        TabellaIdDescrizione(campo, "tab_iva", "Iva 2", "codice", "descrizione")
        Assert.Equal("Iva", campo.Text)
    End Sub
End Class
