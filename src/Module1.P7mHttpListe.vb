' Pulls the XML text out of signed .p7m files, posts raw bytes over HTTP, and fills lookup lists
' from database tables for data-entry controls. XmlDaP7m is the entry point for extraction. A
' Parametri setting decides whether it hands the file to XmlDaP7mOpenSSL, which runs the openssl
' command line through cmd.exe, or strips the signature wrapper from the text itself. Both paths
' show a message box and return "" on any exception. Each picker routine stores its caller in the
' module-wide ActControl, opens an ADO recordset on the shared Conn, copies the rows into a new
' FrmListaGen's Lista grid and shows that form modally.
Imports System.IO
Imports System.Net
Imports System.Text

Partial Module Module1
    ''' <summary>
    ''' Module-wide, and overwritten by every picker routine below before its form is shown, so it
    ''' holds the control of the most recent lookup.
    ''' </summary>
    Public ActControl As Control
    ''' <summary>
    ''' Returns the signed content of a .p7m file as text, or "" when the file is missing, openssl
    ''' writes no output or an exception occurs. Files with any other extension are copied to
    ''' xmltempB.xml and read back unchanged.
    ''' </summary>
    Function XmlDaP7mOpenSSL(ByVal Nomefile As String) As String
        Try
            If System.IO.File.Exists(Nomefile) = False Then
                Return ""
            End If
            If IO.Path.GetExtension(Nomefile).ToUpper = ".P7M" Then
                Dim myarray() As Byte

                ' Both temporary files sit in the application folder under fixed names, so every
                ' call overwrites the last one's. Deleting them first makes the existence check at
                ' the end fail when openssl writes nothing, instead of returning an older call's
                ' output.
                If IO.File.Exists(My.Application.Info.DirectoryPath & "\xmltempA.xml") Then IO.File.Delete(My.Application.Info.DirectoryPath & "\xmltempA.xml")
                If IO.File.Exists(My.Application.Info.DirectoryPath & "\xmltempB.xml") Then IO.File.Delete(My.Application.Info.DirectoryPath & "\xmltempB.xml")
                myarray = System.IO.File.ReadAllBytes(Nomefile)
                ' A final byte of 61 is the ASCII "=" padding of Base64. Such a file is treated as
                ' Base64 text and decoded to DER before openssl sees it; any other file is written
                ' out as it is.
                If myarray(myarray.Length - 1) = 61 Then
                    Dim encodedString As String
                    Dim EncodedSignature As Byte()

                    encodedString = Encoding.ASCII.GetString(myarray)
                    EncodedSignature = Convert.FromBase64String(encodedString)
                    System.IO.File.WriteAllBytes(My.Application.Info.DirectoryPath & "\xmltempA.xml", EncodedSignature)
                Else
                    System.IO.File.WriteAllBytes(My.Application.Info.DirectoryPath & "\xmltempA.xml", myarray)
                End If
                Dim Processo As System.Diagnostics.Process = New System.Diagnostics.Process()

                Processo.StartInfo.FileName = "cmd.exe"
                Processo.StartInfo.CreateNoWindow = True
                Processo.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Processo.StartInfo.UseShellExecute = False
                Processo.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                ' The working directory is the application folder, so the relative names
                ' xmltempA.xml and xmltempB.xml in the openssl command resolve to the files
                ' prepared above.
                Processo.StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath

                Processo.StartInfo.RedirectStandardInput = True
                Processo.StartInfo.RedirectStandardOutput = True
                Processo.Start()
                Dim scrivi As StreamWriter = Processo.StandardInput
                Dim leggi As StreamReader = Processo.StandardOutput
                scrivi.WriteLine("echo Attendere la chiusura di questa finestra")
                ' -inform DER reads the binary signed envelope, -noverify skips checking the
                ' signer certificate, and -out writes only the embedded content to xmltempB.xml.
                scrivi.WriteLine("openssl smime -verify -inform DER -in xmltempA.xml -noverify -out xmltempB.xml")
                ' Closing standard input ends the cmd session after the two commands run, which is
                ' what lets WaitForExit return.
                scrivi.Close()
                Processo.WaitForExit()
                Processo.Close()

            Else
                ' The third argument lets Copy overwrite the xmltempB.xml left by an earlier call.
                System.IO.File.Copy(Nomefile, My.Application.Info.DirectoryPath & "\xmltempB.xml", True)
            End If
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\xmltempB.xml") Then
                Return System.IO.File.ReadAllText(My.Application.Info.DirectoryPath & "\xmltempB.xml")
            Else
                Return ""
            End If
        Catch ex As Exception
            MsgBox(Nomefile & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Uses the openssl route when the Parametri field is set. Otherwise it reads the file as UTF-8
    ''' and deletes the chunk headers that split the content. It then cuts from the end of the XML
    ''' declaration to the last "FatturaElettronica&gt;" and finally drops characters outside the
    ''' kept range.
    ''' </summary>
    Function XmlDaP7m(ByVal Nomefile As String) As String
        If Parametri.Fields!XmlDaP7mOpenSSL.Value Then
            Return XmlDaP7mOpenSSL(Nomefile)
        End If
        Try
            If System.IO.File.Exists(Nomefile) = False Then
                Return ""
            End If
            Dim FileFirmato As System.IO.FileInfo
            FileFirmato = My.Computer.FileSystem.GetFileInfo(Nomefile)

            Dim MyH As String
            Dim MyA As String
            ' Declaration endings are tried in array order, and the first ending found anywhere in
            ' the text wins, even if another ending occurs later.
            Dim FineDichiarazione(4) As String
            Dim i As Integer
            Dim j As Integer
            Dim codice As Integer
            Dim inizio As Integer


            MyH = System.IO.File.ReadAllText(FileFirmato.FullName, Encoding.UTF8)
            FineDichiarazione(0) = """?>"
            FineDichiarazione(1) = """ ?>"
            FineDichiarazione(2) = "'?>"
            FineDichiarazione(3) = "' ?>"
            FineDichiarazione(4) = "'?>"

            MyA = ""
            j = 0
            i = 0
            MyA = MyH

            Dim myCancella As Boolean

            'toglie codici OCTET
            While 1 = 1
                myCancella = False
                For codice = 1 To 4
                    ' InStr is 1-based and returns 0 when the code is absent; the Substring calls
                    ' below subtract one to convert. When a match sits within the last two
                    ' characters, Mid returns "" and Asc raises, which the handler turns into a
                    ' message box and a "" result.
                    j = InStr(MyA, Chr(codice), CompareMethod.Binary)
                    If j > 0 Then
                        ' Pass one removes a control character together with the three characters
                        ' after it (a chunk header such as 04 82 03 E8), but only when the second
                        ' of those three is also code 4 or lower.
                        ' Each pass handles only the first match for each of codes 1 to 4, so the
                        ' loop runs until a pass removes nothing.
                        If Asc(Mid(MyA, j + 2, 1)) <= 4 Then
                            MyA = MyA.Substring(0, j - 1) & MyA.Substring(j + 1 + 2)
                            myCancella = True
                        End If
                    End If
                Next
                If Not myCancella Then Exit While
            End While

            While 1 = 1
                myCancella = False
                For codice = 1 To 4
                    ' Pass two removes any character with code 1 to 4 that pass one left behind,
                    ' with the character after it (a chunk header such as 04 41), one occurrence
                    ' per code each pass, until none remain.
                    j = InStr(MyA, Chr(codice), CompareMethod.Binary)
                    If j > 0 Then
                        MyA = MyA.Substring(0, j - 1) & MyA.Substring(j + 1)
                        myCancella = True
                    End If
                Next
                If Not myCancella Then Exit While
            End While
            MyH = MyA

            ' This is the fallback start. When none of the declaration endings occurs, the cut
            ' begins at the first "<" of the text.
            inizio = InStr(MyH, "<", CompareMethod.Binary)
            i = 1
            For Each myS As String In FineDichiarazione
                ' InStrRev with -1 searches from the end, so the last occurrence of each ending is
                ' used. A nonzero result counts as True in the If below and sets the start just
                ' past the "?>".
                i = InStrRev(MyH, myS, -1, CompareMethod.Binary)
                If i Then inizio = i + myS.Length : Exit For
            Next
            ' The last match ends the cut, so anything after it is dropped. If the text has no
            ' such tag, j is 0, the length goes negative, Substring raises and the caller gets "".
            j = InStrRev(MyH, "FatturaElettronica>", -1, CompareMethod.Binary)
            ' The start index is 1-based, so it is shifted by one. The length runs up to and
            ' including the ">" of the last "FatturaElettronica>". For example, inizio = 40 and j =
            ' 1000 give Substring(39, 979), which ends at index 1017.
            MyA = MyH.Substring(inizio - 1, j - (inizio) + "FatturaElettronica>".Length)
            ' Removes codes 0 to 8, anything above 126 and "?" (63), keeping tab, line breaks and
            ' printable ASCII, so "A?é>" becomes "A>". After a removal the next character slides
            ' into index i, so the inner loop checks the same index again. The cut always ends
            ' with ">" (62), which is kept, so the inner loop never steps past the end of the
            ' string.
            i = -1
            While i < MyA.Length - 1
                i += 1
                Dim myok As Boolean
                myok = False
                While myok = False
                    Select Case Asc(MyA.Substring(i, 1))
                        Case < 9, > 126, 63
                            MyA = MyA.Substring(0, i) & MyA.Substring(i + 1, MyA.Length - i - 1)
                            myok = False
                        Case Else
                            myok = True
                    End Select
                End While
            End While
            Return MyA

        Catch ex As Exception
            MsgBox(Nomefile & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Sends the bytes as the request body with the given content type and method, then returns the
    ''' whole response body as a string. Nothing is caught here, so a failed connection or, for
    ''' HTTP, an error status raised by GetResponse reaches the caller.
    ''' </summary>
    Public Function SendRequest(uri As Uri, jsonDataBytes As Byte(), contentType As String, method As String) As String
        Dim request As WebRequest = WebRequest.Create(uri)
        request.ContentType = contentType
        request.Method = method
        ' ContentLength is taken from the array before the request stream is opened, and exactly
        ' that many bytes are written to it.
        request.ContentLength = jsonDataBytes.Length
        Dim requestStream As Stream = request.GetRequestStream()
        requestStream.Write(jsonDataBytes, 0, jsonDataBytes.Length)
        requestStream.Close()

        Dim responseStream As Stream = request.GetResponse().GetResponseStream()
        ' The StreamReader is built without an encoding, so it reads UTF-8 unless the body starts
        ' with a byte order mark for another encoding.
        Dim reader As StreamReader = New StreamReader(responseStream)
        Dim responseJson = reader.ReadToEnd()
        reader.Close()
        responseStream.Close()
        Return responseJson
    End Function

    ''' <summary>
    ''' Lists every row of tab_iva ordered by codice, with no filter from the control's text, and
    ''' opens the form only when at least one row came back.
    ''' </summary>
    Sub TabellaCodiciiva(ByVal Controllo As Control)
        Dim FF As New FrmListaGen
        ActControl = Controllo
        Dim rec As New ADODB.Recordset
        Dim campo As String
        Dim tabella As String
        campo = "codice"
        tabella = "tab_iva"
        rec.Open("select * from " & tabella & " order by " & campo, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        FF.Text = "Elenco voci"
        FF.Lista.ColumnCount = 2
        FF.Lista.RowCount = 0
        FF.Lista.Columns(0).HeaderText = "Codice"
        FF.Lista.Columns(1).HeaderText = "Descrizione"
        FF.Lista.Columns(0).Width = 100
        FF.Lista.Columns(1).Width = FF.Lista.Width
        FF.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FF.Lista.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' The row counter is an Int16, and VB checks integer overflow. A table of more than 32768
        ' rows therefore raises OverflowException in the loop, and nothing in this routine catches
        ' it.
        Dim mynR As Int16
        mynR = -1

        While rec.EOF = False
            mynR += 1
            FF.Lista.Rows.Add()
            FF.Lista.Item(0, mynR).Value = rec.Fields!Codice.Value
            FF.Lista.Item(1, mynR).Value = rec.Fields!descrizione.Value
            rec.MoveNext()
        End While
        rec.Close()

        If mynR > -1 Then
            ' After the loop mynR is the last row index, so mynR + 1 equals the number of records
            ' read. For three records mynR is 2 and RowCount becomes 3.
            FF.Lista.RowCount = mynR + 1
            FF.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' The table and column names come from the caller and go into the SQL text as they are.
    ''' iniziale is a LIKE prefix with single quotes doubled, so "D'A" becomes 'D''A%'. The second
    ''' grid header shows the description column's name.
    ''' </summary>
    Sub TabellaIdDescrizione(ByVal sender As Control, ByVal MyTabella As String, Optional ByVal iniziale As String = "", Optional ByVal campoid As String = "id", Optional ByVal campodescrizione As String = "Descrizione")
        Dim FF As New FrmListaGen
        ActControl = sender
        Dim rec As New ADODB.Recordset
        Dim campo As String
        Dim tabella As String
        campo = campoid
        tabella = MyTabella
        rec.Open("select * from " & tabella & " where " & campodescrizione & " like '" & iniziale.Replace("'", "''") & "%' order by " & campodescrizione, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        FF.Text = "Elenco voci"
        FF.Lista.ColumnCount = 2
        FF.Lista.RowCount = 0
        FF.Lista.Columns(0).HeaderText = "Codice"
        FF.Lista.Columns(1).HeaderText = campodescrizione
        FF.Lista.Columns(0).Width = 100
        FF.Lista.Columns(1).Width = FF.Lista.Width
        FF.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FF.Lista.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim mynR As Int16
        mynR = -1

        While rec.EOF = False
            mynR += 1
            FF.Lista.Rows.Add()
            FF.Lista.Item(0, mynR).Value = rec.Fields(campoid).Value
            FF.Lista.Item(1, mynR).Value = rec.Fields(campodescrizione).Value
            rec.MoveNext()
        End While

        If mynR > -1 Then
            FF.Lista.RowCount = mynR + 1
            FF.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Lists categoria rows whose descrizione starts with the control's current text, passed
    ''' through rp, sorted by codice, and adds the master field as a third column.
    ''' </summary>
    Sub TabellaCategorie(ByVal Controllo As Control)
        Dim FF As New FrmListaGen
        ActControl = Controllo
        Dim rec As New ADODB.Recordset
        Dim campo As String
        Dim tabella As String
        campo = "codice"
        tabella = "categoria"
        rec.Open("select * from " & tabella & " where descrizione like '" & rp(Controllo.Text) & "%' order by " & campo, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        FF.Text = "Elenco voci"
        FF.Lista.ColumnCount = 3
        FF.Lista.RowCount = 0
        FF.Lista.Columns(0).HeaderText = "Codice"
        FF.Lista.Columns(1).HeaderText = "Descrizione"
        FF.Lista.Columns(2).HeaderText = "Master"
        FF.Lista.Columns(0).Width = 100
        FF.Lista.Columns(1).Width = FrmListaGen.Lista.Width
        FF.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FF.Lista.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim mynR As Int16
        mynR = -1

        While rec.EOF = False
            mynR += 1
            FF.Lista.Rows.Add()
            FF.Lista.Item(0, mynR).Value = rec.Fields!Codice.Value
            FF.Lista.Item(1, mynR).Value = rec.Fields!descrizione.Value
            FF.Lista.Item(2, mynR).Value = rec.Fields!master.Value
            rec.MoveNext()
        End While

        If mynR > -1 Then
            FF.Lista.RowCount = mynR + 1
            FF.ShowDialog()
        End If

    End Sub
    ''' <summary>
    ''' Builds the article query piece by piece; "where true" lets every later condition begin with
    ''' " and". The left join keeps articles with no matching supplier, leaving a null ragione in
    ''' their Fornitore cell. The NOT IN subquery drops every article id listed as idarticolo in
    ''' composti.
    ''' </summary>
    Sub TabellaArticoli(ByVal Controllo As Control)
        Dim FF As New FrmListaGen
        ActControl = Controllo
        Dim rec As New ADODB.Recordset
        Dim mys As String = ""
        mys &= "select magazz.*,clienti.ragione from magazz left join clienti on clienti.codice=magazz.codfornitore where true"
        mys &= " and descrizione like '" & Controllo.Text.Replace("'", "''") & "%'"
        mys &= " and   magazz.id not in (select idarticolo from composti)"   '' composto elemento padre
        mys &= " order by descrizione"
        rec.Open(mys, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        FF.Text = "Elenco voci"
        ' Columns are cleared and re-added by name, so the cells below are addressed as "codice",
        ' "descrizione" and "fornitore" rather than by position.
        FF.Lista.ColumnCount = 0
        FF.Lista.RowCount = 0
        FF.Lista.Columns.Add("codice", "Codice")
        FF.Lista.Columns.Add("descrizione", "Descrizione")
        FF.Lista.Columns.Add("fornitore", "Fornitore")
        FF.Lista.Columns("codice").HeaderText = "Codice"
        FF.Lista.Columns("descrizione").HeaderText = "Descrizione"
        FF.Lista.Columns("fornitore").HeaderText = "Fornitore"
        FF.Lista.Columns("codice").Width = 100
        FF.Lista.Columns("descrizione").Width = FrmListaGen.Lista.Width
        FF.Lista.Columns("codice").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FF.Lista.Columns("descrizione").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim mynR As Int16
        mynR = -1

        While rec.EOF = False
            mynR += 1
            FF.Lista.Rows.Add()
            FF.Lista.Item("codice", mynR).Value = rec.Fields!Codice.Value
            FF.Lista.Item("descrizione", mynR).Value = rec.Fields!descrizione.Value
            FF.Lista.Item("fornitore", mynR).Value = rec.Fields!ragione.Value
            rec.MoveNext()
        End While
        rec.Close()

        If mynR > -1 Then
            FF.Lista.RowCount = mynR + 1
            FF.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Lists all causalimovimenti rows ordered by id, with the id value shown in the Codice column.
    ''' </summary>
    Sub TabellaCausaliMovimenti(ByVal Controllo As Control)
        Dim FF As New FrmListaGen
        ActControl = Controllo
        Dim rec As New ADODB.Recordset
        Dim campo As String
        Dim tabella As String
        campo = "id"
        tabella = "causalimovimenti"
        rec.Open("select * from " & tabella & " order by " & campo, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        FF.Text = "Elenco voci"
        FF.Lista.ColumnCount = 2
        FF.Lista.RowCount = 0
        FF.Lista.Columns(0).HeaderText = "Codice"
        FF.Lista.Columns(1).HeaderText = "Descrizione"
        FF.Lista.Columns(0).Width = 100
        FF.Lista.Columns(1).Width = FF.Lista.Width
        FF.Lista.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FF.Lista.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Dim mynR As Int16
        mynR = -1

        While rec.EOF = False
            mynR += 1
            FF.Lista.Rows.Add()
            FF.Lista.Item(0, mynR).Value = rec.Fields!id.Value
            FF.Lista.Item(1, mynR).Value = rec.Fields!descrizione.Value
            rec.MoveNext()
        End While

        If mynR > -1 Then
            FF.Lista.RowCount = mynR + 1
            FF.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Searches clienti by a ragione prefix taken from the control, which must be a TextBox or the
    ''' CType cast raises InvalidCastException. Rows match when tipo starts with the upper-cased
    ''' Tipo or is blank, so the default "" matches every type. Unlike the other pickers, the form
    ''' opens even with no rows and is disposed once closed.
    ''' </summary>
    Sub TabellaAnagrafica(ByVal controllo As Control, Optional ByVal Tipo As String = "")
        Dim Ricerca As String
        Ricerca = CType(controllo, TextBox).Text
        Dim FF As New FrmListaGen
        ActControl = controllo

        FF.Lista.ColumnCount = 5
        FF.Lista.Rows.Clear()
        FF.Lista.Columns(0).HeaderText = "Cod."
        FF.Lista.Columns(1).HeaderText = "Tipo"
        FF.Lista.Columns(2).HeaderText = "Ragione sociale"
        FF.Lista.Columns(3).HeaderText = "Indirizzo"
        FF.Lista.Columns(4).HeaderText = "Città"

        Dim mys As String
        Dim rec As New ADODB.Recordset
        ' A search text of "0" is treated as empty, so every client of the chosen type is listed.
        If Ricerca = "0" Then Ricerca = ""
        mys = "select * from clienti where (tipo like '" & Tipo.ToUpper.Replace("'", "''") & "%' or trim(tipo)='')" &
              " and ragione like '" & rp(Ricerca) & "%' order by ragione "
        rec.Open(mys, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' On an empty recordset BOF and EOF are both true, so this check skips the loop and leaves
        ' the grid without rows.
        If rec.BOF = False Then
            Dim c As Integer = -1
            While rec.EOF = False
                c += 1
                FF.Lista.Rows.Add()
                FF.Lista.Item(0, c).Value = rec("codice").Value
                FF.Lista.Item(1, c).Value = Trim(rec("tipo").Value)
                FF.Lista.Item(2, c).Value = Trim(rec("ragione").Value)
                FF.Lista.Item(3, c).Value = rec("indirizzo").Value
                FF.Lista.Item(4, c).Value = rec("Citta").Value
                rec.MoveNext()
            End While
        End If
        FF.ShowDialog()
        FF.Dispose()

    End Sub

    ''' <summary>
    ''' The query depends on the control text. Numeric text such as "12" lists the whole pagamento
    ''' table, while "Ri" lists only descriptions starting with "Ri". Empty text is not numeric, so
    ''' it goes through the LIKE with an empty prefix. The form opens, and is disposed, only when at
    ''' least one row was read.
    ''' </summary>
    Sub ModalitaPagamento(ByVal controllo As Control)
        ActControl = controllo
        Dim Campo As String = "descrizione"
        Dim tabella As String = "pagamento"
        Dim rec As New ADODB.Recordset
        If Not IsNumeric(controllo.Text) Then
            rec.Open("select * from " & tabella & " where " & Campo & " like '" & rp(controllo.Text) & "%' order by codice", Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rec.Open("select * from " & tabella & "  order by codice", Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        Dim FF As New FrmListaGen
        FF.Text = "Elenco " & Campo
        Dim griglia As DataGridView = FF.Lista
        griglia.Rows.Clear()
        griglia.RowCount = 0
        griglia.ColumnCount = 2
        griglia.Columns(0).HeaderText = "Cod."
        griglia.Columns(1).HeaderText = "Descrizione"
        Dim i As Integer
        i = -1
        While rec.EOF = False
            i += 1
            griglia.Rows.Add()
            griglia.Item(0, i).Value = rec.Fields!codice.Value
            griglia.Item(1, i).Value = rec.Fields!descrizione.Value
            rec.MoveNext()
        End While
        rec.Close()
        If i > -1 Then
            FF.ShowDialog()
            FF.Dispose()
        End If
        griglia = Nothing

    End Sub

End Module
