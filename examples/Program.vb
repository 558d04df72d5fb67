Imports RalmeRo.Module1

''' <summary>
''' The caller's part: opens Conn and Parametri on the local database, then shows frmEditTabella on the
''' table named on the command line.
''' </summary>
Module Program
    Sub Main(args As String())
        Conn = New ADODB.Connection
        Conn.Open(If(Environment.GetEnvironmentVariable("RALMERO_DB"), "Driver={MySQL ODBC 5.1 Driver};server=127.0.0.1;user=ralmero;database=ralmero;port=3306;password=ralmero"))
        Parametri = New ADODB.Recordset
        Parametri.Open("select * from parametri", Conn, 3, 3)
        Dim editor As New RalmeRo.frmEditTabella
        editor.mytabella = If(args.Length > 0, args(0), "causalimovimenti")
        Application.Run(editor)
    End Sub
End Module
