' Stand-in for DAO, the Jet engine's COM library, which can't be had here. Only the members the
' library calls: a database's table list comes from mdb-tables (Debian's mdbtools).
Namespace DAO

    Public Class DBEngine
        Public Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database
            Return New Database(Name)
        End Function
    End Class

    Public Class Database
        Private ReadOnly Nome As String

        Friend Sub New(nome As String)
            Me.Nome = nome
        End Sub

        ''' <summary>The file's tables, system tables (MSys…) included, as Jet lists them.</summary>
        Public ReadOnly Property TableDefs As List(Of TableDef)
            Get
                Dim r = Esegui("mdb-tables", "-1 -S """ & Nome & """")
                If r.Codice <> 0 Then Throw New IOException("Unrecognized database format '" & Nome & "'. " & r.Errori.Trim)
                Return r.Uscita.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) New TableDef With {.Name = t.Trim}).ToList()
            End Get
        End Property
    End Class

    Public Class TableDef
        Public Property Name As String
    End Class

End Namespace
