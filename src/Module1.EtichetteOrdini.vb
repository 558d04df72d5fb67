' Prints sheets of labels and adds stock items to supplier purchase orders, both through the
' shared ADODB connection Conn. StampaEtichette runs once per printed page. It reloads a layout
' file from PercorsoArchivio, walks the etichettetemp1 rows in id order and places each row on a
' grid. Static variables keep its grid position and the next row id, so each page resumes where
' the previous one stopped. InserisciinDaOrdinare reads an item from magazz, finds or creates a
' type-1 order in ordini, and writes one detail row into ordinidett with a computed quantity.
Imports ADODB
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices

Imports System.Data.SQLite
Imports System.IO.Ports
Imports System.Management

Partial Module Module1
    ''' <summary>
    ''' Folder holding the layout file read by StampaEtichette; the file name is appended after a
    ''' backslash.
    ''' </summary>
    Public PercorsoArchivio As String

    ''' <summary>
    ''' Call this from a PrintPage handler on every page until e.HasMorePages comes back False.
    ''' IniziaRiga and iniziacolonna only seed the position at the start of a job. Nothing is drawn
    ''' if the layout file is missing or its grid counts are zero.
    ''' </summary>
    Sub StampaEtichette(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal IniziaRiga As Integer, ByVal iniziacolonna As Integer, Optional ByVal TipoEAN13 As Boolean = True, Optional ByVal nomefile As String = "parameti")
        Dim drawFont As Font
        Dim fs As New StringFormat
        ' These Static values survive between pages. After a finished job they are set to -1, -1
        ' and 0, so the next job reseeds them from the arguments. The column starts one lower
        ' because the loop increments it before drawing.
        Static IniziaRigaStatica As Object = IniziaRiga
        Static IniziaColonnaStatica As Object = iniziacolonna - 1
        Static Idetichetta As Object = 0
        ' Points per millimetre (72 points per inch over 25.4 mm). Each mm value from the layout
        ' file is multiplied by this, because PageUnit is set to Point.
        Dim MmInPunti As Single = 2.8346457
        Dim pointsize(10) As Integer
        Dim ff As Integer

        Dim LarghezzaEan13 As Integer
        Dim a As String

        If IniziaRigaStatica = -1 Then IniziaRigaStatica = IniziaRiga
        If IniziaColonnaStatica = -1 Then IniziaColonnaStatica = iniziacolonna - 1
        If System.IO.File.Exists(PercorsoArchivio & "\" & nomefile) = False Then
            Exit Sub
        End If
        ff = FreeFile()
        FileOpen(ff, PercorsoArchivio & "\" & nomefile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Dim testolinea As String
        ' The first six values are required, in this order: x of the first column, y of the first
        ' row, columns, rows, column pitch and row pitch. All lengths are in mm.
        Input(ff, testolinea)
        Dim Etichetta_Width = Val(testolinea)
        Input(ff, testolinea)
        Dim Etichetta_Height = Val(testolinea)
        Input(ff, testolinea)
        Dim N_Etichette_Width = Val(testolinea) 'Numerro di etichette in orizzontale
        Input(ff, testolinea)
        Dim N_Etichette_Height = Val(testolinea) 'Numerro di etichette in verticalle
        Input(ff, testolinea)
        Dim Gap_Etichette_Width = CdblX(testolinea)
        Input(ff, testolinea)
        Dim Gap_Etichette_Heigth = CdblX(testolinea)

        ' The values after these are optional and are read only while the file has more data.
        If Not EOF(ff) Then
            Input(ff, testolinea)
            LarghezzaEan13 = CdblX(testolinea)
        End If
        If Not EOF(ff) Then
            ' This value is read and discarded; it only keeps the following values in position.
            Input(ff, testolinea)
        End If
        ' Ten sizes are read, but only the first five are used, one each for the riga0 to riga4
        ' fields. A size of 0 skips that line.
        For i = 0 To 9
            If Not EOF(ff) Then
                Input(ff, testolinea)
                pointsize(i) = Val(testolinea)
            End If
        Next
        ' A zero count leaves no grid cell to place a label in, so the file is closed and the job
        ' stops.
        If N_Etichette_Width = 0 Or N_Etichette_Height = 0 Then
            MsgBox("Parametri etichetta errati", MsgBoxStyle.Exclamation)
            FileClose(ff)
            Exit Sub
        End If
        Dim RigheTesto As Integer = 1
        Dim ImgLeft As Integer
        Dim ImgTop As Integer
        Dim FontPrezzo As Integer
        ' ImgLeft and ImgTop are mm offsets from the label corner, converted to points; the price
        ' text ends at this x.
        If Not EOF(ff) Then
            Input(ff, testolinea)
            ImgLeft = CdblX(testolinea) * MmInPunti
        End If
        If Not EOF(ff) Then
            Input(ff, testolinea)
            ImgTop = CdblX(testolinea) * MmInPunti
        End If

        If Not EOF(ff) Then
            Input(ff, testolinea)
            FontPrezzo = CdblX(testolinea)
        End If
        If Not EOF(ff) Then
            Input(ff, testolinea)
            RigheTesto = CdblX(testolinea)
        End If
        ' RigheTesto is the most wrapped lines each text field may take; 0 or a missing value
        ' means one.
        If RigheTesto = 0 Then RigheTesto = 1

        'riga aggiuntiva
        Dim left_ra As Integer = 0
        Dim Top_ra As Integer = 0
        Dim width_ra As Integer = 0
        Dim Height_ra As Integer = 0
        ' Each optional comma line must have exactly four parts (left, top, width, height in mm);
        ' any other shape leaves all four at 0.
        If Not EOF(ff) Then
            testolinea = LineInput(ff)
            If testolinea.Split(",").Length = 4 Then
                left_ra = CdblX(testolinea.Split(",")(0)) * MmInPunti
                Top_ra = CdblX(testolinea.Split(",")(1)) * MmInPunti
                width_ra = CdblX(testolinea.Split(",")(2)) * MmInPunti
                Height_ra = CdblX(testolinea.Split(",")(3)) * MmInPunti
            End If
        End If
        'immagine aggiuntiva
        Dim left_ia As Integer = 0
        Dim Top_ia As Integer = 0
        Dim width_ia As Integer = 0
        Dim Height_ia As Integer = 0
        ' A width of 0 from this line turns the logo off.
        If Not EOF(ff) Then
            testolinea = LineInput(ff)
            If testolinea.Split(",").Length = 4 Then
                left_ia = CdblX(testolinea.Split(",")(0)) * MmInPunti
                Top_ia = CdblX(testolinea.Split(",")(1)) * MmInPunti
                width_ia = CdblX(testolinea.Split(",")(2)) * MmInPunti
                Height_ia = CdblX(testolinea.Split(",")(3)) * MmInPunti
            End If
        End If
        FileClose(ff)
        'fine
        Dim rs As New ADODB.Recordset
        ' Idetichetta is 0 on the first page. On later pages it holds the id of the row that did
        ' not fit, so that row is printed first.
        rs.Open("select * from etichettetemp1 where id>=" & Idetichetta & " order by id", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim kk As Object
        While Not rs.EOF
            Idetichetta = rs("id").Value
            ' Example with 3 columns and 2 rows, starting at row 1, column 1: labels go to (1,1),
            ' (1,2), (1,3), (2,1), (2,2) and (2,3). The seventh label finds row 3 > 2, so the page
            ' ends and its id is kept for the next page.
            IniziaColonnaStatica = IniziaColonnaStatica + 1

            If IniziaColonnaStatica > N_Etichette_Width Then
                IniziaColonnaStatica = 1
                IniziaRigaStatica = IniziaRigaStatica + 1
                If IniziaRigaStatica > N_Etichette_Height Then
                    IniziaRigaStatica = 1
                    ' Column 0, because the first label on the next page increments it to 1 before
                    ' drawing.
                    IniziaColonnaStatica = 0
                    e.HasMorePages = True
                    rs.Close()
                    Exit Sub
                End If
            End If
            e.Graphics.PageUnit = GraphicsUnit.Point
            Dim barcode As New Barcodes.Barcode128(Barcodes.Barcode128.BCEncoding.Code128C, False)
            barcode.BarWidth = 1
            barcode.ShowString = False

            Dim sx As Integer
            ' sx and sy move down as content is drawn, while xx and yy stay at the label corner
            ' for the price and logo. Example: offset 5 mm, pitch 70 mm, column 2 gives (5 + 70) ×
            ' 2.8346 ≈ 212 points.
            sx = (Etichetta_Width + (IniziaColonnaStatica - 1) * Gap_Etichette_Width) * MmInPunti
            Dim sy As Integer
            sy = (Etichetta_Height + (IniziaRigaStatica - 1) * Gap_Etichette_Heigth) * MmInPunti
            Dim xx, yy As Integer
            xx = (Etichetta_Width + (IniziaColonnaStatica - 1) * Gap_Etichette_Width) * MmInPunti
            yy = (Etichetta_Height + (IniziaRigaStatica - 1) * Gap_Etichette_Heigth) * MmInPunti
            Dim leftart, topart As Integer
            leftart = xx + ImgLeft
            topart = yy + ImgTop

            ' LarghezzaEan13 is the EAN-13 image width in points and is not scaled from mm.
            If LarghezzaEan13 <> 0 Then
                If TipoEAN13 Then
                    If rs("codice").Value.ToString <> "" Then
                        ' Only codes whose last character matches CheckBar are drawn. A
                        ' 13-character code gets a 20-point-high EAN-13 image. Any other length
                        ' gets a Code 128C image, and its height less 1 mm is added to sy.
                        If Right(rs("codice").Value, 1) = CheckBar(rs("codice").Value) Then
                            If rs("codice").Value.ToString.Length = 13 Then
                                If Not IsNothing(Barcodeean13(rs("codice").Value)) Then
                                    e.Graphics.DrawImage(Barcodeean13(rs("codice").Value), sx, sy, LarghezzaEan13, 20)
                                End If
                                sy = sy + 20
                            Else
                                If Not IsNothing(barcode.DrawBarCode(rs("codice").Value)) Then
                                    e.Graphics.DrawImage(barcode.DrawBarCode(rs("codice").Value), sx, sy)
                                    sy += (barcode.DrawBarCode(rs("codice").Value).Height - (1 * MmInPunti))
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Without TipoEAN13, the code is drawn as Code 128C with no empty or
                    ' check-digit test.
                    e.Graphics.DrawImage(barcode.DrawBarCode(rs("codice").Value), sx, sy)
                    sy += (barcode.DrawBarCode(rs("codice").Value).Height - (1 * MmInPunti))
                End If
            End If


            For kk = 0 To 4

                If pointsize(kk) > 0 Then
                    a = rs("riga" & kk).Value.ToString
                    fs = New StringFormat(StringFormatFlags.LineLimit)
                    fs.Alignment = StringAlignment.Near
                    drawFont = New Font("Arial", pointsize(kk), FontStyle.Regular)
                    Dim height As Single
                    ' Each text line is capped at RigheTesto times the height of one line and is
                    ' shrunk to the measured height when the text is shorter.
                    height = (e.Graphics.MeasureString("A", drawFont, 1000)).Height * RigheTesto
                    ' Text wraps to the column pitch less 5 mm. Example: if "A" measures 10 points
                    ' and RigheTesto is 2, the cap is 20 points; a one-line text measuring 10
                    ' points then uses 10.
                    Dim Height1 = (e.Graphics.MeasureString(a, drawFont, (Gap_Etichette_Width - 5) * MmInPunti)).Height
                    If Height1 < height Then height = Height1

                    e.Graphics.DrawString(a, drawFont, Brushes.Black, New Rectangle(sx, sy, (Gap_Etichette_Width - 5) * MmInPunti, height))

                    sy += height
                End If
            Next


            'PREZZO
            a = rs("prezzo").Value
            fs = New StringFormat(StringFormatFlags.LineLimit)
            fs.Alignment = StringAlignment.Far
            ' FontPrezzo is the bold price font size in points. A value of 0 or 1 prints no price.
            If FontPrezzo > 1 Then


                drawFont = New Font("Arial", FontPrezzo, FontStyle.Bold)
                Dim wmax = e.Graphics.MeasureString(a, drawFont, 1000).Width
                Dim Height = e.Graphics.MeasureString(a, drawFont, 1000).Height
                ' The box is right-aligned to leftart, so the price ends at the anchor and extends
                ' left by its measured width. The white fill hides anything drawn beneath it.
                Dim rectangle1 As New RectangleF(leftart - wmax, topart, wmax, Height)
                Dim rettangolo As New Rectangle(leftart - wmax, topart, wmax, Height)
                e.Graphics.FillRectangle(Brushes.White, rettangolo)
                e.Graphics.DrawString(a, drawFont, Brushes.Black, rectangle1, fs)
            End If
            If width_ia <> 0 Then
                If System.IO.File.Exists(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "logoetichetta.png")) Then
                    Dim figuraetich As Image
                    figuraetich = Image.FromFile(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "logoetichetta.png"))
                    ' The height keeps the image's aspect ratio: a 200×100 image at a width_ia of
                    ' 56 points is drawn 28 points tall.
                    Dim Rectangle12 As New RectangleF(xx + left_ia, yy + Top_ia, width_ia, (figuraetich.Size.Height * width_ia / figuraetich.Size.Width))
                    e.Graphics.DrawImage(figuraetich, Rectangle12)
                    figuraetich.Dispose()
                End If
            End If

            rs.MoveNext()

        End While
        rs.Close()

        ' This is reached only when every row has been drawn. The reset lets the next job start
        ' from the first row and from its own start position.
        e.HasMorePages = False
        IniziaRigaStatica = -1
        IniziaColonnaStatica = -1
        Idetichetta = 0
    End Sub




    ''' <summary>
    ''' Returns an Italian message with the order number, supplier and quantity. The idarticolo must
    ''' exist in magazz, because its fields are read without a check.
    ''' </summary>
    Public Function InserisciinDaOrdinare(ByVal idarticolo As Long) As String
        Dim rs1 As New ADODB.Recordset
        Dim rs As New ADODB.Recordset
        Dim rsO As New ADODB.Recordset
        Dim ragionefor As String = ""
        Dim codfor As Integer = 0

        Dim numerordine As Integer = 0
        Dim codpag As Integer = 0
        rs.Open("select * from magazz where id=" & idarticolo, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When daordinarefornitoreunico is 0, each supplier gets its own order numbered minus its
        ' code (supplier 15 gives order -15). Otherwise, or when the supplier is not found, number
        ' and supplier stay 0 and all items share that one order.
        If Parametri("daordinarefornitoreunico").Value = 0 Then
            rs1.Open("select * from clienti where codice=" & rs("CodFornitore").Value, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Not rs1.BOF Then
                ragionefor = rs1("ragione").Value
                codfor = rs("CodFornitore").Value
                numerordine = -1 * rs("CodFornitore").Value
                codpag = rs1("ModPag").Value
            End If
            rs1.Close()
        End If


        ' The default is 1, then the last tipomov=2 quantity. A positive gap to Scortamassima wins
        ' over both: 50 - 12 in stock gives 38. The demo licence always orders 1.
        Dim Qta As Integer = 1
        rs1.Open("select * from storico where tipomov=2 and idarticolo=" & idarticolo & " order by data desc limit 1", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not rs1.BOF Then
            Qta = rs1("quantita").Value
        End If
        rs1.Close()
        If rs("Scortamassima").Value <> 0 And rs("Scortamassima").Value - rs("esistenza1").Value > 0 Then
            Qta = rs("Scortamassima").Value - rs("esistenza1").Value
        End If
        If Parametri("ragionesoc").Value Like "CLIENTEDEMO*" Then Qta = 1


        Dim idordineT As Long = 0

        ' An existing type-1 order with this number and supplier is reused instead of creating a
        ' new one.
        rsO.Open("select * from ordini where TIPO=1 AND nUMERO=" & numerordine & " and codCLI=" & codfor, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not rsO.BOF Then
            idordineT = rsO("id").Value
        Else
            rsO.AddNew()
            rsO("tipo").Value = 1
            rsO("Numero").Value = numerordine
            rsO("Data").Value = Today.ToShortDateString
            rsO("Codcli").Value = codfor
            rsO("CondPagamento").Value = codpag
            rsO("DatiCliFor").Value = ragionefor
            ' Anno takes the last two characters of the short date string, so its value depends on
            ' the current culture's date format.
            rsO("Anno").Value = Right(Today.ToShortDateString, 2)
            rsO.Update()
            rsO.Close()
            ' The new order's id is read back as the highest id in ordini.
            rsO.Open("select * from ordini order by id desc LIMIT 1 ", Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            idordineT = rsO("id").Value
        End If
        ' The name is reread from the order, so the message shows the stored supplier name for a
        ' reused order too.
        ragionefor = rsO("DatiCliFor").Value
        rsO.Close()

        Dim campiid As Long

        ' This order's detail row with the same item code is overwritten, which resets its quantity.
        ' Otherwise the idpos comes from RecordVuotoMysql.
        rs1.Open("select * from ordinidett where codice='" & Rp(rs("Codice").Value) & "' and IdOrdine=" & idordineT, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs1.BOF Then
            campiid = RecordVuotoMysql("ordinidett", Conn, "idpos", 0)
        Else
            campiid = rs1("idpos").Value
        End If
        Dim s As String = ""

        ' Each piece starts with a comma; Substring(1) removes the first one.
        s &= ",IdOrdine=" & idordineT
        s &= "," & "idarticolo=" & rs("id").Value

        s &= ",Codice='" & Rp(rs("Codice").Value) & "'"

        s &= ",Descrizione='" & Rp(rs("Descrizione").Value) & "'"
        s &= ",um='" & Rp(rs("um1").Value.ToString) & "'"
        s &= ",Quantità =" & RValuta(Qta)
        s &= ",prezzo_unitario =" & RValuta(rs("Costo").Value)
        s &= ",Sconto1= 0"
        s &= ",Sconto2= 0"
        s &= ",Sconto3= 0"
        s &= ",Sconto4= 0"
        s &= ",Aliquota=" & Parametri("codiceivadefault").Value
        s &= ",Ricevuto= 0"

        s = "update ordinidett set " & s.Substring(1) & " where idpos=" & campiid

        ' The statement is an UPDATE keyed on campiid, so it writes only into a row that already
        ' has that idpos.
        Conn.Execute(s)
        rs1.Close()
        rs.Close()
        Return "Articolo inserito nell'ordine n. " & numerordine & " del fornitore " & Trim(ragionefor) & " - Quantità: " & Qta
    End Function

End Module
