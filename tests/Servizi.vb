Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

''' <summary>A local server a test starts as a process on 127.0.0.1 and stops when disposed.</summary>
Public Class Servizio
    Implements IDisposable

    ''' <summary>
    ''' The port is picked before the process starts and replaces "{porta}" in the arguments.
    ''' </summary>
    Public ReadOnly Porta As Integer
    Private ReadOnly Processo As Process

    Public Sub New(programma As String, argomenti As String)
        Porta = PortaLibera()
        Processo = Process.Start(New ProcessStartInfo(programma, argomenti.Replace("{porta}", CStr(Porta))) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        ' Both streams are read asynchronously and the text is thrown away, so a talkative process
        ' never blocks on a full pipe.
        Processo.BeginErrorReadLine()
        Processo.BeginOutputReadLine()
        ' Tries a TCP connection every 100 ms for up to 20 seconds. The first successful
        ' connection returns from the constructor; if none succeeds, it throws TimeoutException.
        Dim fine As Date = Now.AddSeconds(20)
        While Now < fine
            Try
                Using c As New TcpClient("127.0.0.1", Porta)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        End While
        Throw New TimeoutException(programma & " did not start")
    End Sub

    ''' <summary>Runs a program to its end and returns what it printed; it must succeed.</summary>
    Public Shared Function Esegui(programma As String, argomenti As String, Optional cartella As String = "") As String
        ' An empty cartella leaves WorkingDirectory unset, so the program runs in the current
        ' directory.
        Using p As Process = Process.Start(New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = cartella})
            ' Standard error is read in the background while standard output is read to its end,
            ' so neither pipe can fill and halt the program.
            Dim errori = p.StandardError.ReadToEndAsync()
            Dim testo As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(programma & ": " & errori.Result)
            ' Trimming drops the trailing newline, so stat's hex ID converts directly with
            ' Convert.ToUInt64.
            Return testo.Trim()
        End Using
    End Function

    Public Shared Function PortaLibera() As Integer
        ' Port 0 lets the system choose a free loopback port. The listener is stopped so that the
        ' caller can bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the process only if it is still running, then waits, so it has ended by the time
        ' Dispose returns.
        If Not Processo.HasExited Then Processo.Kill()
        Processo.WaitForExit()
    End Sub
End Class

''' <summary>
''' An SMTP server on 127.0.0.1:587 for one mail: it offers STARTTLS with a certificate for localhost,
''' which it makes and adds to Mono's trusted certificates, takes any AUTH LOGIN and keeps what DATA
''' brings in Ricevuto.
''' </summary>
Public Class SmtpLocale
    Implements IDisposable

    ''' <summary>
    ''' The port is fixed at 587, so only one instance can listen at a time; Start throws if the
    ''' port is taken.
    ''' </summary>
    Private ReadOnly Ascolto As New TcpListener(IPAddress.Loopback, 587)
    Private ReadOnly Lavoro As Threading.Tasks.Task
    Public Ricevuto As String = ""
    Public Utente As String = ""

    Public Sub New()
        ' The password must match the -passout value used to export the .pfx.
        Dim certificato As New X509Certificate2(FileCertificato(), "ralmero")
        Ascolto.Start()
        ' Servi runs on a pool task, so the constructor returns while the server waits for its
        ' client.
        Lavoro = Threading.Tasks.Task.Run(Sub() Servi(certificato))
    End Sub

    Private Sub Servi(certificato As X509Certificate2)
        ' Accepts a single connection. The session ends on QUIT or when the client closes the
        ' connection.
        Using client As TcpClient = Ascolto.AcceptTcpClient()
            Dim flusso As Stream = client.GetStream()
            Dim lettore As New StreamReader(flusso), scrittore As New StreamWriter(flusso) With {.AutoFlush = True, .NewLine = vbCrLf}
            scrittore.WriteLine("220 localhost")
            Dim riga As String = lettore.ReadLine()
            While riga IsNot Nothing
                Select Case riga.Split(" "c)(0).ToUpperInvariant
                    Case "EHLO"
                        ' Before TLS, EHLO offers only STARTTLS; after it, only AUTH LOGIN. A
                        ' client therefore has to upgrade before it can log in.
                        scrittore.WriteLine("250-localhost" & vbCrLf & If(TypeOf flusso Is SslStream, "250 AUTH LOGIN", "250 STARTTLS"))
                    Case "STARTTLS"
                        scrittore.WriteLine("220 ready")
                        Dim ssl As New SslStream(flusso)
                        ssl.AuthenticateAsServer(certificato)
                        flusso = ssl
                        ' The reader and writer are rebuilt on the SslStream, because the old ones
                        ' wrap the plain stream.
                        lettore = New StreamReader(ssl) : scrittore = New StreamWriter(ssl) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Case "AUTH"
                        scrittore.WriteLine("334 VXNlcm5hbWU6")
                        ' The first reply, in base64, is decoded and kept as the user. The
                        ' password line is read and ignored, and any login gets "235 ok".
                        Utente = Encoding.ASCII.GetString(Convert.FromBase64String(lettore.ReadLine()))
                        scrittore.WriteLine("334 UGFzc3dvcmQ6")
                        lettore.ReadLine()
                        scrittore.WriteLine("235 ok")
                    Case "DATA"
                        scrittore.WriteLine("354 go")
                        Dim testo As New StringBuilder
                        riga = lettore.ReadLine()
                        ' Collects lines until one holds a lone dot, keeping each line as it was
                        ' sent.
                        While riga <> "."
                            testo.Append(riga & vbCrLf) : riga = lettore.ReadLine()
                        End While
                        Ricevuto = testo.ToString()
                        scrittore.WriteLine("250 ok")
                    Case "QUIT"
                        scrittore.WriteLine("221 bye")
                        Exit While
                    Case Else
                        ' Any other command, such as MAIL FROM or RCPT TO, is answered "250 ok"
                        ' without checks.
                        scrittore.WriteLine("250 ok")
                End Select
                riga = lettore.ReadLine()
            End While
        End Using
    End Sub

    ''' <summary>A certificate for localhost, made once a day (it is valid for two) and added to Mono's trusted ones.</summary>
    Private Shared Function FileCertificato() As String
        Dim base As String = Path.Combine(Path.GetTempPath(), "ralmero-localhost")
        ' A new certificate is made when the .pfx is missing or more than a day old. Each
        ' certificate is valid for two days, so a reused one has at least a day left.
        If Not File.Exists(base & ".pfx") OrElse File.GetLastWriteTime(base & ".pfx") < Now.AddDays(-1) Then
            Servizio.Esegui("openssl", "req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=ralmero-" & Guid.NewGuid().ToString("N") & " -addext subjectAltName=DNS:localhost,IP:127.0.0.1 -keyout " & base & ".key -out " & base & ".crt")
            ' cert-sync adds the certificate to Mono's per-user trusted store, so the mail client
            ' accepts it during STARTTLS.
            Servizio.Esegui("cert-sync", "--quiet --user " & base & ".crt")
            ' Bundles the key and certificate into the .pfx with SHA1/3DES protection and the
            ' password ralmero.
            Servizio.Esegui("openssl", "pkcs12 -export -in " & base & ".crt -inkey " & base & ".key -out " & base & ".pfx -passout pass:ralmero -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        End If
        Return base & ".pfx"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waits up to 10 seconds for the session to finish, then stops the listener.
        Lavoro.Wait(10000)
        Ascolto.Stop()
    End Sub
End Class
