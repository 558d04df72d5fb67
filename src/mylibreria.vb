' Shared helpers for a Windows Forms application that works through the ADO connection Conn
' against a MySQL schema. They read key=value and tab-separated settings files, keep per-PC
' default values in the valoridefault table, build SQL filter fragments, repair column names,
' types and nulls, format dates, fill DataGridViews from recordsets, draw a barcode bitmap and
' read machine details. LeggiValoredefault and ScriviValoredefault build their queries through
' ComandoConParametri, and Barcodeean13 relies on binario for every hex-to-bits conversion.
' EliminaNullTabella needs Conn open and NomeSchemaMySql set before it is called.
Imports ADODB
Imports System.Data.OleDb
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports MySql.Data.MySqlClient

Public Partial Module mylibreria
    Public Flag As Short
    ''' <summary>
    ''' Schema name that EliminaNullTabella puts before every table in its ALTER and UPDATE
    ''' statements, so it must be assigned before that routine runs.
    ''' </summary>
    Public NomeSchemaMySql As String

    ''' <summary>
    ''' Puts a slash in front of a non-empty string: "a" gives "/a", while "" stays "" with no
    ''' slash.
    ''' </summary>
    Public Function AggiungiSlash(lettera As String) As String
        Return IIf(lettera <> "", "/", "") & lettera
    End Function
    ''' <summary>
    ''' Compares each installed printer name with an exact, case-sensitive string match and stops at
    ''' the first hit.
    ''' </summary>
    Public Function SeEsisteMicrosoftPrinttoPDF() As Boolean
        For Each Myprinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If Myprinter = "Microsoft Print to PDF" Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function SeEsisteBullzipPDFPrinter() As Boolean
        Return EsisteStampante("Bullzip PDF Printer")
    End Function
    ''' <summary>
    ''' Returns the value of the first line whose text before the first "=" equals chiave, ignoring
    ''' case but not spaces, so "server = x" does not match "server". Everything after the first "="
    ''' is returned, so "Server=a=b" gives "a=b". A line without "=" that equals the key, and a key
    ''' that is never found, both give "".
    ''' </summary>
    Public Function LeggiFileIni(Linee As String(), chiave As String) As String
        For Each riga In Linee
            Dim pezzi() As String = riga.Split("=")
            If pezzi(0).ToLower = chiave.ToLower Then
                Dim Y As Integer = InStr(riga, "=")
                If Y = 0 Then
                    Return ""
                Else
                    Return Mid(riga, Y + 1)
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Builds a fragment to append to a WHERE clause, starting from "false" so every value can be
    ''' added with "or". For example ("cod","A,B") gives " and (false or cod='A' or cod='B')". An
    ''' empty Mytesto still yields one empty value, cod=''. The field name goes in as written; only
    ''' the values pass through Rp.
    ''' </summary>
    Public Function QueryOrMultiFiltro(Nomecampo As String, Mytesto As String) As String
        Dim Q As String = ""

        Q &= " and (false"
        For Each a In Mytesto.Split(",")
            Q &= " or " & Nomecampo & "='" & Rp(a) & "'"
        Next
        Q &= ")"

        Return Q

    End Function
    ''' <summary>
    ''' Cerca il serial number dell'unità disco corrente (C:)
    ''' </summary>
    ''' <returns>un intero contenente il Serial Number del dico corrente</returns>
    Public Function GetDriveSerialNumber() As String
        ' Late-bound Scripting.FileSystemObject. The drive used is the one that holds the user's
        ' Desktop folder.
        Dim objFSO As Object = CreateObject("Scripting.FileSystemObject")
        Dim objDrive As Object
        Dim SerialNumber As Integer
        'ottiene l'oggetto drive dell'unità disco corrente (C:)
        objDrive =
        objFSO.GetDrive(objFSO.GetDriveName(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
        With objDrive
            'controlla che l'hard disk sia pronto
            If .IsReady Then
                'Se i controlli d'identità sono disponibili il SerialNumber è pari
                'al valore restituito.Se i controlli sono disabilitati restituisce 0
                SerialNumber = .SerialNumber
            Else
                ' A drive that is not ready gives -1, which X2 formatting renders as FFFFFFFF.
                SerialNumber = -1
            End If
        End With
        Return SerialNumber.ToString("X2")
    End Function
    ''' <summary>
    ''' Runs in two passes over the table's columns. The first pass renames the listed columns,
    ''' replacing spaces with underscores, and changes their types. The second pass fills NULLs with
    ''' a type-appropriate empty value.
    ''' </summary>
    Public Sub EliminaNullTabella(nometabella As String)
        Dim rstcolonne As New ADODB.Recordset
        rstcolonne.Open("select * from `" & nometabella & "` limit 1", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        For Each campo As ADODB.Field In rstcolonne.Fields
            If Not campo.Properties("IsAutoIncrement").Value Then
                If campo.Name.ToLower = "prezzo unitario" Then
                    Conn.Execute("ALTER TABLE `" & NomeSchemaMySql & "`.`" & nometabella & "` CHANGE COLUMN `" & campo.Name & "` `" & campo.Name.Replace(" ", "_") & "` decimal(19,4) DEFAULT 0 ;")
                End If
                If campo.Name.ToLower = "documento madre" Then
                    Conn.Execute("ALTER TABLE `" & NomeSchemaMySql & "`.`" & nometabella & "` CHANGE COLUMN `" & campo.Name & "` `" & campo.Name.Replace(" ", "_") & "` int(11) DEFAULT 0 ;")
                End If
                If campo.Name.ToLower = "documenti collegati" Then
                    Conn.Execute("ALTER TABLE `" & NomeSchemaMySql & "`.`" & nometabella & "` CHANGE COLUMN `" & campo.Name & "` `" & campo.Name.Replace(" ", "_") & "` longtext  ;")
                End If
                ' This rename runs only when no column with the underscored name already exists in
                ' the field list, as checked by EsisteCampo.
                If Not EsisteCampo(rstcolonne.Fields, campo.Name.Replace(" ", "_")) And campo.Name.ToLower = "dati documento" Then
                    Conn.Execute("ALTER TABLE `" & NomeSchemaMySql & "`.`" & nometabella & "` CHANGE COLUMN `" & campo.Name & "` `" & campo.Name.Replace(" ", "_") & "` longtext  ;")
                End If
            End If
        Next

        ' The recordset is reopened so the second pass sees the column names and types produced by
        ' the first pass's ALTER statements.
        rstcolonne.Close()
        rstcolonne.Open("select * from `" & nometabella & "` limit 1", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        For Each campo As ADODB.Field In rstcolonne.Fields
            If Not campo.Properties("IsAutoIncrement").Value Then
                ' Numeric types get 0, tiny/boolean get false and date types are left alone.
                ' Everything else gets an empty string.
                If campo.Type = DataTypeEnum.adNumeric Or campo.Type = DataTypeEnum.adCurrency Or campo.Type = DataTypeEnum.adDouble Or campo.Type = DataTypeEnum.adSingle Or campo.Type = DataTypeEnum.adInteger Or campo.Type = DataTypeEnum.adSmallInt Then
                    Conn.Execute("update  `" & NomeSchemaMySql & "`.`" & nometabella & "` set `" & campo.Name & "`=0 where `" & campo.Name & "`  is null")
                ElseIf campo.Type = DataTypeEnum.adTinyInt Or campo.Type = DataTypeEnum.adBoolean Then
                    Conn.Execute("update  `" & NomeSchemaMySql & "`.`" & nometabella & "` set `" & campo.Name & "`=false where `" & campo.Name & "`  is null")
                ElseIf campo.Type = DataTypeEnum.adDBTimeStamp Or campo.Type = DataTypeEnum.adDBDate Then
                Else
                    Conn.Execute("update  `" & NomeSchemaMySql & "`.`" & nometabella & "` set `" & campo.Name & "`='' where `" & campo.Name & "`  is null")

                End If
            End If
            ' This check runs for autoincrement columns too. A tinyint whose ADO Attributes value
            ' equals 24 is made NOT NULL DEFAULT 0.
            If campo.Type = DataTypeEnum.adTinyInt And campo.Attributes = 24 Then
                Conn.Execute("ALTER TABLE `" & NomeSchemaMySql & "`.`" & nometabella & "` CHANGE COLUMN `" & campo.Name & "` `" & campo.Name & "` TINYINT(4) NOT NULL DEFAULT 0")
            End If
        Next
        rstcolonne.Close()
    End Sub
    Public Function GGMMAAAA(mydata As String) As String
        If IsDate(mydata) Then
            Return giust(CDate(mydata).Day, "0", 2) & giust(CDate(mydata).Month, "0", 2) & giust(CDate(mydata).Year, "0", 4)
        Else
            Return "00000000"
        End If
    End Function
    Public Function GGMMAA(mydata As String) As String
        If IsDate(mydata) Then
            ' Takes the last two digits of a four-digit year, so 2024 becomes "24". An unparsable
            ' string gives "000000".
            Return giust(CDate(mydata).Day, "0", 2) & giust(CDate(mydata).Month, "0", 2) & CDate(mydata).Year.ToString.Substring(2)
        Else
            Return "000000"
        End If
    End Function
    Public Sub ResetColonne(griglia As DataGridView)
        For index = 0 To griglia.ColumnCount - 1
            ' In a single-line If, both colon-separated statements belong to Then. Only columns 5
            ' pixels wide or less are widened to 30 and shown.
            If griglia.Columns(index).Width <= 5 Then griglia.Columns(index).Width = 30 : griglia.Columns(index).Visible = True
        Next
        MsgBox("Fatto", MsgBoxStyle.Information)
    End Sub
    ''' <summary>
    ''' Index 0 is empty so a month number indexes directly: MeseStringa(3) is "Marzo".
    ''' </summary>
    Public MeseStringa() As String = {"", "Gennaio", "Febbraio", "Marzo", "Aprile", "Maggio", "Giugno", "Luglio", "Agosto", "Settembre", "Ottobre", "Novembre", "Dicembre"}
    ''' <summary>
    ''' Starts with Sunday at index 0, the same order as the .NET DayOfWeek values.
    ''' </summary>
    Public giornosettimanaStringa() As String = {"Dom", "Lun", "Mar", "Mer", "Gio", "Ven", "Sab"}


#Region "carico oggetti nella griglia"

    Public Function HaveInternetConnection() As Boolean
        Try
            ' Any failure of the ping, such as having no network or no name resolution, is caught
            ' and reported as False.
            Return My.Computer.Network.Ping("www.google.com")
        Catch
            Return False
        End Try
    End Function
    Public Function Barcodeean13(codicebarre As String) As System.Drawing.Image
        Dim pictbarcode As New PictureBox
        With pictbarcode
            .Width = 100
            .Height = 20
        End With
        pictbarcode.Image = New Bitmap(pictbarcode.Width, pictbarcode.Height)

        Dim G = Graphics.FromImage(pictbarcode.Image)
        G.Clear(Color.White)
        ' An empty code, or one whose last character differs from CheckBar's result, returns the
        ' blank white bitmap.
        If codicebarre = "" Then Return pictbarcode.Image
        If Right(codicebarre, 1) <> CheckBar(codicebarre) Then Return pictbarcode.Image
        Dim spesso As Single = 1
        Dim ppen1 As New Pen(Color.Black, spesso)
        Dim ppen2 As New Pen(Color.White, spesso)
        Dim K As String
        Dim A, B, c, CifraIniziale, T, I As String
        Dim Y, I1, I2, Posiz As Integer

        A = "0D 19 13 3D 23 31 2F 3B 37 0B"
        B = "27 33 1B 21 1D 39 05 11 09 17"
        c = "72 66 6C 42 5C 4E 50 44 48 74"
        K = "00 0B 0D 0E 13 19 1C 15 16 1A"

        CifraIniziale = codicebarre
        ' The first digit d selects the two characters at position d*3+1 of K. Each table holds
        ' ten two-character hex entries separated by spaces, so digit 0 is at 1, digit 1 at 4, and
        ' so on.
        Y = Val(Left(CifraIniziale, 1)) * 3 + 1
        T = Mid(K, Y, 2)
        T = giust(binario(T, 16, 2), "0", 6)
        I = "101"

        For I1 = 2 To 7
            I2 = Val(Mid(CifraIniziale, I1, 1))
            ' The character of T at position I1-1 chooses table A for "0" or table B for "1" for
            ' digits 2 to 7. The entry is turned into bits by binario and passed through giust
            ' with width 7.
            If Mid(T, I1 - 1, 1) = "0" Then I = I & giust(binario(Mid(A, I2 * 3 + 1, 2), 16, 2), "0", 7)
            If Mid(T, I1 - 1, 1) = "1" Then I = I & giust(binario(Mid(B, I2 * 3 + 1, 2), 16, 2), "0", 7)
        Next

        I = I & "01010"

        ' Digits 8 to 13 are always taken from table c, between the fixed 01010 middle pattern and
        ' the closing 101.
        For I1 = 8 To 13
            I2 = Val(Mid(CifraIniziale, I1, 1))
            I = I & giust(binario(Mid(c, I2 * 3 + 1, 2), 16, 2), "0", 7)
        Next
        I = I & "101"
        Posiz = 1
        ' Each character of the bit string becomes one vertical line, one pixel wide, at x = 1 +
        ' index. It is black for "1" and white otherwise.
        For Y = 0 To I.Length - 1
            If I.Substring(Y, 1) = "1" Then
                G.DrawLine(ppen1, Posiz + Y * spesso, 0, Posiz + Y * spesso, pictbarcode.Height)
            Else
                G.DrawLine(ppen2, Posiz + Y * spesso, 0, Posiz + Y * spesso, pictbarcode.Height)
            End If
        Next
        Return pictbarcode.Image
    End Function
    ''' <summary>
    ''' Converts the string b from base T to base TT, where both bases must be between 2 and 256,
    ''' and returns "" on any invalid input. It first rebuilds the digit alphabet V. V starts with
    ''' 0-9 and then the uppercase letters A-Z, so bases up to 36 use the usual digits; lowercase
    ''' "c" is rejected in base 16.
    ''' </summary>
    Public Function binario(ByVal b As String, ByVal T As Integer, ByVal TT As Integer) As String
        Dim Decima, Resto As Double
        Dim intero As Integer
        Dim RisultatoInt As String

        Dim RisultatoDec As String = ""
        RisultatoInt = ""
        Dim V As String = ""

        Decima = 0

        If T < 2 Or T > 256 Then Return ""
        If TT < 2 Or TT > 256 Then Return ""
        If V = "" Then
            For Y% = 0 To 9
                V = V & Chr(48 + Y)
            Next Y
            For Y = 10 To 35
                V = V & Chr(Y + 55)
            Next Y
            V = V & " "
            For Y = 37 To 68
                V = V & Chr(Y - 37)
            Next Y
            For Y = 69 To 83
                V = V & Chr(Y - 36)
            Next Y
            For Y = 84 To 90
                V = V & Chr(Y - 26)
            Next Y
            For Y = 91 To 255
                V = V & Chr(Y)
            Next Y

        End If
        If b = "" Then Return ""
        ' Every character of b must occur among the first T characters of V, otherwise the result
        ' is "".
        For Y = 1 To Len(b)
            If InStr(Left(V, T), Mid(b, Y, 1)) = 0 Then
                Return ""
            End If
        Next Y
        '==========================================================
        intero = Len(b)
        Dim YY As Integer
        ' Accumulates the value in the Double Decima, reading from the most significant digit,
        ' whose weight is T raised to the remaining length.
        For Y = 1 To Len(b)
            intero -= 1
            YY = 0

            For T1 = 1 To T
                If Mid(V, T1, 1) = Mid(b, Y, 1) Then
                    YY = T1
                    Exit For
                End If
            Next T1

            If YY = 0 Then YY = T
            Decima += (YY - 1) * (T ^ intero)
        Next Y

        '==========================================================
        Do
            Decima /= TT
            Resto = (Decima - Int(Decima)) * (TT)
            RisultatoDec += Mid(V, Resto + 1, 1)
            Decima = Int(Decima)
            If Decima = 0 Then Exit Do
        Loop
        For Y = Len(RisultatoDec) To 1 Step -1
            RisultatoInt += Mid(RisultatoDec, Y, 1)
        Next Y
        Return RisultatoInt
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding an Integer.
    ''' </summary>
    Public Function MacAddress()
        Try

            Dim tot As Integer = 1
            Dim mac As String = ""

            For Each a As System.Management.ManagementObject In New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration").GetInstances()
                If a("IPEnabled") = True Then
                    mac = a("MacAddress").ToString
                    Exit For
                End If
            Next

            ' Adds 1 to the sum of the six hex byte pairs of the first IP-enabled adapter's MAC,
            ' read at positions 1, 4, 7, 10, 13 and 16. For example "00:00:00:00:00:01" gives 2.
            ' No matching adapter leaves mac empty, so every Val("&H") is 0 and the result is 1.
            For T As Integer = 1 To 16 Step 3
                tot += Val("&H" & Mid(mac, T, 2))
            Next

            Return tot

        Catch ex As Exception
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Replaces every occurrence of each character in mycaratteri with "_": ("a/b\c","/\") gives
    ''' "a_b_c".
    ''' </summary>
    Public Function MultiReplace(mytesto As String, mycaratteri As String) As String
        For Index = 1 To mycaratteri.Length
            mytesto = mytesto.Replace(Mid(mycaratteri, Index, 1), "_")
        Next
        Return mytesto
    End Function
    ''' <summary>
    ''' Binds the values in order to the positional ? markers, so the argument order must match the
    ''' SQL. Integers go as adInteger; any other value, Short and Long included, is sent as text.
    ''' Nothing becomes "", and the size is at least 1.
    ''' </summary>
    Private Function ComandoConParametri(sql As String, ParamArray valori() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = Conn
        cmd.CommandText = sql
        For Each valore As Object In valori
            If TypeOf valore Is Integer Then
                cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, valore))
            Else
                Dim testo As String = If(CStr(valore), "")
                cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, testo.Length), testo))
            End If
        Next
        Return cmd
    End Function
    ''' <summary>
    ''' Looks up the row for codice and this PC identifier, which defaults to 0, and returns
    ''' descrizione from the first match or "". On an exception the empty Catch lets the function
    ''' end, so the result is Nothing.
    ''' </summary>
    Public Function LeggiValoredefault(codice As String, Optional MyIdentificaativopc As Integer = 0) As String
        Try
            Dim RSTPARAM As New ADODB.Recordset
            RSTPARAM.Open(ComandoConParametri("select * from valoridefault where codice=? and identificativopc=?", codice, MyIdentificaativopc), Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RSTPARAM.BOF = False Then
                Return RSTPARAM!descrizione
            End If
            RSTPARAM.Close()
            Return ""
        Catch ex As Exception

        End Try
    End Function
    Public Function EsisteColonnaGriglia(griglia As DataGridView, Nomecolonna As String) As Boolean
        For y As Integer = 0 To griglia.ColumnCount - 1
            If griglia.Columns(y).Name.ToUpper = Nomecolonna.ToUpper Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Writes a default value: it inserts a row when the lookup finds none and otherwise updates
    ''' every row with that codice and identifier. Any error is swallowed.
    ''' </summary>
    Public Sub ScriviValoredefault(codice As String, descrizione As String, Optional MyIdentificaativopc As Integer = 0)
        Try
            Dim RSTPARAM As New ADODB.Recordset
            RSTPARAM.Open(ComandoConParametri("select * from valoridefault where codice=? and identificativopc=?", codice, MyIdentificaativopc), Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RSTPARAM.BOF Then
                ComandoConParametri("insert into valoridefault (codice,descrizione,identificativopc) values (?,?,?)", codice, descrizione, MyIdentificaativopc).Execute()
            Else
                ComandoConParametri("update valoridefault set descrizione=? where codice=? and identificativopc=?", descrizione, codice, MyIdentificaativopc).Execute()
            End If
            RSTPARAM.Close()
        Catch ex As Exception

        End Try
    End Sub
#Region "griglia"

    ''' <summary>
    ''' Rebuilds the grid's columns from the recordset fields, using each field name as both key and
    ''' header, and then applies the stored widths. It reads from the current position to EOF and
    ''' leaves the recordset there.
    ''' </summary>
    Public Sub RiempiGrigliaFromRst(rst As ADODB.Recordset, griglia As DataGridView)
        griglia.Rows.Clear()
        griglia.ColumnCount = 0
        For Each Col As ADODB.Field In rst.Fields
            griglia.Columns.Add(Col.Name, Col.Name)
        Next
        LeggilarghezzaColonne(griglia)
        Dim Riga As Integer = -1
        While rst.EOF = False
            Riga += 1
            griglia.Rows.Add()
            For Each Col As ADODB.Field In rst.Fields
                If Col.Type = ADODB.DataTypeEnum.adDBDate Or Col.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                    ' A date field that is not a valid date leaves the cell empty.
                    If IsDate(Col.Value) Then griglia.Item(Col.Name, Riga).Value = Format(Col.Value, "d")
                ElseIf Col.Type = ADODB.DataTypeEnum.adNumeric Then
                    griglia.Item(Col.Name, Riga).Value = Format(Nulloto0(Col.Value), SFormato)
                Else
                    griglia.Item(Col.Name, Riga).Value = (Col.Value)
                End If
            Next
            rst.MoveNext()
        End While
    End Sub
    ''' <summary>
    ''' Keeps the grid's existing columns and fills only the fields whose names match a column,
    ''' ignoring case. Unlike RiempiGrigliaFromRst, it formats adCurrency rather than adNumeric and
    ''' does not pass the value through Nulloto0.
    ''' </summary>
    Public Sub RiempiGrigliaFromRstSuColonne(rst As ADODB.Recordset, griglia As DataGridView)
        griglia.Rows.Clear()
        LeggilarghezzaColonne(griglia)
        Dim Riga As Integer = -1
        While rst.EOF = False
            Riga += 1
            griglia.Rows.Add()
            For Each Col As ADODB.Field In rst.Fields
                If EsisteColonnaGriglia(griglia, Col.Name) Then
                    ' Looks up the grid column's own spelling of the name so the cell can be
                    ' indexed by it.
                    Dim Colonna As String = griglia.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Name.ToUpper = Col.Name.ToUpper).Name
                    If Col.Type = ADODB.DataTypeEnum.adDBDate Or Col.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
                        If IsDate(Col.Value) Then griglia.Item(Colonna, Riga).Value = Format(Col.Value, "d")
                    ElseIf Col.Type = ADODB.DataTypeEnum.adCurrency Then
                        griglia.Item(Colonna, Riga).Value = Format((Col.Value), SFormato)
                    Else
                        griglia.Item(Colonna, Riga).Value = (Col.Value)
                    End If
                End If
            Next
            rst.MoveNext()
        End While
    End Sub

#End Region

#End Region
#Region "gestione utilità col file ini"

    ''' <summary>
    ''' Reads or writes a tab-separated "codice&lt;TAB&gt;descrizione" file next to the executable.
    ''' "S", in any case, writes; any other tipo reads the second field of the first line whose code
    ''' matches, ignoring case. An empty codice returns "" in both modes.
    ''' </summary>
    Public Function Valoredefault(tipo As String, codice As String, Optional descrizione As String = "") As String
        Dim Mypercorso As String = My.Application.Info.DirectoryPath & "\" & "valoridefault.ini"
        Dim MieLineeFILE() As String = Nothing

        If codice = "" Then Return ""
        If tipo.ToUpper = "S" Then 'scrivo valore
            If File.Exists(Mypercorso) = True Then MieLineeFILE = File.ReadAllLines(Mypercorso)
            Dim ElementoTrovato As Boolean = False
            If Not IsNothing(MieLineeFILE) Then
                For Y As Integer = 0 To MieLineeFILE.Length - 1
                    If MieLineeFILE(Y).Split(vbTab)(0).ToUpper = codice.ToUpper Then
                        MieLineeFILE(Y) = MieLineeFILE(Y).Split(vbTab)(0) & vbTab & descrizione
                        ElementoTrovato = True
                        Exit For
                    End If
                Next
                ' The file is rewritten even when no line changed, which ends every line with a
                ' newline. Without this, the following AppendAllText, which adds no newline of its
                ' own, would join the new entry to the last line.
                File.WriteAllLines(Mypercorso, MieLineeFILE)
            End If
            If Not ElementoTrovato Then File.AppendAllText(Mypercorso, codice & vbTab & descrizione)
            Return ""
        Else 'cerco il valore se tipo<>"S"
            If File.Exists(Mypercorso) = True Then MieLineeFILE = File.ReadAllLines(Mypercorso)
            If Not IsNothing(MieLineeFILE) Then
                For Y As Integer = 0 To MieLineeFILE.Length - 1
                    If MieLineeFILE(Y).Split(vbTab)(0).ToUpper = codice.ToUpper Then Return MieLineeFILE(Y).Split(vbTab)(1)
                Next
            End If
            Return ""
        End If
    End Function


#End Region

End Module
