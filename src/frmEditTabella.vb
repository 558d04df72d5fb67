Imports ADODB
Public Class frmEditTabella
    ''' <summary>
    ''' The caller sets MyConn and these public strings before showing the form. mytabella, myWhere
    ''' and MyOrder are pasted into the SQL text as they are, right after "where true ". So myWhere
    ''' has to start with a connective such as " and ...", and MyOrder with an " order by ..."
    ''' clause, or either can be left empty.
    ''' </summary>
    Public MyConn As Connection = New ADODB.Connection
    Public mytabella As String = ""
    Public myWhere As String = ""
    Public MyOrder As String = ""
    ''' <summary>
    ''' MyCampoFiltro names the column that the filtro text box is matched against. An empty string
    ''' turns the filter off.
    ''' </summary>
    Public MyCampoFiltro As String = "descrizione"
    Private Sub btn_chiudi_Click(sender As Object, e As EventArgs) Handles btn_chiudi.Click
        Me.Close()
    End Sub

    Private Sub frmEditTabella_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A closed MyConn is replaced by the shared Conn before the grid is first filled.
        If MyConn.State = ObjectStateEnum.adStateClosed Then MyConn = Conn
        If IsNothing(MyConn) Then MyConn = Conn
        Me.Text = "Edit tabella (" & mytabella & ")"
        RiempiGriglia()
    End Sub

    ''' <summary>
    ''' Builds an unnamed wide-string input parameter sized to the text. The size is at least 1, so
    ''' "" gets size 1 and "ab%" gets size 3.
    ''' </summary>
    Private Function ParametroTesto(cmd As ADODB.Command, valore As String) As ADODB.Parameter
        Return cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, valore.Length), valore)
    End Function

    ''' <summary>
    ''' Reloads the whole grid. It builds the query, opens a static recordset, makes one column per
    ''' field, hides id, applies the saved widths, then copies every record into a new row.
    ''' </summary>
    Sub RiempiGriglia()
        Dim t_rs As New ADODB.Recordset
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = MyConn
        Dim mysql As String = ""
        ' "where true" lets every later condition be appended with a leading and.
        mysql = "select * from " & mytabella & " where true "
        mysql = mysql & myWhere

        If MyCampoFiltro <> "" Then
            ' The filter is a prefix match, applied only when the column exists. Typing "ro" binds
            ' "ro%", and rows with a null in that column are always kept.
            If EsisteCampoDaTabella(mytabella, MyCampoFiltro, MyConn) = True Then
                mysql = mysql & " and (" & MyCampoFiltro & " like ? or " & MyCampoFiltro & " is null)"
                cmd.Parameters.Append(ParametroTesto(cmd, filtro.Text & "%"))
            End If
        End If
        mysql = mysql & MyOrder
        cmd.CommandText = mysql
        t_rs.Open(cmd, Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The grid is hidden while it is rebuilt and shown again once all rows are added.
        griglia.Visible = False
        griglia.Rows.Clear()
        ' Clearing the columns drops those of the previous load, so fields from different tables
        ' never mix.
        griglia.ColumnCount = 0
        Dim f As ADODB.Field
        Dim i As Integer
        For Each f In t_rs.Fields
            If f.Type = ADODB.DataTypeEnum.adBoolean Then
                griglia.Columns.Add(f.Name, f.Name)
            Else
                griglia.Columns.Add(f.Name, f.Name)
            End If

        Next
        If EsisteColonnaGriglia(griglia, "id") Then


            griglia.Columns("id").Visible = False


        End If
        ' Saved widths are read only after the new columns exist, because they are applied to
        ' those columns.
        LeggilarghezzaColonne(griglia)
        ' i is the index of the row just added, so the first record goes to row 0.
        i = -1
        Do While Not t_rs.EOF
            i += 1
            griglia.Rows.Add()
            For Each f In t_rs.Fields
                If f.Type = ADODB.DataTypeEnum.adBoolean Then
                    ' Boolean fields are shown as 1 or 0, and a null counts as 0.
                    griglia(f.Name, i).Value = IIf(Not IsDBNull(f.Value) AndAlso CBool(f.Value), 1, 0)
                Else
                    griglia(f.Name, i).Value = f.Value.ToString
                End If

            Next
            t_rs.MoveNext()
        Loop
        t_rs.Close()
        griglia.Visible = True
    End Sub

    ''' <summary>
    ''' Writes the edited cell back to the table at once, one column per edit. The row is looked up
    ''' by its grid id. When no record matches, the value returned by RecordVuotoMysql becomes the
    ''' id for the update.
    ''' </summary>
    Private Sub griglia_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellEndEdit
        Dim t_rs As New ADODB.Recordset
        t_rs.Open("select * from " & mytabella & " where id=" & CdblX(griglia.CurrentRow.Cells("id").Value), MyConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim idrecord As Long = 0
        If t_rs.BOF Then
            idrecord = RecordVuotoMysql(mytabella, MyConn, "id", 0)
        Else
            idrecord = t_rs.Fields("id").Value
        End If
        Dim c As ADODB.Field
        ' Headers were created from field names, so the header text is used as the field name.
        c = t_rs.Fields(griglia.Columns(e.ColumnIndex).HeaderText)
        ' Dates go through str_to_date, or become null when IsDate fails. Numeric and boolean
        ' types go through CdblX and RValuta. Every other type is bound as a text parameter.
        If c.Type = ADODB.DataTypeEnum.adDBDate Or c.Type = ADODB.DataTypeEnum.adDBTimeStamp Then
            If IsDate(griglia.CurrentCell.Value) Then
                MyConn.Execute("update " & mytabella & " set " & griglia.Columns(e.ColumnIndex).HeaderText & "=" & str_to_date(griglia.CurrentCell.Value) & " where id=" & idrecord)
            Else
                MyConn.Execute("update " & mytabella & " set " & griglia.Columns(e.ColumnIndex).HeaderText & "=null where id=" & idrecord)
            End If
        ElseIf c.Type = ADODB.DataTypeEnum.adNumeric Or c.Type = ADODB.DataTypeEnum.adBoolean Or c.Type = ADODB.DataTypeEnum.adCurrency Or c.Type = ADODB.DataTypeEnum.adDouble Or c.Type = ADODB.DataTypeEnum.adSingle Or c.Type = ADODB.DataTypeEnum.adInteger Or c.Type = ADODB.DataTypeEnum.adSmallInt Then
            MyConn.Execute("update " & mytabella & " set " & griglia.Columns(e.ColumnIndex).HeaderText & "=" & RValuta(CdblX(griglia.CurrentCell.Value)) & " where id=" & idrecord)
        Else
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = MyConn
            cmd.CommandText = "update " & mytabella & " set " & griglia.Columns(e.ColumnIndex).HeaderText & "=? where id=" & idrecord
            cmd.Parameters.Append(ParametroTesto(cmd, Convert.ToString(griglia.CurrentCell.Value)))
            cmd.Execute()
        End If
        ' Storing the id in the cell makes later edits in the same row target that record.
        griglia.CurrentRow.Cells("id").Value = idrecord
        t_rs.Close()
    End Sub

    Private Sub griglia_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellLeave
    End Sub

    Private Sub griglia_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles griglia.ColumnWidthChanged
        ' Each width change is saved here and read back by LeggilarghezzaColonne on the next
        ' reload.
        ScriviLarghezzaColonne(griglia)
    End Sub

    Private Sub griglia_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles griglia.UserDeletingRow
        ' The record is deleted before the grid removes the row. Answering No cancels the removal,
        ' so the grid and the table keep the row.
        If MsgBox("Sei sicuro di eliminare la riga selezionata?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            MyConn.Execute("delete from " & mytabella & " where id=" & CdblX(griglia.Rows(e.Row.Index).Cells("id").Value))
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub griglia_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles griglia.CellContentClick

    End Sub

    Private Sub filtro_TextChanged(sender As Object, e As EventArgs) Handles filtro.TextChanged
        ' Every keystroke reloads the grid with the new prefix.
        RiempiGriglia()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Copies the grid's contents into an FrmElenco, shows it modally and disposes of it after
        ' it closes.
        Dim f As New FrmElenco
        DuplicaGriglia(griglia, f.griglia)
        f.ShowDialog()
        f.Dispose()
    End Sub
End Class
