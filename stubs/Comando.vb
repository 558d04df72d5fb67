' Runs the machine's programs that the stand-ins hand their work to.
Friend Module Comando
    ''' <summary>Runs a program to its end and returns what it printed and its exit code.</summary>
    Friend Function Esegui(programma As String, argomenti As String) As (Uscita As String, Errori As String, Codice As Integer)
        Using p As Process = Process.Start(New ProcessStartInfo(programma, argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim errori = p.StandardError.ReadToEndAsync()
            Dim uscita As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return (uscita, errori.Result, p.ExitCode)
        End Using
    End Function
End Module
