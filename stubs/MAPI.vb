' Stand-in for the Simple MAPI wrapper RalmeRo.SendFileTo.MAPI: the system's Simple MAPI doesn't
' exist on Linux. Only the members the library calls.
Namespace RalmeRo.SendFileTo

    Public Class MAPI
        Public Sub AddRecipientTo(email As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub AddAttachment(strAttachmentFileName As String)
            Throw New NotImplementedException()
        End Sub
        Public Function SendMailDirect(strSubject As String, strBody As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Function SendMailPopup(strSubject As String, strBody As String) As Integer
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
