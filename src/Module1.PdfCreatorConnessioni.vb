' Shared connection strings and helpers for other forms. PdfcreatorModifyOpzion backs up
' PDFCreator's autosave settings in the current user's registry, points autosave at a target file
' and deletes any old copy; callers then print and poll PdfcreatorFileCreato until the file opens,
' at which point the settings are rewritten. Other routines turn a RichTextBox into HTML, fill an
' Excel template from form controls and print it or export it to PDF, and pick a random barcode
' not yet in magazz. Further helpers read a key from StringaConnessione, send text to the serial
' port configured for this PC, open the Prestashop MySQL connection, hash text with MD5 and read a
' value from an XML-like file.
Imports System.IO
Imports System.Xml
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel



Partial Module Module1

    ''' <summary>
    ''' Read by EstraiElementoStringaConnessione, which calls ToUpper on it, so it must be assigned
    ''' before that function runs.
    ''' </summary>
    Public StringaConnessione As String
    ''' <summary>
    ''' Rebuilt from scratch by each ConnettiAPrestashop call.
    ''' </summary>
    Public StringaConnessioneMySql As String


    ''' <summary>
    ''' Opens the PDFCreator Program key for writing, copies the current autosave values into Bart*
    ''' names, sets autosave to the given directory and filename, and returns True only if both
    ''' values read back equal the arguments.
    ''' </summary>
    Function PdfcreatorModifyOpzion(ByVal directory As String, ByVal filename As String) As Boolean

        Dim myreg As RegistryKey
        myreg = Registry.CurrentUser.OpenSubKey("Software\\PDFCreator\\Program", True)

        If IsNothing(myreg) Then
            MsgBox("Pdf Creator non installato", MsgBoxStyle.Critical)
            Return False
        End If

        Dim BartAutosaveDirectory As String
        Dim BartAutosaveFilename As String
        Dim BartAutosaveStartStandardProgram As String
        Dim BartUseAutosaveDirectory As String
        Dim BartUseAutosave As String
        Dim BartAutosaveFormat As String

        ' GetValue gives Nothing for a value that is absent, and the IsNothing checks below rely
        ' on that.
        BartAutosaveDirectory = myreg.GetValue("AutosaveDirectory")
        BartAutosaveFilename = myreg.GetValue("AutosaveFilename")
        BartAutosaveStartStandardProgram = myreg.GetValue("AutosaveStartStandardProgram")
        BartUseAutosaveDirectory = myreg.GetValue("UseAutosaveDirectory")
        BartUseAutosave = myreg.GetValue("UseAutosave")
        BartAutosaveFormat = myreg.GetValue("AutosaveFormat")


        myreg.SetValue("BartUseAutosave", "1")
        ' The copy is made only when both UseAutosave and UseAutosaveDirectory exist, so a first
        ' run on a fresh install writes no Bart* values except BartUseAutosave.
        If Not IsNothing(BartUseAutosave) And Not IsNothing(BartUseAutosaveDirectory) Then
            myreg.SetValue("BartAutosaveFormat", BartAutosaveFormat)
            myreg.SetValue("BartAutosaveDirectory", BartAutosaveDirectory)
            myreg.SetValue("BartAutosaveFilename", BartAutosaveFilename)
            ' The saved start-program value is the fixed 0, not the value read above.
            myreg.SetValue("BartAutosaveStartStandardProgram", 0)
            myreg.SetValue("BartUseAutosaveDirectory", BartUseAutosaveDirectory)
        End If

        myreg.SetValue("UseAutosave", "1")
        myreg.SetValue("UseAutosaveDirectory", "1")
        myreg.SetValue("AutosaveFormat", 0)
        myreg.SetValue("AutosaveDirectory", directory)
        myreg.SetValue("AutosaveFilename", filename)
        myreg.SetValue("AutosaveStartStandardProgram", "0")
        ' Deleting any old file at the target path means PdfcreatorFileCreato can only succeed
        ' once the new output has been written.
        If System.IO.File.Exists(directory & "\" & filename) Then System.IO.File.Delete(directory & "\" & filename)
        Return myreg.GetValue("AutosaveFilename") = filename And myreg.GetValue("AutosaveDirectory") = directory
    End Function

    ''' <summary>
    ''' Returns False while the file is missing or cannot be opened with a read lock. The registry
    ''' is then left untouched, so callers can poll until True. A missing registry key also ends in
    ''' the Catch and returns False. File number 1 is used directly, so a number 1 already open
    ''' elsewhere also makes it return False.
    ''' </summary>
    Function PdfcreatorFileCreato(ByVal nomefile As String) As Boolean
        Try
            FileOpen(1, nomefile, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead)
            FileClose(1)
            Dim myreg As RegistryKey
            myreg = Registry.CurrentUser.OpenSubKey("Software\\PDFCreator\\Program", True)
            Dim BartAutosaveDirectory As String
            Dim BartAutosaveFilename As String
            Dim BartAutosaveStartStandardProgram As String
            Dim BartUseAutosaveDirectory As String
            Dim BartUseAutosave As String
            Dim BartAutosaveFormat As String

            BartAutosaveDirectory = myreg.GetValue("BartAutosaveDirectory")
            BartAutosaveFilename = myreg.GetValue("BartAutosaveFilename")
            BartAutosaveStartStandardProgram = myreg.GetValue("BartAutosaveStartStandardProgram")
            BartUseAutosaveDirectory = myreg.GetValue("BartUseAutosaveDirectory")
            BartUseAutosave = myreg.GetValue("BartUseAutosave")
            BartAutosaveFormat = myreg.GetValue("BartAutosaveFormat")

            ' The Bart* backup exists only when PdfcreatorModifyOpzion found the values to save.
            If Not IsNothing(BartUseAutosaveDirectory) Then
                myreg.SetValue("UseAutosaveDirectory", BartUseAutosaveDirectory)
                myreg.SetValue("UseAutosave", BartUseAutosave)
                myreg.SetValue("AutosaveFormat", BartAutosaveFormat)
                myreg.SetValue("AutosaveDirectory", BartAutosaveDirectory)
                myreg.SetValue("AutosaveFilename", BartAutosaveFilename)
                myreg.SetValue("AutosaveStartStandardProgram", BartAutosaveStartStandardProgram)
            End If


            ' These fixed values are written after the restore in every case, so UseAutosave,
            ' AutosaveFormat, AutosaveDirectory, AutosaveFilename and AutosaveStartStandardProgram
            ' end here; only UseAutosaveDirectory keeps the restored value.
            myreg.SetValue("UseAutosave", "1")
            myreg.SetValue("AutosaveFormat", 0)
            myreg.SetValue("AutosaveDirectory", "<MyFiles>\")
            myreg.SetValue("AutosaveFilename", "<DateTime>")
            myreg.SetValue("AutosaveStartStandardProgram", "1")
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Builds HTML by selecting one character at a time. It opens or closes b, i and u tags when
    ''' those attributes change and starts a new span when the font family or size changes. It
    ''' escapes special characters by writing the entity into the box itself, then puts the original
    ''' RTF back.
    ''' </summary>
    Function FromRtf(ByVal rtf As System.Windows.Forms.RichTextBox) As String

        Dim rtfOriginale As String = rtf.Rtf

        Dim bold As Boolean = False
        Dim italic As Boolean = False
        Dim underline As Boolean = False
        Dim fontfamily As String = "Arial"
        Dim fontsize As Integer = 12


        ' Start at the beginning of the text, set the initial HTML and other variables.
        Dim html As String = String.Format("<div style=""text-align: left;""><span style=""font-family: Arial; font-size: 12pt;"">", vbCrLf)

        ' Iterate through the text and translate parts.
        Dim i As Integer = 0
        ' The box itself is rewritten while walking it. Each special character is replaced in
        ' place by its entity text, and i moves past the whole replacement: "&" becomes "&amp;"
        ' and i grows by 5.
        While i < rtf.Text.Length
            ' Replace the text based on the attributes of the beginning character - this logic could be extended to other properties.
            rtf.[Select](i, 1)

            ' The flags make tags appear only at transitions, so a run of ten bold characters
            ' yields one <b>.
            If rtf.SelectionFont.Bold AndAlso Not bold Then
                html += "<b>"
                bold = True
            ElseIf Not rtf.SelectionFont.Bold AndAlso bold Then
                html += "</b>"
                bold = False
            End If
            If rtf.SelectionFont.Italic AndAlso Not italic Then
                html += "<i>"
                italic = True
            ElseIf Not rtf.SelectionFont.Italic AndAlso italic Then
                html += "</i>"
                italic = False
            End If



            If rtf.SelectionFont.Underline AndAlso Not underline Then
                html += "<u>"
                underline = True
            ElseIf Not rtf.SelectionFont.Underline AndAlso underline Then
                html += "</u>"
                underline = False
            End If

            ' The family span is written with the previous size, so going from Arial 12 to Verdana
            ' 10 gives a Verdana 12 span followed by a Verdana 10 span.
            If fontfamily <> rtf.SelectionFont.FontFamily.Name Then
                html += String.Format("</span><span style=""font-family: {0}; font-size: {1}pt;"">", rtf.SelectionFont.FontFamily.Name, fontsize)
                fontfamily = rtf.SelectionFont.FontFamily.Name
            End If

            If fontsize <> rtf.SelectionFont.SizeInPoints Then
                html += String.Format("</span><span style=""font-family: {0}; font-size: {1}pt;"">", fontfamily, rtf.SelectionFont.SizeInPoints)
                ' The stored size is an Integer rounded by CInt, and the check above compares it
                ' with the unrounded SizeInPoints.
                fontsize = CInt(rtf.SelectionFont.SizeInPoints)
            End If


            ' Potentially replace the selected text with the HTML formatted text.
            Dim ct As String = rtf.SelectedText

            ' Each selection is a single character, so only single-character matches apply; any
            ' other character passes through unchanged.
            Select Case ct
                Case vbCr, vbLf
                    ct = "<br />"
                Case vbTab
                    ct = "&#09;"
                Case "&"
                    ct = "&amp;"
                Case "<"
                    ct = "&lt;"
                Case ">"
                    ct = "&gt;"
                Case " "
                    ct = "&nbsp;"
            End Select

            rtf.SelectedText = ct
            html += ct
            i += ct.Length

        End While

        ' Restoring the saved RTF undoes the entity text written into the box during the walk.
        rtf.SelectAll()
        rtf.SelectedRtf = rtfOriginale

        Return html & "</span></div>"
    End Function

    ''' <summary>
    ''' Opens an .xlsx template in a hidden Excel instance. Sheet 2 maps form controls to sheet 1:
    ''' column 2 holds a control name, column 1 a cell address or "&lt;&lt;". The filled sheet is
    ''' printed to Nomestampante or exported as PDF to Nomefilepdf, and the workbook closes without
    ''' saving.
    ''' </summary>
    Public Sub StampaxlsxOld(ByVal mypath As String, ByVal myform As Form, Optional ByVal Nomestampante As String = "", Optional ByVal Salvainpdf As Boolean = False, Optional ByVal Nomefilepdf As String = "")

        Dim xlo As Object
        Dim xlw As Object
        Dim mysheet As Worksheet
        Dim mysheetmacro As Worksheet

        xlo = New Excel.Application
        If Path.GetExtension(mypath).ToUpper() <> ".XLSX" Then
            MsgBox("File non compatibile", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        xlw = xlo.Workbooks.Open(mypath)
        xlo.visible = False
        xlw.activate()
        mysheet = xlw.Worksheets(1)
        mysheetmacro = xlw.Worksheets(2)


        Dim cellamemoria As String = ""
        Dim i As Integer

        i = 1
        ' Mapping stops at the first row whose column 2 is empty, so rows after a gap are ignored.
        While Not IsNothing(mysheetmacro.Cells(i, 2).value)
            cellamemoria = mysheetmacro.Cells(i, 2).value.ToString.Trim
            If cellamemoria <> "" Then
                If myform.Controls.ContainsKey(cellamemoria) Then

                    If TypeOf myform.Controls(cellamemoria) Is DataGridView Then
                        Dim myGrid As DataGridView = CType(myform.Controls(cellamemoria), DataGridView)
                        Dim colonnatarget As String = mysheetmacro.Cells(i, 1).value.ToString.Trim
                        ' Only the first character is read as the column letter, so "C5" gives
                        ' colonna 3 and riga 5.
                        Dim colonna As Integer = Asc(colonnatarget.Substring(0, 1).ToUpper()) - 64
                        Dim riga As Integer = CdblX(Mid(colonnatarget, 2))
                        Dim j As Integer

                        ' A first character that is not a letter gives a column of zero or less
                        ' (for "5", 53-64 is -11), and that mapping row is skipped.
                        If colonna > 0 And riga > 0 Then

                            For j = 0 To myGrid.ColumnCount - 1
                                ' Headers go across row riga, starting at the target column.
                                mysheet.Cells(riga, colonna + j).value = myGrid.Columns(j).HeaderText
                            Next

                            Dim k As Integer = -1
                            Dim q As Integer = myGrid.RowCount

                            ' Inserting q rows before row riga+2 pushes the template content
                            ' below the table down. With the header on row 5 and 3 grid rows, rows
                            ' 7-9 are inserted, data goes to rows 6-8, and the old row 7 ends up
                            ' at row 10.
                            mysheet.Rows(riga + 2).Resize(q).insert


                            ' Grid row kk lands on sheet row riga+kk+1, so the first data row sits
                            ' right under the headers; k always equals kk here.
                            For kk As Integer = 0 To myGrid.RowCount - 1
                                k += 1
                                For w As Integer = 0 To myGrid.ColumnCount - 1
                                    mysheet.Cells(riga + k + 1, colonna + w).value() = myGrid.Rows(kk).Cells(w).Value
                                Next
                            Next
                        End If
                    Else

                        cellamemoria = mysheetmacro.Cells(i, 1).value.ToString.Trim
                        If cellamemoria = "<<" Then
                            Dim oldvalue As String = "<<" & mysheetmacro.Cells(i, 2).value.ToString & ">>"
                            Dim newValue As String = myform.Controls(mysheetmacro.Cells(i, 2).value.ToString).Text
                            ' With Excel's Range.Replace, 2 is xlPart, so "<<Name>>" is replaced
                            ' even inside longer cell text, and 1 searches by rows,
                            ' case-insensitively.
                            mysheet.Cells.Replace(oldvalue, newValue, 2, 1, False, False, False)
                        Else

                            Dim colonna As Integer = Asc(cellamemoria.Substring(0, 1).ToUpper()) - 64
                            Dim riga As Integer = CdblX(Mid(cellamemoria, 2))
                            If colonna > 0 And riga > 0 Then
                                ' A plain address such as "B3" receives the control's Text
                                ' directly.
                                mysheet.Cells(riga, colonna).value = myform.Controls(mysheetmacro.Cells(i, 2).value.ToString).Text
                            End If
                        End If
                    End If
                End If
            End If
            i += 1
        End While

        ' Marking the workbook saved lets the close below skip the save prompt, so the template on
        ' disk keeps its placeholders.
        xlw.saved = True

        If Not Salvainpdf Then
            mysheet.PrintOutEx(, , , , Nomestampante, , , , )
        Else
            mysheet.ExportAsFixedFormat(XlFixedFormatType.xlTypePDF, Nomefilepdf)
        End If

        ' All workbooks are closed before Quit so the hidden instance ends.
        xlo.Workbooks.Close()
        xlo.Quit()

    End Sub


    ''' <summary>
    ''' Draws 12 random digits, each from 0 to 9 and leading zeros kept, appends CheckBar's result,
    ''' and repeats until the lookup in magazz returns something other than the candidate.
    ''' </summary>
    Public Function PrimoCodiceaBarredisponibile() As String

        Randomize()

        Do While True
            Dim codicebase As String = ""
            For i = 1 To 12
                Dim cifra As Integer = CInt(Int(Rnd() * 10))
                codicebase = codicebase & cifra
            Next
            codicebase = codicebase & CheckBar(codicebase)

            Dim Trovato As String = PrimoCampoPrimoRecord("Select codicebarre from magazz where codicebarre='" & codicebase & "'", Nothing)
            If Trovato <> codicebase Then
                Return codicebase
            End If
        Loop
    End Function

    ''' <summary>
    ''' Looks up chiave= case-insensitively but returns the value in its original case. With "Data
    ''' Source=SRV;Initial Catalog=DB" and key "data source", posizione is 1 and ';' is at 16, so
    ''' Substring(12, 3) gives "SRV". With no ';' after the key, the rest of the string is returned,
    ''' and a missing key gives "". The match is a plain substring search, so "SOURCE" also finds
    ''' "DATA SOURCE=".
    ''' </summary>
    Function EstraiElementoStringaConnessione(ByVal chiave As String) As String
        chiave = chiave.ToUpper
        Dim s As String = StringaConnessione.ToUpper
        Dim posizione As Integer
        posizione = InStr(s, chiave & "=")
        If posizione = 0 Then
            EstraiElementoStringaConnessione = ""
            Exit Function
        End If
        Dim finestringa As Integer = 0
        finestringa = InStr(posizione, s, ";")
        If finestringa = 0 Then
            EstraiElementoStringaConnessione = StringaConnessione.Substring(posizione + chiave.Length)
        Else
            EstraiElementoStringaConnessione = StringaConnessione.Substring(posizione + chiave.Length, finestringa - posizione - chiave.Length - 1)
        End If
    End Function

    ''' <summary>
    ''' Reads this PC's row in parametriperpc and writes myTesto once to the configured port; an
    ''' empty port field sends nothing.
    ''' </summary>
    Public Sub InvioStringaACustomXonXoff(ByVal myTesto As String)
        Dim myrec As New ADODB.Recordset
        Dim PortaSeriale As New SerialPort
        Dim vel() As String
        myrec.Open("select * from parametriperpc where identificativopc=" & IdentificativoPc, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If myrec.Fields("CommXonXoffPorta").Value.ToString.Trim <> "" Then
            Dim porta As String
            porta = myrec.Fields("CommXonXoffPorta").Value.ToString.Trim
            porta = PortaCommValida(porta)

            Try
                PortaSeriale.PortName = porta
                ' Expects "baud,parity,databits,threshold", for example "9600,N,8,1". Fewer than
                ' four parts raise an index error, which the Catch shows in a message box.
                vel = Split(myrec.Fields("CommXonXoffVelocità").Value.ToString.Trim, ",")
                PortaSeriale.BaudRate = vel(0)
                ' Letters other than N or E leave the port's parity unchanged.
                Select Case vel(1)

                    Case "N"
                        PortaSeriale.Parity = Parity.None

                    Case "E"
                        PortaSeriale.Parity = Parity.Even
                End Select
                PortaSeriale.DataBits = vel(2)
                PortaSeriale.ReceivedBytesThreshold = vel(3)
                PortaSeriale.Open()
                PortaSeriale.DiscardOutBuffer()
                PortaSeriale.Write(myTesto)
                PortaSeriale.Close()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)

            End Try

        End If
        myrec.Close()

    End Sub



    ''' <summary>
    ''' Builds an ODBC connection string from this PC's Prestashop settings, with port 3306 fixed,
    ''' stores it in StringaConnessioneMySql and returns the opened connection. Errors from Open
    ''' reach the caller.
    ''' </summary>
    Function ConnettiAPrestashop() As ADODB.Connection

        Dim miaConn As New ADODB.Connection
        Dim Myelencodsn As String
        Dim MyDriver As String
        Dim MyServer As String
        Dim MYDatabase As String
        Dim MyUsername As String
        Dim Mypassword As String

        Myelencodsn = ""

        MyDriver = "Driver={MySQL ODBC 5.1 Driver}"
        ' Server, database and credentials are this PC's settings in valoridefault.ini.
        MyServer = Valoredefault("L", "PrestashopServer")
        MYDatabase = Valoredefault("L", "PrestashopDatabase")
        MyUsername = Valoredefault("L", "PrestashopUser")
        Mypassword = Valoredefault("L", "PrestashopPassword")
        StringaConnessioneMySql = ""
        StringaConnessioneMySql = StringaConnessioneMySql & MyDriver & ";"
        StringaConnessioneMySql = StringaConnessioneMySql & "server=" & MyServer & ";"
        StringaConnessioneMySql = StringaConnessioneMySql & "user=" & MyUsername & ";"
        StringaConnessioneMySql = StringaConnessioneMySql & "database=" & MYDatabase & ";"
        StringaConnessioneMySql = StringaConnessioneMySql & "port=3306;"
        StringaConnessioneMySql = StringaConnessioneMySql & "password=" & Mypassword


        ' CursorLocation is set before Open so the client-side cursor applies to this connection.
        miaConn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        miaConn.Open(StringaConnessioneMySql)

        Return miaConn

    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of input and writes each of the 16 bytes as two lowercase hex digits,
    ''' giving 32 characters; the caller supplies the MD5 instance.
    ''' </summary>
    Public Function GetMd5Hash(ByVal md5Hash As MD5, ByVal input As String) As String


        Dim data As Byte() = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(input))


        Dim sBuilder As New StringBuilder()


        Dim i As Integer
        For i = 0 To data.Length - 1

            sBuilder.Append(data(i).ToString("x2"))
        Next i


        Return (sBuilder.ToString())

    End Function

    ''' <summary>
    ''' Scans the file as text, line by line, for the first line containing "&lt;Elemento&gt;" and
    ''' returns the text between that line's first '&gt;' and the next '&lt;'. For "
    ''' &lt;Porta&gt;COM3&lt;/Porta&gt;", inizio is 9 and finr is 14, so Mid returns "COM3".
    ''' </summary>
    Public Function LEggiValoreXML(ByVal nomefile As String, ByVal Elemento As String, Optional ByVal Elementopadre As String = "")

        Dim valoreritornato As String = ""
        Dim numfile As Integer = FreeFile()
        FileOpen(numfile, nomefile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Dim MyVal As String = ""


        While Not EOF(numfile)
            MyVal = LineInput(numfile)
            If InStr(MyVal, "<" & Elemento & ">") > 0 Then
                Dim inizio As Integer
                Dim finr As Integer
                inizio = InStr(MyVal, ">")
                finr = InStr(inizio, MyVal, "<")
                valoreritornato = Mid(MyVal, inizio + 1, finr - inizio - 1)
                If valoreritornato <> "" Then
                    FileClose(numfile)
                    Return valoreritornato
                End If
                ' The search stops at the first matching line even when its value is empty, so a
                ' later occurrence is never read.
                Exit While
            End If
        End While
        FileClose(numfile)
        Return ""

    End Function
End Module
