Imports ADODB
Imports System.IO
Imports System.IO.Ports
Partial Module Module1

    Public Function CreaAnagraficaDaFileExcel(ByVal Nomefile As String, ByVal Progressbar1 As System.Windows.Forms.ProgressBar) As Boolean
        Dim xlWBk As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWSht As Microsoft.Office.Interop.Excel.Worksheet
        Dim XlAppExcel As Microsoft.Office.Interop.Excel.Application
        Dim Rs1 As New ADODB.Recordset
        Dim Rs2 As New ADODB.Recordset
        Dim Rs3 As New ADODB.Recordset
        If Not File.Exists(Nomefile) Then Return False

        'inizializzo classe Excel
        XlAppExcel = New Microsoft.Office.Interop.Excel.Application
        'leggo il file excel
        xlWBk = XlAppExcel.Workbooks.Open(Nomefile)
        XlAppExcel.Visible = False
        xlWBk.Activate()
        'apro il primo foglio della cartella excel
        xlWSht = xlWBk.Worksheets(1)
        ' The sheet that is read is the workbook's active sheet. This replaces the first-sheet
        ' assignment just above.
        xlWSht = XlAppExcel.ActiveSheet
        Dim sKey = ""
        Dim NumeroRecord As Integer = 0
        Dim NumeroRigheDaCreare As Integer = 0
        Dim NumeroRigheDaAggiornare As Integer = 0
        Dim colonne As New List(Of String)
        Dim lista As New List(Of Long)
        Dim listaprezzo1 As New List(Of Decimal)
        Dim listacosto As New List(Of Decimal)
        Dim conta As Integer
        Dim quale As Integer
        Dim NumeroRigheSaltate As Integer
        'carico in un vettore il tipo di colonna che ogni colonna rappresenta
        Dim kk = xlWSht.UsedRange.Columns.Count()
        For Y As Integer = 1 To kk
            'serve per verificare che la cella non sia vuota
            If Not IsNothing(xlWSht.Cells(1, Y).value) Then
                ' Empty headers are stored as "" so that index i-1 in colonne always matches sheet
                ' column i.
                If xlWSht.Cells(1, Y).value <> "" Then
                    colonne.Add(xlWSht.Cells(1, Y).value.ToString.ToUpper())
                Else
                    colonne.Add("")
                End If
            Else
                colonne.Add("")
            End If
        Next
        ' The first column must be headed CODICE and a DESCRIZIONE column must exist. Headers were
        ' upper-cased above, so "Codice" also matches.
        If colonne(0) <> "CODICE" Or Not colonne.Contains("DESCRIZIONE") Then
            'occorre necessariamente prevedere come prima colonna il codice che sarà la chiave con la quale incrociare il file excel con l'anagrafica articolo presente già in archivio
            XlAppExcel.Workbooks.Close()
            XlAppExcel.Quit()
            Return False
        End If

        Dim TotRighe As Integer = 0
        ' The used-range count includes the header row, so 11 rows means 10 articles.
        TotRighe = xlWSht.UsedRange.Rows.Count
        'occorre scrivere un messaggio con il numero di righe che sono presenti nel file excel con il quale chiedere se si vuole effettuare o no l'importazione
        If MsgBox("Numero righe da elaborare per creazione anagrafica articolo " & TotRighe - 1 & vbCrLf & "Continuare?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = vbNo Then
            ' Declining returns the default False.
            XlAppExcel.Workbooks.Close()
            XlAppExcel.Quit()
            Exit Function
        End If

        Progressbar1.Maximum = TotRighe + 1
        Progressbar1.Value = 0

        NumeroRecord = 1
        Dim IdArticolo As Long
        IdArticolo = 0
        'elimino gli articoli senza codice
        Conn.Execute("Delete from magazz where codice=''")
        NumeroRigheSaltate = 0

        'leggo tutta la cartella excel e carico la anabasea articolo
        NumeroRecord = 2
        ' Row 1 holds the headers.
        For NumeroRecord = 2 To TotRighe
            Progressbar1.Value = NumeroRecord
            If IsNothing(xlWSht.Cells(NumeroRecord, 1).value) Then
                NumeroRigheSaltate += 1
                Continue For
            End If
            ' All spaces are removed from the key, so " AB 12 " matches code "AB12". The picture
            ' lookup below uses the raw cell text instead, so it looks for "AB 12.jpg".
            sKey = xlWSht.Cells(NumeroRecord, 1).value.ToString.Trim.Replace(" ", "")
            If sKey = "" Then
                NumeroRigheSaltate += 1
                Continue For
            End If
            Rs1.Open("select * from magazz where codice='" & mylibreria.Rp(sKey) & "'", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Not Rs1.BOF Then
                NumeroRigheDaAggiornare += 1
                IdArticolo = Rs1!id.Value
                'Cerco la colonna PREZZO1
                Dim i, k As Integer
                k = colonne.Count()
                Dim q As Decimal
                ' Only the first PREZZO1 or COSTO column found is compared. Exit For skips the
                ' other one.
                For i = 1 To k
                    If Not IsNothing(colonne(i - 1)) Then
                        If colonne(i - 1) = "PREZZO1" Then
                            'in caso usare PREZZO1 per il prezzo di vendita
                            If Not IsNothing(xlWSht.Cells(NumeroRecord, i).Value) Then
                                ' This runs before the update below, so Rs1 still holds the old
                                ' values saved as "before".
                                q = mylibreria.CdblX(xlWSht.Cells(NumeroRecord, i).Value.ToString)
                                If Rs1!prezzo1.Value <> q Then
                                    ' lista, listaprezzo1 and listacosto are filled together, so
                                    ' the same index always refers to the same article.
                                    lista.Add(Rs1!id.Value)
                                    listaprezzo1.Add(Rs1!prezzo1.Value)
                                    listacosto.Add(Rs1!costo.Value)
                                End If
                            End If
                            Exit For

                        ElseIf colonne(i - 1) = "COSTO" Then
                            If Not IsNothing(xlWSht.Cells(NumeroRecord, i).Value) Then
                                q = mylibreria.CdblX(xlWSht.Cells(NumeroRecord, i).Value.ToString)
                                If Rs1!costo.Value <> q Then
                                    lista.Add(Rs1!id.Value)
                                    listaprezzo1.Add(Rs1!prezzo1.Value)
                                    listacosto.Add(Rs1!costo.Value)
                                End If
                            End If
                            Exit For

                        End If
                    End If
                Next i
            Else
                ' The returned id is the row that the update below fills in.
                IdArticolo = mylibreria.RecordVuotoMysql("magazz", Conn, "id", 0)
                NumeroRigheDaCreare += 1
            End If
            'ora Ciclo fino a TotColonne per aggiornare tutti i campi della anagrafica articolo letti dagli articoli
            Dim miaquery As String
            miaquery = CreaQueryPerImportArticoli(xlWSht, NumeroRecord, colonne)
            'controllo se il file con il codice articolo è presente nella cartella del file excel
            If File.Exists(Path.GetDirectoryName(Nomefile) & "\" & xlWSht.Cells(NumeroRecord, 1).value & ".jpg") = True Then
                ' Every assignment in the list starts with a comma, and Substring(1) later drops
                ' the first one.
                miaquery = miaquery & ",documentofile='" & mylibreria.Rp(xlWSht.Cells(NumeroRecord, 1).value & ".jpg") & "'"
                ' An existing picture with the same name in docum is overwritten.
                File.Copy(Path.GetDirectoryName(Nomefile) & "\" & xlWSht.Cells(NumeroRecord, 1).value & ".jpg", My.Application.Info.DirectoryPath & "\docum\" & xlWSht.Cells(NumeroRecord, 1).value & ".jpg", True)
            End If
            ' New articles are always written. Existing ones are written only when the parameter
            ' is off. Rs1 is still open here, so BOF still tells whether the article is new.
            If Rs1.BOF Or Not Parametri!Nonaggiornareanagraficadaimportarticoliexcel.Value Then
                Conn.Execute("update magazz set " & miaquery.Substring(1) & " where id=" & IdArticolo)
            End If

            ' Bisogna aggiungere anche le taglie lette nel foglio excel
            For conta = 1 To colonne.Count()
                If Not IsNothing(colonne(conta - 1)) Then
                    If colonne(conta - 1) = "TAGLIA" Then
                        'inserisco tutte le righe da elaborare
                        If Not IsNothing(xlWSht.Cells(NumeroRecord, conta).value) Then
                            Dim DatiLetti() As String
                            Dim i As String
                            ' "S,M,L" gives three sizes. A size the article already has is not
                            ' inserted again.
                            DatiLetti = xlWSht.Cells(NumeroRecord, conta).value.ToString().Split(",")
                            For Each i In DatiLetti
                                Rs2.Open("select * From magazztaglie where idarticolo=" & IdArticolo & " and taglia='" & mylibreria.Rp(i) & "'", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                                If Rs2.BOF Then
                                    'se è la prima riga anche come numero allora parto da 1
                                    'devo prendere l'ultimo numero delle righe della taglia perchè altrimenti devo forzare la creazione della chiave
                                    Rs3.Open("select * From magazztaglie where idarticolo=" & IdArticolo & " order by riga desc", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                                    quale = 1
                                    If Not Rs3.BOF Then
                                        quale = Rs3!riga.Value + 1
                                    End If
                                    Rs3.Close()
                                    Conn.Execute("insert into magazztaglie (idarticolo,taglia,riga) values (" & IdArticolo & ",'" & mylibreria.Rp(i) & "'," & quale & ")")
                                End If
                                Rs2.Close()
                            Next

                            ' Only the first non-empty TAGLIA column is used.
                            Exit For
                        End If

                    End If
                End If
            Next

            ' Rs1 is closed on every row so it can be reopened for the next one. Skipped rows
            ' leave before it is opened.
            Rs1.Close()

        Next
        ' Marking the workbook as saved lets it close without a save prompt.
        xlWBk.Saved = True
        XlAppExcel.Workbooks.Close()
        XlAppExcel.Quit()

        MsgBox("N. " & NumeroRigheDaCreare & " schede anagrafica articolo create" & vbCrLf & "N. " & NumeroRigheDaAggiornare & " schede anagrafica articolo aggiornate", MsgBoxStyle.Information)
        If lista.Count > 0 Then
            Dim FrmElenco As New FrmElenco
            FrmElenco.Flag = "anagraficaarticolo"
            FrmElenco.griglia.Rows.Clear()
            FrmElenco.griglia.ColumnCount = 0
            FrmElenco.griglia.Columns.Add("id", "Id")
            FrmElenco.griglia.Columns.Add("Codice", "Codice")
            FrmElenco.griglia.Columns.Add("Descrizione", "Descrizione")
            FrmElenco.griglia.Columns.Add("Costo prima", "Costo prima")
            FrmElenco.griglia.Columns.Add("Costo dopo", "Costo dopo")
            FrmElenco.griglia.Columns.Add("Prezzo prima", "Prezzo prima")
            FrmElenco.griglia.Columns.Add("Prezzo dopo", "Prezzo dopo")
            FrmElenco.griglia.Columns("id").Visible = False
            For Y = 0 To lista.Count - 1
                FrmElenco.griglia.Rows.Add()
                ' Reading the record again gives the values after the update, shown next to the
                ' saved "before" values.
                Rs1.Open("Select * from magazz where id=" & lista(Y), Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                FrmElenco.griglia.Item("id", Y).Value = lista(Y)
                FrmElenco.griglia.Item("Codice", Y).Value = Rs1!codice.Value
                FrmElenco.griglia.Item("Descrizione", Y).Value = Rs1!descrizione.Value
                FrmElenco.griglia.Item("Costo prima", Y).Value = Format(listacosto(Y), SFormato)
                FrmElenco.griglia.Item("Costo dopo", Y).Value = Format(Rs1!costo.Value, SFormato)
                FrmElenco.griglia.Item("Prezzo prima", Y).Value = Format(listaprezzo1(Y), SFormato)
                FrmElenco.griglia.Item("Prezzo dopo", Y).Value = Format(Rs1!prezzo1.Value, SFormato)
                Rs1.Close()
            Next Y
            FrmElenco.ShowDialog()
            FrmElenco.Dispose()
        End If
        Return True
    End Function
    ''' <summary>
    ''' The assignments of one sheet row for "update magazz set": ",campo=value" for each column whose
    ''' upper-cased header is a field of magazz, text quoted through Rp, numbers through RValuta.
    ''' </summary>
    Private Function CreaQueryPerImportArticoli(ByVal xlWSht As Microsoft.Office.Interop.Excel.Worksheet, ByVal NumeroRecord As Integer, ByVal colonne As List(Of String)) As String
        Dim Rs As New ADODB.Recordset
        Dim q As String = ""
        Rs.Open("select * from magazz limit 1", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        For i As Integer = 1 To colonne.Count
            If colonne(i - 1) <> "" AndAlso EsisteCampo(Rs.Fields, colonne(i - 1)) Then
                Dim valore As Object = xlWSht.Cells(NumeroRecord, i).value
                Select Case Rs.Fields(colonne(i - 1)).Type
                    Case DataTypeEnum.adSmallInt To DataTypeEnum.adCurrency, DataTypeEnum.adBoolean, DataTypeEnum.adTinyInt, DataTypeEnum.adBigInt, DataTypeEnum.adNumeric
                        q &= "," & colonne(i - 1) & "=" & RValuta(CdblX(valore))
                    Case Else
                        q &= "," & colonne(i - 1) & "='" & Rp(NullotoVuoto(valore)) & "'"
                End Select
            End If
        Next
        Rs.Close()
        Return q
    End Function
    ''' <summary>
    ''' Returns myport when the system lists it, otherwise the first listed port, or "" when no port
    ''' exists.
    ''' </summary>
    Public Function PortaCommValida(ByVal myport As String) As String
        ' Get a list of serial port names.
        Dim ports() As String = SerialPort.GetPortNames()
        If ports.Length = 0 Then
            PortaCommValida = ""
            Exit Function
        End If
        'mi accerto che la porta comm sia presente in elenco se non è presente setto con il primo che vedo
        Dim trovato As Boolean = False
        For Each port As String In ports
            If port = myport Then
                trovato = True
            End If
        Next port
        If trovato = False Then
            myport = ports(0)
        End If
        PortaCommValida = myport
    End Function

End Module
