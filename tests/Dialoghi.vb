Imports System.Reflection

''' <summary>
''' Works the modal dialogs a routine opens on the test's thread: each step runs once on the next
''' open form whose type name holds its key (a MsgBox is a form named MessageBoxForm), then the
''' dialogs close themselves or the step closes them.
''' </summary>
Public Class Dialoghi
    Private Shared Attivo As Timer

    ''' <summary>Starts the steps, in place of any an earlier call left over.</summary>
    Public Shared Sub Poi(ParamArray passi As (Chiave As String, Azione As Action(Of Form))())
        Dim coda As New Queue(Of (Chiave As String, Azione As Action(Of Form)))(passi)
        Dim fatti As New HashSet(Of Form)
        Attivo?.Stop()
        Dim timer As New Timer With {.Interval = 100}
        Attivo = timer
        Dim inizio As Date = Now
        AddHandler timer.Tick,
            Sub()
                If coda.Count = 0 OrElse (Now - inizio).TotalSeconds > 30 Then
                    timer.Stop()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                        If coda.Count > 0 AndAlso f.Modal Then f.Close()
                    Next
                    Return
                End If
                Dim aperti = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Not fatti.Contains(f)).ToList()
                If aperti.Count = 0 Then Return
                Dim ultimo As Form = aperti.Last()
                If Not ultimo.GetType().Name.Contains(coda.Peek().Chiave) Then Return
                fatti.Add(ultimo)
                ' Run after the tick, so that a dialog the step opens gets its own turn.
                Dim azione As Action(Of Form) = coda.Dequeue().Azione
                ultimo.BeginInvoke(Sub() azione(ultimo))
            End Sub
        timer.Start()
    End Sub

    ''' <summary>Clicks the button of a MsgBox that gives the answer.</summary>
    Public Shared Sub Rispondi(msg As Form, risposta As DialogResult)
        msg.DialogResult = risposta
        msg.Close()
    End Sub

    ''' <summary>A key pressed on a control, as its KeyDown event sees it.</summary>
    Public Shared Sub Premi(controllo As Control, tasto As Keys)
        controllo.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(controllo, {New KeyEventArgs(tasto)})
    End Sub

    ''' <summary>A grid's event raised as the grid raises it, through its protected On... method.</summary>
    Public Shared Sub Evento(g As DataGridView, nome As String, argomento As EventArgs)
        GetType(DataGridView).GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {argomento})
    End Sub

    ''' <summary>A double-click on a grid cell, made current first.</summary>
    Public Shared Sub DoppioClic(griglia As DataGridView, colonna As Integer, riga As Integer)
        griglia.CurrentCell = griglia(colonna, riga)
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(griglia, {New DataGridViewCellEventArgs(colonna, riga)})
    End Sub

    ''' <summary>A control of a dialog, by the name its designer gives it.</summary>
    Public Shared Function Campo(f As Form, nome As String) As Object
        Return f.GetType().GetProperty(nome, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase).GetValue(f)
    End Function
End Class
