' Sends command strings to a cash register over a serial port, a TCP connection or both, depending
' on this PC's row in parametriperpc. It also merges PDF files with iTextSharp, uploads files by
' FTP and fills a grid with payment instalments from a Pagamento row. It looks up VAT rates in
' tab_iva. The module-level fields carry state shared across calls: the PC identifier that selects
' the register settings, the FTP credentials, the open Parametri recordset and one shared serial
' port. Each database routine opens its own recordset on the shared Conn.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports ADODB
Imports System.Threading
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO.Ports

Partial Module Module1
    ''' <summary>
    ''' Key into parametriperpc; SendDataToEcr reads its register settings from the row that matches
    ''' it.
    ''' </summary>
    Public IdentificativoPc As Int32
    ''' <summary>
    ''' Default FTP host, user and password for ftpInviofile and PDAftpInviofile; PDAftpInviofile
    ''' may replace them from Parametri.
    ''' </summary>
    Public indirizzoftp As String
    Public nomeutenteftp As String
    Public passwordftp As String
    ''' <summary>
    ''' Must be open before PDAftpInviofile runs, since that function reads its PDa FTP fields.
    ''' </summary>
    Public Parametri As Recordset
    Public Cassan, Sottocassan As Integer
    Public ListaIdDaSelezionatoFrmElenco As New List(Of Long)
    ''' <summary>
    ''' One port object for the whole module, opened and closed inside each serial send.
    ''' </summary>
    Private mscomm1 As New SerialPort

    ''' <summary>
    ''' Sends each string in ListaComandi, in order, over the serial port if "seriale" is set, and
    ''' then over TCP if "ethernet" is set. A validation failure in the serial part leaves the sub
    ''' before the TCP part runs.
    ''' </summary>
    Public Sub SendDataToEcr(ByVal ListaComandi As List(Of String))
        Dim rsParamPc As New Recordset
        rsParamPc.Open("select * from parametriperpc where identificativopc=" & IdentificativoPc, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rsParamPc.Fields("seriale").Value Then 'collegamento viaa COM
            ' An empty result from PortaCommValida is treated as no usable port.
            If PortaCommValida(rsParamPc.Fields("CommXonXoffPorta").Value.ToString.Trim) = "" Then
                MsgBox("Nessuna porta com indicata", vbExclamation)
                Exit Sub
            End If

            Dim par() As String
            Try
                mscomm1.PortName = PortaCommValida(rsParamPc.Fields("CommXonXoffPorta").Value.ToString.Trim)
                ' The speed field holds comma-separated settings: baud, parity letter, data bits,
                ' receive threshold. For example, "9600,N,8,1" gives 9600 baud, no parity, 8 data
                ' bits and a threshold of 1. A parity letter other than N, E or O leaves the
                ' port's current parity unchanged.
                par = Split(rsParamPc.Fields("CommXonXoffVelocità").Value.ToString.Trim, ",")
                mscomm1.BaudRate = CInt(par(0))
                Select Case par(1)
                    Case "N"
                        mscomm1.Parity = Parity.None
                    Case "E"
                        mscomm1.Parity = Parity.Even
                    Case "O"
                        mscomm1.Parity = Parity.Odd
                End Select

                mscomm1.DataBits = CInt(par(2))
                mscomm1.ReceivedBytesThreshold = CInt(par(3))
                mscomm1.Open()
                ' Drops any leftover output so only the new commands reach the register.
                mscomm1.DiscardOutBuffer()

                For IndiceComandi As Integer = 0 To ListaComandi.Count - 1

                    mscomm1.Write(ListaComandi(IndiceComandi)) 'STAMPA FISCALE

                    If rsParamPc.Fields("ecoecr").Value Then
                        Dim TempoIniziale As TimeSpan
                        Dim TempoAttualeLettura As TimeSpan
                        TempoIniziale = My.Computer.Clock.LocalTime.TimeOfDay

                        ' With echo enabled, this loop runs for the full 20 seconds after each
                        ' command, because its only exit is the time check. It polls every 20 ms
                        ' with a 100 ms read timeout. Minutes and seconds of the elapsed span are
                        ' combined, so 0:00:21 counts as 21 seconds.
                        Do
                            TempoAttualeLettura = My.Computer.Clock.LocalTime.TimeOfDay.Subtract(TempoIniziale)
                            If Not (TempoAttualeLettura.Minutes * 60) + TempoAttualeLettura.Seconds < 20 Then Exit Do

                            Threading.Thread.Sleep(20)

                            mscomm1.ReadTimeout = 100
                            Dim ValoreXoffDecimale As Integer
                            Try
                                ValoreXoffDecimale = mscomm1.ReadChar
                            Catch ex As TimeoutException
                                Continue Do
                            End Try
                            ' Replies of character code 3, 7, 21 or 24 get a character 6 written
                            ' back. Any other character is ignored and polling goes on.
                            If ValoreXoffDecimale = 3 Or ValoreXoffDecimale = 7 Or ValoreXoffDecimale = 21 Or ValoreXoffDecimale = 24 Then
                                mscomm1.Write(Chr(6))
                            End If

                        Loop
                    End If
                Next

            Catch ex As Exception
                MsgBox(ex.Message, vbCritical)
            Finally
                ' Closes the port even after an error, so the next call can open it again.
                mscomm1.Close()
            End Try
        End If

        If rsParamPc.Fields("ethernet").Value Then
            If rsParamPc.Fields("ipaddressecr").Value.ToString.Trim = "" Then
                MsgBox("Nessun indirizzo IP indicato", vbExclamation)
                Exit Sub
            End If
            If rsParamPc.Fields("portaecr").Value.ToString.Trim = "" Then
                MsgBox("Nessuna porta indicata", vbExclamation)
                Exit Sub
            End If

            Dim tcpClient As System.Net.Sockets.TcpClient
            Try
                Application.DoEvents()

                ' A trial connection confirms the register accepts TCP before anything is sent. A
                ' refused or unresolved address ends the sub with a message.
                tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
            Catch ex As Exception
                MsgBox("Connessione fallita!" & vbCrLf & ex.Message, vbCritical, "Errore")
                Exit Sub
            End Try

            If Not tcpClient.Connected Then
                MsgBox("Impossibile connettersi al ECR", vbCritical)
                Exit Sub
            End If
            ' The trial connection is only a probe. Commands use the connections opened below.
            tcpClient.Close()

            If Not My.Computer.Network.Ping(rsParamPc.Fields("ipaddressecr").Value) Then
                MsgBox("Impossibile raggiungere l'indirizzo " & rsParamPc.Fields("ipaddressecr").Value, vbExclamation)
                Exit Sub
            End If
            Dim inizioAttesa As DateTime
            ' Unicaconnessioneecr selects the mode. When set, one connection is opened here and
            ' kept for every command. When zero, each write and each reply read opens and closes
            ' its own connection.
            If rsParamPc.Fields("Unicaconnessioneecr").Value Then
                tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
            End If


            For IndiceComandi As Integer = 0 To ListaComandi.Count - 1

                If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then

                    tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
                End If
                Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(ListaComandi(IndiceComandi)) 'STAMPA FISCALE
                Dim ns As System.Net.Sockets.NetworkStream = tcpClient.GetStream()
                ns.Write(bytes, 0, bytes.Length)

                If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                    tcpClient.Close()
                End If
                'questo serve per rileggere il comando che è uscito dalla porta rs232 e comunicarlela pp periferica.
                If rsParamPc.Fields("ecoecr").Value And rsParamPc.Fields("xonxoff").Value Then
                    If (rsParamPc.Fields("Unicaconnessioneecr").Value = 0) Then
                        tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
                    End If

                    Dim Comandoletto As String

                    Comandoletto = ""


                    inizioAttesa = Now

                    ' Waits up to about 10 seconds for incoming data, keeping the UI responsive.
                    ' DateDiff counts whole seconds, so the wait ends when the tenth second
                    ' boundary passes.
                    Do While tcpClient.Available = 0 And DateDiff(DateInterval.Second, inizioAttesa, Now) < 10
                        System.Windows.Forms.Application.DoEvents()
                    Loop
                    If tcpClient.Available > 0 Then
                        ' Reads exactly the bytes available at this moment, so a reply arriving in
                        ' pieces is only partly read here.
                        bytes = New Byte(tcpClient.Available - 1) {}

                        ns = tcpClient.GetStream()
                        ns.Read(bytes, 0, bytes.Length)
                        Comandoletto = System.Text.Encoding.ASCII.GetString(bytes)
                    End If
                    If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                        tcpClient.Close()
                    End If
                    If Comandoletto = "" Then
                        MsgBox("ECR è connesso ma non risponde!", vbExclamation)
                        Exit Sub
                    End If


                End If
                'questa eco scatta solo x byic. byic ne legge 4 di fila.)

                If rsParamPc.Fields("ecoecr").Value And rsParamPc.Fields("Custom").Value Then

                    If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                        tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
                    End If
                    Dim ComandoLettoDiagnostica As String

                    ComandoLettoDiagnostica = ""


                    inizioAttesa = Now

                    Do While tcpClient.Available = 0 And DateDiff(DateInterval.Second, inizioAttesa, Now) < 10
                        System.Windows.Forms.Application.DoEvents()
                    Loop
                    If tcpClient.Available > 0 Then
                        bytes = New Byte(tcpClient.Available - 1) {}

                        ns = tcpClient.GetStream()
                        ns.Read(bytes, 0, bytes.Length)
                        ComandoLettoDiagnostica = System.Text.Encoding.ASCII.GetString(bytes)
                    End If

                    If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                        tcpClient.Close()
                    End If

                    If ComandoLettoDiagnostica = "" Then
                        MsgBox("ECR è connesso ma non risponde!", vbExclamation)
                        Exit Sub
                    End If


                    ' The reply is checked on its last character (codes 3, 7, 21, 24) or on being
                    ' exactly "a" plus a line feed. A match sends character 6 back, on a new
                    ' connection in per-command mode, before the reply is examined further.
                    If Right(ComandoLettoDiagnostica, 1) = Chr(3) Or Right(ComandoLettoDiagnostica, 1) = Chr(7) Or ComandoLettoDiagnostica = "a" & Chr(10) Or Right(ComandoLettoDiagnostica, 1) = Chr(21) Or Right(ComandoLettoDiagnostica, 1) = Chr(24) Then
                        If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                            tcpClient.Close()
                            tcpClient = New System.Net.Sockets.TcpClient(rsParamPc.Fields("ipaddressecr").Value, rsParamPc.Fields("portaecr").Value)
                        End If

                        bytes = System.Text.Encoding.ASCII.GetBytes(Chr(6))
                        ns = tcpClient.GetStream()
                        ns.Write(bytes, 0, bytes.Length)

                        If rsParamPc.Fields("Unicaconnessioneecr").Value = 0 Then
                            tcpClient.Close()
                        End If

                        If InStr(ComandoLettoDiagnostica, "ERR") > 0 Then

                            ' The two characters after "ERR" are read as a number. For example,
                            ' "ERR16" gives 16. Non-digits give 0 through Val.
                            If Val(Mid(ComandoLettoDiagnostica, InStr(ComandoLettoDiagnostica, "ERR") + 3, 2)) = 16 Or Val(Mid(ComandoLettoDiagnostica, InStr(ComandoLettoDiagnostica, "ERR") + 3, 2)) = 64 Then
                                ' This message has only an OK button, so the sub always exits
                                ' here. The paper/lid code shows a warning, while other ERR codes
                                ' exit silently.
                                If MsgBox("Controllare la carta nella cassa o chiudere il coperchio!", vbExclamation) = vbOK Then
                                    Exit Sub
                                End If
                            Else
                                Exit Sub
                            End If
                        End If

                        ' A reply ending in character 21 stops the remaining commands even without
                        ' "ERR".
                        If Right(ComandoLettoDiagnostica, 1) = Chr(21) Then
                            Exit Sub
                        End If
                    End If

                End If

            Next

            ' Only the shared connection is still open here. Per-command connections were already
            ' closed after each use.
            If rsParamPc.Fields("Unicaconnessioneecr").Value Then
                tcpClient.Close()
            End If

        End If


        rsParamPc.Close()


    End Sub

    ''' <summary>
    ''' Writes all pages of the given PDFs, in array order, into outputPath. It returns False for an
    ''' array of fewer than two files or on any exception, and True only after the output is closed.
    ''' </summary>
    Public Function MergePdfFiles(ByVal pdfFiles() As String, ByVal outputPath As String) As Boolean
        Dim blnMergeSuccessful As Boolean = False


        Dim intFileCount As Integer = 0
        Dim intCurrentFileIndex As Integer = 0


        Dim strCurrentFile As String

        Dim pdfReader As iTextSharp.text.pdf.PdfReader = Nothing
        Dim intPageCount As Integer = 0

        Dim pdfDocument As iTextSharp.text.Document = Nothing
        Dim pdfWriter As iTextSharp.text.pdf.PdfWriter = Nothing

        Dim pdfContentByte As iTextSharp.text.pdf.PdfContentByte = Nothing

        Dim pdfImportedPage As iTextSharp.text.pdf.PdfImportedPage = Nothing

        Dim intPageIndex As Integer = 0
        Try
            intFileCount = pdfFiles.Length

            If (intFileCount > 1) Then
                strCurrentFile = pdfFiles(intCurrentFileIndex)

                pdfReader = New iTextSharp.text.pdf.PdfReader(strCurrentFile)

                intPageCount = pdfReader.NumberOfPages


                ' The first page of the first file fixes the initial page size, with 18-point
                ' margins on each side.
                pdfDocument = New iTextSharp.text.Document(pdfReader.GetPageSizeWithRotation(1), 18.0F, 18.0F, 18.0F, 18.0F)
                ' FileMode.Create replaces any existing file at outputPath.
                Dim pdfStream As New System.IO.FileStream(outputPath, IO.FileMode.Create)
                pdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(pdfDocument, pdfStream)

                'open the documents for reading/writing
                With pdfDocument
                    .Open()
                End With

                pdfContentByte = pdfWriter.DirectContent()

                While (intCurrentFileIndex < intFileCount)
                    intPageIndex = 0
                    While (intPageIndex < intPageCount)
                        intPageIndex += 1
                        ' The size must be set before NewPage so the new page takes the source
                        ' page's rotated size.
                        pdfDocument.SetPageSize(pdfReader.GetPageSizeWithRotation(intPageIndex))
                        pdfDocument.NewPage()

                        pdfImportedPage = pdfWriter.GetImportedPage(pdfReader, intPageIndex)
                        Dim rotation As Integer = pdfReader.GetPageRotation(intPageIndex)

                        ' Rotated pages are placed with a transformation matrix. At 90 degrees the
                        ' page is turned and shifted up by its rotated height. At 270 degrees
                        ' fixed offsets are added. Every other rotation is copied unchanged.
                        If (rotation = 90) Then
                            pdfContentByte.AddTemplate(pdfImportedPage, 0, -1.0F, 1.0F, 0, 0, pdfReader.GetPageSizeWithRotation(intPageIndex).Height)
                        ElseIf (rotation = 270) Then
                            pdfContentByte.AddTemplate(pdfImportedPage, 0, 1.0F, -1.0F, 0, pdfReader.GetPageSizeWithRotation(intPageIndex).Width + 60, -30)
                        Else
                            pdfContentByte.AddTemplate(pdfImportedPage, 1.0F, 0, 0, 1.0F, 0, 0)
                        End If

                    End While
                    intCurrentFileIndex += 1

                    ' The next reader is opened only when another file remains, so the loop ends
                    ' after the last file's pages.
                    If (intCurrentFileIndex < intFileCount) Then
                        strCurrentFile = pdfFiles(intCurrentFileIndex)

                        pdfReader = New iTextSharp.text.pdf.PdfReader(strCurrentFile)

                        intPageCount = pdfReader.NumberOfPages
                    End If
                End While

                pdfDocument.Close()
                pdfStream.Close()
                blnMergeSuccessful = True
            End If

        Catch exs As Exception
            Return False
        End Try

        Return blnMergeSuccessful
    End Function

    ''' <summary>
    ''' Uploads with the module-level FTP credentials. It returns False only when sourcefile does
    ''' not exist. True means the file existed and Upload returned, and exceptions from Upload are
    ''' not caught here.
    ''' </summary>
    Public Function ftpInviofile(ByVal sourcefile As String, ByVal destinazione As String, Optional progressbar1 As ProgressBar = Nothing) As Boolean
        Dim cli = New RalmeRo.Utilities.FTP.FTPclient()
        cli.Username = nomeutenteftp
        cli.Hostname = indirizzoftp
        cli.Password = passwordftp

        If IO.File.Exists(sourcefile) Then

            cli.Upload(sourcefile, destinazione, progressbar1)
        Else
            Return False
        End If
        Return True
    End Function
    Public Function PDAftpInviofile(ByVal sourcefile As String, ByVal destinazione As String, Optional progressbar1 As ProgressBar = Nothing) As Boolean
        Dim cli = New RalmeRo.Utilities.FTP.FTPclient()
        cli.Username = nomeutenteftp
        cli.Hostname = indirizzoftp
        cli.Password = passwordftp
        ' A non-blank PDa address replaces the host, user and password together. Otherwise the
        ' module defaults are used.
        If Parametri.Fields("PDaFTPIndirizzo").Value.ToString.Trim <> "" Then
            cli.Hostname = Parametri.Fields("PDaFTPIndirizzo").Value.ToString.Trim
            cli.Username = Parametri.Fields("PDaFTPNomeUtente").Value.ToString.Trim
            cli.Password = Parametri.Fields("PDaFTPPassword").Value.ToString.Trim

        End If

        If IO.File.Exists(sourcefile) Then

            cli.Upload(sourcefile, destinazione, progressbar1)
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the grid with one row per instalment of payment code codpag, holding the instalment
    ''' number, due date and amount. If no payment row exists, the grid keeps only its three empty
    ''' columns.
    ''' </summary>
    Public Sub CalcoloScadenze(ByVal Data As String, ByVal importo As Decimal, ByVal codpag As Integer, ByRef griglia As DataGridView)

        Dim data2 As Date
        Dim data3 As Date

        Dim scadenza As Date
        Dim rs As New Recordset

        'resettare la griglia
        griglia.Columns.Clear()
        griglia.Columns.Add("nrata", "N. rata")
        griglia.Columns.Add("scadenza", "Scadenza")
        griglia.Columns.Add("importo", "Importo")
        rs.Open("select * from Pagamento  where codice=" & codpag, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        griglia.Rows.Clear()
        If rs.BOF Then
            Exit Sub
        End If

        ' An invalid date falls back to today.
        If IsDate(Data) = False Then Data = Today.ToShortDateString
        If rs.Fields("TipoScadenza1").Value = 1 Then
            ' DateSerial keeps only the date part of Data when due dates will be moved to month
            ' ends.
            data2 = DateSerial(CDate(Data).Year, CDate(Data).Month, CDate(Data).Day)
        Else
            data2 = CDate(Data)
        End If
        ' With Nrate zero or less the loop never runs, so importo is never divided by zero. Rows
        ' are addressed as r - 1 because r starts at 1.
        For r As Object = 1 To rs.Fields("Nrate").Value
            griglia.Rows.Add()
            If r < rs.Fields("Nrate").Value Then
                griglia.Rows.Item(r - 1).Cells("importo").Value = mylibreria.Arrot(importo / rs.Fields("Nrate").Value, 0.01D, 0)
            Else
                ' The last instalment takes the remainder so the amounts add up to importo. For
                ' example, 100 over 3 rates: if Arrot yields 33.33, the last row is 100 - 66.66 =
                ' 33.34.
                griglia.Rows.Item(r - 1).Cells("importo").Value = importo - (mylibreria.Arrot(importo / rs.Fields("Nrate").Value, 0.01D, 0) * (rs.Fields("Nrate").Value - 1))
            End If
            Dim tipodataScadenzainiziale As DateInterval = DateInterval.Day
            Dim tipodataScadenzaListaSuccessive As DateInterval = DateInterval.Day
            Dim tipodataScadenzaFrequenza As DateInterval = DateInterval.Day
            Dim valoreScadenzainiziale As Integer = rs.Fields("Scadenzagg").Value
            Dim valoreScadenzaListaSuccessive As Integer = rs.Fields("decorrenza").Value
            Dim valoreScadenzaFrequenza As Integer = rs.Fields("frequenza").Value


            ' Day counts that are multiples of 30 become whole months. For example, 60 gives 2
            ' months and 45 stays 45 days. A value of 0 becomes 0 months, which adds nothing.
            If (rs.Fields("Scadenzagg").Value Mod 30) = 0 Then
                tipodataScadenzainiziale = DateInterval.Month
                valoreScadenzainiziale = rs.Fields("Scadenzagg").Value / 30
            End If
            If (rs.Fields("decorrenza").Value Mod 30) = 0 Then
                tipodataScadenzaListaSuccessive = DateInterval.Month
                valoreScadenzaListaSuccessive = rs.Fields("decorrenza").Value / 30
            End If
            If (rs.Fields("frequenza").Value Mod 30) = 0 Then
                tipodataScadenzaFrequenza = DateInterval.Month
                valoreScadenzaFrequenza = rs.Fields("frequenza").Value / 30
            End If

            If r = 1 Then
                ' The first instalment falls Scadenzagg after the start date.
                data3 = DateAdd(tipodataScadenzainiziale, valoreScadenzainiziale, data2)
                scadenza = data3
                ' When TipoScadenza1 is 1, the date moves to the last day of its month: add a
                ' month, go to day 1, step back one day. For example, 15 Mar becomes 15 Apr, then
                ' 1 Apr, then 31 Mar.
                If rs.Fields("TipoScadenza1").Value = 1 Then
                    scadenza = DateAdd(DateInterval.Month, 1, scadenza)
                    scadenza = DateSerial(scadenza.Year, scadenza.Month, 1)
                    scadenza = DateAdd(DateInterval.Day, -1, scadenza)
                End If
            Else
                Dim dataDecorrenza As DateTime = DateAdd(tipodataScadenzaListaSuccessive, valoreScadenzaListaSuccessive, data2)
                ' Later instalments start from decorrenza after the start date and add frequenza
                ' for each step past the second. For example, with decorrenza 60 and frequenza 30,
                ' rate 2 falls at 2 months and rate 3 at 3 months.
                data3 = DateAdd(tipodataScadenzaFrequenza, valoreScadenzaFrequenza * (r - 2), dataDecorrenza)
                scadenza = data3
                If rs.Fields("TipoScadenza1").Value = 1 Then
                    scadenza = DateAdd(DateInterval.Month, 1, scadenza)
                    scadenza = DateSerial(scadenza.Year, scadenza.Month, 1)
                    scadenza = DateAdd(DateInterval.Day, -1, scadenza)
                End If
            End If

            griglia.Rows.Item(r - 1).Cells("nrata").Value = r
            griglia.Rows.Item(r - 1).Cells("scadenza").Value = Format(scadenza, "d")
        Next
        rs.Close()


    End Sub

    ''' <summary>
    ''' Returns the Aliquota of the VAT code as Single. A missing code gives 0, the same value as a
    ''' zero rate.
    ''' </summary>
    Public Function CercaCodiceIva(ByVal Codice As Integer) As Single
        Dim rs As New Recordset
        rs.Open("select * from tab_iva where codice=" & Codice, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.BOF Then
            CercaCodiceIva = 0
        Else
            CercaCodiceIva = rs.Fields("Aliquota").Value
        End If
        rs.Close()

    End Function


End Module
