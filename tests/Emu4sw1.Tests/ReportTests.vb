Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

''' <summary>G11 reports through FrmMakeReport as FrmOutputReport starts it, with the Excel stand-in.</summary>
Public Class ReportTests

    ''' <summary>
    ''' One report path in the temp folder is shared by these tests; PrepareLogs deletes it, so each
    ''' test starts without a report.
    ''' </summary>
    Private Shared ReadOnly mReport As String = Path.Combine(Path.GetTempPath(), "Emu4sw1Report.xls")

    ''' <summary>Writes one log row with the program's own writer: a voltage and an energy counter (maximum 9999, rate 0.1).</summary>
    Private Shared Sub WriteLog(ByVal strFolder As String, ByVal strFormat As String, ByVal dtTime As Date, ByVal strVoltage As String, ByVal strEnergy As String)
        Dim clsResult As New ClsMeasuringResult With {.MeasurementDate = dtTime}
        clsResult.AddMeasureData(New ClsMeasuringData With {.PointID = "1", .Name = "Voltage", .Unit = "V", .MeasureType = "0", .Multiplier = "0.1", .NumDecimalPlace = "1", .Value = strVoltage})
        clsResult.AddMeasureData(New ClsMeasuringData With {.PointID = "2", .Name = "Energy", .Unit = "kWh", .MeasureType = "1", .Multiplier = "0.1", .NumDecimalPlace = "1", .MaximumCountValue = "9999", .Value = strEnergy})
        ' The file name comes from the format and the time. With "H{0:yyMMdd}.csv", every hour of
        ' one day maps to the same file name, and so does every minute of one day with the minute
        ' format.
        clsResult.WriteFile(Path.Combine(ProgramFolder.Dir, "LogData", strFolder, String.Format(strFormat, dtTime)))
    End Sub

    ''' <summary>Hourly logs of 2026-12-01 and the first hour of the next day; the counter wraps at 12:00.</summary>
    Private Shared Sub PrepareLogs()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        Directory.CreateDirectory(Path.Combine(ProgramFolder.Dir, "LogData", "1HOUR"))
        Directory.CreateDirectory(Path.Combine(ProgramFolder.Dir, "LogData", "1MIN"))
        For intHour As Integer = 0 To 24
            ' Energy rises 5.5 per hour modulo 1000. Hour 0 gives 940 and hour 10 gives 995, but
            ' hour 11 gives 1000.5 mod 1000 = 0.5, so the hour from 10:00 crosses the wrap. Hour
            ' 24, the next day's 00:00, closes the last hour.
            Dim decEnergy As Decimal = (940D + intHour * 5.5D) Mod 1000D
            WriteLog("1HOUR", "H{0:yyMMdd}.csv", New Date(2026, 12, 1).AddHours(intHour), (200 + intHour).ToString(), decEnergy.ToString())
        Next
        For intMinute As Integer = 0 To 60
            ' These are minute logs from 10:00 to 11:00 inclusive, 61 readings. Energy rises 0.2
            ' per minute and voltage stays 230.
            WriteLog("1MIN", "01M{0:yyMMdd}.csv", New Date(2026, 12, 1, 10, 0, 0).AddMinutes(intMinute), "230", (100 + intMinute * 0.2D).ToString())
        Next
        ' Startup runs after the logs and config are written, so the program starts from this
        ' folder's state.
        ProgramFolder.RunStartup()
        File.Delete(mReport)
    End Sub

    ''' <summary>
    ''' Creates a report in FrmOutputReport as a user does: the report type, the start date and
    ''' time, then what else the test chooses; the save dialog is given the report's path, message
    ''' boxes are answered OK. Returns the message boxes' texts.
    ''' </summary>
    Private Shared Function CreateReport(ByVal fncType As Func(Of FrmOutputReport, RadioButton), ByVal dtStart As Date, _
                                         Optional ByVal actChoose As Action(Of FrmOutputReport) = Nothing) As List(Of String)
        Using frm As New FrmOutputReport()
            frm.Show()
            fncType(frm).Checked = True
            frm.DateTimePicker_Date.Value = dtStart.Date
            ' The time picker is given the full start, the date picker only its date.
            frm.DateTimePicker_Time.Value = dtStart
            If actChoose IsNot Nothing Then actChoose(frm)
            ' The save dialog gets mReport and FrmMakeReport is left unanswered. Any other dialog,
            ' message boxes included, is answered OK.
            Using driver As New FormDriver(Sub(dlg)
                                               If dlg.Text = "Save As" Then
                                                   FormDriver.SaveAs(dlg, mReport)
                                               ElseIf Not TypeOf dlg Is FrmMakeReport Then
                                                   dlg.DialogResult = DialogResult.OK
                                               End If
                                           End Sub)
                frm.Button2.PerformClick()
                frm.Close()
                ' The value is returned inside the Using blocks, which still dispose the driver
                ' and the form.
                Return driver.Texts
            End Using
        End Using
    End Function

    Private Shared Function ReportRows() As List(Of String)
        Using stmFile As New FileStream(mReport, FileMode.Open, FileAccess.Read)
            Dim sheet As ISheet = New HSSFWorkbook(stmFile).GetSheet("Data")
            Dim fmt As New DataFormatter(Globalization.CultureInfo.InvariantCulture)
            ' Reads rows 0 to LastRowNum, three columns each, joined by "|". A missing row or cell
            ' gives "", and the first column of data rows is read as a date in "yyyy-MM-dd HH:mm".
            ' Everything else goes through DataFormatter with the invariant culture.
            Return Enumerable.Range(0, sheet.LastRowNum + 1).Select(Function(r) String.Join("|", Enumerable.Range(0, 3).Select( _
                Function(c) If(sheet.GetRow(r)?.GetCell(c) Is Nothing, "", If(c = 0 AndAlso r > 0, sheet.GetRow(r).GetCell(c).DateCellValue.Value.ToString("yyyy-MM-dd HH:mm"), fmt.FormatCellValue(sheet.GetRow(r).GetCell(c))))))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub DailyReportGivesTheUsePerHourAcrossTheCounterWrap()
        PrepareLogs()
        ' Logs are found in the program's folder when it was started from another one.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Dim strMessages As List(Of String) = CreateReport(Function(frm) frm.RB_Daily, New Date(2026, 12, 1))
        Assert.Empty(strMessages)
        Dim lstRows As List(Of String) = ReportRows()
        ' A header row plus 24 hourly rows; the reading at hour 24 gives the 23:00 row its use.
        Assert.Equal(25, lstRows.Count)
        Assert.Equal("|Voltage[V]|Energy[kWh]", lstRows(0))
        ' The 00:00 use is 945.5 - 940 = 5.5, next to voltage 200.
        Assert.Equal("2026-12-01 00:00|200|5.5", lstRows(1))
        ' At 10:00 the counter goes from 995 to the wrap at 1000, then 0.5 more, for a use of 5.5
        ' rather than 0.5 - 995.
        Assert.Equal("2026-12-01 10:00|210|5.5", lstRows(11))
        Assert.Equal("2026-12-01 23:00|223|5.5", lstRows(24))
        Assert.True(lstRows.Skip(1).All(Function(r) r.EndsWith("|5.5")))
    End Sub

    <Fact>
    Public Sub MonthlyReportWithATemplateKeepsItsSheets()
        PrepareLogs()
        ' The template sits under MasterData/Monthly of the language folder, and its file name is
        ' what the style list offers.
        Dim strTemplate As String = Path.Combine(ProgramFolder.Dir, "Language", "0409", "MasterData", "Monthly", "Plain.xls")
        Directory.CreateDirectory(Path.GetDirectoryName(strTemplate))
        Dim bookTemplate As New HSSFWorkbook()
        bookTemplate.CreateSheet("Cover").CreateRow(0).CreateCell(0).SetCellValue("Monthly energy")
        Using stmFile As New FileStream(strTemplate, FileMode.Create)
            bookTemplate.Write(stmFile)
        End Using

        Dim strMessages As List(Of String) = CreateReport(Function(frm) frm.RB_Monthly, New Date(2026, 12, 1), _
                                                          Sub(frm) frm.ListBox_Style.SelectedItem = "Plain.xls")
        ' The template folder is removed as soon as the report exists, so other tests find no
        ' template.
        Directory.Delete(Path.GetDirectoryName(strTemplate), True)

        Assert.Empty(strMessages)
        Dim lstRows As List(Of String) = ReportRows()
        ' A header plus 31 day rows of the month.
        Assert.Equal(32, lstRows.Count)
        ' Day 1 sums 24 hourly uses of 5.5 = 132, with voltage 200 from its 00:00 reading.
        Assert.Equal("2026-12-01 00:00|200|132", lstRows(1))
        ' Day 2 has only its 00:00 reading (voltage 224) and no later one, so its energy is empty.
        ' Days without logs are empty in both columns.
        Assert.Equal("2026-12-02 00:00|224|", lstRows(2))
        Assert.Equal("2026-12-31 00:00||", lstRows(31))
        Using stmFile As New FileStream(mReport, FileMode.Open, FileAccess.Read)
            Dim book As New HSSFWorkbook(stmFile)
            ' The template's own Cover sheet is still in the written report.
            Assert.Equal("Monthly energy", book.GetSheet("Cover").GetRow(0).GetCell(0).StringCellValue)
        End Using
    End Sub

    <Fact>
    Public Sub DetailedReportOfOneHourFromTheMinuteLogs()
        PrepareLogs()
        Dim strMessages As List(Of String) = CreateReport(Function(frm) frm.RB_Detailed, New Date(2026, 12, 1, 10, 0, 0), _
                                                          Sub(frm)
                                                              ' Span unit index 1 with span 1 gives 61 rows: a
                                                              ' header plus the minutes from 10:00 to 10:59.
                                                              frm.ComboBox_SpanUnit.SelectedIndex = 1
                                                              frm.NumericUpDown_Span.Value = 1
                                                          End Sub)
        Assert.Empty(strMessages)
        Dim lstRows As List(Of String) = ReportRows()
        Assert.Equal(61, lstRows.Count)
        Assert.Equal("2026-12-01 10:00|230|0.2", lstRows(1))
        ' The last minute uses 0.2 as well, closed by the 11:00 reading.
        Assert.Equal("2026-12-01 10:59|230|0.2", lstRows(60))
    End Sub

    <Fact>
    Public Sub PeriodWithoutDataAndBrokenLogAreReported()
        PrepareLogs()
        ' A period with no log files gives one message box and no report.
        Dim strNoData As List(Of String) = CreateReport(Function(frm) frm.RB_Daily, New Date(2026, 11, 1))
        Dim strLog As String = Path.Combine(ProgramFolder.Dir, "LogData", "1HOUR", "H261201.csv")
        ' The day's hourly log keeps its rows but gets a different first line, which the report
        ' refuses with another message.
        File.WriteAllLines(strLog, File.ReadAllLines(strLog).Select(Function(l, i) If(i = 0, "[LOGGING],1,x,3,7", l)))
        Dim strBroken As List(Of String) = CreateReport(Function(frm) frm.RB_Daily, New Date(2026, 12, 1))

        Assert.Equal({gClsStrings.GetStrings("ID1102005")}, strNoData)
        Assert.Equal({gClsStrings.GetStrings("ID1102006")}, strBroken)
        ' Neither attempt leaves a report, since PrepareLogs deleted the earlier one.
        Assert.False(File.Exists(mReport))
    End Sub

End Class
