Imports ADODB
Imports System.Collections.Generic
Imports System.Data.OleDb

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient 'tramite nuget
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Security.Cryptography

Partial Module Module1

''' <summary>
''' Passed as the second argument of Arrot when RicalcolaTotaledocumento rounds each unit price.
''' </summary>
Public NDec As Decimal

  ''' <summary>
  ''' One stock lot, a quantity at a unit cost. CostoFifo collects these from the newest load to the
  ''' oldest.
  ''' </summary>
  Public Structure Quantitacosto
    Public Quantita As Single
    Public Costo As Decimal
  End Structure

  ''' <summary>
  ''' Lists the contpiano accounts whose code starts with the control's text or whose description
  ''' contains it. Picking a row in FrmListaGen writes the code back into Controllo.
  ''' </summary>
  Public Sub TabellaCodiceConto(ByVal Controllo As Control)
    Dim Conto As ADODB.Recordset
    Dim strSql As String
    Dim NomeTabella As String
    Dim NomeCampo As String

    Dim f As RalmeRo.FrmListaGen
    f = New FrmListaGen

    ' Must be set before ShowDialog, because FrmListaGen writes the chosen code into ActControl.
    ActControl = Controllo
    Conto = New ADODB.Recordset

    NomeCampo = "codice"
    NomeTabella = "contpiano"

    strSql = "select * from " & NomeTabella & " where "
    ' The two ? placeholders are bound in the order the parameters are appended below. An empty
    ' text gives the patterns "%" and "%%", which match every account.
    strSql = strSql & "   (codice like ? or descrizione like ?) "
    strSql = strSql & " order by " & NomeCampo

    Dim CodicePattern As String = Controllo.Text & "%"
    Dim DescrizionePattern As String = "%" & Controllo.Text & "%"
    Dim Comando As New ADODB.Command
    Comando.ActiveConnection = Conn
    Comando.CommandText = strSql
    Comando.CommandType = CommandTypeEnum.adCmdText
    Comando.Parameters.Append(Comando.CreateParameter("codice", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, CodicePattern.Length), CodicePattern))
    Comando.Parameters.Append(Comando.CreateParameter("descrizione", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, DescrizionePattern.Length), DescrizionePattern))
    Conto.Open(Comando, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

    f.Text = "Elenco voci"
    f.Lista.ColumnCount = 2
    f.Lista.RowCount = 0
    f.Lista.Columns.Item(0).HeaderText = "Codice"
    f.Lista.Columns.Item(1).HeaderText = "Descrizione"
    f.Lista.Columns.Item(0).Width = 100
    f.Lista.Columns.Item(1).Width = FrmListaGen.Lista.Width
    f.Lista.Columns.Item(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
    f.Lista.Columns.Item(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

    Dim idx As Short
    idx = -1
    Do While Conto.EOF = False
      idx = idx + 1
      f.Lista.Rows.Add()
      f.Lista(0, idx).Value = Conto.Fields("Codice").Value
      f.Lista(1, idx).Value = Conto.Fields("descrizione").Value

      ' Seven-character codes are coloured by their trailing zeros: "0100000" turns pink,
      ' "0102000" turns yellow, and "0102003" keeps the default colour.
      If (Conto.Fields("codice").Value.ToString().Substring(2) = "00000") Then
        f.Lista.Rows(idx).DefaultCellStyle.BackColor = Color.FromArgb(255, 128, 255)
      ElseIf (Conto.Fields("codice").Value.ToString().Substring(4) = "000") Then
        f.Lista.Rows(idx).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 128)
      End If
      Conto.MoveNext()
    Loop
    ' With no matching account the dialog is not shown and the control's text stays as typed.
    If idx > -1 Then
      f.Lista.RowCount = idx + 1
      f.ShowDialog()
    End If
  End Sub


  ''' <summary>
  ''' Rebuilds a document's total from its fatturearticoli rows: the net amount per row, the VAT on
  ''' it, and net plus VAT as the result.
  ''' </summary>
  Function RicalcolaTotaledocumento(idnumber As Long) As Decimal
    Dim ImponibileRiga As Single
    Dim ImponibileRigaLordo As Single
    Dim ImponibileTotale As Single
    Dim ImponibileTotaleLordo As Single
    Dim Impcontabile As Single
    Dim ivariga As Integer
    Dim impostatot As Single
    Dim PrezzoTotale As Single
    Dim TotaleDoc As Single
    Dim netto As Single
    Dim ARTICOLI As ADODB.Recordset
    Dim prz As Double
    ARTICOLI = New ADODB.Recordset
    ARTICOLI.Open("select * from fatturearticoli where numrecdati=" & idnumber, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

    Dim i As Integer
    Dim elencoiva(10) As Single

    ImponibileTotale = 0
    ImponibileTotaleLordo = 0
    Dim ivatotimponibile As Single

    Dim numaliq As Integer
    numaliq = 0
    Dim valori(10) As Single

    With ARTICOLI
      While Not .EOF
        Dim x As Integer

        ivariga = Nulloto0(.Fields("aliquota").Value)
        Impcontabile = .Fields("prezzo_unitario").Value
        ' A zero price skips the rate lookup, so the row adds no VAT.
        If Impcontabile <> 0 Then
          impostatot = CercaCodiceIva(ivariga)
        Else
          impostatot = 0
        End If

        ' With TRATTAMENTOIVAADEBITO set, the price is taken as net. Otherwise the VAT is removed
        ' first: 122 at 22% becomes 100, and discounts of 10 and 5 then give 100 × 0.90 × 0.95 =
        ' 85.5.
        If Parametri.Fields("TRATTAMENTOIVAADEBITO").Value Then
          netto = Impcontabile * (1 - (Nulloto0(.Fields("sconto1").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto2").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto3").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto4").Value) / 100))
        Else
          netto = Impcontabile / (1 + (impostatot / 100)) * (1 - (Nulloto0(.Fields("sconto1").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto2").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto3").Value) / 100)) * (1 - (Nulloto0(.Fields("sconto4").Value) / 100))
        End If
        ' A zero quantity counts as one unit.
        If .Fields("Quantità").Value <> 0 Then
          ImponibileRiga = .Fields("Quantità").Value * netto
          ImponibileRigaLordo = .Fields("Quantità").Value * netto * (1 + impostatot / 100)
        Else
          ImponibileRiga = netto
          ImponibileRigaLordo = netto * (1 + impostatot / 100)
        End If

        ImponibileTotale = ImponibileTotale + ImponibileRiga
        ImponibileTotaleLordo = ImponibileTotaleLordo + ImponibileRigaLordo

        ' Net amounts are summed per VAT code in elencoiva and valori, from index 1 up to numaliq.
        ' Zero rows are left out.
        If ImponibileRiga <> 0 Then
          Dim esco As Boolean
          esco = False

          For x = 1 To numaliq
            If .Fields("aliquota").Value = elencoiva(x) Then
              valori(x) = valori(x) + ImponibileRiga
              esco = True
              Exit For
            End If
          Next
          If esco = False Then
            numaliq = numaliq + 1
            elencoiva(numaliq) = ivariga
            valori(numaliq) = ImponibileRiga
          End If
        End If
        prz = Arrot(.Fields("prezzo_unitario").Value, NDec, 0)
        PrezzoTotale = .Fields("Quantità").Value * prz
        TotaleDoc = TotaleDoc + PrezzoTotale

        .MoveNext()
      End While
    End With
    ARTICOLI.Close()

    Dim ImportoTotale As Decimal

    ' The VAT total is gross minus net. For rows with net 100 at 22% and 50 at 10%, that is 177 -
    ' 150 = 27.
    ivatotimponibile = ImponibileTotaleLordo - ImponibileTotale

    ImponibileTotaleLordo = 0
    ' The sum of valori equals the net total again, since only zero rows were left out. The result
    ' in the example is 150 + 27 = 177.
    For i = 1 To numaliq
      ImponibileTotaleLordo = ImponibileTotaleLordo + valori(i)
    Next

    ImponibileTotale = ImponibileTotaleLordo - ivatotimponibile

    ImportoTotale = ImponibileTotaleLordo + ivatotimponibile

    RicalcolaTotaledocumento = ImportoTotale
  End Function

  ''' <summary>
  ''' Returns the purchase code when it is nonzero, otherwise the sales code. (22, 0) gives 22 and
  ''' (22, 10) gives 10, as a Double boxed in Object.
  ''' </summary>
  Public Function codiceivaCarico_func(ByVal codiceivavendita As Integer, ByVal cod_ivaCarico As Integer) As Object

    Dim ritorno As Double

    ritorno = CdblX(codiceivavendita)

    If CdblX(cod_ivaCarico) <> 0 Then
      ritorno = CdblX(cod_ivaCarico)
    End If

    Return (ritorno)
  End Function

  ''' <summary>
  ''' Sends a Jet connection string for NomeArchivio and the query to the service page as escaped
  ''' URL parameters. Returns the page's reply as text.
  ''' </summary>
  Public Function SqlRemoto(ByVal MyPaginaServizio As String, ByVal NomeArchivio As String, ByVal MyQuery As String) As String
    Dim Stringaconnessione As String = ""

    Stringaconnessione = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & NomeArchivio

    Dim myUri As New System.Uri(MyPaginaServizio & "?pwd=YOUR_PASSWORD&strconn=" & Uri.EscapeDataString(Stringaconnessione) & "&stringasql=" & Uri.EscapeDataString(MyQuery))
    Dim myWebRequest As System.Net.WebRequest = System.Net.WebRequest.Create(myUri)

    ' Get a WebResponse from the WebRequest.
    Dim myWebResponse As System.Net.WebResponse = myWebRequest.GetResponse

    ' Get a stream from the WebResponse.
    Dim myResponseStream As System.IO.Stream = myWebResponse.GetResponseStream

    Dim bytesrcv As Integer = 0
    Dim Numero As Integer = 128
    Dim RcvStr(Numero) As Byte

    bytesrcv = myResponseStream.Read(RcvStr, 0, Numero)
    Dim retStr As New Text.StringBuilder("")
    ' The Decoder keeps state between reads, so a UTF-8 character split across two 128-byte chunks
    ' is still decoded whole.
    Dim decodifica As Text.Decoder = System.Text.Encoding.UTF8.GetDecoder
    Dim caratteri(Numero) As Char

    While (bytesrcv <> 0)
      retStr.Append(caratteri, 0, decodifica.GetChars(RcvStr, 0, bytesrcv, caratteri, 0))
      bytesrcv = myResponseStream.Read(RcvStr, 0, Numero)
    End While
    myResponseStream.Close()
    myWebResponse.Close()

    Return (retStr.ToString)

  End Function

  ''' <summary>
  ''' FIFO unit cost: rebuilds the stock held at Alladata from the newest loads, then averages the
  ''' cost of the oldest Myquantità units of that stock.
  ''' </summary>
  Public Function CostoFifo(ByVal idarticolo As Long, ByVal Myquantità As Single, Optional ByVal Alladata As String = "") As Decimal
    Dim storico As ADODB.Recordset
    Dim articolo As ADODB.Recordset
    Dim quantità As Single
    Dim costoitem As Quantitacosto
    Dim costomedio As Single
    Dim lista As List(Of Quantitacosto)

    Dim i As Integer
    Dim giacenzainiziale As Object
    Dim Rsql As String

    storico = New ADODB.Recordset
    articolo = New ADODB.Recordset


    lista = New List(Of Quantitacosto)

    If Alladata = "" Then
      Alladata = Today.ToShortDateString

    End If
    ' str_to_date below reads Alladata as day/month/year.
    If Not IsDate(Alladata) Then Alladata = ""
    articolo.Open("select * from magazz where id=" & idarticolo, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

    If articolo.BOF Then
      ' did not find the above sku
      CostoFifo = 0
    Else

      'giacenza iniziale
      giacenzainiziale = articolo.Fields("esistenza1").Value + articolo.Fields("esistenza2").Value + articolo.Fields("esistenza3").Value
      ' Adds back the movements after Alladata, undoing them, so giacenzainiziale becomes the
      ' stock at that date.
      storico.Open("select sum(quantita*segno*(-1)) as tot from storico where storico.idarticolo=" & articolo.Fields("ID").Value & " and data > str_to_date('" & Alladata & "','%d/%m/%Y') ", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      giacenzainiziale = giacenzainiziale + Nulloto0(storico.Fields("tot").Value)

      storico.Close()

      Rsql = ""

      Rsql = "select * from storico where idarticolo=" & articolo.Fields("Id").Value & " and tipomov=2 "
      If IsDate(Alladata) Then
        Rsql = Rsql & " and data<=str_to_date('" & Alladata & "','%d/%m/%Y')"
      End If
      If IsDate(articolo.Fields("Datagiacenzainiziale").Value) Then
        Rsql = Rsql & " and data>=str_to_date('" & articolo.Fields("Datagiacenzainiziale").Value & "','%d/%m/%Y')"

      End If


      Rsql = Rsql & "  order by data desc,idnum desc"

      storico.Open(Rsql, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
      quantità = 0
      While Not storico.EOF

        ' Walks loads from newest to oldest until they cover the stock, cutting the last lot
        ' short. With stock 10 and loads 6 at 5 then 8 at 4, the list is 6 at 5 and 4 at 4.
        If storico.Fields("quantita").Value + quantità >= giacenzainiziale Then

          costoitem.Quantita = giacenzainiziale - quantità
          costoitem.Costo = storico.Fields("costou").Value
          lista.Add(costoitem)
          quantità = giacenzainiziale
          Exit While

        End If
        quantità = quantità + storico.Fields("quantita").Value
        costoitem.Quantita = storico.Fields("quantita").Value
        costoitem.Costo = storico.Fields("costou").Value
        lista.Add(costoitem)

        storico.MoveNext()

      End While

      ' Stock not covered by loads is priced at costomedioiniziale. When that is zero, the oldest
      ' listed lot's cost is used, or the article's costo when there are no lots.
      If quantità < giacenzainiziale Then
        costoitem.Quantita = (giacenzainiziale - quantità)

        Dim val As Decimal

        'giacenza iniziale

        val = Nulloto0(articolo.Fields("costomedioiniziale").Value)
        If val = 0 Then
          If lista.Count > 0 Then
            val = lista(lista.Count - 1).Costo
          Else
            val = articolo.Fields("costo").Value
          End If

        End If
        costoitem.Costo = val

        lista.Add(costoitem)
        quantità = giacenzainiziale

      End If

      costomedio = 0
      Dim quantcumul As Single
      quantcumul = 0
      ' Reads the list from its oldest end. In the example, Myquantità 5 takes 4 at 4 and 1 at 5,
      ' so the result is 21 / 5 = 4.2.
      For i = lista.Count - 1 To 0 Step -1

        Dim qit As Single
        qit = lista(i).Quantita

        If (quantcumul + qit > Myquantità) Then
          qit = Myquantità - quantcumul
        End If
        quantcumul += qit
        costomedio += qit * CSng(lista(i).Costo)

        If quantcumul >= Myquantità Then
          Exit For
        End If
      Next i
      ' A zero Myquantità stops the loop with nothing counted, and the article's costo is
      ' returned.
      If quantcumul <> 0 Then
        CostoFifo = costomedio / quantcumul
      Else
        CostoFifo = articolo.Fields("costo").Value
      End If

    End If

  End Function

  ''' <summary>
  ''' Averages the cost of the last MyquantitàIndietro units loaded, newest first. Initial stock at
  ''' costomedioiniziale makes up any shortfall.
  ''' </summary>
  Public Function CostoMedioFifo(ByVal idarticolo As Long, ByVal MyquantitàIndietro As Single, Optional ByVal MyquantitàInAvanti As Single = 0, Optional ByVal Alladata As String = "") As Decimal
    Dim storico As ADODB.Recordset
    Dim articolo As ADODB.Recordset

    Dim Rsql As String

    storico = New ADODB.Recordset
    articolo = New ADODB.Recordset


    If Alladata = "" Then
      Alladata = Today.ToShortDateString

    End If
    If MyquantitàInAvanti = 0 Then MyquantitàInAvanti = MyquantitàIndietro
    articolo.Open("select * from magazz where id=" & idarticolo, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

    If articolo.BOF Then
      ' did not find the above sku
      CostoMedioFifo = 0
    Else

      Rsql = ""

      Rsql = "select * from storico where idarticolo=" & articolo.Fields("Id").Value & " and tipomov=2 "
      If IsDate(Alladata) Then
        Rsql = Rsql & " and data<=str_to_date('" & Alladata & "','%d/%m/%Y')"
      End If
      If IsDate(articolo.Fields("Datagiacenzainiziale").Value) Then
        Rsql = Rsql & " and data>=str_to_date('" & articolo.Fields("Datagiacenzainiziale").Value & "','%d/%m/%Y')"

      End If


      Rsql = Rsql & "  order by data desc,idnum desc"

      storico.Open(Rsql, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

      Dim qit As Single
      Dim quantitacumulata As Single
      Dim totcosti As Decimal
      quantitacumulata = 0
      qit = 0

      While Not storico.EOF
        qit = storico.Fields("quantita").Value

        ' The lot that crosses the target is cut short. For a target of 10 with loads 6 at 5 and 8
        ' at 4, the result is (30 + 16) / 10 = 4.6.
        If quantitacumulata + qit > MyquantitàIndietro Then
          qit = MyquantitàIndietro - quantitacumulata
        End If
        quantitacumulata += qit

        totcosti += qit * storico.Fields("costou").Value

        If quantitacumulata >= MyquantitàIndietro Then
          ' A zero target stops at the first load with nothing counted, and returns 0 instead of
          ' dividing.
          If quantitacumulata > 0 Then
            Return totcosti / quantitacumulata
          Else
            Return 0
          End If

        End If

        storico.MoveNext()

      End While

      ' Reached only when the loads fall short of the target. If initial stock still does not
      ' reach it, the average is taken over what there is.
      qit = articolo.Fields("giacenzainiziale1").Value + articolo.Fields("giacenzainiziale2").Value + articolo.Fields("giacenzainiziale3").Value

      If quantitacumulata + qit > MyquantitàIndietro Then
        qit = MyquantitàIndietro - quantitacumulata
      End If
      quantitacumulata += qit

      totcosti += qit * articolo.Fields("costomedioiniziale").Value
      If quantitacumulata > 0 Then
        Return totcosti / quantitacumulata
      Else
        Return 0
      End If

    End If

  End Function

  ''' <summary>
  ''' Blanks every field that is not auto-increment. Wide strings become "". Numeric types up to
  ''' adCurrency, and adNumeric, become 0. Dates, booleans and other types keep their values.
  ''' </summary>
  Sub RecordVuoto(ByVal vendite As ADODB.Recordset)
    Dim Fld As ADODB.Field
    For Each Fld In vendite.Fields
      With Fld
        If Not Fld.Properties("IsAutoIncrement").Value Then
          If .Type = DataTypeEnum.adVarWChar Then .Value = ""
          If .Type <= DataTypeEnum.adCurrency Or .Type = DataTypeEnum.adNumeric Then .Value = 0
        End If
      End With
    Next
  End Sub

  ''' <summary>
  ''' Returns the ragione of the clienti row with that codice, or "" when there is none.
  ''' </summary>
  Function CodFortoRag(ByVal Codfor As Integer) As String
    Dim Cliente As ADODB.Recordset
    Cliente = New ADODB.Recordset

    Cliente.Open("select * from clienti where codice=" & Codfor, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
    If Not Cliente.BOF Then
      CodFortoRag = Cliente.Fields("ragione").Value
    Else
      CodFortoRag = ""
    End If

    Cliente.Close()
    Cliente = Nothing
  End Function

  ''' <summary>
  ''' Copies the value of the control whose Name matches Campo, ignoring case, into the field. It
  ''' searches nested containers. The primary-key field is never written.
  ''' </summary>
  Public Sub Memorizzacampi(ByVal Campo As ADODB.Field, ByVal controllo2 As Control, ByVal CampoChiavePrimaria As String)

    Dim Controllo As Control
    Dim Nome As String

    For Each Controllo In controllo2.Controls

      If Campo.Name.ToUpper = CampoChiavePrimaria.ToUpper Then
        Exit Sub
      End If
      Nome = UCase(Controllo.Name)

      If Campo.Name.ToUpper = Nome Then

        ' A date field gets DBNull when the text is not a valid date.
        If Campo.Type = DataTypeEnum.adDate Or Campo.Type = DataTypeEnum.adDBTimeStamp Then
          If IsDate(Controllo.Text) = True Then
            Campo.Value = Controllo.Text
          Else
            Campo.Value = DBNull.Value
          End If

        ElseIf Campo.Type = DataTypeEnum.adNumeric Or Campo.Type = DataTypeEnum.adCurrency Or Campo.Type = DataTypeEnum.adDouble _
        Or Campo.Type = DataTypeEnum.adSingle Or Campo.Type = DataTypeEnum.adInteger Or Campo.Type = DataTypeEnum.adSmallInt Then

          Campo.Value = CdblX(Controllo.Text)
        ElseIf Campo.Type = DataTypeEnum.adBoolean Or Campo.Type = DataTypeEnum.adTinyInt Then
          If TypeOf Controllo Is RadioButton Then
            Dim c = DirectCast(Controllo, RadioButton)
            Campo.Value = c.Checked

          Else
            ' For a boolean or tinyint field, the matching control must be a RadioButton or a
            ' CheckBox. Any other control makes DirectCast throw.
            Dim c = DirectCast(Controllo, CheckBox)
            Campo.Value = c.Checked


          End If

        Else
          Campo.Value = Controllo.Text
        End If

        ' Exit For leaves only the current level. After a child container returns, the outer scan
        ' goes on, so a later control with the same name also writes the field and the last one
        ' wins.
        Exit For

      End If
      If Controllo.HasChildren Then
        Call Memorizzacampi(Campo, Controllo, (CampoChiavePrimaria))
      End If
    Next

  End Sub

  ''' <summary>
  ''' Reverse of Memorizzacampi: puts the field's value into the control of the same name, searching
  ''' nested containers.
  ''' </summary>
  Public Sub Visualizzacampi(ByVal Campo As ADODB.Field, ByVal controllo2 As Control)
    Dim c As Control
    Dim Controllo As Control
    Dim Nome As String

    For Each c In controllo2.Controls
      Nome = UCase(c.Name)
      If Campo.Name.ToUpper = Nome Then
        Controllo = c

        If Campo.Type = 1 Then
          Controllo.Text = IIf(NullotoVuoto(Campo.Value), 1, 0)
        ElseIf Campo.Type = DataTypeEnum.adBoolean Then
          If TypeOf Controllo Is RadioButton Then
            Dim r = DirectCast(Controllo, RadioButton)
            ' A null boolean shows as unchecked.
            r.Checked = IIf(Not IsDBNull(Campo.Value), Campo.Value, 0)
          Else
            Dim chb = DirectCast(Controllo, CheckBox)
            chb.Checked = IIf(Not IsDBNull(Campo.Value), Campo.Value, 0)
          End If

        Else
          ' Other fields show as text with trailing spaces removed.
          Controllo.Text = RTrim(NullotoVuoto((Campo.Value)))
        End If
        Exit For

      End If
      If c.HasChildren Then
        Call Visualizzacampi(Campo, c)
      End If

    Next
  End Sub
  ''' <summary>
  ''' Same as Visualizzacampi, for column i of an OleDbDataReader.
  ''' </summary>
  Public Sub VisualizzacampiOleDB(ByVal Campo As System.Data.OleDb.OleDbDataReader, ByVal i As Integer, ByVal controllo2 As Control)
    Dim c As Control
    Dim Controllo As Control
    Dim Nome As String

    For Each c In controllo2.Controls
      Nome = UCase(c.Name)
      If Campo.GetName(i).ToUpper = Nome Then
        Controllo = c

        ' A boolean column feeds a CheckBox or a RadioButton through Checked. Every other type
        ' goes to Text.
        If Campo.GetFieldType(i) Is GetType(Boolean) AndAlso TypeOf Controllo Is CheckBox Then
          Dim chb = DirectCast(Controllo, CheckBox)

          chb.Checked = CBool(Campo.Item(i))

        ElseIf Campo.GetFieldType(i) Is GetType(Boolean) Then
          If TypeOf Controllo Is RadioButton Then
            Dim r = DirectCast(Controllo, RadioButton)
            r.Checked = CBool(Campo.Item(i))
          Else
            Dim chb = DirectCast(Controllo, CheckBox)
            chb.Checked = CBool(Campo.Item(i))
          End If

        Else
          Controllo.Text = RTrim(NullotoVuoto((Campo.Item(i))))
        End If
        Exit For
      End If
      If c.HasChildren Then
        Call VisualizzacampiOleDB(Campo, i, c)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Opens an OLE DB connection and returns the list of user tables. After showing the error it
  ''' returns Nothing.
  ''' </summary>
  Function getOledbSchemaTable() As DataTable

    Dim oleConn As New OleDbConnection

    Dim table As DataTable = Nothing

    Try

      Dim ConnectionString As String = "Provider=SQLOLEDB;Data Source=192.168.1.165; Initial Catalog= norvador; UserId=admin; Password=YOUR_PASSWORD;"

      oleConn.ConnectionString = ConnectionString

      oleConn.Open()

      ' The fourth restriction filters on table type, so views and system tables are left out.
      table = oleConn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

    Catch ex As Exception

      MsgBox(ex.Message)

    Finally

      ' Close is allowed on a connection that never opened, so the Finally works the same after a
      ' failed Open.
      If ((oleConn IsNot Nothing) OrElse (oleConn.State = ConnectionState.Open)) Then

        oleConn.Close()

      End If

      oleConn.Dispose()

    End Try

    Return table

  End Function

End Module
