''' <summary>
''' Pick list opened by the Tabella... routines: the chosen row's first cell goes into ActControl, the
''' control that opened the list; Escape closes and leaves it as it was.
''' </summary>
Public Class FrmListaGen

    Private Sub FrmListaGen_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Lista_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Lista.CellDoubleClick
        Scegli()
    End Sub

    Private Sub Lista_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Scegli()
        End If
    End Sub

    Private Sub Scegli()
        If IsNothing(Lista.CurrentRow) Then Exit Sub
        ActControl.Text = NullotoVuoto(Lista.CurrentRow.Cells(0).Value)
        Me.Close()
    End Sub
End Class
