''' <summary>D1: DataLogging run once as the task scheduler starts it.</summary>
Public Class DataLoggingTests

    ''' <summary>Runs a command through the command interpreter stand-in, as ComSpec names it.</summary>
    Private Shared Function Run(ByVal strFile As String, ByVal strArgs As String) As Integer
        ' Runs the program under mono from the program folder. ComSpec points at
        ' CommandStandIn.exe, so the program's SCHTASKS commands are answered from SchTasks.txt.
        Dim psi As New ProcessStartInfo("mono", strFile & " " & strArgs) With {.WorkingDirectory = ProgramFolder.Dir, .UseShellExecute = False}
        psi.EnvironmentVariables("ComSpec") = Path.Combine(ProgramFolder.Dir, "CommandStandIn.exe")
        Using prc As Process = Process.Start(psi)
            prc.WaitForExit()
            Return prc.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Deleting SchTasks.txt first leaves only the tasks given here registered. Each create must
    ''' exit with 0.
    ''' </summary>
    Private Shared Sub PrepareTasks(ByVal ParamArray strTasks As String())
        TerminalTests.PrepareTerminals()
        File.Delete(Path.Combine(ProgramFolder.Dir, "SchTasks.txt"))
        For Each strTask As String In strTasks
            Assert.Equal(0, Run("CommandStandIn.exe", "/c SCHTASKS /CREATE /TN " & strTask & " /TR DataLogging.exe /SC MINUTE"))
        Next
    End Sub

    <Fact>
    Public Sub MinuteTaskRunAppendsOneRowAndWritesLastResult()
        PrepareTasks("DataLogging1M")
        Using line As New SerialLine(TerminalTests.C_REGISTERS)
            Run("DataLogging.exe", "")
            ' Two runs are expected to give an 8-line log.
            Run("DataLogging.exe", "")
        End Using

        ' Exactly one 01M file is expected. Its third line is the header.
        Dim strLines As String() = File.ReadAllLines(Directory.GetFiles(Path.Combine(ProgramFolder.Dir, "LogData", "1MIN"), "01M*.csv").Single())
        Assert.Equal("TIME,Voltage A[V],Current B[A],Energy C[kWh]", strLines(2))
        Assert.Equal(8, strLines.Length)
        ' Skip(1) drops the TIME column. The empty Current field matches the Err304 that
        ' LastResult.csv records for the same item.
        Assert.Equal({"230.5", "", "50.00"}, strLines.Last().Split(","c).Skip(1).ToArray())
        Dim strResult As String() = File.ReadAllLines(Path.Combine(ProgramFolder.Dir, "LastResult.csv"))
        Assert.Equal({"0,Voltage A,Meter A,Good", "1,Current B,Meter B,Err304", "0,Energy C,Meter C,Good"}, strResult.Skip(1).ToArray())
    End Sub

    <Fact>
    Public Sub RunWithoutTaskWritesNothing()
        ' With no task registered, a run is expected to create neither LogData nor LastResult.csv.
        PrepareTasks()
        Using line As New SerialLine(TerminalTests.C_REGISTERS)
            Run("DataLogging.exe", "")
        End Using

        Assert.False(Directory.Exists(Path.Combine(ProgramFolder.Dir, "LogData")))
        Assert.False(File.Exists(Path.Combine(ProgramFolder.Dir, "LastResult.csv")))
    End Sub

    <Fact>
    Public Sub HourTaskRunWritesTheHourLog()
        ' This task is created with /SC MINUTE like the others, so only its name differs. Yet the
        ' hour log named H plus yyMMdd is expected, and no 1MIN folder.
        PrepareTasks("DataLogging1H")
        Using line As New SerialLine(TerminalTests.C_REGISTERS)
            Run("DataLogging.exe", "")
        End Using

        Assert.Equal("H" & Now.ToString("yyMMdd") & ".csv", Path.GetFileName(Directory.GetFiles(Path.Combine(ProgramFolder.Dir, "LogData", "1HOUR")).Single()))
        Assert.False(Directory.Exists(Path.Combine(ProgramFolder.Dir, "LogData", "1MIN")))
    End Sub

End Class
