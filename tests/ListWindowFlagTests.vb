Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class ListWindowFlagTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>
    ''' Always answers Yes; the True result only lets it be passed where a step is expected and is
    ''' dropped.
    ''' </summary>
    Private Shared Function Si(msg As Form) As Boolean
        Dialoghi.Rispondi(msg, DialogResult.Yes)
        Return True
    End Function

    ''' <summary>A list window with the caller's columns and rows, as the suite fills it.</summary>
    Private Shared Function Elenco(flag As String, colonne As String(), ParamArray righe As Object()()) As FrmElenco
        ' The window is built but not shown, with Flag set first; each column takes the same text
        ' as name and header, so cells can be reached by name.
        Dim f As New FrmElenco With {.Flag = flag}
        For Each c As String In colonne
            f.griglia.Columns.Add(c, c)
        Next
        For Each r As Object() In righe
            f.griglia.Rows.Add(r)
        Next
        Return f
    End Function

    <Fact>
    Public Sub UnloadOpensItsDocumentWhoseLineIsDeleted()
        ' The upsert keeps the run repeatable when causal 52 is already there and sets its
        ' movement type to S.
        Conn.Execute("insert into causalimovimenti (id, descrizione, tipomovimento) values (52, 'Vendita J10', 'S') on duplicate key update tipomovimento='S'")
        Conn.Execute("insert into fatturedati (nfattura_completo, datadoc) values ('7/B', '2026-11-02')")
        ' Taking the highest id as the row just inserted holds because the assembly turns off
        ' parallel test runs.
        Dim doc As Long = CLng(Database.Valore("select max(idnumber) from fatturedati"))
        Conn.Execute("insert into fatturearticoli (numrecdati, codice, Descrizione, `Quantità`, prezzo_unitario) values (" & doc & ", 'X1', 'Bullone', 3, 2), (" & doc & ", 'X2', 'Rondella', 1, 1)")
        ' The newest line of the table belongs to another document.
        Conn.Execute("insert into fatturearticoli (numrecdati, codice, Descrizione) values (" & doc + 1000 & ", 'Y1', 'Altro')")
        ' The id of that other document's line, checked at the end to be untouched by the delete.
        Dim altra As Long = CLng(Database.Valore("select max(idnum) from fatturearticoli"))
        Conn.Execute("insert into magazz (codice, descrizione) values ('J10', 'Articolo J10')")
        Dim art As Long = CLng(Database.Valore("select max(id) from magazz"))
        ' The history row ties article J10 to document doc through causal 52, so the article's
        ' list leads to that document.
        Conn.Execute("insert into storico (idarticolo, tipomov, TIPOVENDITA, data, quantita, IdNumberFattura) values (" & art & ", 52, 1, '2026-11-02', 3, " & doc & ")")
        Dim titolo As String = "", edita As String = ""
        ' The double-click opens the document's window from inside this step; since Poi runs each
        ' step through BeginInvoke, the timer keeps ticking and the next step works that nested
        ' window, and Close runs only once it returns.
        Dialoghi.Poi(("FrmElenco", Sub(f)
                                       Dialoghi.DoppioClic(Dialoghi.Campo(f, "griglia"), 2, 0)
                                       f.Close()
                                   End Sub),
                     ("FrmElenco", Sub(f)
                                       titolo = f.Text
                                       Dim g As DataGridView = Dialoghi.Campo(f, "griglia")
                                       ' The first line's description edited twice, as the grid raises it.
                                       For Each testo As String In {"Bullone M6", "Bullone M8"}
                                           g.CurrentCell = g("Descrizione", 0)
                                           g.CurrentCell.Value = testo
                                           Dialoghi.Evento(g, "OnCellEndEdit", New DataGridViewCellEventArgs(g.CurrentCell.ColumnIndex, 0))
                                       Next
                                       ' Read while the window is still open, before the delete
                                       ' below.
                                       edita = Database.Valore("select Descrizione from fatturearticoli where numrecdati=" & doc & " and codice='X1'")
                                       g.CurrentCell = g(1, 0)
                                       ' Delete on the current row raises the confirmation that
                                       ' the MessageBox step answers Yes.
                                       Dialoghi.Premi(g, Keys.Delete)
                                       f.Close()
                                   End Sub),
                     ("MessageBox", AddressOf Si))
        ' Blocks until every window in the chain has closed, so the asserts below see the final
        ' table.
        VisualizzaElencoScarichi(art)
        Assert.StartsWith("Documento n. 7/B", titolo)
        Assert.Equal("Bullone M8", edita)
        ' Only the deleted line X1 is gone from this document.
        Assert.Equal({"X2"}, {Database.Valore("select group_concat(codice) from fatturearticoli where numrecdati=" & doc)})
        ' The newest line of the table, from doc + 1000, must keep its code, description and
        ' document.
        Assert.Equal("Y1 Altro " & doc + 1000, Database.Valore("select concat_ws(' ', codice, Descrizione, numrecdati) from fatturearticoli where idnum=" & altra))
    End Sub

    <Fact>
    Public Sub DoubleClickFlipsInvoicedFlag()
        Conn.Execute("insert into fatturedati (nfattura_completo, fatturato) values ('8/B', 0)")
        Dim doc As Long = CLng(Database.Valore("select max(idnumber) from fatturedati"))
        Dim f = Elenco("dalistaddtnuovapartita", {"idnumber", "fatturato"}, New Object() {doc, "NO"})
        Dialoghi.Poi(("FrmElenco", Sub(x)
                                       Dialoghi.DoppioClic(f.griglia, 0, 0)
                                       x.Close()
                                   End Sub))
        f.ShowDialog()
        ' The double-click turns NO into SI in the grid and sets fatturato true in fatturedati.
        Assert.Equal("SI", f.griglia(1, 0).Value)
        Assert.Equal(True, Database.Valore("select fatturato from fatturedati where idnumber=" & doc))
    End Sub

    <Fact>
    Public Sub TillLinesAddedToTheChosenDocument()
        ' Only till 3, sub-till 4 is meant; the V3 row of till 9 must not be copied.
        Cassan = 3 : Sottocassan = 4
        ' Emptied first so no leftover till line can join the document.
        Conn.Execute("delete from vendite")
        Conn.Execute("insert into vendite (tipooperazione, cassan, sottocassan, codice, Descrizione, `Quantità`, prezzo_unitario, aliquota) values (1, 3, 4, 'V1', 'Pane', 2, 1.22, 0), (1, 3, 4, 'V2', 'Latte', 1, 2.44, 0), (1, 9, 4, 'V3', 'Altra cassa', 1, 5, 0)")
        Conn.Execute("insert into fatturedati (nfattura_completo) values ('9/B')")
        Dim doc As Long = CLng(Database.Valore("select max(idnumber) from fatturedati"))
        Dim f = Elenco("DAAGGIUNGIINBOLLETTA", {"idnumber", "datadoc", "numdoc", "cliente"}, New Object() {doc, "01/12/2026", "9", "Rossi"})
        Dim righeDettaglio As Integer
        ' The first step leaves the list open; its double-click brings the confirmation, then a
        ' second list whose row count is read.
        Dialoghi.Poi(("FrmElenco", Sub(x) Dialoghi.DoppioClic(f.griglia, 0, 0)),
                     ("MessageBox", AddressOf Si),
                     ("FrmElenco", Sub(x)
                                       righeDettaglio = CType(Dialoghi.Campo(x, "griglia"), DataGridView).RowCount
                                       x.Close()
                                   End Sub))
        f.ShowDialog()
        Assert.Equal("Pane,Latte", Database.Valore("select group_concat(Descrizione order by idnum) from fatturearticoli where numrecdati=" & doc))
        Assert.Equal(2, righeDettaglio)
        ' With aliquota 0 the net is 2 × 1.22 + 1 × 2.44 = 4.88.
        Assert.Equal(4.88D, CDec(Database.Valore("select NettoDaPagare from fatturedati where idnumber=" & doc)))
    End Sub

    <Fact>
    Public Sub CollectionMarksRowsAboveUpToAZeroId()
        Dim ids As New List(Of Long)
        For i As Integer = 1 To 4
            Conn.Execute("insert into storico (codice) values ('J10-inc')")
            ids.Add(CLng(Database.Valore("select max(idnum) from storico")))
        Next
        ' The zero id sits between ids(0) and ids(1), and the double-click below hits the last
        ' row, ids(3).
        Dim f = Elenco("elencooperazionivendita", {"idnum"}, New Object() {ids(0)}, New Object() {0}, New Object() {ids(1)}, New Object() {ids(2)}, New Object() {ids(3)})
        f.griglia.Rows(4).DefaultCellStyle.BackColor = Color.Yellow
        Dialoghi.Poi(("FrmElenco", Sub(x)
                                       Dialoghi.DoppioClic(f.griglia, 0, 4)
                                       x.Close()
                                   End Sub),
                     ("MessageBox", AddressOf Si))
        f.ShowDialog()
        Dim segnati = ids.Select(Function(id) CBool(Database.Valore("select flagelencooperazionivenditaincassato from storico where idnum=" & id))).ToArray()
        ' Rows above the clicked one are flagged up to the zero row: ids(1) and ids(2) are, while
        ' ids(0), beyond it, and the clicked ids(3) are not.
        Assert.Equal({False, True, True, False}, segnati)
    End Sub

    <Fact>
    Public Sub SelectedArticlesDeletedAfterTwoYes()
        Conn.Execute("insert into magazz (codice) values ('DEL1'), ('DEL2'), ('KEEP')")
        ' The test takes the three new ids as consecutive, so the lowest of the last three is DEL1
        ' and the next two are DEL2 and KEEP.
        Dim primo As Long = CLng(Database.Valore("select min(id) from magazz where codice in ('DEL1','DEL2','KEEP') and id > (select coalesce(max(id),0) - 3 from magazz)"))
        Dim f = Elenco("anagraficaarticolo", {"id", "Codice"}, New Object() {primo, "DEL1"}, New Object() {primo + 1, "DEL2"}, New Object() {primo + 2, "KEEP"})
        Dialoghi.Poi(("FrmElenco", Sub(x)
                                       f.griglia.ClearSelection()
                                       f.griglia.Rows(0).Selected = True
                                       f.griglia.Rows(1).Selected = True
                                       Dialoghi.Premi(f.griglia, Keys.Delete)
                                       x.Close()
                                   End Sub),
                     ("MessageBox", AddressOf Si), ("MessageBox", AddressOf Si))
        f.ShowDialog()
        Assert.Equal("KEEP", Database.Valore("select group_concat(codice) from magazz where id between " & primo & " and " & primo + 2))
        ' The deleted rows also leave the grid, so only KEEP's row remains.
        Assert.Equal(1, f.griglia.RowCount)
    End Sub

    <Fact>
    Public Sub ChosenIdGoesIntoTheCallersField()
        ActControl = New TextBox
        Dim f = Elenco("3211", {"id", "descrizione"}, New Object() {41, "a"}, New Object() {42, "b"})
        ' The click is on the description column, yet the id column's 42 reaches ActControl.
        Dialoghi.Poi(("FrmElenco", Sub(x) Dialoghi.DoppioClic(f.griglia, 1, 1)))
        f.ShowDialog()
        Assert.Equal("42", ActControl.Text)

        Dim chiamante As New Form
        chiamante.Controls.Add(New TextBox With {.Name = "IDCHIAMATA"})
        Dim g = Elenco("FRMCHIAMATE_ID", {"ID"}, New Object() {77})
        ' With FRMCHIAMATE_ID the id goes to the IDCHIAMATA text box of the form in MYFORM.
        g.MYFORM = chiamante
        Dialoghi.Poi(("FrmElenco", Sub(x) Dialoghi.DoppioClic(g.griglia, 0, 0)))
        g.ShowDialog()
        Assert.Equal("77", chiamante.Controls("IDCHIAMATA").Text)
    End Sub
End Class
