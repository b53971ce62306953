Imports System.Threading

''' <summary>
''' The serial line of a test: socat's pseudo-terminal pair, COM1 in the program's folder for the
''' program and TerminalLine for the terminal stand-in (stubs/TerminalStandIn), which answers from
''' the registers the test gives ("slave register value" lines). The pty shim must be preloaded
''' (the README's test command does it).
''' </summary>
Friend Class SerialLine
    Implements IDisposable

    Private ReadOnly mProcesses As New List(Of Process)

    Public Sub New(ByVal strRegisters As String)
        File.WriteAllText(Path.Combine(ProgramFolder.Dir, "registers.test.txt"), strRegisters)
        File.Delete(Path.Combine(ProgramFolder.Dir, "COM1"))
        File.Delete(Path.Combine(ProgramFolder.Dir, "TerminalLine"))
        mProcesses.Add(Start("socat", "pty,link=COM1,raw,echo=0 pty,link=TerminalLine,raw,echo=0"))
        Do Until File.Exists(Path.Combine(ProgramFolder.Dir, "COM1")) And File.Exists(Path.Combine(ProgramFolder.Dir, "TerminalLine"))
            Thread.Sleep(100)
        Loop
        mProcesses.Add(Start("mono", "TerminalStandIn.exe TerminalLine registers.test.txt"))
        Thread.Sleep(1000)
    End Sub

    Private Shared Function Start(ByVal strFile As String, ByVal strArgs As String) As Process
        Dim psi As New ProcessStartInfo(strFile, strArgs) With {.WorkingDirectory = ProgramFolder.Dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(psi)
    End Function

    ''' <summary>Runs one job of ProgramHost in a child process; returns what it printed.</summary>
    Friend Shared Function RunProgram(ByVal strJob As String) As String()
        Using prc As Process = Start("mono", "Emu4sw1.Tests.exe " & strJob)
            Dim strOut As String = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
            Return strOut.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each prc As Process In mProcesses
            If Not prc.HasExited Then prc.Kill()
            prc.Dispose()
        Next
    End Sub

End Class
