Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' Each test opens a report and checks the rows of the grid it shows. The formatted values use
''' comma decimals, e.g. "18,00".
''' </summary>
Public Class ReportTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>Opens the report and returns its grid's cells as text, row by row.</summary>
    Private Shared Function Griglia(apri As Action) As List(Of String())
        Dim righe As New List(Of String())
        ' The handler is queued before apri runs, because the report form opens inside that call.
        ' The form is closed after copying so apri can return.
        Dialoghi.Poi(("FrmElenco", Sub(f)
                                       Dim g As DataGridView = Dialoghi.Campo(f, "griglia")
                                       For Each r As DataGridViewRow In g.Rows
                                           righe.Add(r.Cells.Cast(Of DataGridViewCell).Select(Function(c) NullotoVuoto(c.FormattedValue)).ToArray())
                                       Next
                                       f.Close()
                                   End Sub))
        apri()
        Return righe
    End Function

    <Fact>
    Public Sub DocumentLinesWithDiscountedTotal()
        Conn.Execute("insert into fatturedati (nfattura_completo, datadoc) values ('12/A', '2026-12-01')")
        ' max(idnumber) picks up the invoice just inserted, on the assumption that nobody else
        ' inserts at the same moment.
        Dim id As Long = CLng(Database.Valore("select max(idnumber) from fatturedati"))
        Conn.Execute("insert into fatturearticoli (numrecdati, codice, Descrizione, `Quantità`, prezzo_unitario, sconto1, aliquota) values (" & id & ", 'A1', 'Vite', 2, 10, 10, 22), (" & id & ", 'A2', 'Dado', 1, 5, 0, 22)")
        Dim righe = Griglia(Sub() VisualizzaDettaglioFattura(id))
        Assert.Equal(3, righe.Count)
        Assert.Equal("Vite", righe(0)(2))
        ' Vite is 2 × 10 less its 10% discount, giving 18,00. Adding Dado at 1 × 5 makes the third
        ' row's total 23,00.
        Assert.Equal("18,00", righe(0)(9))
        Assert.Equal("23,00", righe(2)(9))
    End Sub

    <Fact>
    Public Sub UnloadsNewestFirstWithYearTotals()
        ' If id 51 already exists, "on duplicate key" still makes it an 'S' movement.
        Conn.Execute("insert into causalimovimenti (id, descrizione, tipomovimento) values (51, 'Vendita J12', 'S') on duplicate key update tipomovimento='S'")
        Conn.Execute("insert into magazz (codice, descrizione) values ('J12', 'Articolo J12')")
        Dim art As Long = CLng(Database.Valore("select max(id) from magazz"))
        For Each r In {("2025-03-01", 3), ("2025-05-01", 4), ("2026-02-01", 5)}
            Conn.Execute("insert into storico (idarticolo, codice, descrizione, tipomov, TIPOVENDITA, data, quantita, prezzou) values (" & art & ", 'J12', 'Articolo J12', 51, 1, '" & r.Item1 & "', " & r.Item2 & ", 2)")
        Next
        Dim righe = Griglia(Sub() VisualizzaElencoScarichi(art))
        Dim quantita = righe.Select(Function(r) CdblX(r(6))).ToList()
        ' Newest first: the 2026 line of 5 and its year total of 5, a row reading 0, then the 2025
        ' lines of 4 and 3 with their total of 7.
        Assert.Equal({5.0, 5.0, 0, 4.0, 3.0, 7.0}, quantita)
    End Sub

    <Fact>
    Public Sub LedgerWithEarlierBalanceAndRunningBalance()
        Conn.Execute("delete from contregistrazioni") : Conn.Execute("delete from contregistrazionidett")
        Conn.Execute("delete from contpiano") : Conn.Execute("insert into contpiano (codice, descrizione) values ('0101001', 'Cassa')")
        For Each r In {(1, "2026-01-10", 100, 0), (2, "2026-02-10", 50, 0), (3, "2026-03-10", 0, 30)}
            Conn.Execute("insert into contregistrazioni (id, dataregistrazione, Note) values (" & r.Item1 & ", '" & r.Item2 & "', 'reg " & r.Item1 & "')")
            Conn.Execute("insert into contregistrazionidett (idregistrazione, codice, sottoconto, ImportoDare, ImportoAvere) values (" & r.Item1 & ", '0101001', 0, " & r.Item3 & ", " & r.Item4 & ")")
        Next
        ' The period starts on 01/02/2026, so the 100 booked in January becomes the earlier
        ' balance. The running balance goes 100 + 50 = 150, then 150 − 30 = 120.
        Dim righe = Griglia(Sub() Mastrino("0101001", "", "01/02/2026", "31/12/2026"))
        Assert.Equal("Saldo precedente", righe(0)(2))
        Assert.Equal("100,00", righe(0)(6))
        Assert.Equal({"150,00", "120,00"}, {righe(1)(8), righe(2)(8)})
        Assert.Equal("Cassa", righe(1)(5))
        ' The totals include the earlier balance: Dare 100 + 50 = 150, Avere 30.
        Assert.Equal({"Totale", "150,00", "30,00"}, {righe(4)(2), righe(4)(6), righe(4)(7)})
        Assert.Equal({"Saldo", "120,00"}, {righe(5)(2), righe(5)(6)})

        ' A ledger that ends in credit shows its balance as a positive figure under Avere.
        Conn.Execute("insert into contregistrazioni (id, dataregistrazione, Note) values (4, '2026-03-10', 'reg 4')")
        Conn.Execute("insert into contregistrazionidett (idregistrazione, codice, sottoconto, ImportoDare, ImportoAvere) values (4, '0201001', 0, 0, 30)")
        Dim saldo = Griglia(Sub() Mastrino("0201001", "", "01/01/2026", "31/12/2026")).Last()
        ' An account with only 30 in Avere shows an empty Dare cell and 30,00 under Avere.
        Assert.Equal({"Saldo", "", "30,00"}, {saldo(2), saldo(6), saldo(7)})
    End Sub

    <Fact>
    Public Sub FormFieldsListedAsPlaceholders()
        Dim f As New Form
        f.Controls.Add(New TextBox With {.Name = "Ragione", .Text = "Rossi"})
        f.Controls.Add(New Label With {.Name = "Label1", .Text = "x"})
        Dim righe = Griglia(Sub() ElencoControlliForm(f))
        ' Only the TextBox gives a row, as its name in angle brackets next to its text; the Label
        ' is left out.
        Assert.Equal({"<<Ragione>>", "Rossi"}, righe.Single())
    End Sub
End Class
