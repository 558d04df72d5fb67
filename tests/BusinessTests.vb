Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

''' <summary>
''' Each test works on the database opened by the constructor, which xUnit runs again for every
''' test. Tests that change the parametri row restore it in a Finally and reopen Parametri, so later
''' tests read the defaults again.
''' </summary>
Public Class BusinessTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>
    ''' Runs CalcoloScadenze into a throwaway grid and skips the new-row placeholder. Each row is
    ''' read as the due date in cell 1 and the amount in cell 2 with two decimals. The expected
    ''' strings use a comma, so they depend on a decimal-comma culture.
    ''' </summary>
    Private Shared Function Rate(codice As Integer, data As String, importo As Decimal) As List(Of String)
        Dim g As New DataGridView
        CalcoloScadenze(data, importo, codice, g)
        Return g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(1).Value) & " " & CDec(r.Cells(2).Value).ToString("0.00")).ToList()
    End Function

    <Fact>
    Public Sub InstalmentsByDaysMonthsAndMonthEnds()
        Conn.Execute("delete from pagamento")
        Conn.Execute("insert into pagamento (codice, descrizione, Nrate, Scadenzagg, decorrenza, frequenza, TipoScadenza1) values " &
                     "(1, '30/60/90', 3, 30, 60, 30, 0), (2, '30/60/90 fm', 3, 30, 60, 30, 1), (3, '10 gg + 15', 2, 10, 25, 15, 0)")
        ' 100 split in three gives 33,33 twice, and the rounding remainder 33,34 goes on the last
        ' instalment. The 30-day steps land on the same day of later months.
        Assert.Equal({"10/02/2026 33,33", "10/03/2026 33,33", "10/04/2026 33,34"}, Rate(1, "10/01/2026", 100))
        ' With TipoScadenza1 = 1 each date moves to its month end, so February gives 28/02 in
        ' 2026.
        Assert.Equal({"28/02/2026 33,33", "31/03/2026 33,33", "30/04/2026 33,34"}, Rate(2, "10/01/2026", 100))
        ' Plain day counts: 10/01 plus 10 days is 20/01, and 15 more is 04/02.
        Assert.Equal({"20/01/2026 50,00", "04/02/2026 50,00"}, Rate(3, "10/01/2026", 100))
        ' An unknown payment code yields no rows.
        Assert.Empty(Rate(99, "10/01/2026", 100))
    End Sub

    <Fact>
    Public Sub DocumentTotalWithAndWithoutVatIncludedPrices()
        Conn.Execute("delete from tab_iva")
        Conn.Execute("insert into tab_iva (codice, descrizione, Aliquota) values (22, 'Iva 22%', 22)")
        Assert.Equal(22.0F, CercaCodiceIva(22))
        ' A code missing from tab_iva gives a rate of 0.
        Assert.Equal(0.0F, CercaCodiceIva(5))
        Conn.Execute("insert into fatturedati (nfattura_completo) values ('13/C')")
        Dim doc As Long = CLng(Database.Valore("select max(idnumber) from fatturedati"))
        Conn.Execute("insert into fatturearticoli (numrecdati, `Quantità`, prezzo_unitario, sconto1, aliquota) values (" & doc & ", 2, 12.20, 0, 22), (" & doc & ", 1, 24.40, 50, 22)")
        ' Prices with VAT: 20 + 10 taxable and 6,60 VAT.
        Assert.Equal(36.6D, Math.Round(RicalcolaTotaledocumento(doc), 2))
        ' With the flag set, prices count as net: 24,40 + 12,20 = 36,60 taxable, plus 22% VAT of
        ' 8,052, gives 44,652, rounded to 44,65.
        Conn.Execute("update parametri set TRATTAMENTOIVAADEBITO=1")
        ' Parametri is reopened so the code reads the changed flag; 3, 3 are the ADO static cursor
        ' and optimistic lock.
        Parametri.Open("select * from parametri", Conn, 3, 3)
        Try
            Assert.Equal(44.65D, Math.Round(RicalcolaTotaledocumento(doc), 2))
        Finally
            Conn.Execute("update parametri set TRATTAMENTOIVAADEBITO=0")
            Parametri.Open("select * from parametri", Conn, 3, 3)
        End Try
    End Sub

    <Fact>
    Public Sub DiscountedLinePriceAndPurchaseVatCode()
        Conn.Execute("insert into ordinidett (`Quantità`, prezzo_unitario, Sconto1, Sconto2) values (3, 10, 10, 5)")
        ' Discounts apply in cascade: 3 x 10 = 30, less 10% is 27, less 5% is 25,65.
        Assert.Equal(25.65D, PrezzoTotaleScontato("ordinidett", CLng(Database.Valore("select max(idpos) from ordinidett"))))
        Assert.Equal(22.0, codiceivaCarico_func(22, 0))
        ' A nonzero second argument replaces the first code, so 22 with 10 gives 10.
        Assert.Equal(10.0, codiceivaCarico_func(22, 10))
    End Sub

    <Fact>
    Public Sub FifoAndAverageCostFromTheNewestLoads()
        Conn.Execute("insert into magazz (codice, esistenza1, esistenza2, esistenza3, costo, costomedioiniziale, giacenzainiziale1, giacenzainiziale2, giacenzainiziale3) values ('J13', 10, 0, 0, 9, 1, 20, 0, 0)")
        Dim art As Long = CLng(Database.Valore("select max(id) from magazz"))
        Conn.Execute("insert into storico (idarticolo, tipomov, segno, data, quantita, costou) values (" & art & ", 2, 1, '2026-01-01', 5, 2), (" & art & ", 2, 1, '2026-02-01', 5, 3), (" & art & ", 2, 1, '2026-03-01', 4, 4)")
        ' Stock 10 is covered by 4 at 4, 5 at 3 and 1 at 2: the oldest 3 cost 1 x 2 + 2 x 3.
        Assert.Equal(2.6667D, Math.Round(CostoFifo(art, 3, "15/12/2026"), 4))
        ' The newest 6 loaded: 4 x 4 + 2 x 3; past the 14 loaded, 6 more at the initial cost 1: 47 / 20.
        Assert.Equal(3.6667D, Math.Round(CostoMedioFifo(art, 6, 0, "15/12/2026"), 4))
        ' Twenty units use up all 14 loaded, and 47 / 20 is exactly 2,35, so this value needs no
        ' rounding.
        Assert.Equal(2.35D, CostoMedioFifo(art, 20, 0, "15/12/2026"))
    End Sub

    <Fact>
    Public Sub ItemIntoThePendingSupplierOrderAndAFreeBarcode()
        Conn.Execute("insert into clienti (ragione, ModPag) values ('Fornitore J14', 3)")
        Dim forn As Long = CLng(Database.Valore("select max(codice) from clienti"))
        Conn.Execute("insert into magazz (codice, descrizione, codfornitore, costo, Scortamassima, esistenza1, um1) values ('J14', 'Articolo J14', " & forn & ", 4.5, 0, 12, 'PZ')")
        Dim art As Long = CLng(Database.Valore("select max(id) from magazz"))
        Conn.Execute("insert into storico (idarticolo, tipomov, data, quantita) values (" & art & ", 2, '2026-05-01', 7)")
        ' The same item in an earlier order keeps its line.
        Conn.Execute("insert into ordinidett (IdOrdine, codice, `Quantità`) values (-7, 'J14', 99)")
        ' With Scortamassima 0 the quantity ordered matches the 7 of the item's load.
        Assert.EndsWith("Quantità: 7", InserisciinDaOrdinare(art))
        Conn.Execute("update magazz set Scortamassima=50 where id=" & art)
        ' With Scortamassima 50 and stock 12 the quantity is 50 - 12 = 38. The pending order is
        ' numbered with the supplier code negated.
        Assert.Equal("Articolo inserito nell'ordine n. -" & forn & " del fornitore Fornitore J14 - Quantità: 38", InserisciinDaOrdinare(art))
        ' A single pending order exists for the supplier, and it carries the supplier's payment
        ' mode 3.
        Assert.Equal(1L, CLng(Database.Valore("select count(*) from ordini where tipo=1 and numero=-" & forn & " and codcli=" & forn & " and CondPagamento=3")))
        Conn.Execute("update parametri set Ragionesoc='CLIENTEDEMO srl'")
        Parametri.Open("select * from parametri", Conn, 3, 3)
        Try
            Assert.EndsWith("Quantità: 1", InserisciinDaOrdinare(art))
        Finally
            Conn.Execute("update parametri set Ragionesoc='Ditta Prova'")
            Parametri.Open("select * from parametri", Conn, 3, 3)
        End Try
        InserisciinDaOrdinare(art)
        Dim ordine As Long = CLng(Database.Valore("select id from ordini where numero=-" & forn))
        ' After four calls the order still has one line for the item, holding the last quantity 38
        ' and the item's cost 4,5. The calls therefore update that line rather than adding new
        ' ones.
        Assert.Equal("1 38.0000 4.5000", Database.Valore("select concat(count(*), ' ', max(`Quantità`), ' ', max(prezzo_unitario)) from ordinidett where codice='J14' and IdOrdine=" & ordine))
        Assert.Equal("99.0000", Database.Valore("select group_concat(`Quantità`) from ordinidett where codice='J14' and IdOrdine=-7"))

        Dim codice As String = PrimoCodiceaBarredisponibile()
        Assert.Matches("^[0-9]{13}$", codice)
        ' The free code is 13 digits, and its last digit is the check digit CheckBar computes from
        ' the first 12.
        Assert.Equal(CheckBar(codice.Substring(0, 12)), codice.Substring(12))
    End Sub
End Class
