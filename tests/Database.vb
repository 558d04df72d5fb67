Imports RalmeRo.Module1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the caller's part once for every test: Conn open on the local MariaDB, Parametri open on the
''' parametri row, the Italian formats the suite sets, and a parametri row to work on.
''' </summary>
Public Class Database
    Public Shared ReadOnly StringaConnessione As String = If(Environment.GetEnvironmentVariable("RALMERO_DB"),
        "Driver={MySQL ODBC 5.1 Driver};server=127.0.0.1;user=ralmero;database=ralmero;port=3306;password=ralmero")
    Private Shared Aperto As Boolean

    Public Shared Sub Apri()
        If Aperto Then Return
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        Conn = New ADODB.Connection
        Conn.Open(StringaConnessione)
        Conn.Execute("delete from parametri")
        Conn.Execute("insert into parametri (id, Ragionesoc, partitaiva, codiceivadefault) values (1, 'Ditta Prova', '01234567897', 22)")
        Parametri = New ADODB.Recordset
        Parametri.Open("select * from parametri", Conn, 3, 3)
        SFormato = "#,##0.00" : SFormatop = "#,##0.00" : SFormatoC = "#,##0.00"
        NDec = 0.01D : NDecL = 0.01D
        NomeSchemaMySql = "ralmero"
        Aperto = True
    End Sub

    ''' <summary>Runs a statement and returns the first column of the first row, or Nothing.</summary>
    Public Shared Function Valore(sql As String) As Object
        Dim rs As New ADODB.Recordset
        rs.Open(sql, Conn, 3, 3)
        If rs.EOF Then Return Nothing
        Return rs.Fields(0).Value
    End Function
End Class
