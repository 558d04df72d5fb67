Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports RalmeRo.Module1

Public Class CashRegisterTests
    Public Sub New()
        Database.Apri()
        ' Register settings are looked up by this PC number, which matches the row Configura
        ' writes.
        IdentificativoPc = 5
    End Sub

    ''' <summary>
    ''' The fiscal register's side on 127.0.0.1: it records each command and each ACK (byte 6) and
    ''' answers every command with the next reply, on the same connection, or on the next one the
    ''' client opens when each write has its own.
    ''' </summary>
    Private Class Registratore
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free port, read back through Porta.
        ''' </summary>
        Private ReadOnly Ascolto As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Ricevuti As New List(Of String)
        Private ReadOnly Risposte As Queue(Of String)
        Private ReadOnly Unica As Boolean
        Private Sospesa As String
        ''' <summary>
        ''' Set by Dispose. The loop itself ends through the SocketException that stopping the
        ''' listener raises in AcceptTcpClient.
        ''' </summary>
        Private Fermo As Boolean

        Public Sub New(unica As Boolean, ParamArray risposte As String())
            Me.Unica = unica
            Me.Risposte = New Queue(Of String)(risposte)
            Ascolto.Start()
            Dim t As New Threading.Thread(AddressOf Servi) With {.IsBackground = True}
            t.Start()
        End Sub

        Public ReadOnly Property Porta As Integer
            Get
                Return CType(Ascolto.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Servi()
            While Not Fermo
                Dim client As TcpClient
                Try
                    client = Ascolto.AcceptTcpClient()
                Catch ex As SocketException
                    Return
                End Try
                Using connessione As TcpClient = client, flusso As NetworkStream = connessione.GetStream()
                    ' A reply kept from the previous connection goes out first on this one.
                    If Sospesa IsNot Nothing Then Scrivi(flusso, Sospesa) : Sospesa = Nothing
                    Dim buffer(1023) As Byte
                    Dim letti As Integer = flusso.Read(buffer, 0, buffer.Length)
                    While letti > 0
                        Dim testo As String = Encoding.ASCII.GetString(buffer, 0, letti)
                        ' Leading ACK bytes are logged apart from any command text that follows
                        ' them in the same read.
                        While testo.StartsWith(Chr(6))
                            SyncLock Ricevuti : Ricevuti.Add("ACK") : End SyncLock
                            testo = testo.Substring(1)
                        End While
                        If testo <> "" Then
                            SyncLock Ricevuti : Ricevuti.Add(testo) : End SyncLock
                            ' Once the replies run out the answer is empty and Scrivi sends
                            ' nothing, so the register stays silent.
                            Dim risposta As String = If(Risposte.Count > 0, Risposte.Dequeue(), "")
                            If Unica Then Scrivi(flusso, risposta) Else Sospesa = risposta
                        End If
                        letti = flusso.Read(buffer, 0, buffer.Length)
                    End While
                End Using
            End While
        End Sub

        Private Shared Sub Scrivi(flusso As NetworkStream, testo As String)
            If testo = "" Then Return
            Dim b As Byte() = Encoding.ASCII.GetBytes(testo)
            flusso.Write(b, 0, b.Length)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Fermo = True
            ' Stopping the listener unblocks the pending accept, so the background thread ends.
            Ascolto.Stop()
        End Sub
    End Class

    Private Shared Sub Configura(unica As Boolean, porta As Integer)
        Conn.Execute("delete from parametriperpc where identificativopc=5")
        ' Only the single-connection flag and the port vary between tests.
        Conn.Execute("insert into parametriperpc (identificativopc, ethernet, ecoecr, Custom, xonxoff, Unicaconnessioneecr, ipaddressecr, portaecr) values (5, 1, 1, 1, 0, " & If(unica, 1, 0) & ", '127.0.0.1', " & porta & ")")
    End Sub

    ''' <summary>Sends the commands to a register that gives these replies; returns what it received and how many messages showed.</summary>
    Private Shared Function Invia(unica As Boolean, comandi As String(), ParamArray risposte As String()) As (Ricevuti As String, Messaggi As Integer)
        Using r As New Registratore(unica, risposte)
            Configura(unica, r.Porta)
            Dim messaggi As Integer = 0
            ' Every message box is counted and closed with OK, so a test can assert how many
            ' appeared without blocking.
            Dialoghi.Poi(("MessageBox", Sub(m)
                                            messaggi += 1
                                            Dialoghi.Rispondi(m, DialogResult.OK)
                                        End Sub))
            SendDataToEcr(comandi.ToList())
            ' Gives the server thread time to log the last ACK, which can arrive after
            ' SendDataToEcr returns.
            Threading.Thread.Sleep(300)
            ' Ricevuti is filled on the server thread, hence the lock.
            SyncLock r.Ricevuti
                Return (String.Join(" ", r.Ricevuti), messaggi)
            End SyncLock
        End Using
    End Function

    <Fact>
    Public Sub CommandsAnsweredAndAcknowledged()
        Dim etx As String = Chr(3)
        ' Replies ending in byte 3, 7 or 10 are each accepted and acknowledged, so every command
        ' goes out.
        Assert.Equal(("A ACK B ACK C ACK", 0), Invia(True, {"A", "B", "C"}, "1" & etx, "2" & Chr(7), "a" & Chr(10)))
        ' With one connection per write, each reply reaches the client on its next connection, and
        ' both commands are still acknowledged.
        Assert.Equal(("A ACK B ACK", 0), Invia(False, {"A", "B"}, etx, etx))
    End Sub

    <Fact>
    Public Sub RepliesThatStopTheList()
        ' Paper out shows its message; any other error stops silently; byte 21 asks to send again.
        Assert.Equal(("A ACK", 1), Invia(True, {"A", "B"}, "ERR16" & Chr(3)))
        Assert.Equal(("A ACK", 0), Invia(True, {"A", "B"}, "ERR99" & Chr(3)))
        Assert.Equal(("A ACK", 0), Invia(True, {"A", "B"}, "x" & Chr(21)))
        ' No reply within ten seconds: the message, and nothing more is sent.
        Assert.Equal(("A", 1), Invia(True, {"A", "B"}, ""))
    End Sub

    <Fact>
    Public Sub SerialPortListedOnAPtyPair()
        Dim lato As String = "/dev/ttyUSB90", altro As String = "/dev/ttyUSB91"
        ' socat links two pseudo-terminals at these paths, giving a pair of serial-like ports.
        Using socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & lato & " pty,raw,echo=0,link=" & altro) With {.UseShellExecute = False})
            ' Waits up to five seconds, 50 x 100 ms, for the links to appear.
            For i As Integer = 1 To 50
                If File.Exists(altro) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Try
                Assert.Equal(lato, PortaCommValida(lato))
                ' A port that doesn't exist gives way to the first port the system lists.
                Assert.Equal(IO.Ports.SerialPort.GetPortNames()(0), PortaCommValida("COM9"))
            Finally
                ' Killed in Finally so socat is ended even when an assertion fails.
                socat.Kill()
            End Try
        End Using
    End Sub
End Class
