' Fills an Excel .xlsx template with values taken from a form's controls, then exports it to PDF,
' prints it, or leaves it open in Excel. Stampaxlsx starts Excel through COM automation and opens
' the template. On each worksheet it replaces placeholders such as <<name>> with control values,
' swaps pictures for PNG files of the same name, and spreads DataGridView columns down the sheet's
' rows. Salvainpdf is checked first, then ApriExcel, to decide what happens to the filled
' workbook.
#Region "Imports"

Imports System.IO
Imports System.Net.Mail
Imports RalmeRo.Declarations
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography
Imports ADODB
Imports System.Windows.Forms

#End Region

Partial Module mylibreria

#Region "Stampa"

    ''' <summary>
    ''' mylistacampi names the controls to fill; if it is Nothing or empty, every control gathered
    ''' by ControlsCollection is used. NCopie only matters when printing, and Nomefilepdf only when
    ''' exporting to PDF.
    ''' </summary>
    Public Sub Stampaxlsx(mypath As String, myform As Control, Optional mylistacampi As List(Of String) = Nothing, Optional Nomestampante As String = "", Optional Salvainpdf As Boolean = False, Optional Nomefilepdf As String = "", Optional CreaRigheGriglia As Boolean = True, Optional NCopie As Integer = 1, Optional ApriExcel As Boolean = False)

        If Not File.Exists(mypath) Then
            MsgBox("File modello " & mypath & " non trovato.", vbCritical)
            Exit Sub
        End If
        Dim mycontrolli As New ControlsCollection(myform)

        Dim regKey As Microsoft.Win32.RegistryKey
        ' If the Excel.Application ProgID is not registered, the routine returns silently without
        ' starting Excel.
        regKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Excel.Application", False)
        If IsNothing(regKey) Then
            Exit Sub
        End If
        regKey.Close()
        Dim oXl As Excel.Application = New Excel.Application
        Dim xlWb As Excel.Workbook

        ' Excel is already running at this point, so it must be quit before returning.
        If Path.GetExtension(mypath).ToUpper <> ".XLSX" Then
            MsgBox("File non compatibile", MsgBoxStyle.Exclamation)
            oXl.Quit()
            Exit Sub
        End If

        xlWb = oXl.Workbooks.Open(mypath)
        oXl.Visible = False

        xlWb.Activate()

        For Each foglioexcel As Excel.Worksheet In xlWb.Worksheets
            ' The field list is built only on the first sheet; after that it is no longer empty
            ' and the same list is reused for later sheets.
            If IsNothing(mylistacampi) OrElse mylistacampi.Count = 0 Then
                mylistacampi = New List(Of String)()
                Dim ctrl As Control
                For Each ctrl In mycontrolli.Controls
                    mylistacampi.Add(ctrl.Name)
                    Debug.Print(ctrl.Name)
                Next
            End If
            ' The Replace arguments 2 and 1 mean part-of-cell matching, searched by rows, and
            ' case-insensitive.
            Dim txt As String = "<<me.text>>"
            Dim rng As Excel.Range = foglioexcel.Cells.Find(txt)
            If Not IsNothing(rng) Then

                Dim valore As String
                valore = myform.Text
                foglioexcel.Cells.Replace(txt, valore, 2, 1, False, False, False)
            End If

            ' A picture whose name matches a PNG file in the application folder is deleted and the
            ' file is inserted at the same top and left position.
            For Each pic As Object In foglioexcel.Pictures
                Dim picName As String = pic.name.ToString
                Dim myimagepath As String = My.Application.Info.DirectoryPath & "\" & picName & ".png"
                If File.Exists(myimagepath) Then

                    Dim picTop = pic.Top
                    Dim picLeft = pic.Left
                    pic.Delete()

                    Dim MyPictureControl = foglioexcel.Pictures.Insert(My.Application.Info.DirectoryPath & "\" & picName & ".png")

                    MyPictureControl.Top = picTop
                    MyPictureControl.Left = picLeft
                    MyPictureControl = Nothing

                End If
            Next

            For Each nomecampo As String In mylistacampi

                If nomecampo <> "" AndAlso mycontrolli.Controls.Contains(nomecampo) Then
                    If TypeOf (mycontrolli.Controls(nomecampo)) Is DataGridView Then
                        Dim griglia As Boolean = False
                        Dim tbl As DataGridView = mycontrolli.Controls(nomecampo)

                        For I As Integer = 0 To tbl.ColumnCount - 1

                            Dim txtgriglia As String = "<<" & nomecampo.ToLower & "_" & giust(I, "0", 2) & ">>"
                            Dim celladatabella As Excel.Range = foglioexcel.Cells.Find(txtgriglia)
                            If Not IsNothing(celladatabella) Then

                                Dim ActiveCellAddress As String = celladatabella(1, 1).address
                                ActiveCellAddress = ActiveCellAddress.Replace("$", "")
                                ' For example, "$C$5" becomes "C5", which gives col = Asc("C") -
                                ' 64 = 3 and rw = 5.
                                Dim col As Integer = Asc(ActiveCellAddress.Substring(0, 1).ToUpper) - 64
                                Dim rw As Integer = CdblX(Mid(ActiveCellAddress, 2))

                                If CreaRigheGriglia Then
                                    ' Rows are inserted only once per grid. The first column found
                                    ' does it, and later columns write into the rows already
                                    ' there. For example, a grid with 4 rows inserts 3 rows below
                                    ' rw.
                                    If Not griglia Then

                                        Dim rc As Integer = tbl.RowCount - 1
                                        If rc > 0 Then
                                            foglioexcel.Rows(rw + 1).Resize(rc).insert()
                                        End If
                                        griglia = True
                                    End If
                                End If

                                ' The placeholder cell is cleared first, so the text stays cleared
                                ' even when the first grid cell is Nothing and nothing is written.
                                foglioexcel.Cells(rw, col).value = ""
                                Dim rc1 As Integer = tbl.RowCount


                                For r As Integer = 0 To rc1 - 1

                                    ' When rows are not pre-created, the template reserves rows
                                    ' that end at a <<griglia_stop>> marker. If a data row would
                                    ' land on the marker and more rows follow, a row is inserted
                                    ' there and the marker moves down.
                                    If Not CreaRigheGriglia And r < rc1 - 1 And NullotoVuoto(foglioexcel.Cells(rw + r, col).value) = "<<griglia_stop>>" Then foglioexcel.Rows(rw + r).Resize(1).insert()

                                    If Not IsNothing(tbl.Rows(r).Cells(I).Value) Then
                                        foglioexcel.Cells(rw + r, col).value = tbl.Rows(r).Cells(I).Value.ToString.Replace(vbCr, "")
                                    End If
                                Next

                                ' An empty grid leaves its placeholder cell blank.
                                If tbl.RowCount = 0 Then
                                    foglioexcel.Cells(rw, col).value = ""
                                End If

                            End If
                        Next

                        ' Any stop markers left over are removed from the whole sheet.
                        txt = "<<griglia_stop>>"
                        rng = foglioexcel.Cells.Find(txt)
                        If Not IsNothing(rng) Then

                            Dim valore As String = ""
                            foglioexcel.Cells.Replace(txt, valore, 2, 1, False, False, False)
                        End If
                    Else


                        If TypeOf (mycontrolli.Controls(nomecampo)) Is CheckBox Then

                            Dim txtcampo As String = "<<" & nomecampo & ">>"
                            Dim campodatabella As Excel.Range = foglioexcel.Cells.Find(txtcampo)
                            If Not IsNothing(campodatabella) Then
                                Dim valore As String
                                ' The checkbox state becomes "SI" when checked and "NO" when not.
                                valore = IIf(CType(mycontrolli.Controls(nomecampo), CheckBox).Checked, "SI", "NO")


                                foglioexcel.Cells.Replace(txtcampo, valore, 2, 1, False, False, False)
                            End If


                        ElseIf TypeOf (mycontrolli.Controls(nomecampo)) Is PictureBox Then



                        Else

                            Dim txtcampo As String = "<<" & nomecampo & ">>"
                            Dim campodatabella As Excel.Range = foglioexcel.Cells.Find(txtcampo)
                            If Not IsNothing(campodatabella) Then
                                Dim valore As String
                                valore = mycontrolli.Controls(nomecampo).Text.ToString.Replace(vbCr, "")
                                Dim lista As New List(Of String)

                                ' Empty text still gets one empty piece, so the placeholder is
                                ' cleared.
                                If valore.Length = 0 Then lista.Add(valore)

                                ' The text is written in 200-character pieces. Each piece except
                                ' the last is followed by the placeholder again, so the next
                                ' Replace appends to it. For example, 450 characters give pieces
                                ' of 200, 200 and 50, and the third Replace removes the
                                ' placeholder.
                                For s As Integer = 1 To valore.Length Step 200
                                    lista.Add(Mid(valore, s, 200))
                                Next

                                For pt As Integer = 0 To lista.Count - 1
                                    Dim replace As String = lista(pt)
                                    If pt < lista.Count - 1 Then
                                        replace &= "<<" & nomecampo & ">>"
                                    End If
                                    foglioexcel.Cells.Replace(txtcampo, replace, 2, 1, False, False, False)
                                Next

                            End If
                        End If

                    End If

                End If

            Next

        Next


        ' Marking the workbook as saved lets Close run without a save prompt, and the filled
        ' values are never written back to the template.
        xlWb.Saved = True

        If Salvainpdf Then
            Try
                ' If the export fails, a message is shown and Excel is still closed afterwards.
                xlWb.ExportAsFixedFormat(Excel.XlFixedFormatType.xlTypePDF, Nomefilepdf, IgnorePrintAreas:=True)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try

            oXl.Workbooks.Close()
            oXl.Quit()

        ElseIf Not ApriExcel Then
            For I As Integer = 1 To NCopie
                ' Each call prints one collated copy to Nomestampante and ignores print areas, so
                ' the loop produces NCopie copies.
                xlWb.PrintOutEx(, , 1, , Nomestampante, , True, , True)
            Next

            oXl.Workbooks.Close()
            oXl.Quit()
        Else
            ' Excel is neither closed nor quit here, so the filled workbook stays open for the
            ' user.
            oXl.Visible = True
        End If


    End Sub


#End Region


End Module
