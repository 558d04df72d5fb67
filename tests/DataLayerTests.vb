Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class DataLayerTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>
    ''' Each header serves as both column name and header text.
    ''' </summary>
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
        ' A width of 5 is restored as a hidden column.
        g.Columns(1).Width = 5
        ScriviLarghezzaColonne(g)
        ' Saving twice must not duplicate: the count below finds a single row, with the widths
        ' joined by a bar.
        ScriviLarghezzaColonne(g)
        Dim g2 = Griglia("Alfa job2", "Beta job2")
        LeggilarghezzaColonne(g2)
        Assert.Equal(120, g2.Columns(0).Width)
        Assert.False(g2.Columns(1).Visible)
        Assert.Equal(1L, CLng(Database.Valore("select count(*) from larghezzacolonne where descrizione='120|5'")))

        ' Either reset widens the hidden column and shows it again.
        Dim g3 = Griglia("Alfa job2", "Beta job2")
        LeggilarghezzaColonne(g3)
        ' Each reset shows a message box; both are queued here and answered OK.
        Dialoghi.Poi(("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.OK)), ("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.OK)))
        ResetColonne(g2)
        ResetColonneGriglia(g3)
        ' ResetColonne gives width 30 and ResetColonneGriglia gives 50, and both show the column
        ' again.
        Assert.Equal({"30 True", "50 True"}, {g2.Columns(1).Width & " " & g2.Columns(1).Visible, g3.Columns(1).Width & " " & g3.Columns(1).Visible})
    End Sub

    <Fact>
    Public Sub FormSavedIntoNewRecordThenLoaded()
        Dim f As New Form
        Dim pannello As New Panel With {.Name = "pannello"}
        f.Controls.Add(pannello)
        ' Controls nested in a panel are saved and loaded as well as those directly on the form.
        pannello.Controls.Add(New TextBox With {.Name = "codice", .Text = "ART-J3"})
        pannello.Controls.Add(New TextBox With {.Name = "Note", .Text = "nota d'esempio"})
        f.Controls.Add(New TextBox With {.Name = "quantita", .Text = "12,5"})
        f.Controls.Add(New TextBox With {.Name = "data", .Text = "15/12/2026"})
        f.Controls.Add(New CheckBox With {.Name = "TIPOVENDITA", .Checked = True})
        ' Key 0 makes a new record and returns its key; controls are matched to fields by name.
        Dim chiave As Long = ScriviCampiDaFormMySql("storico", Conn, f, "idnum", 0)
        Assert.True(chiave > 0)
        ' The apostrophe in the note reaches the table unchanged.
        Assert.Equal("nota d'esempio", Database.Valore("select Note from storico where idnum=" & chiave))
        ' The day/month/year text is stored as a date.
        Assert.Equal(New Date(2026, 12, 15), Database.Valore("select data from storico where idnum=" & chiave))

        ' Text boxes are emptied and check boxes unchecked, so the values seen next come from the
        ' reload.
        puliscicampi(f)
        Assert.Equal("", f.Controls("quantita").Text)
        Assert.False(CType(f.Controls("TIPOVENDITA"), CheckBox).Checked)
        LeggiCampiToFormMySql("storico", Conn, f, "idnum", chiave)
        Assert.Equal("ART-J3", pannello.Controls("codice").Text)
        ' The decimal comma survives the round trip as 12,5.
        Assert.Equal(12.5, CdblX(f.Controls("quantita").Text))
        Assert.Equal(New Date(2026, 12, 15), CDate(f.Controls("data").Text))
        Assert.True(CType(f.Controls("TIPOVENDITA"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub RecordCopiedWithCopiaRecordMySql()
        Conn.Execute("insert into magazz (codice, descrizione, costo, Datagiacenzainiziale) values ('J4-DA', 'Vite M6', 1.25, '2026-03-05')")
        Dim da As Long = CLng(Database.Valore("select max(id) from magazz"))
        ' Creates an empty record and returns its key, which is the target of the copy.
        Dim a As Long = RecordVuotoMysql("magazz", Conn, "id", 0)
        CopiaRecordMySql("magazz", "magazz", Conn, "id", da, a)
        Assert.Equal("Vite M6", Database.Valore("select descrizione from magazz where id=" & a))
        Assert.Equal(1.25D, CDec(Database.Valore("select costo from magazz where id=" & a)))
        Assert.Equal(New Date(2026, 3, 5), Database.Valore("select Datagiacenzainiziale from magazz where id=" & a))

        ' A null boolean is copied as null.
        Conn.Execute("insert into storico (codice, TIPOVENDITA) values ('J4-NULL', null)")
        Dim vendita As Long = CLng(Database.Valore("select max(idnum) from storico"))
        Dim copia As Long = RecordVuotoMysql("storico", Conn, "idnum", 0)
        CopiaRecordMySql("storico", "storico", Conn, "idnum", vendita, copia)
        ' TIPOVENDITA is null yields 1 in concat_ws, showing the null was not turned into 0.
        Assert.Equal("J4-NULL 1", Database.Valore("select concat_ws(' ', codice, TIPOVENDITA is null) from storico where idnum=" & copia))
    End Sub

    <Fact>
    Public Sub SchemaLookedAtAndNullsRepaired()
        Assert.Contains("descrizione", ListaCampi(Conn, "magazz"))
        Assert.True(EsisteCampoDaTabella("magazz", "CODICE"))
        Assert.False(EsisteCampoDaTabella("magazz", "nonesiste"))
        ' The database name is passed explicitly; an unknown table gives False.
        Assert.True(SeEsisteTabellaMySql("magazz", "ralmero", Conn))
        Assert.False(SeEsisteTabellaMySql("nonesiste", "ralmero", Conn))
        Assert.Contains("storico", ListaTabelle(Conn, "ralmero"))

        Conn.Execute("insert into composti (idarticolo) values (null)")
        ' Nulls in composti.idarticolo are replaced, leaving none behind.
        EliminaNullTabella("composti")
        Assert.Equal(0L, CLng(Database.Valore("select count(*) from composti where idarticolo is null")))
        ' A DATE column keeps its null, and the columns after it are still repaired.
        Conn.Execute("insert into magazz (codice) values ('J5-NULL')")
        EliminaNullTabella("magazz")
        Assert.Equal({"1", ""}, {CStr(Database.Valore("select Datagiacenzainiziale is null from magazz where codice='J5-NULL'")), Database.Valore("select documentofile from magazz where codice='J5-NULL'")})
    End Sub

    <Fact>
    Public Sub FormFilledFromARecordsetAndSavedBack()
        ' A radio button bound to a null boolean is left unchecked.
        Conn.Execute("insert into storico (codice, Note, quantita, TIPOVENDITA, flagelencooperazionivenditaincassato) values ('J3-RS', 'prima', 2, 0, null)")
        Dim id As Long = CLng(Database.Valore("select max(idnum) from storico"))
        Dim rs As New ADODB.Recordset
        rs.Open("select * from storico where idnum=" & id, Conn, 3, 3)
        Dim f As New Form
        f.Controls.Add(New TextBox With {.Name = "Note"})
        f.Controls.Add(New TextBox With {.Name = "quantita"})
        f.Controls.Add(New CheckBox With {.Name = "TIPOVENDITA"})
        f.Controls.Add(New RadioButton With {.Name = "flagelencooperazionivenditaincassato"})
        ' Each field fills the control of the same name.
        LeggiCampiToForm(rs, f)
        Assert.Equal("prima", f.Controls("Note").Text)
        f.Controls("Note").Text = "dopo"
        f.Controls("quantita").Text = "3,5"
        CType(f.Controls("TIPOVENDITA"), CheckBox).Checked = True
        ' The form values go into the recordset and rs.Update writes them. 3,5 is stored as 3.5000
        ' and the checked box as 1.
        ScriviCampiDaForm(rs, f)
        rs.Update()
        Assert.Equal("dopo 3.5000 1", Database.Valore("select concat_ws(' ', Note, quantita, TIPOVENDITA) from storico where idnum=" & id))

        Conn.Execute("update storico set flagelencooperazionivenditaincassato=null where idnum=" & id)
        ' Reopened so the recordset sees the null set directly in the table.
        rs.Open("select * from storico where idnum=" & id, Conn, 3, 3)
        Dim g As New Form
        g.Controls.Add(New TextBox With {.Name = "Note"})
        g.Controls.Add(New RadioButton With {.Name = "flagelencooperazionivenditaincassato"})
        For Each campo As ADODB.Field In rs.Fields
            ' Visualizzacampi and Memorizzacampi work field by field, and Memorizzacampi is told
            ' that idnum is the key.
            Visualizzacampi(campo, g)
        Next
        Assert.Equal("dopo", g.Controls("Note").Text)
        g.Controls("Note").Text = "ancora"
        For Each campo As ADODB.Field In rs.Fields
            Memorizzacampi(campo, g, "idnum")
        Next
        rs.Update()
        Assert.Equal("ancora", Database.Valore("select Note from storico where idnum=" & id))

        ' Text is emptied and the integer types zeroed; a decimal keeps its value, and the key stays.
        SvuotaRecord(rs)
        ' The decimal shows with a comma and four places under the current culture.
        Assert.Equal({"", "0", "3,5000"}, {CStr(rs!Note.Value), CStr(rs!segno.Value), CStr(rs!quantita.Value)})
        rs.Update()
        Assert.Equal("", Database.Valore("select Note from storico where idnum=" & id))
        RecordVuoto(rs)
        Assert.Equal("", CStr(rs!codice.Value))
    End Sub

    <Fact>
    Public Sub RecordsShiftedAndLookedUp()
        Conn.Execute("delete from causalimovimenti where id >= 900")
        Conn.Execute("insert into causalimovimenti (id, descrizione) values (900, 'uno'), (901, 'due')")
        ' Afterwards, in id order, a blank row comes first, then uno and due, so the descriptions
        ' moved one row up from 900.
        TraslaMysql("causalimovimenti", Conn, "id", 900)
        Assert.Equal(",uno,due", Database.Valore("select group_concat(coalesce(descrizione, '') order by id) from causalimovimenti where id >= 900"))
        ' The last id exists after the shift; id 999 does not.
        Assert.True(SeEsisteRecordMySql("causalimovimenti", Conn, "id", Database.Valore("select max(id) from causalimovimenti")))
        Assert.False(SeEsisteRecordMySql("causalimovimenti", Conn, "id", 999))
        ' The value is passed as SQL text with its quotes, and the last argument is the where
        ' clause. Id 900 is the blank row the shift left.
        PrimoCampoPrimoRecordScrivi("causalimovimenti", Conn, "tipomovimento", "'S'", "id=900")
        Assert.Equal("S", PrimoCampoPrimoRecord("select tipomovimento from causalimovimenti where id=900"))
        ' No matching record gives an empty string.
        Assert.Equal("", PrimoCampoPrimoRecord("select tipomovimento from causalimovimenti where id=999"))
        Conn.Execute("insert into clienti (ragione) values ('Cliente J4')")
        Assert.Equal("Cliente J4", CodFortoRag(CInt(Database.Valore("select max(codice) from clienti"))))
        ' An unknown code gives an empty name.
        Assert.Equal("", CodFortoRag(-1))
    End Sub
End Class
