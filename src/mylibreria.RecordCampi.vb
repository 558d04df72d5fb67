Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Printing

Partial Module mylibreria


    ''' <summary>
    ''' Opens the table with "limit 1" only so the recordset exposes its Fields collection; the
    ''' names come back in the column order the query returns, and no row data is used.
    ''' </summary>
    Public Function ListaCampi(ByVal Myconn As ADODB.Connection, ByVal mytabella As String) As List(Of String)
        Dim mylista As New List(Of String)
        Dim Rst As New ADODB.Recordset

        ' Static cursor with optimistic locking, as in the other recordset opens here; only the
        ' field list is read before closing.
        Rst.Open("select * from " & mytabella & " limit 1", Myconn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        For Each mycampo As ADODB.Field In Rst.Fields
            mylista.Add(mycampo.Name)
        Next
        Rst.Close()
        Return mylista
    End Function


    ''' <summary>
    ''' A new PrintDocument starts with the system default printer in its PrinterSettings, which
    ''' gives the name to preselect.
    ''' </summary>
    Sub RiempiStampanti(sender As ComboBox)
        Dim printDocument As New PrintDocument
        Dim defaultPrinterName As String = printDocument.PrinterSettings.PrinterName
        sender.Items.Clear()
        ' The first entry is an empty string, so index 0 stands for "no printer chosen"; installed
        ' printers follow from index 1.
        sender.Items.Add("")
        For Each prn As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            sender.Items.Add(prn)
            ' The default is selected only if it matches an installed name exactly; otherwise
            ' SelectedIndex stays at -1 after the Clear.
            If prn = defaultPrinterName Then
                sender.SelectedIndex = sender.Items.IndexOf(prn)
            End If

        Next
    End Sub

    Public Function EsisteStampante(nomestampante As String) As Boolean
        For Each printer As Object In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ' Case-insensitive exact comparison, so "hp laser" matches an installed "HP Laser" but
            ' a partial name never matches.
            If printer.ToString.ToUpper = nomestampante.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Turns numeric zero and DBNull into an empty string for display; any other value, including
    ''' non-numeric text, is returned and converted to String implicitly.
    ''' </summary>
    Public Function ZerotoBianco(ByVal numero As Object) As String

        If IsNumeric(numero) Or IsDBNull(numero) Then
            If CdblX(numero) = 0 Or IsDBNull(numero) Then Return ""
        End If
        Return numero
    End Function

    Public Sub DuplicaGriglia(origine As DataGridView, destinazione As DataGridView)
        Dim c As Integer


        ' Setting ColumnCount to 0 removes any existing columns before the source layout is
        ' rebuilt column by column in the same order.
        destinazione.ColumnCount = 0
        destinazione.DefaultCellStyle.Alignment = origine.DefaultCellStyle.Alignment
        For c = 0 To origine.ColumnCount - 1
            destinazione.Columns.Add(origine.Columns(c).Name, origine.Columns(c).HeaderText)
            destinazione.Columns(c).Width = origine.Columns(c).Width
            destinazione.Columns(c).Visible = origine.Columns(c).Visible
            ' The source column style object is assigned directly, and the alignment line after it
            ' then sets that style's alignment to the source value again.
            destinazione.Columns(c).DefaultCellStyle = origine.Columns(c).DefaultCellStyle
            destinazione.Columns(c).DefaultCellStyle.Alignment = origine.Columns(c).DefaultCellStyle.Alignment
        Next
        destinazione.Rows.Clear()
        ' Row r of the destination is filled right after it is added, so the loop relies on
        ' Rows.Add placing each new row at index r after the Clear.
        For r = 0 To origine.RowCount - 1
            destinazione.Rows.Add()
            destinazione.Rows(r).Visible = origine.Rows(r).Visible
            For c = 0 To origine.ColumnCount - 1
                destinazione(c, r).Value = origine(c, r).Value
            Next
        Next

    End Sub

    ''' <summary>
    ''' Scans every row and returns True on the first cell in the named column whose value compares
    ''' equal to Valore; Cells throws if the column name does not exist.
    ''' </summary>
    Public Function SeInGriglia(griglia As DataGridView, ByVal Nomecolonna As String, Valore As String) As Boolean
        Dim r As Integer
        For r = 0 To griglia.RowCount - 1
            If griglia.Rows(r).Cells(Nomecolonna).Value = Valore Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only the tens and units of the number are converted, because both digits are taken after Mod
    ''' 100 and Mod 10; e.g. 47 gives tens 4 "XL" and units 7 "VII", so "XLVII", while 123 gives
    ''' "XXIII" and 0 gives "".
    ''' </summary>
    Public Function Romano(Mynumero As Integer) As String
        Dim dieci As Double
        Dim resDieci As String
        Dim resUni As String
        ' For negative input Mod keeps the sign, e.g. -47 gives Int(-4.7) = -5 here and -7 below,
        ' so neither Select matches and the result is "".
        dieci = Int((Mynumero Mod 100) / 10)
        resDieci = ""
        resUni = ""
        Select Case dieci
            Case 1
                resDieci = "X"
            Case 2
                resDieci = "XX"
            Case 3
                resDieci = "XXX"
            Case 4
                resDieci = "XL"
            Case 5
                resDieci = "L"
            Case 6
                resDieci = "LX"
            Case 7
                resDieci = "LXX"
            Case 8
                resDieci = "LXXX"
            Case 9
                resDieci = "XC"
        End Select
        Select Case Mynumero Mod 10
            Case 1
                resUni = "I"
            Case 2
                resUni = "II"
            Case 3
                resUni = "III"
            Case 4
                resUni = "IV"
            Case 5
                resUni = "V"
            Case 6
                resUni = "VI"
            Case 7
                resUni = "VII"
            Case 8
                resUni = "VIII"
            Case 9
                resUni = "IX"
        End Select
        Return resDieci & resUni

    End Function

    Sub TabellaDistinct(sender As Object, Tabella As String, Optional ByVal campo As String = "", Optional ByVal FiltroIniziale As Boolean = True, Optional ByVal QueryIniziale As String = "", Optional ByVal TotalQuery As String = "")
        Dim mydialog As New FrmListaGen
        ' The calling control is stored in ActControl before the dialog is shown, so it is already
        ' set while FrmListaGen is open.
        ActControl = sender
        Dim Rst As New  ADODB.Recordset
        If campo = "" Then campo = sender.name
        ' sender must be a TextBox, since its text is the prefix filter; with campo left empty the
        ' control's Name is also used as the column name.
        Dim libero As String = DirectCast(sender, TextBox).Text
        If FiltroIniziale = False Then libero = ""
        ' A non-empty TotalQuery replaces the generated query entirely, and only its first column
        ' is shown in the list.
        If TotalQuery <> "" Then
            Rst.Open(TotalQuery, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = Conn
            ' QueryIniziale is inserted right after the LIKE condition, so it has to begin with
            ' its own operator, such as " and ...".
            cmd.CommandText = "select distinct(" & campo & ") as voce from " & Tabella & " where " & campo & " like ? " & QueryIniziale & " order by " & campo
            ' The typed text becomes a prefix pattern, e.g. "Ro" gives "Ro%"; with FiltroIniziale
            ' False the pattern is just "%".
            Dim filtro As String = libero & "%"
            cmd.Parameters.Append(cmd.CreateParameter("libero", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, filtro.Length, filtro))
            Rst.CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Rst.LockType = ADODB.LockTypeEnum.adLockOptimistic
            Rst.Open(cmd)
        End If
        mydialog.Text = "Elenco voci"

        mydialog.Lista.ColumnCount = 1

        mydialog.Lista.Columns(0).HeaderText = "Voce"
        mydialog.Lista.Columns(0).Width = FrmListaGen.Width

        mydialog.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' i starts at -1 and ends at the last filled row index; a Short counter overflows past
        ' 32767 rows.
        Dim i As Short = -1
        Do While Rst.EOF = False
            i += 1
            mydialog.Lista.Rows.Add()
            mydialog.Lista.Item(0, i).Value = Rst.Fields(0).Value
            Rst.MoveNext()
        Loop
        Rst.Close()
        ' The dialog opens only when the query returned at least one row.
        If i > -1 Then mydialog.ShowDialog()
    End Sub

    Public Sub TabellaTestoMultiriga(sender As Object, Testo As String)
        Dim mydialog As New FrmListaGen
        ActControl = sender
        mydialog.Text = "Elenco voci"
        mydialog.Lista.ColumnCount = 1
        mydialog.Lista.Columns(0).HeaderText = "Voci"
        mydialog.Lista.Columns(0).Width = FrmListaGen.Width

        mydialog.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim i As Short = -1
        ' Splitting on CR and then stripping any leftover CR/LF handles both CRLF and lone-CR
        ' text; e.g. "a" CR LF "b" gives rows "a" and "b".
        For Each riga In Testo.Split(Chr(13))
            i += 1
            mydialog.Lista.Rows.Add()
            mydialog.Lista.Item(0, i).Value = riga.Replace(Chr(13), "").Replace(Chr(10), "")
        Next
        ' Split always yields at least one element, so the dialog is shown even for empty text,
        ' with a single blank row.
        If i > -1 Then mydialog.ShowDialog()
    End Sub


    Public Function OldDate(MyDate As Object) As Object
        ' Anything that is not a date becomes the fixed string "01/01/1980" in day/month/year
        ' form; a valid date is returned as passed, not converted.
        If IsDate(MyDate) = False Then Return "01/01/1980"

        Return MyDate

    End Function

    Public Function NewDate(MyDate As Object) As Object

        ' Same pattern as OldDate, with "31/12/2030" as the value returned for non-dates.
        If IsDate(MyDate) = False Then Return "31/12/2030"

        Return MyDate

    End Function

    Public Function DataXML(MyDate As Object) As Object
        If IsDate(MyDate) = False Then Return ""

        ' Builds year-month-day separated by hyphens, passing month and day through giust with "0"
        ' and 2; non-dates give "".
        Return CDate(MyDate).Year & "-" & giust(CDate(MyDate).Month, "0", 2) & "-" & giust(CDate(MyDate).Day, "0", 2)


    End Function

    ''' <summary>
    ''' Fills the current row of A_recordset from Da_Recordset by field name, skipping
    ''' auto-increment fields in the target.
    ''' </summary>
    Sub CopiaRecord(ByVal Da_Recordset As ADODB.Recordset, ByVal A_recordset As ADODB.Recordset)

        For Each myfield As ADODB.Field In A_recordset.Fields
            If Not myfield.Properties("IsAutoIncrement").Value Then
                ' Text fields are first reset to "" and numeric fields to 0, so target fields with
                ' no same-named source field end with these defaults; other types keep their
                ' current value.
                If myfield.Type = ADODB.DataTypeEnum.adVarWChar Or myfield.Type = ADODB.DataTypeEnum.adLongVarWChar Then myfield.Value = ""
                ' Type codes up to adCurrency cover the small integer, integer, single, double and
                ' currency types, plus adNumeric listed separately.
                If myfield.Type <= ADODB.DataTypeEnum.adCurrency Or myfield.Type = ADODB.DataTypeEnum.adNumeric Then myfield.Value = 0
                ' Runs last so that a matching source field (case-insensitive via EsisteCampo)
                ' overwrites the default just set.
                If EsisteCampo(Da_Recordset.Fields, myfield.Name) Then myfield.Value = Da_Recordset.Fields(myfield.Name).Value
            End If

        Next

    End Sub

    ''' <summary>
    ''' Copies one row's column values onto an existing row by building a single UPDATE statement;
    ''' AConn defaults to Myconn and the target key column name defaults to the source one.
    ''' </summary>
    Public Function CopiaRecordMySql(ByVal Da_Tabella As String, ByVal A_Tabella As String, ByVal Myconn As ADODB.Connection, ByVal NomeCampoChiaveDa As String, ByVal Dachiave As Long, ByVal Achiave As Long, Optional ByVal NomeCampoChiaveA As String = "", Optional ByVal AConn As ADODB.Connection = Nothing)

        Dim DaRec As New ADODB.Recordset
        Dim ARec As New ADODB.Recordset
        Dim sql As String
        Dim sqlx As String

        If NomeCampoChiaveA = "" Then NomeCampoChiaveA = NomeCampoChiaveDa

        If IsNothing(AConn) Then AConn = Myconn

        DaRec.Open("Select   * from " & Da_Tabella & " where " & NomeCampoChiaveDa & "=" & Dachiave & " ", Myconn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic) 'Estrae il record da copiare
        ' "where 1=0" returns no rows; the recordset is opened only to learn which columns the
        ' target table has.
        ARec.Open("Select   * from " & A_Tabella & " where 1=0", AConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sql = ""
        For Each mycampo As ADODB.Field In DaRec.Fields
            Dim nomecampo As String
            nomecampo = UCase(mycampo.Name)

            Dim caratt As String = ""
            Dim caratt2 As String = ""
            ' NOTE and PASSWORD column names are wrapped in backticks in the generated SQL; all
            ' other names are written bare.
            If nomecampo = "NOTE" Or nomecampo = "PASSWORD" Then
                caratt = "`"
                caratt2 = "`"
            End If

            If Not mycampo.Properties("IsAutoIncrement").Value Then
                ' Source columns missing from the target and auto-increment columns are skipped,
                ' so the key column is not rewritten when it is auto-increment.
                If EsisteCampo(ARec.Fields, mycampo.Name) Then
                    If (mycampo.Type = ADODB.DataTypeEnum.adDate Or mycampo.Type = ADODB.DataTypeEnum.adDBDate Or mycampo.Type = ADODB.DataTypeEnum.adDBTimeStamp) Then
                        ' Valid dates are formatted with DataToMySql and quoted; anything else,
                        ' including DBNull, is written as SQL null.
                        If IsDate(DaRec.Fields(mycampo.Name).Value) Then sql &= "," & caratt & mycampo.name & caratt2 & "='" & DataToMySql(DaRec.Fields(mycampo.Name).Value) & "'" Else sql &= "," & caratt & mycampo.name & caratt2 & "=null"
                    Else
                        If mycampo.Type = ADODB.DataTypeEnum.adBinary Or mycampo.Type = ADODB.DataTypeEnum.adNumeric Or mycampo.Type = ADODB.DataTypeEnum.adCurrency Or mycampo.Type = ADODB.DataTypeEnum.adDouble Or mycampo.Type = ADODB.DataTypeEnum.adSingle Or mycampo.Type = ADODB.DataTypeEnum.adInteger Or mycampo.Type = ADODB.DataTypeEnum.adSmallInt Then
                            ' Numeric types go through CdblX and RValuta unquoted, so a DBNull
                            ' numeric becomes whatever those return for an empty string rather
                            ' than null.
                            sql &= "," & caratt & mycampo.name & caratt2 & "=" & RValuta(CdblX(DaRec.Fields(mycampo.Name).Value.ToString))

                        ElseIf mycampo.Type = ADODB.DataTypeEnum.adTinyInt Or mycampo.Type = ADODB.DataTypeEnum.adBoolean Then

                            ' Tiny integers and booleans are written as their raw value, or null
                            ' when DBNull.
                            sql &= "," & caratt & mycampo.name & caratt2 & "=" & If(IsDBNull(DaRec.Fields(mycampo.Name).Value), "null", DaRec.Fields(mycampo.Name).Value)
                        Else

                            ' All remaining types are quoted text passed through Rp; a column
                            ' named exactly "condition" (case-sensitive) is left out.
                            If mycampo.Name <> "condition" Then sql &= "," & caratt & mycampo.Name & caratt2 & "='" & Rp(DaRec.Fields(mycampo.Name).Value.ToString) & "'"
                        End If
                    End If
                End If
            End If
        Next
        sqlx = ""
        ' Mid(sql, 2) drops the leading comma that every assignment above starts with.
        sqlx = "update " & A_Tabella & " set " & Mid(sql, 2) & " where " & NomeCampoChiaveA & " = " & CdblX(Achiave)
        AConn.Execute(sqlx)
        DaRec.Close()
        ARec.Close()

    End Function

    ''' <summary>
    ''' Implements the RC4 key schedule and keystream XOR per character; since XOR is its own
    ''' inverse, calling it again with the same password on the output restores the input. An empty
    ''' password causes a division by zero in i Mod n.
    ''' </summary>
    Function RC4(ByVal message As String, ByVal password As String) As String
        Dim a As Integer = 0
        Dim b As Integer = 0
        Dim PBuilder As New System.Text.StringBuilder
        Dim PlainText As String = String.Empty
        Dim EncryptedInt As Integer
        Dim pwd(256), key(256) As Integer
        Dim n As Integer = password.Length
        For i As Integer = 0 To 255
            ' The password is repeated cyclically to fill 256 key entries, e.g. "abc" gives a, b,
            ' c, a, b, c...
            Dim c As Char = password.Substring((i Mod n), 1).ToCharArray()(0)
            key(i) = Asc(c)
            pwd(i) = i
        Next
        Dim j As Integer = 0, temp As Integer
        For i As Integer = 0 To 255
            ' Key scheduling: each step swaps pwd(i) with the position j, which accumulates the
            ' permutation and key values modulo 256.
            j = (j + pwd(i) + key(i)) Mod 256
            temp = pwd(i) : pwd(i) = pwd(j) : pwd(j) = temp
        Next
        For i = 1 To message.Length
            a = (a + 1) Mod 256
            b = (b + pwd(a)) Mod 256
            temp = pwd(a) : pwd(a) = pwd(b) : pwd(b) = temp
            ' Keystream byte taken from the permutation at (pwd(a) + pwd(b)) Mod 256, after the
            ' swap above.
            Dim keyByteArray As Integer = pwd((pwd(a) + pwd(b)) Mod 256)
            Dim c As Char = (message.Substring(CInt(i - 1), 1).ToCharArray()(0))
            temp = Asc(c)
            EncryptedInt = (temp Xor keyByteArray)
            ' Characters are handled through Asc/Chr one at a time, so the output has the same
            ' length as the message.
            PBuilder.Append(Chr(EncryptedInt))
            temp = 0
        Next
        PlainText = PBuilder.ToString()
        PBuilder.Length = 0
        Return PlainText
    End Function

    Public Function IsValidEmailFormat(ByVal s As String) As Boolean
        Return Regex.IsMatch(s, "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$")
    End Function

    Function PulisciDaCaratteriSpecialiFE(ByVal mytesto As String) As String
        ' tolgo i caratteri non accettati da fattura elettronica in formato XML
        Dim lettera, res As String
        Dim k As Integer
        Dim str As String
        res = ""
        For k = 1 To mytesto.Length
            lettera = Mid(mytesto, k, 1)

            str = "'`àèìòù<>€’°" & Chr(34) ' lista caratteri non accettati in fattura elettronica

            ' Each listed character becomes a space, so positions are kept; e.g. "Caffè <b>"
            ' becomes "Caff   b ".
            If InStr(str, lettera) Then
                res &= " "
            Else
                res &= lettera
            End If

        Next
        ' After the substitution, every remaining non-ASCII character, such as an accented letter
        ' not in the list above, is removed rather than replaced.
        res = Regex.Replace(res, "[^\u0000-\u007F]", String.Empty) ' Elimino anche i caratteri accentati 
        Return res
    End Function

    Function PulisciDaCaratteriSpeciali(ByVal mytesto As String) As String
        Dim lettera, res As String
        Dim k As Integer
        Dim ff As Boolean
        res = ""
        For k = 1 To mytesto.Length
            lettera = Mid(mytesto, k, 1)
            ' Only ASCII letters, digits and spaces are kept; everything else is dropped, e.g.
            ' "A-1 b!" becomes "A1 b".
            ff = Regex.IsMatch(lettera, "[0-9a-zA-Z ]")
            If ff = True Then
                res &= lettera
            End If

        Next
        Return res
    End Function


    Public Function CdblV(ByVal ww As String) As Object

        Dim mywww As String

        ' Reads Italian-style numbers: thousands dots are removed and the decimal comma becomes a
        ' dot, e.g. "1.234,56" becomes "1234.56" and Val gives 1234.56; empty or non-numeric text
        ' gives 0.
        mywww = Replace(ww, ".", "")
        mywww = Replace(mywww, ",", ".")
        If mywww = "" Or Not (IsNumeric(mywww)) Then
            Return 0

        End If
        Return Val(mywww)

    End Function

    Public Function PrimaParola(ByVal dd As String) As String
        Dim str() As String = Split(dd, " ") ' taglio ad ogni spazio
        ' Returns the text before the first space, e.g. "Via Roma" gives "Via"; a leading space
        ' gives "", and empty input gives "".
        If Not dd = "" Then Return str(0)
        Return ""

    End Function


    Public Sub ResetColonneGriglia(griglia As DataGridView)

        For Each mycol As DataGridViewColumn In griglia.Columns
            ' On a single-line If both statements after the colon are conditional, so only columns
            ' narrower than 10 are widened to 50 and made visible.
            If mycol.Width < 10 Then mycol.Width = 50 : mycol.Visible = True
        Next
        MsgBox("Reset colonne completato", MsgBoxStyle.Information)

    End Sub


    ''' <summary>
    ''' Sets the first byte of the file to 1 when nbit is 1, or to 0 for any other nbit; a missing
    ''' file is ignored.
    ''' </summary>
    Sub Shift(nfile As String, nbit As Integer)

        Dim nfn As Integer
        Dim bitStruttura As Byte

        If File.Exists(nfile) = False Then Exit Sub

        nfn = FreeFile()
        ' Random access with record length 1, so record number 1 in FileGet/FilePut is the file's
        ' first byte.
        FileOpen(nfn, nfile, OpenMode.Random, OpenAccess.Default, OpenShare.Shared, 1)
        FileGet(nfn, bitStruttura, 1)
        If nbit = 1 Then
            ' The byte is written only when it holds the opposite value; a first byte other than 0
            ' or 1 is left unchanged.
            If bitStruttura = 0 Then
                bitStruttura = "1"
                FilePut(nfn, bitStruttura, 1)
            End If
        Else
            If bitStruttura = 1 Then
                bitStruttura = "0"
                FilePut(nfn, bitStruttura, 1)
            End If
        End If
        FileClose(nfn)

    End Sub

    Function EsisteCampoDaTabella(mytabella As String, Campo As String, Optional ByVal myconn As ADODB.Connection = Nothing) As Boolean
        Dim Rst As New  ADODB.Recordset
        ' A missing or closed connection argument falls back to the module's Conn; the check that
        ' follows then opens the query on Conn directly.
        If IsNothing(myconn) Then myconn = Conn
        If myconn.State = ADODB.ObjectStateEnum.adStateClosed Then myconn = Conn

        If IsNothing(myconn) OrElse myconn.State = ADODB.ObjectStateEnum.adStateClosed Then
            Rst.Open("Select * from " & mytabella & " limit 1", Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            For Each mycampo As ADODB.Field In Rst.Fields
                ' Column names are compared case-insensitively; both branches run the same query
                ' and comparison, differing only in which connection is passed.
                If mycampo.Name.ToUpper = Campo.ToUpper Then Return True
            Next
            Return False
        Else
            Rst.Open("Select * from " & mytabella & " limit 1", myconn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            For Each mycampo As ADODB.Field In Rst.Fields
                If mycampo.Name.ToUpper = Campo.ToUpper Then Return True
            Next
            Return False

        End If

    End Function

    Function EsisteCampo(Insieme As ADODB.Fields, Campo As String) As Boolean
        Dim mycampo As ADODB.Field
        ' Any exception while iterating the Fields collection is reported as "field not found"
        ' instead of propagating.
        Try
            For Each mycampo In Insieme
                If mycampo.Name.ToUpper = Campo.ToUpper Then Return True
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies each field of the current row into the form control whose key equals the upper-cased
    ''' field name; the ID field is never copied.
    ''' </summary>
    Sub LeggiCampiToForm(ByVal rst As ADODB.Recordset, ByVal myform As Form)
        Dim mycampo As ADODB.Field
        Dim Mycontrollo As Control
        Dim mynomecampo As String = ""
        Dim mycontrolli As New ControlsCollection(myform)

        ' An empty recordset leaves the form untouched.
        If rst.BOF = False Then

            For Each mycampo In rst.Fields
                mynomecampo = UCase(mycampo.Name)
                If mynomecampo <> "ID" Then
                    If mycontrolli.Controls.Contains(mynomecampo) = True Then
                        Mycontrollo = mycontrolli.Controls.Item(mynomecampo)
                        Debug.Print(mynomecampo)
                        With Mycontrollo
                            If TypeName(Mycontrollo) = "RadioButton" Or TypeName(Mycontrollo) = "CheckBox" Then
                                If TypeName(Mycontrollo) = "RadioButton" Then
                                    ' A null value becomes 0, which leaves the RadioButton or
                                    ' CheckBox unchecked.
                                    DirectCast(Mycontrollo, RadioButton).Checked = IIf(Not IsDBNull(mycampo.Value), mycampo.Value, 0)
                                Else
                                    DirectCast(Mycontrollo, CheckBox).Checked = IIf(Not IsDBNull(mycampo.Value), mycampo.Value, 0)
                                End If
                            Else
                                ' Errors from NullotoVuoto or from setting Text are ignored, so a
                                ' field that cannot be shown leaves the control's text as it was.
                                On Error Resume Next
                                .Text = NullotoVuoto(mycampo.Value)
                                On Error GoTo 0
                            End If
                        End With
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inverse of LeggiCampiToForm: writes control values into the matching fields of the current
    ''' row; the caller still has to call Update on the recordset.
    ''' </summary>
    Sub ScriviCampiDaForm(rst As ADODB.Recordset, myform As Form, Optional ByVal FlagNuovo As Boolean = False)

        Dim mycampo As ADODB.Field
        Dim Mycontrollo As Control
        Dim mynomecampo As String = ""
        Dim mycontrolli As New ControlsCollection(myform)

        With rst
            For Each mycampo In rst.Fields
                mynomecampo = UCase(mycampo.Name)

                ' On the FRMANAGRAFICA form the CODICE field is written only when FlagNuovo is
                ' True, so an existing record keeps its code.
                If Not FlagNuovo And myform.Name.ToUpper = "FRMANAGRAFICA" And mycampo.Name.ToUpper = "CODICE" Then
                ElseIf Not mycampo.Properties("IsAutoIncrement").Value And mycontrolli.Controls.Contains(mynomecampo) Then

                    Mycontrollo = mycontrolli.Controls(mynomecampo)
                    If mycampo.Type = ADODB.DataTypeEnum.adDate Or mycampo.Type = ADODB.DataTypeEnum.adDBDate Or mycampo.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                        ' Dates go through pdata; text that does not yield a valid date stores
                        ' DBNull.
                        If IsDate(pdata(Mycontrollo.Text)) Then
                            mycampo.Value = pdata(Mycontrollo.Text)
                        Else
                            mycampo.Value = DBNull.Value
                        End If
                    ElseIf mycampo.Type = ADODB.DataTypeEnum.adNumeric Or mycampo.Type = ADODB.DataTypeEnum.adCurrency Or mycampo.Type = ADODB.DataTypeEnum.adDouble Or mycampo.Type = ADODB.DataTypeEnum.adSingle Or mycampo.Type = ADODB.DataTypeEnum.adInteger Or mycampo.Type = ADODB.DataTypeEnum.adSmallInt Then
                        ' Numeric fields take CdblX of the control text.
                        mycampo.Value = CdblX(Mycontrollo.Text)
                    ElseIf mycampo.Type = ADODB.DataTypeEnum.adTinyInt Or mycampo.Type = ADODB.DataTypeEnum.adBoolean Then
                        If TypeOf Mycontrollo Is RadioButton Then
                            Dim xx As RadioButton = Mycontrollo
                            mycampo.Value = xx.Checked
                        Else
                            ' Any control bound to a tiny integer or boolean field that is not a
                            ' RadioButton is cast to CheckBox, so another control type there
                            ' raises an invalid cast.
                            Dim xx As CheckBox = Mycontrollo
                            mycampo.Value = xx.Checked
                        End If
                    Else
                        ' All other field types receive the control's Text unchanged.
                        mycampo.Value = Mycontrollo.Text
                    End If
                End If
            Next
        End With
    End Sub


End Module
