Imports ADODB
Imports System.Runtime
Imports System.Drawing.Printing
Imports System.Management

Partial Module Module1


    ''' <summary>
    ''' Format strings for amounts in this file: SFormato for line, document and ledger totals,
    ''' SFormatop for invoice unit prices, and SFormatoC for price and cost in the unload list.
    ''' </summary>
    Public SFormato, SFormatop As String, SFormatoC As String
    ''' <summary>
    ''' Year text that Mastrino uses to fill in an empty or invalid date range with the first and
    ''' last day of that year.
    ''' </summary>
    Public MyAnnoContabile As String
    ''' <summary>
    ''' Number of decimal places passed to Arrot when line totals are computed.
    ''' </summary>
    Public NDecL As Decimal
    ''' <summary>
    ''' Untyped. When it is not empty, Mastrino adds a colore filter to the opening-balance sum
    ''' only, not to the movement query.
    ''' </summary>
    Public Colore

    ''' <summary>
    ''' Lists the unload movements of one article, newest first, in a modal FrmElenco grid; a
    ''' non-zero idcliente limits the list to that client. Between rows of different years it
    ''' inserts a row with that year's quantity sum and a blank row, and one more sum row closes the
    ''' list.
    ''' </summary>
    Sub VisualizzaElencoScarichi(idarticolo As Long, Optional idcliente As Long = 0)
        Dim Rst As ADODB.Recordset = New ADODB.Recordset, Rst1 As ADODB.Recordset = New ADODB.Recordset
        Dim FRisultati As New FrmElenco
        Dim S As String
        ' storico.tipomov is cast to an unsigned number so it can match causalimovimenti.id. Only
        ' causals with tipomovimento 'S' are kept, and the bare TIPOVENDITA condition keeps rows
        ' where that column is true or non-zero.
        S = "SELECT Storico.*, clienti.ragione  from (storico"
        S = S & " left join clienti on storico.codclifor = clienti.codice) "
        S = S & " left join causalimovimenti on CAST(storico.tipomov AS UNSIGNED)=causalimovimenti.id "
        S = S & "  where causalimovimenti.tipomovimento='S'"
        S = S & " and TIPOVENDITA "
        If idcliente <> 0 Then
            S = S & " and storico.codclifor= " & idcliente
        End If
        S = S & " and storico.idarticolo= " & idarticolo
        S = S & " order by storico.data desc,storico.IDNUM DESC"
        RST.Open(S, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' On a freshly opened recordset, BOF means no rows, so the sub returns before the form is
        ' shown.
        If RST.BOF Then
            Exit Sub
        End If
        RST.MoveFirst()
        ' The title takes codice and Descrizione from the first storico row.
        FRisultati.Text = "Elenco scarichi - " & RST!codice & " " & RST!Descrizione
        FRisultati.Flag = "IdNumberFattura"
        With FRisultati.griglia
            ' Rows and columns are cleared so the grid is rebuilt from scratch on each call.
            .Rows.Clear()
            .RowCount = 0
            .ColumnCount = 0
            .Columns.Add("id", "id")
            .Columns.Add("IdNumberFattura", "IdNumberFattura")
            .Columns.Add("data", "Data")
            .Columns.Add("tipodocumento", "Tipo documento")
            .Columns.Add("data doc.", "Data doc.")
            .Columns.Add("Num. doc.", "Num. doc.")
            .Columns.Add("quantità", "Quantità")
            .Columns.Add("quantità2", "Quantità 2°")
            .Columns.Add("prezzo", "Prezzo")
            .Columns.Add("costo", "Costo")
            .Columns.Add("cliente", "Cliente")
            .Columns.Add("note", "Note")
            .Columns.Add("numero seriale", "Numero seriale")
            .Columns.Add("lotto", "Lotto")
            .Columns.Add("operatore", "Operatore")
            .Columns.Add("magazzino", "Magazzino")


            ' id and IdNumberFattura are filled for every data row but kept hidden.
            .Columns("id").Visible = False
            .Columns("IdNumberFattura").Visible = False


            Dim TotQuantita As Decimal
            Dim r As Integer
            TotQuantita = 0
            r = -1
            Do Until RST.EOF
                Dim Myanno As Integer
                r = r + 1
                .Rows.Add()
                ' Myanno is read before MoveNext, so the check below compares this row's year with
                ' the next row's year.
                Myanno = Year(RST!data)
                .Item("id", r).Value = RST!idnum
                .Item("IdNumberFattura", r).Value = RST!IdNumberFattura
                .Item("data", r).Value = NullotoVuoto(RST!data)
                .Item("tipodocumento", r).Value = NullotoVuoto(RST!tipodocumento)
                .Item("data doc.", r).Value = NullotoVuoto(RST!DataDoc)
                .Item("Num. doc.", r).Value = RST!numerodoc
                .Item("quantità", r).Value = RST!quantita
                .Item("quantità2", r).Value = RST!quantita2
                ' The raw quantita value is summed; subtotal rows carry only this number, in the
                ' quantità column.
                TotQuantita = TotQuantita + RST!quantita
                .Item("prezzo", r).Value = Format(RST!prezzou, SFormatoC)
                .Item("costo", r).Value = Format(Nulloto0(RST!costou), SFormatoC)
                .Item("cliente", r).Value = NullotoVuoto(RST!ragione)
                .Item("note", r).Value = NullotoVuoto(RST!Note)
                .Item("numero seriale", r).Value = NullotoVuoto(RST!NumeroSeriale)
                .Item("lotto", r).Value = NullotoVuoto(RST!lotto)
                .Item("operatore", r).Value = NullotoVuoto(RST!operatore)
                .Item("magazzino", r).Value = NullotoVuoto(RST!magazzino)
                RST.MoveNext()
                If Not RST.EOF Then
                    ' Example: quantities 3 and 2 in one year, then 4 in an earlier year. After
                    ' the second row, a row with 5 in quantità and a blank row are added and the
                    ' sum resets; the closing row then shows 4.
                    If Myanno <> Year(RST!data) Then
                        r = r + 1
                        .Rows.Add()
                        .Item("quantità", r).Value = TotQuantita
                        r = r + 1
                        .Rows.Add()
                        TotQuantita = 0
                    End If
                End If
            Loop
            ' The closing row holds the sum of the last year group, not of the whole list.
            r = r + 1
            .Rows.Add()
            .Item("quantità", r).Value = TotQuantita
        End With
        FRisultati.ShowDialog()
        FRisultati.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the lines of one document in a read-only modal grid, with each line's discounted total
    ''' and a closing row holding the document total.
    ''' </summary>
    Sub VisualizzaDettaglioFattura(idfattura As Long)
        Dim RST As ADODB.Recordset = New ADODB.Recordset, Rst1 As ADODB.Recordset = New ADODB.Recordset
        Dim FRisultati As New FrmElenco
        FRisultati.Flag = "DaDettaglioFattura"
        Rst1.Open("select * from fatturedati where idnumber=" & idfattura, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' A missing header row ends the sub before the form is shown.
        If Rst1.BOF Then
            Exit Sub
        End If
        ' The title uses the header's full number and its document date in short date format; the
        ' header recordset is closed before the lines are read.
        FRisultati.Text = "Documento n. " & Rst1!nfattura_completo & " del " & Format(Rst1!datadoc, "d")
        Rst1.Close()
        With FRisultati.griglia
            ' Rows grow to fit wrapped text, so long descriptions show in full.
            FRisultati.griglia.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            FRisultati.griglia.RowTemplate.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .Rows.Clear()
            .ColumnCount = 0
            .Columns.Add("idnum", "idnum")
            .Columns.Add("codice", "codice")
            .Columns.Add("Descrizione", "Descrizione")
            .Columns.Add("UM", "UM")
            .Columns.Add("Quantità", "Quantità")
            .Columns.Add("Quantità2", "Quantità 2°")
            .Columns.Add("prezzo_unitario", "Prezzo U.")
            .Columns.Add("Sconto1", "Sconto 1")
            .Columns.Add("Sconto2", "Sconto 2")
            .Columns.Add("Prezzo tot.", "Prezzo tot.")
            .Columns.Add("aliquota", "Iva")
            .Columns("idnum").Visible = False
        End With
        With FRisultati.griglia
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .Columns("Prezzo tot.").ReadOnly = True
        End With

        Dim S As String

        S = "select fatturearticoli.* from (Fatturearticoli inner join fatturedati "
        S = S & " on fatturearticoli.numrecdati=fatturedati.idnumber) "

        S = S & " where fatturedati.idnumber=" & idfattura
        S = S & " order by fatturearticoli.idnum"
        RST.Open(S, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        FRisultati.IdFattura = idfattura
        Dim iriga As Integer
        iriga = -1
        Dim TotPrezzoDoc As Decimal = 0
        With RST
            Do While Not .EOF

                Dim myqta As Single
                iriga = iriga + 1
                FRisultati.griglia.Rows.Add()

                FRisultati.griglia.Item("idnum", iriga).Value = !idnum
                FRisultati.griglia.Item("codice", iriga).Value = !codice
                FRisultati.griglia.Item("Descrizione", iriga).Value = !Descrizione
                FRisultati.griglia.Item("UM", iriga).Value = !UM
                FRisultati.griglia.Item("Quantità", iriga).Value = !Quantità
                FRisultati.griglia.Item("Quantità2", iriga).Value = !Quantità2
                FRisultati.griglia.Item("prezzo_unitario", iriga).Value = Format(!prezzo_unitario, SFormatop)
                FRisultati.griglia.Item("Sconto1", iriga).Value = zerotoVuoto(!sconto1)
                FRisultati.griglia.Item("Sconto2", iriga).Value = zerotoVuoto(!sconto2)
                ' The quantity used for the total is Quantità2 when it is non-zero, otherwise
                ' Quantità; nulls count as 0.
                myqta = Nulloto0(!Quantità)
                If Nulloto0(![Quantità2]) <> 0 Then
                    myqta = Nulloto0(!Quantità2)
                End If
                FRisultati.griglia.Item("aliquota", iriga).Value = !aliquota

                Dim PrezzoTot As Single
                ' Quantity times unit price, less both percentage discounts in cascade, less the
                ' flat ScontoValore, then passed to Arrot with NDecL. Example: 2 x 10 with 10% and
                ' 5% gives 17.1, and a ScontoValore of 1 brings it to 16.1. The result is held as
                ' a Single and added to the Decimal document total.
                PrezzoTot = Arrot(myqta * CSng(Nulloto0(![prezzo_unitario])) * (1 - Nulloto0(!sconto1) / 100) * (1 - Nulloto0(!sconto2) / 100) - Nulloto0(!ScontoValore), NDecL, 0)
                TotPrezzoDoc = TotPrezzoDoc + PrezzoTot
                FRisultati.griglia.Item("Prezzo tot.", iriga).Value = Format(PrezzoTot, SFormato)

                .MoveNext()

            Loop

        End With
        ' The total row fills only the Prezzo tot. column.
        iriga = iriga + 1
        FRisultati.griglia.Rows.Add()

        FRisultati.griglia.Item("Prezzo tot.", iriga).Value = Format(TotPrezzoDoc, SFormato)
        RST.Close()
        FRisultati.ShowDialog()
        FRisultati.Dispose()


    End Sub
    ''' <summary>
    ''' Discounted total of one row, picked by idpos, from the table the caller names. Unlike the
    ''' document detail, it uses Quantità only and subtracts no ScontoValore; a missing row gives 0.
    ''' </summary>
    Public Function PrezzoTotaleScontato(MyTabella As String, idd As Long) As Decimal
        Dim Prz As Decimal
        Dim RST As ADODB.Recordset = New ADODB.Recordset
        RST.Open("Select * from " & MyTabella & " where idpos=" & idd, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not RST.BOF Then
            Prz = Arrot(Nulloto0(RST!Quantità) * Nulloto0(RST!prezzo_unitario) * (1 - Nulloto0(RST!sconto1) / 100) * (1 - Nulloto0(RST!sconto2) / 100), NDecL, 0)
        Else
            Prz = 0
        End If
        RST.Close()
        Return Prz
    End Function
    ''' <summary>
    ''' Ledger statement in a modal grid: an optional opening balance, then each registration in the
    ''' date range as a header row followed by its matching detail lines with a running balance,
    ''' then Totale and Saldo rows. codice filters by prefix and sottoconto by exact number; dates
    ''' are read as day/month/year text.
    ''' </summary>
    Public Sub Mastrino(codice As String, sottoconto As String, dalladata As String, alladata As String)
        Dim RST As ADODB.Recordset = New ADODB.Recordset
        Dim RSTx As ADODB.Recordset = New ADODB.Recordset
        Dim RSTy As ADODB.Recordset = New ADODB.Recordset
        Dim RSTcli As ADODB.Recordset = New ADODB.Recordset
        Dim S As String
        Dim FRisultati As New FrmElenco
        FRisultati.Flag = "contregistrazione"
        With FRisultati.griglia
            .Rows.Clear()
            ' Twelve columns: 0 holds the hidden registration id, 1 to 9 get headers, and 10 and
            ' 11 receive the user name and idprovenienza without a header.
            .ColumnCount = 12
            .RowCount = 0
            .Columns.Item(1).HeaderText = "Data"
            .Columns.Item(2).HeaderText = "Causale"
            .Columns.Item(3).HeaderText = "Data doc."
            .Columns.Item(4).HeaderText = "Num. doc."
            .Columns.Item(5).HeaderText = "Conto"
            .Columns.Item(6).HeaderText = "Dare"
            .Columns.Item(7).HeaderText = "Avere"
            .Columns.Item(8).HeaderText = "Saldo prog."
            .Columns.Item(9).HeaderText = "Note"
            .Columns.Item(0).Visible = False
            .Columns.Item(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns.Item(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns.Item(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            Dim A As Integer = -1
            Dim Tot1, Tot2 As Decimal
            Tot1 = 0
            Tot2 = 0
            ' The opening-balance row is added only when dalladata is a valid date.
            If IsDate(dalladata) Then
                A = A + 1
                .Rows.Add()
                ' Sums dare minus avere over all detail lines dated strictly before dalladata,
                ' with the same account filters; 1=1 lets every filter start with and.
                S = "Select SUM(IMPORTOdare-importoavere) as Timp from Contregistrazionidett left join contregistrazionI on contregistrazionI.id=contregistrazionIdett.idregistrazione where 1=1 "
                S = S & " and dataregistrazione<str_to_date('" & Rp(dalladata) & "','%d/%m/%Y') "
                If codice <> "" Then
                    S = S & " and codice like '" & Rp(codice) & "%'"
                End If
                If sottoconto <> "" Then
                    S = S & " and sottoconto=" & Val(sottoconto)
                End If
                If Colore <> "" Then
                    S = S & " and colore='" & Colore & "'"
                End If

                RSTx.Open(S, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                Dim totsaldo As Decimal
                totsaldo = Nulloto0(RSTx!timp)
                .Item(2, A).Value = "Saldo precedente"
                ' A zero or positive sum goes to Dare and starts Tot1; a negative sum goes to
                ' Avere as its absolute value and starts Tot2. For -150, Avere shows 150 and Tot2
                ' is 150.
                If totsaldo >= 0 Then
                    .Item(6, A).Value = Format(totsaldo, SFormato)
                    Tot1 = Tot1 + totsaldo
                    Tot2 = 0
                Else
                    .Item(7, A).Value = Format(Math.Abs(totsaldo), SFormato)
                    Tot2 = Tot2 + Math.Abs(totsaldo)
                    Tot1 = 0
                End If

            End If

            Dim primo As Boolean
            primo = True

            S = "Select Contregistrazioni.id as idContregistrazioni,Contregistrazioni.*,contcausali.descrizione as contcausalidescrizione from Contregistrazioni "
            S = S + " left join contcausali on contcausali.id=contregistrazioni.idcausale "
            S = S + " where true "
            If codice <> "" Then
                ' A registration is listed when at least one of its detail lines matches the code
                ' prefix or the sottoconto.
                S = S + " and Contregistrazioni.id in (select idregistrazione from Contregistrazionidett where codice like '" & Rp(codice) & "%')"
            End If

            ' Here sottoconto adds a filter only when CdblX gives a non-zero value, while the
            ' opening-balance and detail queries test for non-empty text and use Val.
            If CdblX(sottoconto) <> 0 Then
                S = S + " and Contregistrazioni.id in (select idregistrazione from Contregistrazionidett where sottoconto=" & CdblX(sottoconto) & ")"
            End If
            If IsDate(dalladata) Then
                S = S & " and dataregistrazione>=str_to_date('" & Rp(dalladata) & "','%d/%m/%Y') "
            Else
                ' Without a valid start or end date, the range falls back to the first or last day
                ' of the year in MyAnnoContabile.
                dalladata = "01/01/" & MyAnnoContabile
                S = S & " and dataregistrazione>=str_to_date('" & dalladata & "','%d/%m/%Y')  "
            End If

            If IsDate(alladata) Then
                S = S & " and dataregistrazione<=str_to_date('" & Rp(alladata) & "','%d/%m/%Y') "
            Else
                alladata = "31/12/" & MyAnnoContabile
                S = S & " and dataregistrazione<=str_to_date('" & alladata & "','%d/%m/%Y') "
            End If
            ' Ordering by date, then id, keeps the running balance in registration order.
            S = S & " order by dataregistrazione,contregistrazioni.id"
            RST.Open(S, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            Do Until RST.EOF
                A = A + 1
                .Rows.Add()
                If primo Then
                    .Item(0, A).Value = RST!idcontregistrazioni
                Else
                    .Item(0, A).Value = RST.Fields("[contregistrazioni.id]").Value
                End If

                .Item(1, A).Value = Format(RST!dataregistrazione, "d")
                .Item(2, A).Value = RST!contcausalidescrizione
                .Item(3, A).Value = NullotoVuoto(RST!datadocumento)
                .Item(4, A).Value = NullotoVuoto(RST!numerodocumento)
                .Item(9, A).Value = Trim(NullotoVuoto(RST!Note))
                .Item(10, A).Value = NullotoVuoto(RST!NomeUtente)
                .Item(11, A).Value = NullotoVuoto(RST!idprovenienza)

                ' x keeps the header row and A steps back one, so the first detail line is written
                ' onto the header row and only later lines add rows. With the header at row 4, A
                ' becomes 3; the first line brings it back to 4 and adds nothing, and the second
                ' brings it to 5 with a new row.
                Dim x As Integer
                x = A
                A = A - 1
                ' Detail lines are filtered again by codice and sottoconto, so only the matching
                ' lines of the registration are shown. The alias reads the detail table's own
                ' sottoconto even though the select also joins contpiano.
                S = "Select *,Contregistrazionidett.sottoconto as Contregistrazionidettsottoconto from Contregistrazionidett left join contpiano on contpiano.codice=contregistrazionidett.codice where 1=1 "

                If primo Then
                    S = S & " and idregistrazione=" & RST!idcontregistrazioni
                Else
                    S = S & " and idregistrazione=" & RST.Fields("[contregistrazioni.id]").Value
                End If

                If codice <> "" Then
                    S = S & " and Contregistrazionidett.codice like '" & Rp(codice) & "%'"
                End If
                If sottoconto <> "" Then
                    S = S & " and Contregistrazionidett.sottoconto=" & Val(sottoconto)
                End If

                RSTy.Open(S, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

                Do Until RSTy.EOF
                    A = A + 1
                    If x <> A Then
                        .Rows.Add()
                    End If
                    If primo Then
                        .Item(0, A).Value = RST!idcontregistrazioni
                    Else
                        .Item(0, A).Value = RST.Fields("[contregistrazioni.id]").Value
                    End If
                    ' Conto shows the plan description, replaced by the client's ragione when a
                    ' client's codice equals the line's sottoconto; a null sottoconto is looked up
                    ' as 0.
                    .Item(5, A).Value = NullotoVuoto(RSTy!Descrizione)

                    ' One client lookup per line; the recordset is closed at the end of each pass
                    ' so it can be reopened for the next line.
                    RSTcli.Open("select * from clienti where codice=" & Nulloto0(RSTy!ContregistrazionidettSottoconto), Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If Not RSTcli.BOF Then
                        .Item(5, A).Value = RSTcli!ragione
                    End If


                    ' Zero amounts leave the cell empty.
                    If RSTy!ImportoDare <> 0 Then .Item(6, A).Value = Format(RSTy!ImportoDare, SFormato)
                    If RSTy!ImportoAvere <> 0 Then .Item(7, A).Value = Format(RSTy!ImportoAvere, SFormato)

                    ' Running balance: with Tot1 at 100 from the opening balance, a dare of 50
                    ' shows 150, and a following avere of 30 shows 120.
                    Tot1 = Tot1 + RSTy!ImportoDare
                    Tot2 = Tot2 + RSTy!ImportoAvere
                    .Item(8, A).Value = Format(Tot1 - Tot2, SFormato)

                    RSTcli.Close()
                    RSTy.MoveNext()
                Loop
                RSTy.Close()

                RST.MoveNext()
            Loop

            RST.Close()

            ' One blank row, then Totale with both column sums, then Saldo.
            A = A + 1
            .Rows.Add()
            A = A + 1
            .Rows.Add()
            .Item(2, A).Value = "Totale"
            .Item(6, A).Value = Format(Tot1, SFormato)
            .Item(7, A).Value = Format(Tot2, SFormato)
            A = A + 1
            .Rows.Add()
            .Item(2, A).Value = "Saldo"
            ' Saldo shows the difference on the larger side; equal totals put a formatted zero in
            ' Avere.
            If Tot1 > Tot2 Then
                .Item(6, A).Value = Format(Tot1 - Tot2, SFormato)
            Else
                .Item(7, A).Value = Format(Tot2 - Tot1, SFormato)
            End If
        End With
        FRisultati.ShowDialog()
        FRisultati.Dispose()


    End Sub



End Module
