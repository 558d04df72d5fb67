Imports RalmeRo.Module1

Public Class TableEditorTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>A cell typed into and left, as the editor sees it.</summary>
    Private Shared Sub Scrivi(g As DataGridView, colonna As String, riga As Integer, valore As String)
        ' The value is set through CurrentCell and the end-edit handler is then raised by hand,
        ' because assigning a cell value in code does not raise CellEndEdit.
        g.CurrentCell = g(colonna, riga)
        g.CurrentCell.Value = valore
        Dialoghi.Evento(g, "OnCellEndEdit", New DataGridViewCellEventArgs(g.Columns(colonna).Index, riga))
    End Sub

    <Fact>
    Public Sub FilterEditNewRowDeleteAndPreview()
        ' Earlier rows are cleared first, so each run starts from exactly these three articles.
        Conn.Execute("delete from magazz where codice like 'J11%'")
        Conn.Execute("insert into magazz (codice, descrizione) values ('J11-1', 'Chiodo'), ('J11-2', 'Cacciavite'), ('J11-3', 'Cavo')")
        ' The filter is appended after the editor's own condition, hence the leading " and"; it
        ' keeps the grid to the J11 rows plus any row with an empty code.
        Dim editor As New frmEditTabella With {.mytabella = "magazz", .myWhere = " and (codice like 'J11%' or codice='')"}
        Dim filtrate, anteprima As Integer
        ' Handlers are registered by window name and run on the windows opened from inside
        ' editor.ShowDialog below, which blocks until the editor closes.
        Dialoghi.Poi(("frmEditTabella", Sub(f)
                                            Dim g As DataGridView = Dialoghi.Campo(f, "griglia")
                                            Dim filtro As TextBox = Dialoghi.Campo(f, "filtro")
                                            ' "Ca" keeps Cacciavite and Cavo but not Chiodo, so
                                            ' two rows remain once the grid's empty new-row
                                            ' placeholder is excluded from the count.
                                            filtro.Text = "Ca"
                                            filtrate = g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)
                                            Scrivi(g, "descrizione", 0, "Cacciavite a croce")
                                            ' The date is typed day first and is expected to be
                                            ' stored as 5 March 2026.
                                            Scrivi(g, "Datagiacenzainiziale", 0, "05/03/2026")
                                            g.Rows.Add()
                                            ' The grid's new-row placeholder stays last, so the
                                            ' row just added sits at RowCount - 2.
                                            Scrivi(g, "codice", g.RowCount - 2, "J11-4")
                                            ' Row 1 of the filtered grid is J11-3 (Cavo); the
                                            ' final list expects it gone while the filtered-out
                                            ' J11-1 survives.
                                            Dialoghi.Evento(g, "OnUserDeletingRow", New DataGridViewRowCancelEventArgs(g.Rows(1)))
                                            ' The save button asks for confirmation, answered Yes
                                            ' by the MessageBox handler, and opens a FrmElenco
                                            ' preview whose row count is recorded.
                                            CType(Dialoghi.Campo(f, "Button1"), Button).PerformClick()
                                            f.Close()
                                        End Sub),
                     ("MessageBox", Sub(m) Dialoghi.Rispondi(m, DialogResult.Yes)),
                     ("FrmElenco", Sub(f)
                                       anteprima = CType(Dialoghi.Campo(f, "griglia"), DataGridView).RowCount
                                       f.Close()
                                   End Sub))
        editor.ShowDialog()
        Assert.Equal(2, filtrate)
        Assert.Equal("Cacciavite a croce", Database.Valore("select descrizione from magazz where codice='J11-2'"))
        Assert.Equal(New Date(2026, 3, 5), Database.Valore("select Datagiacenzainiziale from magazz where codice='J11-2'"))
        Assert.Equal("J11-1,J11-2,J11-4", Database.Valore("select group_concat(codice order by codice) from magazz where codice like 'J11%'"))
        Assert.True(anteprima >= 3)

        ' A boolean column holding null shows as 0.
        Conn.Execute("insert into fatturedati (nfattura_completo, fatturato) values ('J8', null)")
        Dim fatture As New frmEditTabella With {.mytabella = "fatturedati", .myWhere = " and nfattura_completo='J8'"}
        Dim fatturato As Object = Nothing
        Dialoghi.Poi(("frmEditTabella", Sub(f)
                                            fatturato = CType(Dialoghi.Campo(f, "griglia"), DataGridView)("fatturato", 0).Value
                                            f.Close()
                                        End Sub))
        fatture.ShowDialog()
        Assert.Equal(0, fatturato)
    End Sub
End Class
