' Shared conversion and formatting helpers: lenient parsing of Italian-style numeric text (CdblX),
' on which many other helpers rely, conversion of null or zero values to blanks, reshaping of date
' strings for display and for MySQL, rounding to a multiple, barcode and Italian fiscal-code/VAT
' check digits, left padding and word-justified print text. Grid column widths are saved to and
' restored from the larghezzacolonne table through the shared ADODB connection Conn. Both width
' routines key the stored row on the same header-text checksum, so a grid must keep its headers
' unchanged between saving and loading.
Imports System.Drawing.Drawing2D
Imports MySql.Data.MySqlClient

Partial Module mylibreria


    ''' <summary>
    ''' Weights the char code minus 60 of each of the first 40 characters by (10 - position), so
    ''' weights turn negative from the tenth character on; e.g. "AB" gives 5*9 + 6*8 = 93, and
    ''' 93*144556+98 = 13443806.
    ''' </summary>
    Public Function Keycode(Chiave As String) As Long

        Dim Totale As Integer = 0
        Dim cc As Integer
        Dim i As Integer
        cc = Len(Left(Chiave, 40))
        For i = 1 To cc
            Totale = Totale + ((Asc(Mid(Chiave, i, 1)) - 60) * (10 - i))
        Next i

        Keycode = Math.Abs(Totale) * 144556 + 98

    End Function
    Public Function adessorovescio() As String
        Dim adesso As Date = Now
        ' Yields a sortable year_MM_dd_HH_mm_ss stamp; giust left-pads each part with "0" to two
        ' digits.
        adessorovescio = adesso.Year & "_" & giust(adesso.Month, "0", 2) & "_" & giust(adesso.Day, "0", 2) & "_" & giust(adesso.Hour, "0", 2) & "_" & giust(adesso.Minute, "0", 2) & "_" & giust(adesso.Second, "0", 2)

    End Function
    Public Function zerotoVuoto(Testo) As String

        zerotoVuoto = ""
        ' Blank, DBNull and non-numeric text all parse to 0 in CdblX, so they also return "".
        If CDblX(Nulloto0(Testo)) <> 0 Then zerotoVuoto = Testo
    End Function
    Public Function zerotoVuotoCurrency(Testo) As String

        zerotoVuotoCurrency = ""
        ' Same zero test as zerotoVuoto, but a nonzero value is returned formatted with SFormato
        ' instead of as typed.
        If CDblX(Nulloto0(Testo)) <> 0 Then zerotoVuotoCurrency = Format(CDblX(Nulloto0(Testo)), SFormato)
    End Function
    Public Function zerotoVuotof(Testo) As String

        zerotoVuotof = ""
        If CDblX(Nulloto0(Testo)) <> 0 Then zerotoVuotof = Format(CDblX(Testo), SFormato)
    End Function
    Public Function NullotoVuoto(Testo) As String
        If IsDBNull(Testo) Or IsNothing(Testo) Then
            NullotoVuoto = ""
        Else
            NullotoVuoto = Testo
        End If
    End Function
    Public Function Nulloto0(Testo) As Decimal
        If IsDBNull(Testo) Then
            Nulloto0 = 0
        Else
            ' The Double from CdblX is narrowed to Decimal; Nothing and unparsable text also give
            ' 0.
            Nulloto0 = CDblX(Testo)
        End If

    End Function
    Public Function FormatoData(mydata) As String
        If IsDate(mydata) Then
            FormatoData = Format(mydata, "d")
        Else
            FormatoData = ""
        End If

    End Function
    Public Function CheckBar(f) As String
        Dim chk As Integer
        Dim z As Integer
        Dim k As String
        Dim bc As Integer
        k = RTrim(f)
        ' Lengths 12/13 are treated as EAN-13 and 7/8 as EAN-8, with or without the check digit;
        ' any other length leaves bc at 0, the loops do not run and the result is "0".
        If Len(k) = 12 Or Len(k) = 13 Then bc = 13
        If Len(k) = 8 Or Len(k) = 7 Then bc = 8
        chk = 0
        ' Digits at even offsets back from the check position weigh 3 and the rest weigh 1; e.g.
        ' "400638133393" gives 23*3 + 20 = 89.
        For z = (bc - 1) To 1 Step -2
            chk = chk + (CDblX(Mid(k, z, 1)))
        Next
        chk = chk * 3
        For z = (bc - 2) To 1 Step -2
            chk = chk + (CDblX(Mid(k, z, 1)))
        Next
        ' Distance up to the next multiple of ten: for 89, (Int(88/10)+1)*10 - 89 = 1; a sum
        ' already divisible by ten gives 0.
        CheckBar = LTrim(Str((Int((chk - 1) / 10) + 1) * 10 - chk))
    End Function
    Public Function pdata(da As String) As String
        If IsDate(da) Then
            pdata = da
        Else
            ' Six spaces of padding keep Mid in range for short input, so compact "ddmmyy" becomes
            ' "dd/mm/yy" and anything that is still not a date becomes the empty mask.
            da = da & Space(6)
            pdata = Left(da, 2) & "/" & Mid(da, 3, 2) & "/" & Mid(da, 5, 2)
            If Not IsDate(pdata) Then pdata = "  /  /  "
        End If
    End Function
    Public Function Arrot(Numero As Double, Lire As Decimal, p As Integer) As Double
        Dim SpostaMento As Single
        Dim Mille As Long

        Try
            ' p picks the rounding mode: -1 almost truncates, 0 rounds half up and 1 rounds up;
            ' any other p leaves the offset at 0, which truncates. E.g. 1234 to a multiple of 50
            ' gives 1200, 1250 and 1250.
            Select Case p
                Case -1
                    SpostaMento = 0.001
                Case 0
                    SpostaMento = 0.499999
                Case 1
                    SpostaMento = 0.999999
            End Select
            ' Whole millions are split off and added back unchanged, so only the remainder below
            ' one million is rounded.
            If Numero > 1000000 Then
                Mille = Int(Numero / 1000000)
                Arrot = Int((Numero - (Mille * 1000000)) / Lire + SpostaMento) * Lire + (Mille * 1000000)
            Else
                If IsDBNull(Numero) Then Numero = 0
                Arrot = Int(Numero / Lire + SpostaMento) * Lire
            End If

        Catch ex As Exception
            ' Any exception during the calculation makes the result 0.
            Arrot = 0
        End Try

    End Function
    Public Function CdblX(ww) As Double

        Dim a As String

        If IsDBNull(ww) Then
            CdblX = 0
        Else
            a = ww
            ' With both separators present, dots are thousands marks and the comma is the decimal
            ' mark: "1.234,56" becomes "1234.56". A lone comma becomes the decimal point, and a
            ' lone dot is kept, so "1.234" parses as 1.234.
            If InStr(a, ",", CompareMethod.Binary) > 0 And InStr(a, ".", CompareMethod.Binary) > 0 Then
                a = Trim(Replace(NullotoVuoto(a), ".", "", 1, -1, CompareMethod.Binary))
                a = Trim(Replace(NullotoVuoto(a), ",", ".", 1, -1, CompareMethod.Binary))
            Else
                a = Trim(Replace(NullotoVuoto(a), ",", ".", 1, -1, CompareMethod.Binary))
            End If
            If Left(a, 1) = "." Then a = "0" & a
            If a = "" Or Not IsNumeric(a) Then
                CdblX = 0
            Else
                ' Val always reads "." as the decimal point, whatever the current culture.
                CdblX = Val(a)
            End If
        End If

    End Function
    Public Function CON_CF_PI(FRASE As String) As Boolean
        Dim i As Short = 0
        Dim k As String = UCase(FRASE)

        CON_CF_PI = True
        ' An empty code counts as valid.
        If k = "" Then Exit Function

        ' Sixteen characters are taken as a fiscal code, and only its last character is checked
        ' against CodiceContr of the first 15.
        If Len(k) = 16 Then
            If Right(k, 1) = CodiceContr(Left(k, 15)) Then
                CON_CF_PI = True
            Else
                CON_CF_PI = False
            End If
            Exit Function
        End If

        'PARTITAI
        If Len(k) > 5 Then
            ' Longer input starting with two non-digits other than "IT" is accepted unchecked,
            ' since the result is still True here.
            If Not IsNumeric(Mid(k, 1, 2)) Then
                If k.Substring(0, 2).ToUpper() <> "IT" Then
                    Exit Function
                End If
            End If
        End If

        CON_CF_PI = False
        If Not (Len(k) = 11 Or Len(k) = 13) Then Exit Function
        ' A 13-character value drops its two-letter prefix, so "IT" plus 11 digits is checked as
        ' the 11 digits.
        If Len(k) = 13 And Not IsNumeric(Left(k, 2)) Then k = Mid(k, 3)
        If Not IsNumeric(k) Then Exit Function
        Dim x As Short = 0, A1 As Short = 0, a2 As Short = 0
        ' Digits at odd positions 1-9 are added as they are; digits at even positions 2-10 are
        ' doubled, and when that reaches 10 or more, its two digits are added instead.
        For i = 1 To 9 Step 2
            A1 = A1 + CDblX(Mid(k, i, 1))
        Next
        For i = 2 To 10 Step 2
            x = CDblX(Mid(k, i, 1)) * 2
            If x < 10 Then
                A1 = A1 + x
            Else
                A1 = A1 + CDblX(Mid(LTrim(Str(x)), 1, 1)) + CDblX(Mid(LTrim(Str(x)), 2, 1))
            End If
        Next
        a2 = CDblX(Right(LTrim(Str(A1)), 1))
        ' The expected check digit is (10 - last digit of the sum) mod 10; e.g. "12345678903" sums
        ' 25+22 = 47, giving 3, which equals its last digit.
        If a2 = 0 Then x = 0 Else x = 10 - a2
        If x <> CDblX(Right(k, 1)) Then Exit Function
        CON_CF_PI = True
    End Function
    Public Function Rp(testo As String) As String
        If Not IsNothing(testo) Then
            ' Doubles single quotes and backslashes so the text can go inside a quoted MySQL
            ' string literal.
            Return testo.Replace("'", "''").Replace("\", "\\")
        Else
            Return ""
        End If

    End Function


    Public Function CodiceContr(t1 As String) As String
        Dim t2 As Short = 0
        Dim i As Short = 0
        Dim A As String = UCase(LTrim(RTrim(t1)))

        If Len(A) <> 15 Then Return ""
        ' At even positions a letter adds its alphabet index (A = 0), and the GoTo skips the digit
        ' branch; anything else adds its CdblX value.
        For i = 2 To 14 Step 2
            Dim x As Short = 65
            Do
                If Mid(A, i, 1) = Chr(x) Then
                    t2 = t2 + x - 65
                    GoTo SuccessivaL
                End If
                x = x + 1
            Loop While x <= 90
            t2 = t2 + CDblX(Mid(A, i, 1))
SuccessivaL:
        Next

        Dim a1 As String = "BAKPLCQDREVOSFTGUHMINJWZYX"
        Dim a2 As String = "10---2-3-4---5-6-7-8-9"
        ' At odd positions each character adds its 1-based index minus one in the a1 letter table
        ' or the a2 digit table.
        For i = 1 To 15 Step 2
            If InStr(a1, Mid(A, i, 1)) Then t2 = t2 + InStr(a1, Mid(A, i, 1)) - 1
            If InStr(a2, Mid(A, i, 1)) Then t2 = t2 + InStr(a2, Mid(A, i, 1)) - 1
        Next
        Dim t3 As Short = t2 Mod 26
        ' The total modulo 26 is mapped to a letter from A to Z; input not exactly 15 characters
        ' long returns "".
        CodiceContr = Chr(t3 + 65)
    End Function
    Public Function giust(at As Object, Optional CR As String = "", Optional nn As Integer = 0) As String
        Dim buff

        If CR = "" Then CR = " "
        If nn = 0 Then nn = 10
        If VarType(at) <> VariantType.String Then
            ' Str puts a leading space before non-negative numbers, and the LTrim below removes
            ' it, so giust(5, "0", 2) gives "05".
            buff = Str(at)
        Else
            buff = at
        End If

        buff = NullotoVuoto(LTrim(buff))
        If Len(buff) < nn Then
            ' Left-pads to nn characters (default 10, with spaces); longer text comes back whole,
            ' without truncation.
            giust = StrDup(nn - Len(buff), CR) + buff
        Else
            giust = buff
        End If
    End Function


    Public Function TestoGiustificato(MyTesto As String, e As Printing.PrintPageEventArgs, carattereStampa As Font, AreaWidth As Short) As String
        Dim myret As String = ""
        Dim App() As String
        Dim F As String = ""
        Dim i, y, z, k As Short

        '1)LEGGO LE PAROLE UNA ALLA VOLTA MISURANDO LA STRINGA
        '2)QUANDO LA MISURA ALLA PAROLA APPENA COMPOSTA MI PORTA FUORI DALLA LARGHEZZA COMPOSTA DELL'
        '  AREA AGGIUNGO UNO SPAZIO CIRCOLARMENTE E STAMPO FINCHè LA MISURA è CORRETTA
        App = Split(MyTesto, Space(1))
        k = 5
        For Each Line As String In App
            ' Measures the pending line with the next word added; reaching AreaWidth - 1 closes
            ' the pending line without that word.
            y = e.Graphics.MeasureString(F + IIf(F <> "", " ", "") + Line, carattereStampa).Width
            If y >= AreaWidth - 1 Then
                F = RTrim(F)
                y = 0
                ' Widens the closed line by doubling its spaces from left to right, pass after
                ' pass, until it measures at least AreaWidth - 5 or contains no space.
                Do While y < AreaWidth - k And InStr(F, " ") > 0
                    Dim Lun As Short = Len(F)
                    For z = 1 To Lun
                        If Mid(F, z, 1) = " " Then
                            ' The space at z is duplicated, and z skips the copy; Lun is fixed for
                            ' each pass, so the added characters wait for the next pass.
                            F = Left(F, z) + Mid(F, z)
                            z += 1
                        End If
                        y = e.Graphics.MeasureString(F, carattereStampa).Width
                        If y >= AreaWidth - k Then Exit For
                    Next
                Loop
                myret = myret + F & " "
                F = ""
            End If
            F = F + IIf(F <> "", " ", "") + Line
        Next
        ' Finished lines are joined with single spaces, and the last line is appended without
        ' widening.
        Return myret + F

    End Function
    Public Function DataItToUs(da) As String

        If IsDate(da) Then
            ' Treats the text as dd/mm/yy or dd/mm/yyyy by position, so dd/mm/yyyy becomes
            ' mm/dd/yy.
            DataItToUs = Mid(da, 4, 2) + "/" + Left(da, 2) + "/" + Right(da, 2)
        Else
            DataItToUs = ""
        End If
    End Function
    Public Function DataToMySql(da) As String

        If IsDate(da) Then
            ' Month and day are not zero-padded, so the result is year/m/d.
            DataToMySql = CDate(da).Year & "/" & CDate(da).Month & "/" & CDate(da).Day
        Else
            DataToMySql = ""
        End If
    End Function
    Public Function str_to_date(mydata As String) As String
        ' The value is inserted as is between quotes and must be in dd/mm/yyyy form; the trailing
        ' space lets further SQL follow.
        Return "str_to_date('" & mydata & "','%d/%m/%Y') "
    End Function
    Public Function pdata(da) As String


        If IsDate(da) Then
            pdata = da
        Else
            da = da + Space(6)
            pdata = Left(da, 2) & "/" & Mid(da, 3, 2) & "/" & Mid(da, 5, 2)
            If Not IsDate(pdata) Then pdata = "  /  /  "
        End If

    End Function
    Public Sub LeggilarghezzaColonne(griglia As DataGridView)
        Dim intValore As Integer
        Dim i As Integer
        Dim Y As Integer
        Dim Rs As ADODB.Recordset
        Dim Vettore
        Dim k As Integer
        Try
            intValore = 0
            For i = 0 To griglia.ColumnCount - 1
                ' The row key is the sum of the char codes of every header text; a grid without
                ' header text gives 0 and is skipped.
                For Y = 1 To Len(griglia.Columns.Item(i).HeaderText)
                    intValore = intValore + Asc(Mid(griglia.Columns.Item(i).HeaderText, Y, 1))
                Next
            Next
            If intValore = 0 Then Exit Sub
            Rs = New ADODB.Recordset
            Rs.Open("select * from larghezzacolonne where codice=" & intValore, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not Rs.BOF Then
                Vettore = Split(Rs.Fields("descrizione").Value, "|")
                For i = 0 To UBound(Vettore)
                    ' A non-integer entry throws here, and the empty catch then stops the loop, so
                    ' earlier columns keep their new widths.
                    k = CInt(Vettore(i))
                    If i <= griglia.Columns.Count - 1 Then
                        griglia.Columns.Item(i).Width = Vettore(i)
                        ' A stored width of 5 or less hides the column; entries beyond the grid's
                        ' column count are ignored.
                        If Vettore(i) <= 5 Then
                            griglia.Columns.Item(i).visible = False
                        End If
                    End If
                Next
            End If
            Rs.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ScriviLarghezzaColonne(Griglia As DataGridView)
        Dim i As Short = 0
        Dim Codice As Integer = 0
        Dim Y As Short
        Dim Ris As String
        Dim a As Short
        Dim Myid As Long
        Dim Rs As ADODB.Recordset
        For i = 0 To Griglia.ColumnCount - 1
            For Y = 1 To Len(Griglia.Columns.Item(i).HeaderText)
                Codice = Codice + Asc(Mid(Griglia.Columns.Item(i).HeaderText, Y, 1))
            Next
        Next
        Ris = ""
        For a = 0 To Griglia.ColumnCount - 1
            If Ris <> "" Then Ris = Ris & "|"
            ' Widths are joined with "|" in column order, the layout LeggilarghezzaColonne splits.
            Ris = Ris & Griglia.Columns.Item(a).Width
        Next
        Myid = 0
        Rs = New ADODB.Recordset
        Rs.Open("select * from larghezzacolonne where codice=" & Codice, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.BOF Then
            ' With no row for this key yet, the id returned by RecordVuotoMysql is used as the row
            ' to update.
            Myid = RecordVuotoMysql("larghezzacolonne", Conn, "id", 0)
        Else
            Myid = Rs.Fields("id").Value
        End If
        ' The joined widths are cut to 255 characters, so columns past that point are not saved;
        ' this routine has no Try, so database errors reach the caller.
        Conn.Execute("update larghezzacolonne set codice=" & Codice & ",descrizione='" & Left(Ris, 255) & "' where id=" & Myid)
        Rs.Close()

    End Sub
    Public Sub puliscicampi(Container As Control)
        Dim myC As Control

        For Each myC In Container.Controls
            If TypeOf myC Is TextBox Or TypeOf myC Is TestoG Then
                myC.Text = ""
            End If
            If TypeOf myC Is CheckBox Then
                CType(myC, CheckBox).Checked = False
            End If
            ' Recurses into child containers so that nested panels and group boxes are cleared as
            ' well.
            If myC.HasChildren Then puliscicampi(myC)
        Next
    End Sub
    Public Function ListaTabelle(Myconn As ADODB.Connection, myschema As String) As List(Of String)
        Dim Rs As New ADODB.Recordset
        ' The schema name is escaped with Rp because it is placed inside a quoted literal.
        Dim strCommand As String = "SELECT * FROM INFORMATION_SCHEMA.TABLES where table_schema='" & Rp(myschema) & "'"


        Rs.Open(strCommand, Myconn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Myritorno As New List(Of String)
        Myritorno.Clear()
        Do While Not Rs.EOF
            Myritorno.Add(NullotoVuoto(Rs.Fields("Table_Name").Value))
            Rs.MoveNext()
        Loop
        Rs.Close()
        Return Myritorno
    End Function
End Module
