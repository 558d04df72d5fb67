' Stand-in for Outlook's interop (Microsoft.Office.Interop.Outlook): Outlook is a host program that
' doesn't run here. Only the members the library calls.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Interface _Application
        Function CreateItem(ItemType As OlItemType) As Object
        ReadOnly Property Session As NameSpace_
    End Interface

    Public Class Application
        Implements _Application

        Public Function CreateItem(ItemType As OlItemType) As Object Implements _Application.CreateItem
            Throw New NotImplementedException()
        End Function

        Public ReadOnly Property Session As NameSpace_ Implements _Application.Session
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class NameSpace_
        Public ReadOnly Property Accounts As Accounts
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Account
        Public ReadOnly Property SmtpAddress As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Accounts
        Inherits List(Of Account)
    End Class

    Public Class Attachment
    End Class

    Public Class Attachments
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            Throw New NotImplementedException()
        End Function
    End Class

    Public Interface _MailItem
        Property [To] As String
        Property Subject As String
        Property HTMLBody As String
        ReadOnly Property Attachments As Attachments
        Property SendUsingAccount As Account
        Sub Send()
    End Interface

End Namespace
