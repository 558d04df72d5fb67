' Stand-in for WMI (System.Management): Mono's own throws NotImplementedException. Only the members
' the library calls.
Namespace System.Management

    Public Class ManagementObject
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function InvokeMethod(methodName As String, args As Object()) As Object
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Public Sub New(queryString As String)
        End Sub
        Public Function [Get]() As ManagementObjectCollection
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class ManagementClass
        Public Sub New(path As String)
        End Sub
        Public Function GetInstances() As ManagementObjectCollection
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
