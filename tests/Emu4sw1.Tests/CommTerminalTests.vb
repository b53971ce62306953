''' <summary>The frames of ClsCommTerminal on the serial line, against the terminal stand-in.</summary>
Public Class CommTerminalTests

    ''' <summary>
    ''' Returns the RegisterValue text of the result: the value read, or an error code such as
    ''' "Err002".
    ''' </summary>
    Private Shared Function Read(ByVal strSlave As String, ByVal strAddress As String, ByVal strLength As String) As String
        Return ClsCommTerminal.ReadRegister(New ClsRegisterReg With {.SlaveAddress = strSlave, .RegisterAddress = strAddress, .RegisterLength = strLength}).RegisterValue
    End Function

    ''' <summary>
    ''' The tests expect an empty string when the write succeeds, and an error code otherwise.
    ''' </summary>
    Private Shared Function Write(ByVal strSlave As String, ByVal strAddress As String, ByVal strLength As String, ByVal strValue As String) As String
        Return ClsCommTerminal.WriteRegister(New ClsRegisterReg With {.SlaveAddress = strSlave, .RegisterAddress = strAddress, .RegisterLength = strLength, .RegisterValue = strValue})
    End Function

    <Fact>
    Public Sub ReadsAndWritesOneAndTwoRegistersAndReportsErrors()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ' Each line is "slave register value", so slave 1 has registers 100 to 105. Negative
        ' values are stored as 16-bit words.
        Using line As New SerialLine("1 100 2305" & vbLf & "1 101 -5" & vbLf & "1 102 -2" & vbLf & "1 103 1234" & vbLf & "1 104 0" & vbLf & "1 105 0" & vbLf)
            ClsCommTerminal.SetParameter("1", "19200", "1", "2", "50", "1", "0")
            Assert.True(ClsCommTerminal.StartCommunication())
            Try
                Assert.Equal("2305", Read("1", "100", "1"))
                Assert.Equal("-5", Read("1", "101", "1"))
                ' Reading two registers at 102 is expected to treat the first word as the high
                ' half of a signed 32-bit value: -2 × 65536 + 1234 = -129838.
                Assert.Equal((-2 * 65536 + 1234).ToString(), Read("1", "102", "2"))

                Assert.Equal("", Write("1", "104", "1", "-300"))
                Assert.Equal("-300", Read("1", "104", "1"))
                ' -70000 spans registers 104 and 105 as high word -2 and low word 61072, since
                ' -131072 + 61072 = -70000.
                Assert.Equal("", Write("1", "104", "2", "-70000"))
                Assert.Equal("-70000", Read("1", "104", "2"))

                ' Register 300 is absent, so the line answers with exception 02 for both the read
                ' and the write. Slave 9 gets no answer at all, and Err304 is expected.
                Assert.Equal("Err002", Read("1", "300", "1"))
                Assert.Equal("Err002", Write("1", "300", "1", "1"))
                Assert.Equal("Err304", Read("9", "100", "1"))
            Finally
                ' Stopping in Finally releases the port even when an assert fails, before the line
                ' is disposed.
                ClsCommTerminal.StopCommunication()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub StartFailsWithoutThePort()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ' With the COM1 file gone, the start is expected to fail, and to fail again after a stop.
        File.Delete(Path.Combine(ProgramFolder.Dir, "COM1"))
        ClsCommTerminal.SetParameter("1", "19200", "1", "2", "50", "1", "0")
        Assert.False(ClsCommTerminal.StartCommunication())
        ClsCommTerminal.StopCommunication()
        Assert.False(ClsCommTerminal.StartCommunication())
        ClsCommTerminal.StopCommunication()
    End Sub

End Class
