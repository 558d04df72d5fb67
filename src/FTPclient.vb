Imports System.IO
Imports System.Net

Namespace Utilities.FTP

    ''' <summary>
    ''' Uploads files by FTP for ftpInviofile and PDAftpInviofile. Hostname may carry a port, as "name:port".
    ''' </summary>
    Public Class FTPclient
        Public Property Hostname As String
        Public Property Username As String
        Public Property Password As String

        ''' <summary>Sends sourcefile to the target path on the host, advancing the progress bar with the bytes sent.</summary>
        Public Function Upload(sourcefile As String, target As String, Optional progressbar As ProgressBar = Nothing) As Boolean
            Dim richiesta As FtpWebRequest = CType(WebRequest.Create("ftp://" & Hostname & "/" & target.Replace("\", "/").TrimStart("/"c)), FtpWebRequest)
            richiesta.Method = WebRequestMethods.Ftp.UploadFile
            richiesta.Credentials = New NetworkCredential(Username, Password)
            richiesta.UseBinary = True
            Dim buffer(8191) As Byte
            Using origine As FileStream = File.OpenRead(sourcefile), destinazione As Stream = richiesta.GetRequestStream()
                If progressbar IsNot Nothing Then
                    progressbar.Maximum = CInt(Math.Max(1, origine.Length))
                    progressbar.Value = 0
                End If
                Dim letti As Integer = origine.Read(buffer, 0, buffer.Length)
                While letti > 0
                    destinazione.Write(buffer, 0, letti)
                    If progressbar IsNot Nothing Then progressbar.Value += letti
                    letti = origine.Read(buffer, 0, buffer.Length)
                End While
            End Using
            richiesta.GetResponse().Close()
            Return True
        End Function
    End Class

End Namespace
