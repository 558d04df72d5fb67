' The outbox of the Outlook and MAPI stand-ins: a mail "sent" through either is written, with its
' attachments, as a .eml file in the folder that RALMERO_OUTBOX names (by default "outbox" in the
' temporary folder), through System.Net.Mail's pickup-directory delivery.
Imports System.Net.Mail

Friend Module PostaInUscita
    Friend ReadOnly Property Cartella As String
        Get
            Dim c As String = If(Environment.GetEnvironmentVariable("RALMERO_OUTBOX"), Path.Combine(Path.GetTempPath(), "outbox"))
            Directory.CreateDirectory(c)
            Return c
        End Get
    End Property

    Friend Sub Consegna(messaggio As MailMessage)
        Using smtp As New SmtpClient With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = Cartella}
            smtp.Send(messaggio)
        End Using
    End Sub

    ''' <summary>Adds each address of a list separated by ";" or ",".</summary>
    Friend Sub Destinatari(messaggio As MailMessage, elenco As String)
        For Each a As String In elenco.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            messaggio.To.Add(a.Trim)
        Next
    End Sub
End Module
