' Fills a Word template with values from a Windows Forms form, then prints it, saves it, exports
' it to PDF or leaves it open in Word. StampaWord works on a copy of the template. It replaces
' <<name>> markers with control texts and fills marked table rows from DataGridView controls. The
' smaller helpers pad or truncate values to a fixed width, look up a member by name, find a
' month's last day and reset the fields of an ADO record.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Xml.Serialization
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices

Partial Module mylibreria


    ''' <summary>
    ''' Only one output path runs. SalvaWord takes priority over Salvainpdf, which takes priority
    ''' over printing. Printing runs unless ApriExcel is set; if it is set, Word is left visible and
    ''' open. When mylistacampi is empty or missing, every control in the form's ControlsCollection
    ''' is used as a field name.
    ''' </summary>
    Public Sub StampaWord(ByVal mypath As String, ByVal myform As Form, Optional ByVal mylistacampi As List(Of String) = Nothing, Optional ByVal Nomestampante As String = "", Optional ByVal Salvainpdf As Boolean = False, Optional ByVal Nomefilepdf As String = "", Optional ByVal CreaRigheGriglia As Boolean = True, Optional ByVal NCopie As Integer = 1, Optional ByVal ApriExcel As Boolean = False, Optional ByVal SalvaWord As Boolean = False)

        '0.Controllo esistenza file compget
        If Not File.Exists(mypath) Then
            MsgBox("File modello " & mypath & " non trovato.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Dim lista As New ControlsCollection(myform)

        '1 CONTROLLO WORD PRESENTE
        Dim word_key As Microsoft.Win32.RegistryKey
        ' If the Word.Application class is not registered, the method returns silently before Word
        ' is started.
        word_key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Word.Application", False)
        If IsNothing(word_key) Then
            Exit Sub
        End If

        Dim appWd As New Microsoft.Office.Interop.Word.Application


        'Caricamento record da stampare
        If Path.GetExtension(mypath).ToUpper <> ".DOCX" And Path.GetExtension(mypath).ToUpper <> ".DOC" Then
            MsgBox("File non compatibile", MsgBoxStyle.Exclamation)
            Exit Sub
        End If


        Dim percorso_temp As String = Path.GetDirectoryName(mypath) & "\" & "temp"
        If Not Directory.Exists(percorso_temp) Then
            Directory.CreateDirectory(percorso_temp)
        End If
        ' The template is copied into a temp folder beside it, and only the copy is edited. The
        ' copy's name is built from adessorovescio() and IdentificativoPc.
        percorso_temp = percorso_temp & "\" & adessorovescio() & "_" & IdentificativoPc
        File.Copy(mypath, percorso_temp, True)

        Dim mydoc As Microsoft.Office.Interop.Word.Document = appWd.Documents.Open(percorso_temp)

        appWd.Visible = False

        'COSTRUZIONE DEI CAMPI
        If IsNothing(mylistacampi) OrElse mylistacampi.Count = 0 Then
            mylistacampi = New List(Of String)

            For Each c As Control In lista.Controls
                mylistacampi.Add(c.Name)
                Debug.Print(c.Name)

            Next

        End If

        '2 ELABORAZIONE CAMPI CON REPLACE
        Dim stringavecchia As String
        Dim stringanuova As String

        stringavecchia = "<<me.text>>"
        stringanuova = myform.Text


        ' The <<me.text>> marker is replaced with the form caption. Replace-all with
        ' wdFindContinue wraps around, so the whole document is searched wherever the selection
        ' starts.
        appWd.Selection.Find.ClearFormatting()
        appWd.Selection.Find.Replacement.ClearFormatting()
        With appWd.Selection.Find
            .Text = stringavecchia
            .Replacement.Text = stringanuova
            .Forward = True
            .Wrap = Microsoft.Office.Interop.Word.WdFindWrap.wdFindContinue
            .Format = False
            .MatchCase = False
            .MatchWholeWord = False
            .MatchWildcards = False
            .MatchSoundsLike = False
            .MatchAllWordForms = False
        End With

        appWd.Selection.Find.Execute(Replace:=Microsoft.Office.Interop.Word.WdReplace.wdReplaceAll)

        'RICERCA CONTENUTO  e SOSTITUZIONE IN DOCUMENTO WORD
        For Each campocorrente As String In mylistacampi

            If campocorrente <> "" Then

                ' Names that are not in the controls collection are skipped without any message.
                If lista.Controls.Contains(campocorrente) Then

                    'CASO CONTROLLO DATAGRID
                    If TypeOf lista.Controls(campocorrente) Is DataGridView Then

                        Dim dgv As DataGridView = lista.Controls(campocorrente)
                        Dim NumeroRighe As Integer = dgv.RowCount

                        Dim Campiinseriti As New List(Of Integer)

                        Dim ColonneVisibili As New List(Of Integer)

                        'SCORRI SOLO LE PRIME 3 RIGHE DEL DOCUMENTO PER VEDERE SE E' PROGRAMMATO INSERIMENTO RIGHE GRIGLIA
                        Dim tab As Microsoft.Office.Interop.Word.Table

                        'CREAZIONE LISTA COLONNE VISIBILI
                        For jnx = 0 To dgv.ColumnCount - 1
                            If dgv.Columns(jnx).Visible Then
                                ColonneVisibili.Add(jnx)
                            End If
                        Next

                        'ELABORAZIONE TUTTE LE TABELLE DEL DOCUMENTO
                        For nTb = 1 To mydoc.Tables.Count
                            tab = mydoc.Tables(nTb)
                            Dim trovatoCampo As Boolean = False
                            Dim rigacampo As Integer = 0

                            For irx = 1 To Math.Min(tab.Rows.Count, 3)
                                ' Only the first three rows of each table are checked for a grid
                                ' marker, and only in their first cell.
                                Dim testo As String = tab.Rows(irx).Cells(1).Range.Text

                                'intercetta prima riga
                                If testo.Length - 6 > 0 AndAlso Mid(testo, 1, testo.Length - 6) = "<<" + campocorrente.ToLower + "_" Then
                                    rigacampo = irx
                                    '_se la prima riga e' quella giusta 
                                    For iky = 1 To tab.Columns.Count
                                        Dim numerocolonna As Integer = 0
                                        Dim testo2 As String = tab.Cell(rigacampo, iky).Range.Text
                                        If CampiCompresiTra(testo2, "<<", ">>").Count > 0 Then
                                            ' The last two characters of the first <<...>> token
                                            ' in each cell are read as a 1-based visible-column
                                            ' number. A cell with no token adds 0, and that column
                                            ' is skipped when filling.
                                            numerocolonna = Int(Microsoft.VisualBasic.Right(CampiCompresiTra(testo2, "<<", ">>")(0), 2))
                                        End If
                                        ' Campiinseriti is created once per grid and is not
                                        ' cleared between tables. Its entries follow the cell
                                        ' order of the marker row.
                                        Campiinseriti.Add(numerocolonna)
                                    Next
                                    trovatoCampo = True
                                    Exit For
                                End If
                            Next

                            If trovatoCampo Then
                                'INSERIMENTO RIGHE DA DATAGRID SE CI SONO RIGHE DI DETTAGLIO
                                For jx = 0 To NumeroRighe - 1
                                    'Aggiunge una nuova riga
                                    If rigacampo + jx > tab.Rows.Count Then
                                        ' Rows are added as the grid rows run past the end of the
                                        ' table. For example, with the marker on row 2 of a
                                        ' two-row table and 3 grid rows: row 2 is overwritten,
                                        ' then rows 3 and 4 are appended.
                                        tab.Rows.Add()
                                    End If

                                    For i = 0 To Campiinseriti.Count - 1
                                        If Campiinseriti(i) > 0 AndAlso Campiinseriti(i) <= ColonneVisibili.Count Then
                                            ' The template number counts only visible columns. For
                                            ' example, 3 maps to the third entry of
                                            ' ColonneVisibili, which is the real grid column
                                            ' index.
                                            Dim colonnagiusta As Integer = ColonneVisibili(Campiinseriti(i) - 1)
                                            If colonnagiusta >= 0 And colonnagiusta <= dgv.ColumnCount - 1 Then
                                                tab.Cell(rigacampo + jx, i + 1).Range.Text = dgv.Rows(jx).Cells(colonnagiusta).Value
                                            End If
                                        End If
                                    Next

                                Next

                            End If

                        Next

                        'Replace primaria cerca valore campo

                    ElseIf TypeOf lista.Controls(campocorrente) Is CheckBox Then

                    ElseIf TypeOf lista.Controls(campocorrente) Is PictureBox Then

                    Else


                        stringavecchia = "<<" & campocorrente & ">>"
                        ' Windows CR+LF pairs become single LF characters before the text is
                        ' placed in the document.
                        stringanuova = lista.Controls(campocorrente).Text.ToString.Replace(vbCrLf, vbLf)

                        appWd.Selection.Find.ClearFormatting()
                        appWd.Selection.Find.Replacement.ClearFormatting()
                        With appWd.Selection.Find
                            .Text = stringavecchia
                            .Replacement.Text = stringanuova
                            .Forward = True
                            .Wrap = Microsoft.Office.Interop.Word.WdFindWrap.wdFindContinue
                            .Format = False
                            .MatchCase = False
                            .MatchWholeWord = False
                            .MatchWildcards = False
                            .MatchSoundsLike = False
                            .MatchAllWordForms = False

                        End With

                        appWd.Selection.Find.Execute(Replace:=Microsoft.Office.Interop.Word.WdReplace.wdReplaceAll)

                    End If

                Else
                    'Controllare caso me.text gestito da lista.contains
                End If

            End If

        Next

        ' Marking the document as saved stops Word from asking about unsaved changes when the
        ' documents are closed below.
        mydoc.Saved = True


        If SalvaWord Then

            Try
                ' The Word file is saved to the path passed in Nomefilepdf. A failure is shown to
                ' the user, and Word is still closed afterwards.
                mydoc.SaveAs(Nomefilepdf)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try


            appWd.Documents.Close()
            appWd.Quit()

        Else
            If Salvainpdf Then

                Try
                    ' PDF export uses the same Nomefilepdf path. On an error the message is shown
                    ' and Word is closed anyway.
                    mydoc.ExportAsFixedFormat(Nomefilepdf, Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try

                appWd.Documents.Close()
                appWd.Quit()

            Else


                If Not ApriExcel Then

                    For xm As Integer = 1 To NCopie

                        ' Each pass prints one copy, so an NCopie of zero or less prints nothing
                        ' but still closes Word.
                        appWd.PrintOut()

                    Next

                    appWd.Documents.Close()
                    appWd.Quit()

                Else
                    appWd.Visible = True
                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' Centres a value in nn characters by padding only on the left. For example, "abc" with nn =
    ''' 10 gets Int(7 / 2) = 3 leading spaces, giving a 6-character result. Values of nn or more
    ''' characters are cut to their first nn.
    ''' </summary>
    Function GiustCentra(ByVal at As Object, ByVal nn As Integer) As String

        Dim ritorno As String

        Dim at1 As String = NullotoVuoto(at)

        If nn = 0 Then Return ""
        ' Numeric values go through Str, which adds a leading space for non-negative numbers. That
        ' space counts toward the width.
        If VarType(at) = VariantType.String OrElse Not IsNumeric(at) Then
            ritorno = at1
        Else
            ritorno = Str(at1)
        End If

        If Len(ritorno) >= nn Then
            Return Left(ritorno, nn)
        Else
            Return Space(Int((nn - Len(ritorno)) / 2)) + ritorno
        End If

    End Function

    ''' <summary>
    ''' Left-aligns a value in exactly nn characters. Trailing spaces pad short values, and long
    ''' values are truncated. For example, "ab" with nn = 5 becomes "ab   ".
    ''' </summary>
    Function GiustSX(ByVal at As Object, ByVal nn As Integer) As String

        Dim ritorno As String

        Dim at1 As String = NullotoVuoto(at)

        If nn = 0 Then Return ""
        If VarType(at) = VariantType.String OrElse Not IsNumeric(at) Then
            ritorno = at1
        Else
            ritorno = Str(at1)
        End If

        If Len(ritorno) >= nn Then
            Return Left(ritorno, nn)
        Else
            Return ritorno + Space(nn - Len(ritorno))
        End If

    End Function

    ''' <summary>
    ''' Iterates any enumerable object by late binding, so each element must expose a Name property.
    ''' Matching ignores case, and an empty collection gives False.
    ''' </summary>
    Function EsisteMembro(ByVal MyInsieme As Object, ByVal MyStringa As String) As Boolean

        For Each e In MyInsieme
            If UCase(e.Name) = UCase(MyStringa) Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Returns the last day of the month holding the given date, converted to a string, or an empty
    ''' string for text that is not a date.
    ''' </summary>
    Function FineMese(ByVal data As String) As String

        'esce l'ultimo giorno del mese della data immessa.
        Dim giorno As Date

        'primo del mese successivo della data immessa
        'menodiun giorno
        If IsDate(data) Then
            giorno = CDate(data)
            ' Adding a month and then moving to day 1 gives the first day of the next month.
            ' Subtracting one day then lands on the month's last day. For example, the 31st of
            ' January becomes February 28 or 29, then February 1, then January 31.
            giorno = DateAdd(DateInterval.Month, 1, giorno)
            giorno = DateSerial(giorno.Year, giorno.Month, 1)
            giorno = DateAdd(DateInterval.Day, -1, giorno)
            Return giorno
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Clears every field of the current record except auto-increment fields. Text fields become
    ''' empty strings, numeric fields become zero and date fields become DBNull.
    ''' </summary>
    Public Sub SvuotaRecord(ByVal Da_Recordset As ADODB.Recordset)
        For Each fld As ADODB.Field In Da_Recordset.Fields
            If Not fld.Properties("IsAutoIncrement").Value Then
                Select Case fld.Type
                    Case ADODB.DataTypeEnum.adVarWChar, ADODB.DataTypeEnum.adLongVarWChar
                        fld.Value = String.Empty
                    ' The types up to adCurrency in the ADODB enumeration are the integer,
                    ' floating-point and currency types. Field types not matched by any case keep
                    ' their value.
                    Case Is <= ADODB.DataTypeEnum.adCurrency
                        fld.Value = 0
                    Case ADODB.DataTypeEnum.adDate
                        fld.Value = DBNull.Value
                End Select
            End If
        Next

    End Sub


End Module
