Imports System.Net
Imports System.Net.Sockets

''' <summary>A local server a test starts as a process on 127.0.0.1 and stops when disposed.</summary>
Public Class Servizio
    Implements IDisposable

    Public ReadOnly Porta As Integer = PortaLibera()
    Private ReadOnly Processo As Process

    Public Sub New(programma As String, argomenti As String)
        Processo = Process.Start(New ProcessStartInfo(programma, argomenti.Replace("{porta}", CStr(Porta))) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        Processo.BeginErrorReadLine()
        Processo.BeginOutputReadLine()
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

    Public Shared Function PortaLibera() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Processo.HasExited Then Processo.Kill()
        Processo.WaitForExit()
    End Sub
End Class
