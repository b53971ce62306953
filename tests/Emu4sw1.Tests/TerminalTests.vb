''' <summary>
''' G8 data acquisition, G9 the last result, G10 real-time monitoring against the terminal
''' stand-in, and the frames of ClsCommTerminal they rest on.
''' </summary>
Public Class TerminalTests

    ''' <summary>
    ''' Each line is slave, register and value. Slave 3 is absent, so Meter B gets no answer.
    ''' </summary>
    Friend Const C_REGISTERS As String = "1 100 2305" & vbLf & "1 101 -5" & vbLf & "1 102 -2" & vbLf & "1 103 1234" & vbLf & _
        "2 100 1234" & vbLf & "2 102 0" & vbLf & "2 103 5000" & vbLf & "2 200 -2" & vbLf

    ''' <summary>Meter A (model 0000, slave 1), Meter B (slave 3, not on the line), Meter C (model 0001, slave 2).</summary>
    Friend Shared ReadOnly C_TERMINALS As String = _
        "<Terminal id=""1""><Name>Meter A</Name><SlaveAddress>1</SlaveAddress><ModelCode>0000</ModelCode><Points>" & _
        "<Point id=""1""><Name>Voltage A</Name><MeasureItemId>0</MeasureItemId><RegisterAddress>100</RegisterAddress><RegisterLength>1</RegisterLength>" & _
        "<MeasureType>0</MeasureType><Unit>V</Unit><Multiplier>0.1</Multiplier><NumDecimalPlace>1</NumDecimalPlace></Point></Points></Terminal>" & _
        "<Terminal id=""2""><Name>Meter B</Name><SlaveAddress>3</SlaveAddress><ModelCode>0000</ModelCode><Points>" & _
        "<Point id=""2""><Name>Current B</Name><MeasureItemId>0</MeasureItemId><RegisterAddress>100</RegisterAddress><RegisterLength>1</RegisterLength>" & _
        "<MeasureType>0</MeasureType><Unit>A</Unit><Multiplier>0.01</Multiplier><NumDecimalPlace>2</NumDecimalPlace></Point></Points></Terminal>" & _
        "<Terminal id=""3""><Name>Meter C</Name><SlaveAddress>2</SlaveAddress><ModelCode>0001</ModelCode><Points>" & _
        "<Point id=""3""><Name>Energy C</Name><MeasureItemId>2</MeasureItemId><CircuitNo></CircuitNo></Point></Points></Terminal>"

    ''' <summary>
    ''' Writes the three terminals into a configuration that uses port 1.
    ''' </summary>
    Friend Shared Sub PrepareTerminals()
        ProgramFolder.Prepare(ProgramFolder.Config("1", C_TERMINALS))
    End Sub

    <Fact>
    Public Sub AcquisitionEveryMinuteLogsScaledValuesAndLastResult()
        PrepareTerminals()
        Dim strOut As String()
        Using line As New SerialLine(C_REGISTERS)
            strOut = SerialLine.RunProgram("acquire")
        End Using

        ' Single() fails the test unless exactly one one-minute log file was written.
        Dim strLog As String = Directory.GetFiles(Path.Combine(ProgramFolder.Dir, "LogData", "1MIN"), "01M*.csv").Single()
        Dim strLines As String() = File.ReadAllLines(strLog)
        ' The third line is the column header, in point order with each unit in brackets. Energy
        ' C's kWh is not given in C_TERMINALS.
        Assert.Equal("TIME,Voltage A[V],Current B[A],Energy C[kWh]", strLines(2))
        Dim strRow As String() = strLines.Last().Split(","c)
        ' The file name carries the row's own date as yyMMdd, so a run just past midnight still
        ' matches.
        Assert.Equal(Path.GetFileName(strLog), "01M" & Date.Parse(strRow(0)).ToString("yyMMdd") & ".csv")
        ' Rows are stamped on the whole minute, so the seconds must be zero.
        Assert.Equal(0, Date.Parse(strRow(0)).Second)
        ' Voltage A reads 2305 × 0.1 = 230.5 shown with one decimal. Meter B, which got no answer,
        ' leaves an empty cell rather than an error text.
        Assert.Equal({"230.5", "", "50.00"}, strRow.Skip(1).ToArray())

        Dim strResult As String() = File.ReadAllLines(Path.Combine(ProgramFolder.Dir, "LastResult.csv"))
        ' The fields are the failed flag (0 or 1), point, terminal and result. Only the failed
        ' point carries an error code.
        Assert.Equal({"0,Voltage A,Meter A,Good", "1,Current B,Meter B,Err304", "0,Energy C,Meter C,Good"}, strResult.Skip(1).ToArray())
        ' The acquisition run also prints the failed row in pink.
        Assert.Contains("ROW|Current B|Meter B|Err304|Pink", strOut)
    End Sub

    <Fact>
    Public Sub LastResultViewMarksFailedPoints()
        PrepareTerminals()
        ' A fixed collection time lets the TIME line be compared exactly.
        Dim clsResult As New ClsLastResult With {.CollectionDate = New Date(2026, 12, 1, 10, 0, 0)}
        clsResult.AddResultItem(New ClsResultItem With {.PointID = "1", .FailedState = False, .PointName = "Voltage A", .TermName = "Meter A", .Result = "Good"})
        clsResult.AddResultItem(New ClsResultItem With {.PointID = "2", .FailedState = True, .PointName = "Current B", .TermName = "Meter B", .Result = "Err304"})
        ' This writes the file that the "lastresult" run reads back.
        clsResult.WriteLastResultFile(Path.Combine(ProgramFolder.Dir, "LastResult.csv"))

        Dim strOut As String() = SerialLine.RunProgram("lastresult")

        ' The time appears in GeneralDate format. Good rows are White and failed rows are Pink.
        Assert.Equal({"TIME|" & FormatDateTime(New Date(2026, 12, 1, 10, 0, 0), DateFormat.GeneralDate), _
                      "ROW|Voltage A|Meter A|Good|White", "ROW|Current B|Meter B|Err304|Pink"}, strOut)
    End Sub

    <Fact>
    Public Sub RealTimeMonitoringShowsLiveValuesAndErrors()
        PrepareTerminals()
        Dim strOut As String()
        Using line As New SerialLine(C_REGISTERS)
            strOut = SerialLine.RunProgram("monitor")
        End Using

        ' This line must be absent, which means every cell was written on the form's own thread.
        Assert.DoesNotContain("CELLS WRITTEN OFF THE FORM'S THREAD", strOut)
        ' Each line is cut at its last bar before the comparison, so only point, terminal, value
        ' and unit are checked and the final field is not.
        Assert.Equal({"ROW|Voltage A|Meter A|230.5|V", "ROW|Current B|Meter B|Err304|A", "ROW|Energy C|Meter C|50.00|kWh"}, _
                     strOut.Select(Function(s) s.Substring(0, s.LastIndexOf("|"))))
    End Sub

End Class
