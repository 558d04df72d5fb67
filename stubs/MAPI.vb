' Stand-in for the Simple MAPI wrapper RalmeRo.SendFileTo.MAPI: the system's Simple MAPI doesn't
' exist on Linux. Only the members the library calls; both sends deliver the mail to the outbox
' folder (Posta.vb), the popup one without showing a window.
Imports System.Net.Mail

Namespace RalmeRo.SendFileTo

    Public Class MAPI
        Private ReadOnly Indirizzi As New List(Of String)
        Private ReadOnly Allegati As New List(Of String)

        Public Sub AddRecipientTo(email As String)
            Indirizzi.Add(email)
        End Sub

        Public Sub AddAttachment(strAttachmentFileName As String)
            Allegati.Add(strAttachmentFileName)
        End Sub

        Public Function SendMailDirect(strSubject As String, strBody As String) As Integer
            Using messaggio As New MailMessage With {.From = New MailAddress("mapi@localhost"), .Subject = strSubject, .Body = strBody}
                Destinatari(messaggio, String.Join(";", Indirizzi))
                For Each a As String In Allegati
                    messaggio.Attachments.Add(New Attachment(a))
                Next
                Consegna(messaggio)
            End Using
            Return 0
        End Function

        Public Function SendMailPopup(strSubject As String, strBody As String) As Integer
            Return SendMailDirect(strSubject, strBody)
        End Function
    End Class

End Namespace
