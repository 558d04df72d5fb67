' Stand-in for DAO, the Jet engine's COM library, which can't be had here. Only the members the
' library calls.
Namespace DAO

    Public Class DBEngine
        Public Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property TableDefs As List(Of TableDef)
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class TableDef
        Public Property Name As String
    End Class

End Namespace
