' Helper routines for Windows Forms screens: grid colouring, number-text conversion,
' default-printer lookup and change, autocomplete and file lists, column-width persistence and
' e-mail sending through a MAPI wrapper, Outlook or direct SMTP. Both form-based e-mail senders
' walk the form with ControlsCollection and replace "<<name>>" placeholders in the body with
' control values, so a control's name must match its placeholder. ElencoControlliForm shows those
' names and values for a form. ADO queries use the shared Conn connection. ProgressColumn and
' ProgressCell draw a percentage bar inside a DataGridView cell.
Imports Microsoft.Office.Interop
Imports RalmeRo.SendFileTo
Imports System.Text
Imports System.IO
Partial Module mylibreria

    ''' <summary>
    ''' Colours a whole row of a late-bound grid: Row and Col are set first so the selection runs
    ''' from column 0 of row Ct to ColSel, the last column, and FillStyle is set before
    ''' CellBackColor is assigned.
    ''' </summary>
    Public Sub ColoraRiga(ByVal Griglia As Object, ByVal Ct As Integer, ByVal Colore As Color)
        Griglia.Row = Ct
        Griglia.Col = 0
        Griglia.ColSel = Griglia.Cols - 1
        Griglia.FillStyle = 1
        Griglia.CellBackColor = Colore
    End Sub
    ''' <summary>
    ''' Turns number text with dot thousands separators and a comma decimal into invariant form,
    ''' e.g. "1.234,56" becomes "1234.56"; all dots are removed before commas become dots, so this
    ''' order must stay. Nothing gives "".
    ''' </summary>
    Public Function RpE(ByVal le As String) As String
        If Not IsNothing(le) Then
            Return le.Replace(".", "").Replace(",", ".")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Tries each installed printer name on one PrinterSettings object until IsDefaultPrinter is
    ''' true; returns "" when no printer is the default.
    ''' </summary>
    Public Function FnzAttualeStampanteDefault() As String
        Dim varSttDef As New System.Drawing.Printing.PrinterSettings 'Configurazione di base della stampante

        For Each Stn As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            'Assegnazione del nome della stampante da verificare
            varSttDef.PrinterName = Stn
            'Controllo se la stampante in oggetto è predefinita
            If varSttDef.IsDefaultPrinter = True Then
                Return Stn '~> Nome della stampante predefinita
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Looks up printers through WMI (Win32_Printer) and calls SetDefaultPrinter on the first one
    ''' whose name matches ignoring case; the result says only whether a match was found, not what
    ''' SetDefaultPrinter returned.
    ''' </summary>
    Public Function FnzImpostaStampanteDefault(ByVal PrinterName As String) As Boolean
        Dim printerObj As Management.ManagementObject
        Dim printerCollection As Management.ManagementObjectCollection
        Dim printerSearch As Management.ManagementObjectSearcher
        Dim oReturn() As Object
        Dim Stampantetrovata As Boolean = False

        'Per accedere alla stampante di rete devi includere estensione nomecomputer\nomestampante
        printerSearch = New Management.ManagementObjectSearcher("Select * from Win32_Printer")
        printerCollection = printerSearch.Get()
        For Each printerObj In printerCollection
            'Ci sono parecchi nomi associati ad una stampante in genere non è visibile nella finestra stampanti di windows dovrebbe
            ' corrispondere al nome dato da Vba
            If printerObj("name").ToString.ToUpper = PrinterName.ToUpper Then
                printerObj.InvokeMethod("SetDefaultPrinter", oReturn)
                Stampantetrovata = True
                Exit For
            End If
        Next
        Return Stampantetrovata
    End Function

    ''' <summary>
    ''' Fills a TextBox's autocomplete list with the distinct values of one column, sorted; sender
    ''' must be a TextBox or the final CType throws InvalidCastException.
    ''' </summary>
    Public Sub RiempiAutocomplete(ByVal sender As Control, ByVal Tabella As String, ByVal Campo As String)
        Dim Rs As New ADODB.Recordset
        Dim ad_str_collection As New AutoCompleteStringCollection
        Rs.Open("select distinct " & Campo & " from " & Tabella & " order  by " & Campo, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ad_str_collection.Clear()
        Do While Not Rs.EOF = True
            ad_str_collection.Add(NullotoVuoto(Rs.Fields(Campo).Value))
            Rs.MoveNext()
        Loop
        Rs.Close()
        CType(sender, TextBox).AutoCompleteCustomSource = ad_str_collection
    End Sub

    ''' <summary>
    ''' Lists the files directly in Percorso (subfolders are not searched); the items are FileInfo
    ''' objects and DisplayMember "Name" shows only the file name, so SelectedItem still gives full
    ''' file details.
    ''' </summary>
    Public Sub RiempiListaFile(ByVal MYListBox As ListBox, ByVal Percorso As String)
        Dim MyDirInfo As New DirectoryInfo(Percorso)
        Dim MyFileInfo() As FileInfo = MyDirInfo.GetFiles()
        Dim TempFileInfo As FileInfo
        'riempie la list con elenco file
        MYListBox.Items.Clear()
        MYListBox.DisplayMember = "Name"

        For Each TempFileInfo In MyFileInfo
            MYListBox.Items.Add(TempFileInfo)
        Next
    End Sub
    ''' <summary>
    ''' Builds the body from Messaggio plus an optional template file, fills placeholders from
    ''' MyForm's controls, then sends through the MAPI wrapper; Senddirect picks SendMailDirect
    ''' instead of SendMailPopup.
    ''' </summary>
    Public Sub InvioEmailFileMessaggio(ByVal Destinatari As String, ByVal Oggetto As String, ByVal Messaggio As String, ByVal MyForm As Form, Optional ByVal Filemessaggio As String = "", Optional ByVal Allegato As String() = Nothing, Optional ByVal Senddirect As Boolean = False)
        Dim MyMAPI As MAPI
        Dim Arraydestinatari As String()
        '<<D_ADESS1>>
        '<<lstsolleciti>>_00
        If Filemessaggio <> "" Then
            ' The template file is read as Windows-1252 text and appended after the text already
            ' in Messaggio.
            Messaggio &= File.ReadAllText(Filemessaggio, System.Text.Encoding.GetEncoding(1252))
        End If

        Dim NewCol As New ControlsCollection(MyForm)
        ' Placeholder names use the control name in lower case and String.Replace is case
        ' sensitive, so the template must write them in lower case.
        For Each ctl As Control In NewCol.Controls
            If TypeOf ctl Is DataGridView Then
                Dim Valori As New List(Of String)
                Dim Griglia As DataGridView
                'se presente una griglia da aggiungere alle mail
                'tanti record quanti sono campitrovati
                Griglia = ctl
                ' Each grid column becomes one placeholder, the grid name plus "_" plus giust of
                ' the column index, replaced by all that column's cell values, one per line.
                For I = 0 To Griglia.ColumnCount - 1
                    Valori.Add("")
                    For J = 0 To Griglia.RowCount - 1
                        Valori(I) &= Griglia.Rows(J).Cells(I).Value & vbCrLf
                    Next
                    Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & "_" & giust(I, "0", 2) & ">>", Valori(I))
                Next
            ElseIf TypeOf ctl Is CheckBox Then
                ' A checkbox is written as "SI" when checked and "NO" otherwise.
                Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & ">>", IIf(CType(ctl, CheckBox).Checked, "SI", "NO"))
            Else
                Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & ">>", ctl.Text)
            End If
        Next
        MyMAPI = New MAPI
        ' Recipients are separated by ";"; any piece without "@" is skipped.
        Arraydestinatari = Destinatari.Split(";")
        For Each la As String In Arraydestinatari
            If InStr(la, "@") > 0 Then
                MyMAPI.AddRecipientTo(la)
            End If
        Next
        If Allegato IsNot Nothing AndAlso Allegato.Length > 0 Then
            ' Attachments whose file does not exist are skipped without notice.
            For Each Singlefile In Allegato
                If IO.File.Exists(Singlefile) Then
                    MyMAPI.AddAttachment(Singlefile)
                End If
            Next
        End If

        If Senddirect Then
            MyMAPI.SendMailDirect(Oggetto, Messaggio)
        Else
            MyMAPI.SendMailPopup(Oggetto, Messaggio)
        End If
    End Sub

    ''' <summary>
    ''' Saves the grid's column widths under a numeric key made from the header text: the key is the
    ''' sum of the character codes of all headers, e.g. headers "A" and "B" give 65 + 66 = 131.
    ''' Grids whose headers hold the same characters share one row.
    ''' </summary>
    Public Sub ScriviLarghezzaColonneAccess(ByVal Griglia As DataGridView)
        Dim Ct As Short = 0
        Dim Ct1 As Short = 0
        Dim Ct2 As Short
        Dim Codice As Short = 0
        Dim Descrizione As String
        For Ct = 0 To Griglia.ColumnCount - 1
            For Ct2 = 1 To Len(Griglia.Columns(Ct).HeaderText)
                Codice = Codice + Asc(Mid(Griglia.Columns(Ct).HeaderText, Ct2, 1))
            Next
        Next
        Descrizione = ""
        ' Widths are joined with "|", e.g. widths 100 and 80 give "100|80".
        For Ct1 = 0 To Griglia.ColumnCount - 1
            If Descrizione <> "" Then
                Descrizione = Descrizione & "|"
            End If
            Descrizione = Descrizione & Griglia.Columns(Ct1).Width
        Next
        Dim rs As New ADODB.Recordset
        rs.Open("select * from larghezzacolonne where codice=" & Codice, Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' BOF on a fresh recordset means no row has this key, so a new one is added; otherwise the
        ' first matching row is overwritten.
        If rs.BOF Then
            rs.AddNew()
        End If
        rs.Fields("codice").Value = Codice
        rs.Fields("descrizione").Value = Descrizione
        rs.Update()
        rs.Close()
    End Sub
    ''' <summary>
    ''' Sends one HTML message through an Outlook instance, optionally from the account whose SMTP
    ''' address equals da; it returns False without sending when the recipient has no "@".
    ''' </summary>
    Public Function InviaEmailoutlook2(ByVal emaildestinatario As String, ByVal oggetto As String, ByVal messaggio As String, ByVal allegato As String, Optional ByVal da As String = "") As Boolean
        Dim App As Outlook._Application = New Outlook.Application, oMsg As Outlook._MailItem
        oMsg = App.CreateItem(Outlook.OlItemType.olMailItem)
        If InStr(emaildestinatario, "@") = 0 Then
            Exit Function
        End If
        If da <> "" Then
            Dim oAccount As Outlook.Account
            ' GetAccountForEmailAddress throws when no account matches, and that exception leaves
            ' this function.
            oAccount = GetAccountForEmailAddress(App, da)
            ' Use this account to send the e-mail.
            oMsg.SendUsingAccount = oAccount
        End If
        oMsg.To = emaildestinatario

        oMsg.Subject = oggetto

        oMsg.HTMLBody = messaggio
        Dim File1 As String = ""
        If File.Exists(allegato) Then
            File1 = allegato
        End If

        ' The attachment position is the HTML body length plus one, so the attachment goes after
        ' the body text.
        Dim ps As String = oMsg.HTMLBody.Length
        Dim oAttachs As Outlook.Attachments = oMsg.Attachments
        Dim oAttach As Outlook.Attachment
        If File1 <> "" Then
            oAttach = oAttachs.Add(File1, , ps + 1, File1)
        End If
        Try
            oMsg.Send()
        Catch ex As Net.Mail.SmtpException
            Return False
        End Try
        oAttach = Nothing
        oAttachs = Nothing
        App = Nothing
        oMsg = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Returns the first account of the Outlook session whose SmtpAddress equals the given text
    ''' exactly, and throws when none does.
    ''' </summary>
    Public Function GetAccountForEmailAddress(ByVal application As Outlook.Application, ByVal smtpAddress As String) As Outlook.Account
        ' Loop over the Accounts collection of the current Outlook session.
        Dim accounts As Outlook.Accounts = application.Session.Accounts
        For Each account As Outlook.Account In accounts
            ' When the e-mail address matches, return the account.
            If account.SmtpAddress = smtpAddress Then
                Return account
            End If
        Next
        ' If no account is found and exception is thrown.
        Throw New System.Exception(String.Format("No Account with SmtpAddress: {0} exists!", smtpAddress))
    End Function
    ''' <summary>
    ''' Opens a dialog listing every named control of the form except those whose name starts with
    ''' "Label" or "Button", as "&lt;&lt;Name&gt;&gt;" and its current text, sorted by name, as a
    ''' reference for writing e-mail templates.
    ''' </summary>
    Public Sub ElencoControlliForm(ByVal myform As Form)
        Dim frm As New FrmElenco
        Dim NewCol As New ControlsCollection(myform)
        frm.griglia.Rows.Clear()

        frm.griglia.ColumnCount = 2
        frm.griglia.Columns(0).HeaderText = "Nome campo"
        frm.griglia.Columns(1).HeaderText = "Valore"
        frm.griglia.SelectionMode = DataGridViewSelectionMode.CellSelect
        frm.griglia.ReadOnly = False
        frm.griglia.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        For Each ctl As Control In NewCol.Controls
            If Not ctl.Name Like "Label*" And Not ctl.Name Like "Button*" Then
                frm.griglia.Rows.Add()
                ' Names are shown in their own case here, while the senders match them in lower
                ' case.
                frm.griglia.Item(0, frm.griglia.RowCount - 1).Value = "<<" & ctl.Name & ">>"
                frm.griglia.Item(1, frm.griglia.RowCount - 1).Value = ctl.Text


            End If
        Next
        frm.griglia.Sort(frm.griglia.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Sends the same placeholder-filled body as InvioEmailFileMessaggio, as HTML, straight to an
    ''' SMTP server on port 587 with SSL and the given login. Failures shown in a message box return
    ''' False; other exceptions, such as a bad address format, leave the function.
    ''' </summary>
    Public Function invioemailSmtpDiretta(ByVal Emailmittente As String, ByVal nomeutente As String, ByVal password As String, ByVal serveruscita As String, ByVal Destinatari As String, ByVal Oggetto As String, ByVal Messaggio As String, ByVal MyForm As Form, Optional ByVal Filemessaggio As String = "", Optional ByVal Allegato As String = "") As Boolean
        Dim Destinatario As System.Net.Mail.MailAddress
        Dim mittente As System.Net.Mail.MailAddress
        Dim arraydestinatari As String()
        If Filemessaggio <> "" Then
            'leggi il file in una stringa e elemina eventuali piè di pagina dopo EOF
            Messaggio &= File.ReadAllText(Filemessaggio, System.Text.Encoding.GetEncoding(1252))
        End If

        Dim NewCol As New ControlsCollection(MyForm)
        For Each ctl As Control In NewCol.Controls
            If TypeOf ctl Is DataGridView Then
                Dim Valori As New List(Of String)
                Dim Griglia As DataGridView
                'se presente una griglia da aggiungere alle mail
                'tanti record quanti sono campitrovati
                Griglia = ctl
                For I = 0 To Griglia.ColumnCount - 1
                    Valori.Add("")
                    For J = 0 To Griglia.RowCount - 1
                        Valori(I) &= Griglia.Rows(J).Cells(I).Value & vbCrLf
                    Next
                    Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & "_" & giust(I, "0", 2) & ">>", Valori(I))
                Next
            ElseIf TypeOf ctl Is CheckBox Then
                Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & ">>", IIf(CType(ctl, CheckBox).Checked, "SI", "NO"))
            Else
                Messaggio = Messaggio.Replace("<<" & ctl.Name.ToLower & ">>", ctl.Text)
            End If
        Next
        Try
            Dim ObjMessaggio As New System.Net.Mail.MailMessage()
            arraydestinatari = Destinatari.Split(";")
            For Each la As String In arraydestinatari
                If InStr(la, "@") > 0 Then
                    Destinatario = New System.Net.Mail.MailAddress(la)
                    ObjMessaggio.To.Add(Destinatario)
                End If
            Next


            mittente = New System.Net.Mail.MailAddress(Emailmittente)
            ObjMessaggio.From = mittente
            ObjMessaggio.Subject = Oggetto
            ObjMessaggio.IsBodyHtml = True
            ObjMessaggio.Body = Messaggio
            ' A missing or unreadable attachment stops the send and returns False before any
            ' connection is made.
            If Allegato <> "" Then
                If File.Exists(Allegato) Then
                    Try
                        Dim PercorsoAllegato As String
                        PercorsoAllegato = Path.GetFullPath(Allegato)
                        ObjMessaggio.Attachments.Add(New System.Net.Mail.Attachment(PercorsoAllegato))
                    Catch ex As Exception
                        MsgBox(ex.Message & " - Problemi con il file allegato", MsgBoxStyle.Exclamation)
                        Return False
                    End Try
                Else
                    MsgBox("Impossibile trovale il file da allegare", MsgBoxStyle.Exclamation)
                    Return False
                End If
            End If
            Dim ObjSmtp As New System.Net.Mail.SmtpClient(serveruscita, 587)

            ObjSmtp.Credentials = New System.Net.NetworkCredential(nomeutente, password)

            ObjSmtp.UseDefaultCredentials = False

            ObjSmtp.EnableSsl = True
            ObjSmtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
            ObjSmtp.Send(ObjMessaggio)
            ' Recipient and attachment lists are cleared after a successful send.
            ObjMessaggio.To.Clear()
            ObjMessaggio.Bcc.Clear()
            ObjMessaggio.CC.Clear()
            Try
                ObjMessaggio.Attachments.Clear()
            Catch

            End Try
        Catch ex As System.Net.Mail.SmtpException
            MsgBox(ex.Message & vbCrLf & "Nessuna connessione ad internet attiva", MsgBoxStyle.Exclamation, "Errore")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Pairs an integer value with a label; ToString returns the label, so a ComboBox holding these
    ''' items shows the label while Value keeps the number.
    ''' </summary>
    Public Class ExtendComboBox
        Private m_value As Integer
        Private m_label As String

        Public Sub New(ByVal Value As Integer, ByVal Label As String)
            m_value = Value
            m_label = Label
        End Sub

        Public ReadOnly Property Value() As Integer
            Get
                Return m_value
            End Get
        End Property

        Public ReadOnly Property Label() As String
            Get
                Return m_label
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return m_label
        End Function
    End Class

    ''' <summary>
    ''' Gathers every named control of a form, at any nesting depth, into one Collection keyed by
    ''' control name. m_controls is Shared, so each new instance replaces the list that every
    ''' earlier instance returns.
    ''' </summary>
    Public Class ControlsCollection
        Private Shared m_controls As Collection

        Public Sub New(ByVal myForm As Control)
            m_controls = New Collection
            Dim CW As New ControlWalker(myForm)
        End Sub

        Public ReadOnly Property Controls() As Collection
            Get
                Return m_controls
            End Get
        End Property

        ''' <summary>
        ''' Walks depth-first: each named child is added before its own children are visited;
        ''' unnamed controls are not added but their children still are. Two controls with the same
        ''' name in different containers make Collection.Add throw because the key repeats.
        ''' </summary>
        Private Class ControlWalker
            Public Sub New(ByVal Container As Object)
                If Container.HasChildren Then
                    For Each Control As Control In Container.Controls
                        If Control.Name <> "" Then
                            m_controls.Add(Control, Control.Name)
                        End If
                        If Control.HasChildren Then
                            Dim CW As New ControlWalker(Control)
                        End If
                    Next
                End If
            End Sub
        End Class
    End Class
    ''' <summary>
    ''' Same walk as ControlsCollection for the nodes of a TreeView, keyed by node name and also
    ''' held in a Shared collection.
    ''' </summary>
    Public Class TreeVewNodeCollection
        Private Shared m_nodes As Collection

        Public Sub New(ByVal mytreeview As TreeView)
            m_nodes = New Collection
            Dim CW As New ControlWalker(mytreeview)
        End Sub

        Public ReadOnly Property Nodes() As Collection
            Get
                Return m_nodes
            End Get
        End Property

        Private Class ControlWalker
            Public Sub New(ByVal Container As Object)
                ' Count is used as a Boolean here, so any non-zero count counts as true.
                If Container.Nodes.Count Then
                    For Each nod As TreeNode In Container.Nodes
                        If nod.Name <> "" Then
                            ' Only the first node with a given name is kept, so repeated names do
                            ' not throw here.
                            If Not m_nodes.Contains(nod.Name) Then
                                m_nodes.Add(nod, nod.Name)
                            End If
                        End If
                        If nod.Nodes.Count > 0 Then
                            Dim CW As New ControlWalker(nod)
                        End If
                    Next
                End If
            End Sub
        End Class
    End Class
