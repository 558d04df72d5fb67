Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Drawing.Printing
Partial Module mylibreria
    ''' <summary>
    ''' Loads the single row whose key column equals Chiave and copies each column into the form
    ''' control of the same name, found through ControlsCollection, which also reaches controls
    ''' inside containers. When no row matches, the form is left unchanged.
    ''' </summary>
    Public Sub LeggiCampiToFormMySql(Mytabella As String, MyConn As ADODB.Connection, myform As Control, Optional NomeCampoChiave As String = "ID", Optional Chiave As Long = 0)
        Dim Mycampo As String = ""
        Dim SCampo As Control
        Dim ctrls As New ControlsCollection(myform)
        Dim recordDestinazione As New ADODB.Recordset
        ' Table and key names go into the SQL text as given, so they must be valid names. The
        ' "desc limit 1" keeps at most one row.
        recordDestinazione.Open("Select * from " & Mytabella & " where " & NomeCampoChiave & "=" & Chiave & " order by " & NomeCampoChiave & " desc limit 1", MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If recordDestinazione.BOF = False Then
            For Each fld As ADODB.Field In recordDestinazione.Fields
                Mycampo = UCase(fld.Name)
                Try
                    ' Collection keys in Visual Basic compare without case, so the upper-cased
                    ' column name still finds a control named in any case. The key column itself
                    ' is never written to the form.
                    If Mycampo <> NomeCampoChiave.ToUpper And ctrls.Controls.Contains(Mycampo) Then
                        SCampo = ctrls.Controls(Mycampo)

                        If TypeOf SCampo Is RadioButton Or TypeOf SCampo Is CheckBox Then
                            If TypeOf SCampo Is RadioButton Then
                                Dim o As RadioButton = CType(SCampo, RadioButton)
                                ' A null value makes CBool throw. The Catch below reports it and
                                ' moves on to the next column.
                                o.Checked = CBool(fld.Value)
                            Else
                                Dim o As CheckBox = CType(SCampo, CheckBox)
                                ' A null column leaves the check box unchecked.
                                o.Checked = IIf(Not IsDBNull(fld.Value), fld.Value, 0)
                            End If
                        Else
                            SCampo.Text = NullotoVuoto(fld.Value)
                        End If
                    End If
                Catch ex As Exception
                    ' Each column's error is shown with the column name in brackets, and the loop
                    ' goes on with the next column.
                    MsgBox(ex.Message & " (" & Mycampo & ")", vbExclamation)
                End Try

            Next
        End If
    End Sub
    ''' <summary>
    ''' Chiave is joined into the text through its string form. For example, key 5 gives "where ID=5
    ''' limit 1", so a text key needs its quotes supplied by the caller.
    ''' </summary>
    Function SeEsisteRecordMySql(Mytabella As String, MyConn As ADODB.Connection, NomeCampoChiave As String, Chiave As Object) As Boolean
        Dim recordSorgente As New ADODB.Recordset
        recordSorgente.Open("Select " & NomeCampoChiave & " from " & Mytabella & " where " & NomeCampoChiave & "=" & Chiave & " limit 1", MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' BOF is False only when the query returned a row.
        Return Not recordSorgente.BOF

    End Function
    ''' <summary>
    ''' In MySQL, table_schema is the database name. Schema and table go in as parameters, so they
    ''' are compared as values and not read as SQL text.
    ''' </summary>
    Function SeEsisteTabellaMySql(Mytabella As String, Nomedatabase As String, MyConn As ADODB.Connection) As Boolean
        Dim recordSorgente As New ADODB.Recordset
        ' The ? markers are filled by position: schema first, then table, in the order the
        ' parameters are appended below.
        Dim mysql As String = "SELECT COUNT( * ) as t  FROM information_schema.tables WHERE table_schema = ? and table_name = ?"
        Dim comando As New ADODB.Command
        comando.ActiveConnection = MyConn
        comando.CommandText = mysql
        comando.Parameters.Append(comando.CreateParameter("table_schema", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Nomedatabase))
        comando.Parameters.Append(comando.CreateParameter("table_name", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Mytabella))
        recordSorgente.Open(comando, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Return Nulloto0(recordSorgente.Fields("t").Value) > 0
    End Function
    ''' <summary>
    ''' Opens the database file through DAO and compares table names without case.
    ''' </summary>
    Function SeEsisteTabella(Mytabella As String, Nomedatabase As String) As Boolean
        Dim dbesport As DAO.Database
        Dim it As DAO.TableDef
        Dim Dbe As New DAO.DBEngine
        dbesport = Dbe.OpenDatabase(Nomedatabase, False, False,
                       ";pwd=YOUR_PASSWORD")
        For Each it In dbesport.TableDefs
            ' Names starting with "MS" are skipped, so such a table never matches, even when asked
            ' for by name.
            If Left(it.Name, 2) <> "MS" Then
                If Mytabella.ToUpper = it.Name.ToUpper Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Writes the form back into the row with key Chiave and returns the key actually used. When no
    ''' such row exists, RecordVuotoMysql creates one first, and the function returns that new key.
    ''' </summary>
    Function ScriviCampiDaFormMySql(Mytabella As String, MyConn As ADODB.Connection, myform As Control, Optional NomeCampoChiave As String = "ID", Optional Chiave As Long = 0) As Long
        Dim recordDestinazione As New ADODB.Recordset
        Dim Mycampo As String = ""
        Dim SCampo As Control
        Dim ctrls As New ControlsCollection(myform)
        Dim CampiAggiornare As String = ""
        Dim comando As New ADODB.Command

        recordDestinazione.Open("Select * from " & Mytabella & " where " & NomeCampoChiave & "=" & Chiave & " order by " & NomeCampoChiave & " desc limit 1", MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The recordset stays empty after this, but its Fields still describe the table's columns,
        ' which is all the loop below reads.
        If recordDestinazione.BOF Then
            Chiave = RecordVuotoMysql(Mytabella, MyConn, NomeCampoChiave, Chiave)
        End If


        ' Every "=?" added to CampiAggiornare is followed at once by one AggiungiParametroTesto
        ' call, so the nth marker gets the nth parameter. Pieces with literal values, such as null
        ' or 1 and 0, add no parameter.
        With recordDestinazione
            For Each fld As ADODB.Field In .Fields
                Mycampo = UCase(fld.Name)
                Dim Apertura As String = ""
                Dim Chiusura As String = ""
                Dim Valido As Boolean = True
                ' Backticks are MySQL identifier quotes. They are applied only in the plain-text
                ' branch below.
                If Mycampo = "NOTE" Or Mycampo = "PASSWORD" Then
                    Apertura = "`"
                    Chiusura = "`"
                End If
                ' Auto-increment columns and columns with no matching control are left out of the
                ' SET list.
                If Not fld.Properties("IsAutoIncrement").Value And ctrls.Controls.Contains(Mycampo) Then
                    SCampo = ctrls.Controls(Mycampo)
                    ' Text that pdata cannot turn into a date, such as an empty box, stores null.
                    If fld.Type = ADODB.DataTypeEnum.adDBDate Or fld.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                        If IsDate(pdata(SCampo.Text)) Then
                            CampiAggiornare &= "," & fld.Name & "=?"
                            AggiungiParametroTesto(comando, DataToMySql(pdata(SCampo.Text)))
                        Else
                            CampiAggiornare &= "," & fld.Name & "=null"
                        End If
                    Else
                        If TypeOf SCampo Is RadioButton Or TypeOf SCampo Is CheckBox Then
                            If TypeOf SCampo Is RadioButton Then
                                Dim o As RadioButton = CType(SCampo, RadioButton)
                                ' Radio buttons and check boxes write a literal 1 or 0 without a
                                ' parameter.
                                CampiAggiornare &= "," & fld.Name & "=" & IIf(o.Checked, 1, 0)
                            Else
                                Dim o As CheckBox = CType(SCampo, CheckBox)
                                CampiAggiornare &= "," & fld.Name & "=" & IIf(o.Checked, 1, 0)
                            End If
                        Else
                            ' Numeric columns take the text through CdblX and then RValuta, which
                            ' changes a comma to a period. For example, "12,5" is sent as "12.5".
                            If fld.Type = ADODB.DataTypeEnum.adNumeric Or fld.Type = ADODB.DataTypeEnum.adCurrency Or fld.Type = ADODB.DataTypeEnum.adDouble Or fld.Type = ADODB.DataTypeEnum.adSingle Or fld.Type = ADODB.DataTypeEnum.adInteger Or fld.Type = ADODB.DataTypeEnum.adSmallInt Then
                                CampiAggiornare &= "," & fld.Name & "=?"
                                AggiungiParametroTesto(comando, RValuta(CdblX(SCampo.Text)))
                            Else
                                CampiAggiornare &= "," & Apertura & fld.Name & Chiusura & "=?"
                                AggiungiParametroTesto(comando, SCampo.Text)
                            End If
                        End If

                    End If
                End If
            Next
        End With
        Dim mysql As String = ""
        If CampiAggiornare <> "" Then
            ' Mid(…, 2) drops the leading comma. For example, ",NOME=?,ATTIVO=1" becomes
            ' "NOME=?,ATTIVO=1".
            mysql = "update " & Mytabella & " set " & Mid(CampiAggiornare, 2) & " where " & NomeCampoChiave & " = " & CdblX(Chiave)
            comando.ActiveConnection = MyConn
            comando.CommandText = mysql
            comando.Execute()

        End If
        ' When nothing was updated, the key of a newly created row is still returned.
        Return Chiave
    End Function
    ''' <summary>
    ''' Adds an unnamed wide-text input parameter. Nothing becomes "", and the declared size never
    ''' goes below 1, so an empty string still has a positive size.
    ''' </summary>
    Private Sub AggiungiParametroTesto(comando As ADODB.Command, valore As String)
        If valore Is Nothing Then valore = ""
        comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, valore.Length), valore))
    End Sub
    ''' <summary>
    ''' Text shorter than N comes back whole.
    ''' </summary>
    Public Function MyLeft(Testo As String, N As Integer) As String
        If Testo.Length < N Then
            Return Testo
        End If

        Return Testo.Substring(0, N)
    End Function
    Public Function EmailAddressCheck(ByVal emailAddress As String) As Boolean

        Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Dim emailAddressMatch As Match = Regex.Match(emailAddress, pattern)
        If emailAddressMatch.Success Then
            Return True
        Else
            ' email address is False 
            Return False
        End If
    End Function
    ''' <summary>
    ''' The length is n but never less than 8, so n=5 gives 8 characters. The Static Random is kept
    ''' across calls, so calls in quick succession continue one sequence instead of reseeding.
    ''' </summary>
    Function StringaRandom(Optional ByVal n As Integer = 8) As String
        Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Static random As New Random()

        Dim sb As New StringBuilder
        Dim Lunghezza As Integer = Math.Max(n, 8)
        For i As Integer = 1 To Lunghezza

            ' The upper bound of Next is exclusive, so k runs 0 to 35 over all 36 characters.
            Dim k As Integer = random.Next(0, 36)
            sb.Append(chars.Substring(k, 1))

        Next


        Return sb.ToString
    End Function
    ''' <summary>
    ''' Changes commas to periods and doubles single quotes, so "1,5" becomes "1.5" and "l'a"
    ''' becomes "l''a". Nothing returns 0, which the String return turns into "0".
    ''' </summary>
    Function RValuta(testo) As String
        If Not IsNothing(testo) Then
            Return testo.ToString.Replace(",", ".").Replace("'", "''")
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Makes sure a row with key Chiave exists, then resets every column except the key and
    ''' auto-increment columns. An existing row is reset too. Returns the key of the row it worked
    ''' on.
    ''' </summary>
    Function RecordVuotoMysql(Mytabella As String, MyConn As ADODB.Connection, Optional NomeCampoChiave As String = "ID", Optional Chiave As Long = 0) As Long
        Dim recordDestinazione As New ADODB.Recordset
        Dim recordSorgente As New ADODB.Recordset
        Dim Campi As String = ""
        recordDestinazione.Open("Select * from " & Mytabella & " where " & NomeCampoChiave & "=" & Chiave & " order by " & NomeCampoChiave & " desc limit 1", MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        With recordDestinazione
            If recordDestinazione.BOF Then
                recordDestinazione.AddNew()
                recordDestinazione.Update()

                ' A failing insert is ignored because of On Error Resume Next.
                On Error Resume Next

                MyConn.Execute("insert into " & Mytabella & " values ()")

                On Error GoTo 0
                ' The new key is taken as the largest key in the table.
                recordSorgente.Open("Select max(" & NomeCampoChiave & ") as m  from " & Mytabella, MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Chiave = recordSorgente.Fields("m").Value
                recordSorgente.Close()
            End If
            For Each fld As ADODB.Field In .Fields
                ' Example: with columns DATA (date), IMPORTO (double), ATTIVO (tinyint) and NOME
                ' (varchar), Campi becomes ",DATA=null,IMPORTO=0,ATTIVO=false,NOME=''".
                If Not fld.Properties("IsAutoIncrement").Value And fld.Name.ToUpper() <> NomeCampoChiave.ToUpper() Then
                    If fld.Type = ADODB.DataTypeEnum.adDBDate Or fld.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                        Campi &= "," & fld.Name & "=null"
                    Else
                        If fld.Type = ADODB.DataTypeEnum.adNumeric Or fld.Type = ADODB.DataTypeEnum.adCurrency Or fld.Type = ADODB.DataTypeEnum.adDouble Or fld.Type = ADODB.DataTypeEnum.adSingle Or fld.Type = ADODB.DataTypeEnum.adInteger Or fld.Type = ADODB.DataTypeEnum.adSmallInt Then

                            Campi &= "," & fld.Name & "=0"
                        Else
                            If fld.Type = ADODB.DataTypeEnum.adTinyInt Or fld.Type = ADODB.DataTypeEnum.adBoolean Then
                                Campi &= "," & fld.Name & "=false"
                            Else
                                Campi &= "," & fld.Name & "=''"
                            End If
                        End If
                    End If
                End If
            Next

        End With

        Dim mystring As String = ""
        ' Errors in this update are ignored. With no resettable columns, Campi is empty and the
        ' broken statement fails without notice.
        On Error Resume Next
        mystring = "update " & Mytabella & " set " & Mid(Campi, 2) & " where " & NomeCampoChiave & " = " & CdblX(Chiave)


        MyConn.Execute(mystring)
        On Error GoTo 0
        Return Chiave
        recordDestinazione.Close()
        Return RecordVuotoMysql

    End Function
    ''' <summary>
    ''' Opens a free key slot by moving every row with key at or above Chiave up one place. Rows are
    ''' read from the highest key down, so each target row has already been copied upward before it
    ''' is overwritten.
    ''' </summary>
    Sub TraslaMysql(Mytabella As String, MyConn As ADODB.Connection, NomeCampoChiave As String, Chiave As Long)
        Dim RecordSorgente As New ADODB.Recordset

        Dim RecordDestinazione As New ADODB.Recordset
        Dim VecchiaChiave As Long = Chiave
        RecordSorgente.Open("select * from " & Mytabella & " where " & NomeCampoChiave & ">=" & VecchiaChiave & " order by " & NomeCampoChiave & " desc", MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Called with the default key 0, this normally creates a new empty row at the top, which
        ' becomes the first target.
        Dim NuovaChiave As Long = RecordVuotoMysql(Mytabella, MyConn, NomeCampoChiave)

        While Not RecordSorgente.EOF
            ' Example: keys 3, 4 and 5 with Chiave 4 and a new row 6 lead to the calls 5→6 and
            ' then 4→5.
            CopiaRecordMySql(Mytabella, Mytabella, MyConn, NomeCampoChiave, RecordSorgente.Fields(NomeCampoChiave).Value, NuovaChiave, "", Nothing)
            NuovaChiave = RecordSorgente.Fields(NomeCampoChiave).Value
            RecordSorgente.MoveNext()
        End While
        RecordSorgente.Close()

        ' NuovaChiave now holds the lowest key that was moved, 4 in the example, and that row is
        ' reset to empty values.
        RecordVuotoMysql(Mytabella, MyConn, NomeCampoChiave, NuovaChiave)

    End Sub
    ''' <summary>
    ''' Puts every named control on the clipboard as one "&lt;Name&gt;Text&lt;/Name&gt;" line inside
    ''' a &lt;Campi&gt; element. Text is written as is, without escaping.
    ''' </summary>
    Sub CopiaCampiForm(ByVal Myform As Form)
        Dim ctrls As New ControlsCollection(Myform)
        Dim T As String = ""
        T &= "<" & "?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""" & "?" & ">" & vbNewLine
        T &= "<" & "Campi" & ">" & vbNewLine

        For Each U As Control In ctrls.Controls
            Try
                T &= "<" & U.Name & ">" & U.Text & "</" & U.Name & ">"
                T &= vbNewLine
            Catch ex As Exception

            End Try
        Next
        T &= "</Campi>" & vbNewLine
        Clipboard.Clear()
        Clipboard.SetText(T)

    End Sub
    ''' <summary>
    ''' Reads the text written by CopiaCampiForm back into the form. Names in campidaescludere are
    ''' compared with case and skipped.
    ''' </summary>
    Sub IncollaCampiForm(myform As Form, campidaescludere As String())
        Dim ctrls As New ControlsCollection(myform)
        Dim TestoClipBoard As String = ""
        TestoClipBoard = Clipboard.GetText

        ' Splitting on CR alone leaves an LF at the start of the later lines. This does not
        ' matter, because names are read from between "</" and ">".
        Dim righe() As String = TestoClipBoard.Split(ControlChars.Cr)

        For Each riga As String In righe
            ' Example: the line "<NOME>Rossi</NOME>" gives the name "NOME".
            Dim ListaNomiCampi As List(Of String) = CampiCompresiTra(riga, "</", ">")

            Dim Nomecampo As String = ""
            If ListaNomiCampi.Count > 0 Then
                Nomecampo = ListaNomiCampi(0)
            End If
            Dim ListaEsclusi As New List(Of String)
            For Each N As String In campidaescludere
                ListaEsclusi.Add(N)
            Next
            If Not ListaEsclusi.Contains(Nomecampo) Then
                ' The value is searched in the whole clipboard text, so a repeated field takes its
                ' first occurrence.
                Dim Listavalori As List(Of String) = CampiCompresiTra(TestoClipBoard, "<" & Nomecampo & ">", "</" & Nomecampo & ">")
                Dim Valore As String = ""
                If Listavalori.Count > 0 Then
                    Valore = Listavalori(0)
                End If
                If ctrls.Controls.Contains(Nomecampo) Then
                    Dim SCampo As Control = ctrls.Controls(Nomecampo)
                    Try
                        SCampo.Text = Valore

                    Catch ex As Exception

                    End Try

                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns every piece of text between Da and the next a. Example: "&lt;A&gt;1&lt;/A&gt;" with
    ''' Da "&lt;A&gt;" and a "&lt;/A&gt;" gives DaPos 1 and Apos 5, so Substring(3, 1) yields "1".
    ''' The next search starts at 6, finds nothing, and the loop ends.
    ''' </summary>
    Public Function CampiCompresiTra(ByVal mytesto As String, ByVal Da As String, ByVal a As String) As List(Of String)
        Dim DaPos As Integer = 0
        Dim Apos As Integer = 0
        Dim Stringa As String = ""
        Dim Mylista As New List(Of String)
        Do
            DaPos = InStr(Apos + 1, mytesto, Da, CompareMethod.Binary)
            If DaPos > 0 Then
                Apos = InStr(DaPos + 2, mytesto, a, CompareMethod.Binary)
                If Apos > 0 Then
                    ' InStr positions start at 1 and Substring indexes start at 0, hence the -1 in
                    ' the start index.
                    Stringa = mytesto.Substring(DaPos + Da.Length - 1, Apos - DaPos - Da.Length)
                    Mylista.Add(Stringa)

                End If
            End If


        Loop Until DaPos = 0 Or Apos = 0
        Return Mylista

    End Function
    ''' <summary>
    ''' For each trimmed line, takes the name between the first "&lt;" and the next "&gt;", and the
    ''' value up to the next "&lt;/". Lines without "&lt;" are skipped.
    ''' </summary>
    Public Function ListaCampiValoreXml(ByVal mytesto() As String) As List(Of KeyValuePair(Of String, String))
        Dim Dapos As Integer = 0
        Dim Apos As Integer = 0
        Dim apoS2 As Integer = 0
        Dim Nomecampo As String = ""
        Dim valore As String = ""
        Dim Mylista As New List(Of KeyValuePair(Of String, String))
        For Each r As String In mytesto
            r = r.Trim
            valore = ""
            Dapos = InStr(1, r, "<", CompareMethod.Binary)
            If Dapos > 0 Then
                Apos = InStr(Dapos + 1, r, ">", CompareMethod.Binary)
                If Apos > 0 Then
                    ' Example: "<NOME>Rossi</NOME>" gives Dapos 1 and Apos 6, so the name is
                    ' Substring(1, 4) = "NOME". apoS2 is 12, so the value is Substring(6, 5) =
                    ' "Rossi".
                    Nomecampo = r.Substring(Dapos, Apos - Dapos - 1)

                End If
                apoS2 = InStr(Apos + 1, r, "</", CompareMethod.Binary)
                If apoS2 > 0 Then
                    valore = r.Substring(Apos, apoS2 - Apos - 1)
                End If
                Mylista.Add(New KeyValuePair(Of String, String)(Nomecampo, valore))


            End If
        Next

        Return myLista

    End Function
    ''' <summary>
    ''' Takes the text from after the first TraDa to the last traA. Example: "[a][b]" with "[" and
    ''' "]" gives Mid(…, 2, 4) = "a][b". When either marker is missing, the function ends without a
    ''' Return and yields Nothing.
    ''' </summary>
    Public Function EstraiStringaTraDureStringhe(Testo As String, TraDa As String, traA As String) As String
        Dim Posizione As Integer = InStr(Testo, TraDa, CompareMethod.Binary)
        If Posizione > 0 Then
            Dim APosizione As Integer = InStrRev(Testo, traA, , CompareMethod.Binary)
            If APosizione > 0 Then
                Return Mid(Testo, Posizione + TraDa.Length, APosizione - (Posizione + TraDa.Length))
            Else
            End If
        Else
        End If

    End Function
    ''' <summary>
    ''' Returns the first column of the first row, or "" when there are no rows. With no connection
    ''' given, it uses the module's Conn.
    ''' </summary>
    Function PrimoCampoPrimoRecord(myquery As String, Optional Myconn As ADODB.Connection = Nothing)
        Dim rs As New ADODB.Recordset
        If IsNothing(Myconn) Then
            Myconn = Conn
        End If

        rs.Open(myquery, Myconn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rs.BOF Then
            Return rs.Fields.Item(0).Value
        End If
        Return ""
    End Function

    ''' <summary>
    ''' All parts are joined as given, so text values must carry their own quotes. For example,
    ''' "NOME", "'Rossi'" and "ID=3" give "Update T set NOME='Rossi' where ID=3".
    ''' </summary>
    Sub PrimoCampoPrimoRecordScrivi(MyTabella As String, Myconn As ADODB.Connection, MyCampo As String, Myvalore As String, MyWhere As String)
        Myconn.Execute("Update " & MyTabella & " set " & MyCampo & "=" & Myvalore & " where " & MyWhere)



    End Sub

End Module
