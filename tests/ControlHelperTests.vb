Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class ControlHelperTests
    Public Sub New()
        Database.Apri()
    End Sub

    ''' <summary>The late-bound members of a flex grid that ColoraRiga sets, recording the cells it paints.</summary>
    Public Class GrigliaFlex
        Public Property Row As Integer
        Public Property Col As Integer
        Public Property ColSel As Integer
        ''' <summary>
        ''' Four columns, so a whole-row paint covers columns 0 to 3.
        ''' </summary>
        Public Property Cols As Integer = 4
        Public Property FillStyle As Integer
        Public Dipinte As New List(Of String)
        ''' <summary>
        ''' With FillStyle 1 one assignment paints every column from the lower to the higher of Col
        ''' and ColSel; otherwise it paints only Col. Each cell is logged as row, column and colour
        ''' name.
        ''' </summary>
        Public WriteOnly Property CellBackColor As Color
            Set(value As Color)
                For c As Integer = If(FillStyle = 1, Math.Min(Col, ColSel), Col) To If(FillStyle = 1, Math.Max(Col, ColSel), Col)
                    Dipinte.Add(Row & "," & c & "," & value.Name)
                Next
            End Set
        End Property
    End Class

    <Fact>
    Public Sub GridsFilledCopiedAndSearched()
        Conn.Execute("insert into magazz (codice, descrizione, costo, Datagiacenzainiziale) values ('J29', 'Vite', 1234.5, '2026-03-05')")
        Dim rs As New ADODB.Recordset
        rs.Open("select codice, costo, Datagiacenzainiziale from magazz where codice='J29'", Conn, 3, 3)
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        RiempiGrigliaFromRst(rs, g)
        ' Values come back formatted: 1234.5 as 1.234,50 and the date as day/month/year.
        Assert.Equal({"J29", "1.234,50", "05/03/2026"}, g.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray())
        ' The column lookup ignores case, so COSTO finds costo.
        Assert.True(EsisteColonnaGriglia(g, "COSTO"))
        Assert.True(SeInGriglia(g, "codice", "J29"))
        Assert.False(SeInGriglia(g, "codice", "J30"))

        Dim copia As New DataGridView With {.AllowUserToAddRows = False}
        g.Columns(1).Visible = False
        DuplicaGriglia(g, copia)
        Assert.Equal({"codice", "costo", "Datagiacenzainiziale"}, copia.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name).ToArray())
        ' Names, hidden state and values are all copied.
        Assert.False(copia.Columns(1).Visible)
        Assert.Equal("1.234,50", copia(1, 0).Value)

        Dim s As New DataGridView With {.AllowUserToAddRows = False}
        s.Columns.Add("Descrizione", "Descrizione")
        rs.Open("select descrizione, codice from magazz where codice='J29'", Conn, 3, 3)
        RiempiGrigliaFromRstSuColonne(rs, s)
        ' Only existing grid columns are filled, matched by name regardless of case, so codice
        ' adds no column.
        Assert.Equal(1, s.ColumnCount)
        Assert.Equal("Vite", s(0, 0).Value)

        Dim flex As New GrigliaFlex
        ColoraRiga(flex, 2, Color.Yellow)
        ' Row 2 is painted across all four columns.
        Assert.Equal({"2,0,Yellow", "2,1,Yellow", "2,2,Yellow", "2,3,Yellow"}, flex.Dipinte.ToArray())
    End Sub

    <Fact>
    Public Sub ControlsAndNodesFoundAtAnyDepth()
        Dim f As New Form
        Dim esterno As New Panel With {.Name = "esterno"}
        Dim interno As New GroupBox With {.Name = "interno"}
        f.Controls.Add(esterno) : esterno.Controls.Add(interno)
        interno.Controls.Add(New TextBox With {.Name = "profondo", .Text = "x"})
        Dim tutti As New ControlsCollection(f)
        ' The panel, the group box and the nested text box are gathered from every depth, keyed by
        ' name.
        Assert.Equal(3, tutti.Controls.Count)
        Assert.Equal("x", CType(tutti.Controls("profondo"), Control).Text)
        ' The name lookup ignores case.
        Assert.True(EsisteMembro(f.Controls, "ESTERNO"))

        Dim albero As New TreeView
        albero.Nodes.Add("radice", "Radice").Nodes.Add("figlio", "Figlio").Nodes.Add("nipote", "Nipote")
        albero.Nodes.Add("figlio", "Doppio")
        Dim nodi As New TreeVewNodeCollection(albero)
        ' Four nodes give three entries: for the duplicate key figlio, the nested Figlio is kept
        ' over the later root-level Doppio.
        Assert.Equal(3, nodi.Nodes.Count)
        Assert.Equal("Figlio", CType(nodi.Nodes("figlio"), TreeNode).Text)

        Dim voce As New ExtendComboBox(7, "Sette")
        Dim combo As New ComboBox
        combo.Items.Add(voce)
        ' The combo shows the item's text, while Value holds its number.
        Assert.Equal("Sette", combo.GetItemText(combo.Items(0)))
        Assert.Equal(7, CType(combo.Items(0), ExtendComboBox).Value)

        Dim cartella As String = Path.Combine(Path.GetTempPath(), "ralmero-lista")
        Directory.CreateDirectory(cartella)
        File.WriteAllText(Path.Combine(cartella, "uno.txt"), "1")
        Dim lista As New ListBox
        RiempiListaFile(lista, cartella)
        ' Only the file name is listed, not its path.
        Assert.Equal("uno.txt", lista.GetItemText(lista.Items.Cast(Of Object).Single()))
    End Sub

    <Fact>
    Public Sub ProgressCellDrawsItsBar()
        Dim g As New DataGridView With {.Width = 300, .AllowUserToAddRows = False}
        Dim colonna As New ProgressColumn With {.Width = 106}
        g.Columns.Add(colonna)
        g.Rows.Add()
        g.Rows(0).Cells(0).Value = 50
        Dim immagine As Bitmap = g.Rows(0).Cells(0).FormattedValue
        Dim verde As Integer = Color.LightGreen.ToArgb()
        ' Rightmost pixel column that shows the bar's light green.
        Dim fine As Integer = Enumerable.Range(0, immagine.Width).Where(Function(x) Enumerable.Range(0, immagine.Height).Any(Function(y) immagine.GetPixel(x, y).ToArgb() = verde)).Max()
        ' In a 106-pixel cell, a value of 50 ends the bar at about half width, within this range.
        Assert.InRange(fine, 50, 54)
        ' The template must be a progress cell; any other cell type fails to cast.
        Assert.Throws(Of InvalidCastException)(Sub() colonna.CellTemplate = New DataGridViewTextBoxCell)
    End Sub

    <Fact>
    Public Sub FormFieldsCopiedAndPastedThroughTheClipboard()
        Dim f As New Form
        f.Controls.Add(New TextBox With {.Name = "ragione", .Text = "Rossi"})
        f.Controls.Add(New TextBox With {.Name = "citta", .Text = "Roma"})
        f.Controls.Add(New TextBox With {.Name = "indirizzo", .Multiline = True, .Text = "Via Po 1" & vbCrLf & "00100"})
        CopiaCampiForm(f)
        ' Fields are copied as tags named after each control.
        Assert.Contains("<ragione>Rossi</ragione>", Clipboard.GetText())
        Dim g As New Form
        g.Controls.Add(New TextBox With {.Name = "ragione"})
        g.Controls.Add(New TextBox With {.Name = "citta", .Text = "Milano"})
        g.Controls.Add(New TextBox With {.Name = "indirizzo", .Multiline = True})
        ' Fields named in the array are skipped, so citta keeps its own text. The others are
        ' pasted, with multiline text keeping its line break.
        IncollaCampiForm(g, {"citta"})
        Assert.Equal("Rossi", g.Controls("ragione").Text)
        Assert.Equal("Via Po 1" & vbCrLf & "00100", g.Controls("indirizzo").Text)
        Assert.Equal("Milano", g.Controls("citta").Text)
    End Sub
End Class
