' Shows a DataGridView (griglia) that the caller fills with columns and rows, and changes what
' double-click, Enter, cell edit and Delete do according to the public Flag string set before the
' form opens. The grid can be printed or previewed page by page through PrintDocument1, exported
' to a PDF on the desktop, or copied to the clipboard, and the sum of the selected cells appears
' in a toolbar label. Print orientation is saved per grid layout, under a key made by summing the
' character codes of all column headers. Selected ids go back to the caller through the shared
' ListaIdDaSelezionatoFrmElenco list. One flow builds and shows a second instance of this form to
' edit an invoice's lines.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Management
Imports ADODB

Public Class FrmElenco

    ''' <summary>
    ''' The caller sets this before showing the form. Each grid handler compares it with fixed
    ''' strings, and a value that matches none of them makes double-click and cell edit do nothing.
    ''' </summary>
    Public Flag As String = ""
    ''' <summary>
    ''' The cell-edit handler writes this into numrecdati of every fatturearticoli row it saves. The
    ''' DAAGGIUNGIINBOLLETTA branch sets it on the detail instance it creates.
    ''' </summary>
    Public IdFattura As Long = 0  'e' usato per il salvataggio degli articoli aggiunti alla fattura
    ''' <summary>
    ''' Read only in the FRMCHIAMATE_ID branch, which writes into this form's control named
    ''' IDCHIAMATA, so the caller must set it before that flag is used.
    ''' </summary>
    Public MYFORM As Form
    Public myNomefilecampione As String

    Private Sub FrmElenco_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub Frmelenco_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then Me.Close()

    End Sub

    ''' <summary>
    ''' Draws one page each time it is called: a boxed header, a gray row of column titles, then
    ''' grid rows until the page is full. The two Static variables carry the position from one page
    ''' to the next within a job.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' Page counter shown in the header. It goes up by one per page and goes back to 0 when the
        ' last row is printed.
        Static prevPage As Short = 0
        ' Index of the last row printed. It starts at -1 so the first pass prints row 0, and each
        ' later page continues from the row after it.
        Static rowToPrint As Short = -1
        Dim leftMargin As Integer = 10
        Dim topMargin As Integer = 10
        Dim colonna As Short
        Dim misura As SizeF

        ' Every drawing below is scaled by the two zoom boxes, so both must hold text that CSng
        ' can convert.
        e.Graphics.ScaleTransform(CSng(zoomx.Text), CSng(zoomy.Text))
        Dim formato As Font = griglia.DefaultCellStyle.Font
        ' Height of the title row: the grid font's height plus 3, so a 13-pixel font gives 16.
        Dim rowHeight As Short = CShort(formato.Height + 3)
        Dim myHeight As Short = 0
        myHeight = CShort(topMargin)
        Dim myIntestazione As String = ""
        Dim xPos As Short = CShort(leftMargin)
        Dim rect As New RectangleF
        Dim rect1 As New Rectangle
        Dim myFmt As New StringFormat(StringFormatFlags.LineLimit)

        ' The header box always starts at y 20; the topMargin value set above is replaced here.
        myHeight = 20
        prevPage += 1
        ' Two lines of text: the company name and VAT number from Parametri, then the form caption
        ' and the page number.
        myIntestazione = Parametri.Fields("Ragionesoc").Value & " - P. Iva " & Parametri.Fields("partitaiva").Value & vbCrLf & Me.Text & " - pag. " & prevPage
        formato = New Font("Verdana", 10, FontStyle.Regular)
        misura = e.Graphics.MeasureString(myIntestazione, formato)

        ' The box is as wide as the printable margin width plus 150, and as tall as the measured
        ' header text.
        rect = New RectangleF(leftMargin, myHeight, e.MarginBounds.Width + 150, misura.Height)
        rect1 = New Rectangle(CInt(rect.X), CInt(rect.Y), CInt(rect.Width), CInt(rect.Height))
        myFmt.Alignment = StringAlignment.Center
        e.Graphics.DrawRectangle(Pens.Black, rect1)
        e.Graphics.DrawString(myIntestazione, formato, Brushes.Black, rect, myFmt)
        myHeight += misura.Height

        ' prima riga per titolo colonne
        myHeight += rowHeight

        ' Titles and cells are drawn in the grid's default cell font; the Verdana font is replaced
        ' at once.
        formato = New Font("Verdana", 10, FontStyle.Regular)
        formato = griglia.DefaultCellStyle.Font
        xPos = CShort(leftMargin)
        ' Only visible columns are printed, each at its screen width plus 10. For example, widths
        ' 100 and 60 put the columns at x 10 and x 120.
        For colonna = 0 To griglia.ColumnCount - 1
            If griglia.Columns(colonna).Visible = True Then
                Dim rect2 As New RectangleF(xPos, myHeight, griglia.Columns(colonna).Width + 10, rowHeight)
                Dim rect22 As New Rectangle(xPos, myHeight, griglia.Columns(colonna).Width + 10, rowHeight)
                myFmt.Alignment = StringAlignment.Near
                ' A column aligned MiddleRight is right-aligned. MiddleCenter, on the grid or on
                ' the column, centers the text. Any other alignment prints left-aligned.
                If griglia.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then myFmt.Alignment = StringAlignment.Center
                If griglia.Columns(colonna).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then myFmt.Alignment = StringAlignment.Center
                If griglia.Columns(colonna).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then myFmt.Alignment = StringAlignment.Far
                e.Graphics.FillRectangle(Brushes.LightGray, rect22)
                e.Graphics.DrawRectangle(Pens.Black, rect22)
                e.Graphics.DrawString(griglia.Columns(colonna).HeaderText, formato, Brushes.Black, rect2, myFmt)
                xPos += griglia.Columns(colonna).Width + 10
            End If
        Next
        myHeight += rowHeight
        myFmt.Alignment = StringAlignment.Near

        ' Continues from the row after the one printed last on the previous page.
        Do While rowToPrint < griglia.RowCount - 1
            rowToPrint += 1
            xPos = CShort(leftMargin)
            For colonna = 0 To griglia.ColumnCount - 1
                If griglia.Columns(colonna).Visible = True Then
                    Dim rect2 As New RectangleF(xPos, myHeight, griglia.Columns(colonna).Width + 10, griglia.Rows(rowToPrint).Height)
                    Dim rect22 As New Rectangle(xPos, myHeight, griglia.Columns(colonna).Width + 10, griglia.Rows(rowToPrint).Height)
                    myFmt.Alignment = StringAlignment.Near
                    If griglia.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then myFmt.Alignment = StringAlignment.Center
                    If griglia.Columns(colonna).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then myFmt.Alignment = StringAlignment.Center
                    If griglia.Columns(colonna).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then myFmt.Alignment = StringAlignment.Far
                    e.Graphics.DrawRectangle(Pens.Black, rect22)
                    e.Graphics.DrawString(NullotoVuoto(griglia.Item(colonna, rowToPrint).Value), formato, Brushes.Black, rect2, myFmt)
                    xPos += griglia.Columns(colonna).Width + 10
                End If
            Next
            myHeight += griglia.Rows(rowToPrint).Height
            ' After the last row, the statics are reset so that the next print or preview starts
            ' again at row 0 and page 1.
            If rowToPrint = griglia.RowCount - 1 Then
                e.HasMorePages = False
                rowToPrint = -1
                prevPage = 0
                Exit Sub
            ElseIf myHeight * CSng(zoomy.Text) > e.PageBounds.Height - 100 Then
                e.HasMorePages = True
                Exit Sub
            End If
        Loop
        ' Reached only when no rows were left when the page began, for example with an empty grid,
        ' where RowCount - 1 is -1.
        prevPage = 0
    End Sub

    ''' <summary>
    ''' If the orientation text is "VERTICALE" in any letter case, the page is portrait; any other
    ''' text gives landscape. The printer name comes from the combo. Any exception from the settings
    ''' or from printing ends in the message box.
    ''' </summary>
    Private Sub StampaToolStripButton_Click(sender As Object, e As EventArgs) Handles StampaToolStripButton.Click

        Try

            If UCase(Orientamento.Text) = "VERTICALE" Then
                PrintDocument1.DefaultPageSettings.Landscape = False
            Else
                PrintDocument1.DefaultPageSettings.Landscape = True
            End If

            PrintDocument1.DefaultPageSettings.PrinterSettings.PrinterName = cmbstampanti.Text
            PrintDocument1.Print()

            Exit Sub
        Catch ex As System.Exception

            MsgBox("Impossibile stamparerred while trying to load the  ", MsgBoxStyle.Critical)
        End Try

    End Sub
    Private Sub Frmelenco_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on every open, so the list stays empty unless ToolStripButton5 fills it before
        ' closing.
        ListaIdDaSelezionatoFrmElenco.Clear()
        Dim n As Short, col As Integer
        Dim Chiave As Integer = 0
        ' The key is the sum of the Asc codes of every header character. For example, headers "A"
        ' and "B" give 65 + 66 = 131, so the key is "Orintamento_131".
        ' Orientamento_SelectedIndexChanged must compute the same sum.
        For col = 0 To griglia.ColumnCount - 1
            For n = 1 To Len(griglia.Columns(col).HeaderText)
                Chiave += Asc(Mid(griglia.Columns(col).HeaderText, n, 1))
            Next
        Next
        Orientamento.Text = LeggiValoredefault("Orintamento_" & Chiave, 0)

        ' An empty stored value means portrait.
        If Orientamento.Text = "" Then Orientamento.Text = "Verticale"
        Try
            ' Wraps the third column's text. The Try absorbs the error when the grid has fewer
            ' than three columns.
            griglia.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        Catch ex As System.Exception
        End Try
        ' A new PrintDocument reports the system default printer, which is then preselected in the
        ' combo.
        Dim pl As New PrintDocument
        Dim predefinita As String = pl.PrinterSettings.PrinterName
        For Each printer As String In PrinterSettings.InstalledPrinters
            cmbstampanti.Items.Add(printer)
            If printer = predefinita Then
                cmbstampanti.SelectedIndex = cmbstampanti.Items.IndexOf(printer)
            End If
        Next
        ' Runs after the grid's columns exist; every later width change is passed to
        ' ScriviLarghezzaColonne by griglia_ColumnWidthChanged.
        LeggilarghezzaColonne(griglia)
    End Sub

    ''' <summary>
    ''' The Enter key also calls this with e set to Nothing, so every branch works from CurrentRow
    ''' and never from e.
    ''' </summary>
    Private Sub Griglia_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellDoubleClick
        Dim MsgResult As MsgBoxResult

        If IsNothing(griglia.CurrentRow) Then Exit Sub
        If Flag = "IdNumberFattura" Then
            VisualizzaDettaglioFattura(CLng(CdblX(griglia.CurrentRow.Cells("IdNumberFattura").Value)))
        End If
        ' Puts the row's id into ActControl and closes the list.
        If Flag = "3211" Then
            ActControl.Text = CdblX(griglia.CurrentRow.Cells("id").Value)
            Me.Close()
        End If


        ' Writes the row's ID into MYFORM's IDCHIAMATA control and closes the list.
        If Flag = "FRMCHIAMATE_ID" Then
            If Not IsNothing(griglia.CurrentRow) Then
                MYFORM.Controls("IDCHIAMATA").Text = griglia.CurrentRow.Cells("ID").Value
                Me.Close()

            End If
        End If


        ' Flips fatturato in the database for the row's idnumber, then flips the shown SI/NO
        ' without reloading. A cell reading "NO" in any case becomes "SI"; anything else becomes
        ' "NO". A zero idnumber does nothing.
        If Flag = "dalistaddtnuovapartita" Then
            If Not IsNothing(griglia.CurrentRow) Then
                If Not CdblX(griglia.CurrentRow.Cells("idnumber").Value) = 0 Then
                    Conn.Execute("update fatturedati set fatturato=not fatturato where idnumber=" & CdblX(griglia.CurrentRow.Cells("idnumber").Value))


                    If griglia.CurrentRow.Cells("fatturato").Value.ToString.ToUpper = "NO" Then
                        griglia.CurrentRow.Cells("fatturato").Value = "SI"
                    Else
                        griglia.CurrentRow.Cells("fatturato").Value = "NO"
                    End If

                End If

            End If
        End If

        ' After confirmation, copies every sale line of the current till (tipooperazione=1,
        ' Cassan, Sottocassan) into fatturearticoli under the chosen document, recomputes its
        ' NettoDaPagare, and then opens the document's lines in a detail form.
        If Flag = "DAAGGIUNGIINBOLLETTA" Then
            MsgResult = MsgBox("Aggiungere gli articoli in lista vendita nella bolletta del " & griglia.CurrentRow.Cells("datadoc").Value & " n. " & griglia.CurrentRow.Cells("numdoc").Value & " di " & griglia.CurrentRow.Cells("cliente").Value & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            If MsgResult = MsgBoxResult.No Then Exit Sub

            Dim rec As New Recordset
            Dim rec1 As New Recordset
            ' Opened with limit 1 only to get an updatable recordset with the table's fields for
            ' AddNew; existing rows are not touched.
            rec.Open("select * from fattureaRTICOLI limit 1", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rec1.Open("select * from vendite where tipooperazione=1 and cassan=" & Cassan & " and sottocassan=" & Sottocassan & " order by idpos", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            Do While Not rec1.EOF
                rec.AddNew()
                ' CopiaRecord fills the new line from the sale row, and numrecdati is then set so
                ' the line belongs to the chosen document.
                CopiaRecord(rec1, rec)

                rec.Fields("numrecdati").Value = griglia.CurrentRow.Cells("idnumber").Value
                rec.Update()
                rec1.MoveNext()
            Loop
            rec1.Close()
            rec.Close()
            ' The total's ToString uses the local decimal comma, so it is turned into a dot for
            ' SQL; 1234,5 becomes 1234.5.
            Conn.Execute("update fatturedati set NettoDaPagare=" & RicalcolaTotaledocumento(CLng(griglia.CurrentRow.Cells("idnumber").Value)).ToString.Replace(",", ".") & " where idnumber=" & CdblX(griglia.CurrentRow.Cells("idnumber").Value))

            ' When the first cell is zero, the lines are saved but no detail form opens.
            If CdblX(griglia.CurrentRow.Cells(0).Value) = 0 Then Exit Sub

            Dim rec2 As New Recordset
            ' A second instance of this form becomes the line editor. Its column names also serve
            ' as field names, because its cell-edit handler writes to the field named after the
            ' edited column.
            Dim frmDettaglio As New FrmElenco
            Dim szSql As String
            Dim intRow As Integer

            With frmDettaglio.griglia
                .Rows.Clear()
                .ColumnCount = 0
                .Columns.Add("idnum", "idnum")
                .Columns.Add("codice", "codice")
                .Columns.Add("Descrizione", "Descrizione")
                .Columns.Add("UM", "UM")
                .Columns.Add("Quantità", "Quantità")
                .Columns.Add("prezzo_unitario", "Prezzo U.")
                .Columns.Add("Sconto1", "Sconto 1")
                .Columns.Add("Sconto2", "Sconto 2")
                .Columns.Add("Prezzo tot.", "Prezzo tot.")

                .Columns.Add("aliquota", "Iva")

                .Columns("prezzo_unitario").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                ' Hidden, but holds the key that the edit and delete handlers of the detail form
                ' use.
                .Columns("idnum").Visible = False
            End With

            frmDettaglio.griglia.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            frmDettaglio.griglia.ReadOnly = True
            szSql = "select fatturearticoli.* from (Fatturearticoli inner join fatturedati "
            szSql = szSql & " on fatturearticoli.numrecdati=fatturedati.idnumber) "
            szSql = szSql & " where fatturedati.idnumber=" & CdblX(griglia.CurrentRow.Cells(0).Value)
            szSql = szSql & " order by fatturearticoli.idnum"
            rec2.Open(szSql, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' Lets lines added in the detail form be linked to this document.
            frmDettaglio.IdFattura = griglia.CurrentRow.Cells("idnumber").Value
            intRow = -1
            With rec2
                Do Until .EOF
                    intRow += 1
                    frmDettaglio.griglia.Rows.Add()
                    frmDettaglio.griglia("idnum", intRow).Value = .Fields("idnum").Value
                    frmDettaglio.griglia("codice", intRow).Value = .Fields("codice").Value
                    frmDettaglio.griglia("Descrizione", intRow).Value = .Fields("Descrizione").Value
                    frmDettaglio.griglia("UM", intRow).Value = .Fields("UM").Value
                    frmDettaglio.griglia("Quantità", intRow).Value = .Fields("Quantità").Value

                    frmDettaglio.griglia("prezzo_unitario", intRow).Value = Format(.Fields("prezzo_unitario").Value, SFormato)

                    frmDettaglio.griglia("Sconto1", intRow).Value = zerotoVuoto(.Fields("Sconto1").Value)
                    frmDettaglio.griglia("Sconto2", intRow).Value = zerotoVuoto(.Fields("Sconto2").Value)
                    ' Unit price times quantity, with no discounts applied: 2.5 × 4 shows as 10 in
                    ' SFormato.
                    frmDettaglio.griglia("Prezzo tot.", intRow).Value = Format(.Fields("prezzo_unitario").Value * .Fields("Quantità").Value, SFormato)
                    frmDettaglio.griglia("aliquota", intRow).Value = .Fields("aliquota").Value
                    .MoveNext()
                Loop

            End With

            rec2.Close()
            ' Modal: once the detail form closes, it is disposed and this list closes too.
            frmDettaglio.ShowDialog()
            frmDettaglio.Dispose()
            Me.Close()
        End If
        If Flag = "elencooperazionivendita" Then
            'questa e' una bolletta di vendita effettuata ad un cliente privato 
            'ed il contante viene incassato e segnato su questo foglio (lo facciamo perche non si puo stampare una fattura a clienti privati 
            'ma solo uno scontrino fiscale)
            If griglia.CurrentRow.DefaultCellStyle.BackColor = Color.Yellow Then
                ' Timer1 is stopped while the question is open and restarted on either answer.
                Timer1.Stop()
                MsgResult = MsgBox("Confermi l'incasso della vendita?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
                If MsgResult = MsgBoxResult.No Then
                    Timer1.Start()
                    Exit Sub
                End If
                'segnagli incassati non solo quello ma anche eventuali vecchi 
                'sospesi
                For n As Integer = griglia.CurrentRow.Index - 1 To 0 Step -1
                    If CdblX(griglia.Rows(n).Cells(0).Value) = 0 Then Exit For
                    Conn.Execute("update storico set flagelencooperazionivenditaincassato=true where idnum=" & CdblX(griglia.Rows(n).Cells(0).Value))

                Next
                Timer1.Start()

            End If

        End If

    End Sub

    Private Sub TagliaToolStripButton_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Only in the DaDettaglioFattura mode, each edited cell is saved at once to its
    ''' fatturearticoli record, which is found by the hidden idnum.
    ''' </summary>
    Private Sub griglia_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellEndEdit

        If Flag = "DaDettaglioFattura" Then
            Dim rec As New Recordset
            Dim fld As Field
            Dim AppRec As Boolean = False

            rec.Open("select * from fatturearticoli where idnum=" & CdblX(griglia.CurrentRow.Cells("idnum").Value), Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' With no record for this idnum, a new one is created. adVarWChar fields get empty
            ' text, types up to adCurrency and adNumeric get zero, and the autoincrement key is
            ' left alone.
            If rec.BOF Then
                AppRec = True
                rec.AddNew()
                For Each fld In rec.Fields
                    If Not fld.Properties("IsAutoIncrement").Value Then
                        If fld.Type = DataTypeEnum.adVarWChar Then
                            fld.Value = ""
                        End If
                        If fld.Type <= DataTypeEnum.adCurrency Or fld.Type = DataTypeEnum.adNumeric Then
                            fld.Value = 0
                        End If


                    End If
                Next
            End If
            ' Every save links the record to IdFattura, including a record just created.
            rec.Fields("numrecdati").Value = IdFattura
            If Not IsNothing(griglia.CurrentCell.Value) Then
                ' Written into the field named after the edited column, with dots turned into
                ' commas, so "3.5" is stored as "3,5". An empty cell leaves the field as it was.
                rec.Fields(griglia.Columns(e.ColumnIndex).Name).Value = griglia.CurrentCell.Value.ToString.Replace(".", ",")
            End If
            rec.Update()
            rec.Close()

            ' After an insert, the highest idnum is read back as the new record's key. Storing it
            ' in the hidden idnum cell makes later edits of that row update the same record
            ' instead of adding another one.
            rec.Open("select * from fatturearticoli order by idnum desc  limit 1 ", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If AppRec Then griglia.CurrentRow.Cells("idnum").Value = rec.Fields("idnum").Value

            rec.Close()
        End If

    End Sub

    Private Sub griglia_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles griglia.ColumnWidthChanged
        ' Runs on every width change, including changes made while the form loads.
        ScriviLarghezzaColonne(CType(sender, DataGridView))

    End Sub

    Private Sub griglia_KeyDown(sender As Object, e As KeyEventArgs) Handles griglia.KeyDown
        ' In the anagraficaarticolo mode, Delete asks twice, then deletes the magazz record of
        ' each selected row and removes the row from the grid.
        If Flag = "anagraficaarticolo" Then
            Dim row As DataGridViewRow
            If e.KeyCode = Keys.Delete Then
                If MsgBox("Eliminare la righe selezionate?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                    If MsgBox("Confermi l'eliminazione delle righe selezionate?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        For Each row In griglia.SelectedRows
                            Conn.Execute("delete  from magazz where id=" & CdblX(row.Cells("id").Value))
                            griglia.Rows.Remove(row)
                        Next


                    End If


                End If
            End If
        End If

        If Flag = "DaDettaglioFattura" Then
            If e.KeyCode = Keys.Delete Then
                ' Rows whose idnum is zero are not deleted.
                If Not CdblX(griglia.CurrentRow.Cells("idnum").Value) = 0 Then
                    If MsgBox("Eliminare la riga corrente?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        Conn.Execute("delete  from fatturearticoli where idnum=" & CdblX(griglia.CurrentRow.Cells("idnum").Value))

                        griglia.Rows.Remove(griglia.CurrentRow)
                    End If
                End If


            End If

        End If

        ' Enter acts as a double-click in every mode. Handled keeps the grid from moving to the
        ' next row.
        If e.KeyCode = Keys.Enter Then
            Griglia_CellDoubleClick(sender, Nothing)
            e.Handled = True
        End If

    End Sub
    Private Sub griglia_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles griglia.KeyPress
        ' Also swallows the Enter character so that it is not processed a second time as a key
        ' press.
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Exit Sub
        End If

    End Sub
    Private Sub NuovoToolStripButton_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub SalvaToolStripButton_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs)
        PrintDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Preview uses the same orientation and printer as printing. Because PrintPage resets its
    ''' statics after the last row, a preview followed by a print both start at page 1.
    ''' </summary>
    Private Sub ToolStripButton1_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            If UCase(Orientamento.Text) = "VERTICALE" Then
                PrintDocument1.DefaultPageSettings.Landscape = False
            Else
                PrintDocument1.DefaultPageSettings.Landscape = True
            End If
            PrintDocument1.DefaultPageSettings.PrinterSettings.PrinterName = cmbstampanti.Text

            PrintPreviewDialog1.Document = PrintDocument1
            PrintPreviewDialog1.WindowState = FormWindowState.Maximized
            PrintPreviewDialog1.ShowDialog()

            Exit Sub
        Catch ex As System.Exception

            MsgBox("Impossibile stamparerred while trying to load the  ", MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub CopiaToolStripButton_Click(sender As Object, e As EventArgs) Handles CopiaToolStripButton.Click
        Me.Cursor = Cursors.WaitCursor


        ' Copies every cell without the header text. Selecting all cells also triggers
        ' Griglia_SelectionChanged, so the total label then shows the sum of the whole grid.
        griglia.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        griglia.SelectAll()

        If (griglia.SelectedCells.Count > 0) Then
            Try
                ' Copy to clipboard.
                Clipboard.Clear()
                ' An ExternalException from the clipboard is ignored, leaving the clipboard
                ' possibly empty.
                Clipboard.SetDataObject(griglia.GetClipboardContent())
            Catch err As System.Runtime.InteropServices.ExternalException
            End Try
        End If
        Me.Cursor = Cursors.Default


    End Sub

    Private Sub Griglia_SelectionChanged(sender As Object, e As EventArgs) Handles griglia.SelectionChanged
        Dim tot As Decimal = 0
        ' Adds up the selected cells after passing each through CdblX. For example, cells 10 and
        ' 2.5 show 12.5.
        For Each cella As DataGridViewCell In griglia.SelectedCells
            tot += CdblX(cella.Value)
        Next
        ToolStripTotale.Text = tot
    End Sub

    Private Sub griglia_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellContentClick

    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        If MsgBox("Confermi il reset di larghezza colonne?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then

            For n = 0 To griglia.ColumnCount - 1
                ' A width of exactly 5 marks a collapsed column. It gets width 30 and is made
                ' visible, and the width change is saved by the width handler.
                If griglia.Columns(n).Width = 5 Then
                    griglia.Columns(n).Width = 30
                    griglia.Columns(n).Visible = True
                End If
            Next
        End If

    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click, ToolStripButton6.Click
        ' One PDF column for each grid column, hidden ones included, so every row's cell count
        ' matches the table width. The table fills 30% of an A2 page width.
        Dim pdfTable As New iTextSharp.text.pdf.PdfPTable(griglia.ColumnCount)
        pdfTable.DefaultCell.Padding = 3
        pdfTable.WidthPercentage = 30
        pdfTable.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
        pdfTable.DefaultCell.BorderWidth = 1

        'Adding the Headers
        For Each column As DataGridViewColumn In griglia.Columns
            Dim cell As New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(column.HeaderText))
            cell.BackgroundColor = New iTextSharp.text.BaseColor(240, 240, 240)
            pdfTable.AddCell(cell)
        Next
        'Adding the Data
        For Each row As DataGridViewRow In griglia.Rows
            For Each cell As DataGridViewCell In row.Cells
                ' Empty cells become a single space so that every row keeps all its cells.
                If Not IsNothing(cell.Value) Then
                    pdfTable.AddCell(cell.Value.ToString)
                Else
                    pdfTable.AddCell(" ")
                End If
            Next
        Next
        'Exporting to PDF
        Dim folderPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If
        ' FileMode.Create overwrites any earlier export on the desktop. The file is opened with
        ' the default viewer after the document and stream are closed.
        Using stream As New FileStream(folderPath & "\DataGridViewExport.pdf", FileMode.Create)
            Dim pdfDoc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A2, 10.0F, 10.0F, 10.0F, 0.0F)
            iTextSharp.text.pdf.PdfWriter.GetInstance(pdfDoc, stream)
            pdfDoc.Open()
            pdfDoc.Add(pdfTable)
            pdfDoc.Close()
            stream.Close()
            System.Diagnostics.Process.Start(folderPath & "\DataGridViewExport.pdf")
        End Using
    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        ' Fills the shared list with the non-zero ids of the selected rows, going through
        ' SelectedRows from last to first, and then closes. A grid without an id column adds
        ' nothing. With no selection, the list stays as Load cleared it.
        If griglia.SelectedRows.Count > 0 Then
            ListaIdDaSelezionatoFrmElenco.Clear()
            Dim DataGridViewRow As DataGridViewRow
            For n As Integer = griglia.SelectedRows.Count - 1 To 0 Step -1
                DataGridViewRow = griglia.SelectedRows(n)
                If EsisteColonnaGriglia(griglia, "id") Then
                    If DataGridViewRow.Cells("id").Value <> 0 Then
                        ListaIdDaSelezionatoFrmElenco.Add(CLng(DataGridViewRow.Cells("id").Value))
                    End If
                End If

            Next

        End If
        Me.Close()
    End Sub

    Private Sub Orientamento_Click(sender As Object, e As EventArgs) Handles Orientamento.Click
    End Sub

    Private Sub Orientamento_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Orientamento.SelectedIndexChanged
        ' Must compute the same header-code sum as Frmelenco_Load, so the saved orientation is
        ' found again the next time this grid layout opens.
        Dim Chiave As Integer = 0
        Dim x As Short
        For col = 0 To griglia.ColumnCount - 1
            For x = 1 To Len(griglia.Columns(col).HeaderText)
                Chiave += Asc(Mid(griglia.Columns(col).HeaderText, x, 1))
            Next
        Next
        ScriviValoredefault("Orintamento_" & Chiave, Orientamento.Text, 0)
    End Sub

    Private Sub Orientamento_TextChanged(sender As Object, e As EventArgs) Handles Orientamento.TextChanged
    End Sub

    Private Sub griglia_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles griglia.SortCompare
    End Sub

    Private Sub griglia_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellContentDoubleClick

    End Sub
End Class