End Module


''' <summary>
''' DataGridView column whose cells are ProgressCell; the template setter accepts Nothing or a
''' ProgressCell and throws InvalidCastException for any other cell type.
''' </summary>
Public Class ProgressColumn
    Inherits DataGridViewColumn

    Public Sub New()
        MyBase.New(New ProgressCell)
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            If (Not value Is Nothing) And Not TypeOf value Is ProgressCell Then
                Throw New InvalidCastException("Must be a ProgressCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

''' <summary>
''' Image cell that shows its value as a percentage bar with the number drawn centred in red.
''' </summary>
Public Class ProgressCell
    Inherits DataGridViewImageCell

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        Dim p As New Bitmap(GetSize(rowIndex).Width, GetSize(rowIndex).Height)

        ' A Nothing value returns Nothing, the function's default result, so the cell shows no
        ' image.
        If IsNothing(value) Then
            Exit Function
        End If
        Dim g As Graphics = Graphics.FromImage(p)
        Dim pct As Double = 0
        ' Text that does not parse leaves pct at 0, giving an empty bar labelled "0 %".
        Double.TryParse(value.ToString, pct)
        Dim str As String = pct.ToString & " %"
        Dim carattere As New System.Drawing.Font("Verdana", 10, FontStyle.Regular)

        g.DrawRectangle(Pens.Black, 2, 2, GetSize(rowIndex).Width - 6, GetSize(rowIndex).Height - 6)
        ' The fill width scales with pct inside the 3-pixel margin, e.g. a 106-pixel-wide cell at
        ' 50 gives (106 - 6) * 50 / 100 = 50 pixels.
        g.FillRectangle(Brushes.LightGreen, 3, 3, CInt((GetSize(rowIndex).Width - 6) * pct / 100), GetSize(rowIndex).Height - 7)
        Dim rectF1 As New RectangleF(0, 0, p.Width, p.Height)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Center
        g.DrawString(str, carattere, Brushes.Red, rectF1, format)
        g.Dispose()
        carattere.Dispose()
        Return p
    End Function

End Class
