' Stand-in for Outlook's interop (Microsoft.Office.Interop.Outlook): Outlook is a host program that
' doesn't run here. Only the members the library calls. A mail's Send delivers it to the outbox
' folder (Posta.vb); the session's accounts are the addresses that RALMERO_OUTLOOK_ACCOUNTS lists,
' separated by ";".
Imports System.Net.Mail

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
            ' ItemType is ignored and a mail is always made, where Outlook makes the type asked
            ' for.
            Return New MailItem
        End Function

        Public ReadOnly Property Session As NameSpace_ Implements _Application.Session
            Get
                Return New NameSpace_
            End Get
        End Property
    End Class

    Public Class NameSpace_
        Public ReadOnly Property Accounts As Accounts
            Get
                Dim elenco As New Accounts
                For Each a As String In If(Environment.GetEnvironmentVariable("RALMERO_OUTLOOK_ACCOUNTS"), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                    elenco.Add(New Account(a.Trim))
                Next
                Return elenco
            End Get
        End Property
    End Class

    Public Class Account
        Public ReadOnly Property SmtpAddress As String

        Friend Sub New(indirizzo As String)
            SmtpAddress = indirizzo
        End Sub
    End Class

    Public Class Accounts
        Inherits List(Of Account)
    End Class

    Public Class Attachment
        Friend Percorso As String
        Friend Nome As String
    End Class

    Public Class Attachments
        Inherits List(Of Attachment)

        Public Overloads Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            ' Type and Position are ignored and only the path is kept, so the file is read at
            ' Send; Outlook copies the file into the item when it is added.
            Dim a As New Attachment With {.Percorso = CStr(Source), .Nome = Path.GetFileName(If(CStr(DisplayName), CStr(Source)))}
            MyBase.Add(a)
            Return a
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

    Public Class MailItem
        Implements _MailItem

        Public Property [To] As String Implements _MailItem.To
        Public Property Subject As String Implements _MailItem.Subject
        Public Property HTMLBody As String = "" Implements _MailItem.HTMLBody
        Public ReadOnly Property Attachments As New Attachments Implements _MailItem.Attachments
        Public Property SendUsingAccount As Account Implements _MailItem.SendUsingAccount

        ''' <summary>Sends from the chosen account, or else the session's first.</summary>
        Public Sub Send() Implements _MailItem.Send
            Dim mittente As Account = If(SendUsingAccount, New NameSpace_().Accounts.FirstOrDefault())
            Using messaggio As New MailMessage With {.From = New MailAddress(If(mittente?.SmtpAddress, "outlook@localhost")), .Subject = Subject, .Body = HTMLBody, .IsBodyHtml = True}
                Destinatari(messaggio, [To])
                For Each a As Attachment In Attachments
                    If a.Percorso <> "" Then messaggio.Attachments.Add(New Net.Mail.Attachment(a.Percorso) With {.Name = a.Nome})
                Next
                Consegna(messaggio)
            End Using
        End Sub
    End Class

End Namespace
