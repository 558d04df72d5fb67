Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class DataLayerTests
    Public Sub New()
        Database.Apri()
    End Sub

    Private Shared Function Griglia(ParamArray intestazioni As String()) As DataGridView
        Dim g As New DataGridView
        For Each i As String In intestazioni
            g.Columns.Add(i, i)
        Next
        Return g
    End Function

    <Fact>
    Public Sub ColumnWidthsSavedAndRestored()
        Dim g = Griglia("Alfa job2", "Beta job2")
        g.Columns(0).Width = 120
        g.Columns(1).Width = 5
        ScriviLarghezzaColonne(g)
        ScriviLarghezzaColonne(g)
        Dim g2 = Griglia("Alfa job2", "Beta job2")
        LeggilarghezzaColonne(g2)
        Assert.Equal(120, g2.Columns(0).Width)
        Assert.False(g2.Columns(1).Visible)
        Assert.Equal(1L, CLng(Database.Valore("select count(*) from larghezzacolonne where descrizione='120|5'")))
    End Sub

    <Fact>
    Public Sub FormSavedIntoNewRecordThenLoaded()
        Dim f As New Form
        Dim pannello As New Panel With {.Name = "pannello"}
        f.Controls.Add(pannello)
        pannello.Controls.Add(New TextBox With {.Name = "codice", .Text = "ART-J3"})
        pannello.Controls.Add(New TextBox With {.Name = "Note", .Text = "nota d'esempio"})
        f.Controls.Add(New TextBox With {.Name = "quantita", .Text = "12,5"})
        f.Controls.Add(New TextBox With {.Name = "data", .Text = "15/12/2026"})
        f.Controls.Add(New CheckBox With {.Name = "TIPOVENDITA", .Checked = True})
        Dim chiave As Long = ScriviCampiDaFormMySql("storico", Conn, f, "idnum", 0)
        Assert.True(chiave > 0)
        Assert.Equal("nota d'esempio", Database.Valore("select Note from storico where idnum=" & chiave))
        Assert.Equal(New Date(2026, 12, 15), Database.Valore("select data from storico where idnum=" & chiave))

        puliscicampi(f)
        Assert.Equal("", f.Controls("quantita").Text)
        Assert.False(CType(f.Controls("TIPOVENDITA"), CheckBox).Checked)
        LeggiCampiToFormMySql("storico", Conn, f, "idnum", chiave)
        Assert.Equal("ART-J3", pannello.Controls("codice").Text)
        Assert.Equal(12.5, CdblX(f.Controls("quantita").Text))
        Assert.Equal(New Date(2026, 12, 15), CDate(f.Controls("data").Text))
        Assert.True(CType(f.Controls("TIPOVENDITA"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub RecordCopiedWithCopiaRecordMySql()
        Conn.Execute("insert into magazz (codice, descrizione, costo, Datagiacenzainiziale) values ('J4-DA', 'Vite M6', 1.25, '2026-03-05')")
        Dim da As Long = CLng(Database.Valore("select max(id) from magazz"))
        Dim a As Long = RecordVuotoMysql("magazz", Conn, "id", 0)
        CopiaRecordMySql("magazz", "magazz", Conn, "id", da, a)
        Assert.Equal("Vite M6", Database.Valore("select descrizione from magazz where id=" & a))
        Assert.Equal(1.25D, CDec(Database.Valore("select costo from magazz where id=" & a)))
        Assert.Equal(New Date(2026, 3, 5), Database.Valore("select Datagiacenzainiziale from magazz where id=" & a))
    End Sub

    <Fact>
    Public Sub SchemaLookedAtAndNullsRepaired()
        Assert.Contains("descrizione", ListaCampi(Conn, "magazz"))
        Assert.True(EsisteCampoDaTabella("magazz", "CODICE"))
        Assert.False(EsisteCampoDaTabella("magazz", "nonesiste"))
        Assert.True(SeEsisteTabellaMySql("magazz", "ralmero", Conn))
        Assert.False(SeEsisteTabellaMySql("nonesiste", "ralmero", Conn))
        Assert.Contains("storico", ListaTabelle(Conn, "ralmero"))

        Conn.Execute("insert into composti (idarticolo) values (null)")
        EliminaNullTabella("composti")
        Assert.Equal(0L, CLng(Database.Valore("select count(*) from composti where idarticolo is null")))
    End Sub
End Class
