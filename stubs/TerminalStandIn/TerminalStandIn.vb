''' <summary>
''' Stand-in for the measuring terminals on one RS-485 line (a device: not rebuilt). It is a Modbus
''' RTU slave for each slave address its register file names, answering function 03 (read holding
''' registers) and 16 (write multiple registers) with CRC-16 (polynomial 0xA001, low byte first),
''' and is silent for any other address, like a terminal missing from the line. An address with
''' no register in the file gets exception 02. Usage: TerminalStandIn.exe LINE REGISTERFILE, where
''' LINE is its end of the serial line (a pseudo-terminal) and each line of REGISTERFILE is
''' "slave register value" (value a signed or unsigned 16-bit number, # starts a comment).
''' Written values are kept in memory until it ends.
''' </summary>
Module TerminalStandIn

    Private ReadOnly mRegisters As New Dictionary(Of Integer, Dictionary(Of Integer, UShort))

    Sub Main(ByVal args As String())
        For Each strLine As String In File.ReadAllLines(args(1))
            Dim strFields As String() = strLine.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If strFields.Length = 3 Then
                If Not mRegisters.ContainsKey(CInt(strFields(0))) Then
                    mRegisters.Add(CInt(strFields(0)), New Dictionary(Of Integer, UShort))
                End If
                mRegisters(CInt(strFields(0)))(CInt(strFields(1))) = CUShort(CInt(strFields(2)) And &HFFFF)
            End If
        Next

        Using stmLine As New FileStream(args(0), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            Dim lstFrame As New List(Of Byte)
            Dim bytBuffer(255) As Byte
            Do
                Dim intCount As Integer = stmLine.Read(bytBuffer, 0, bytBuffer.Length)
                If intCount <= 0 Then
                    Exit Do
                End If
                For i As Integer = 0 To intCount - 1
                    lstFrame.Add(bytBuffer(i))
                Next
                Dim intLength As Integer = FrameLength(lstFrame)
                If intLength < 0 Then
                    lstFrame.Clear()
                ElseIf intLength > 0 AndAlso lstFrame.Count >= intLength Then
                    Dim bytReply As Byte() = Answer(lstFrame.GetRange(0, intLength).ToArray())
                    lstFrame.Clear()
                    If bytReply IsNot Nothing Then
                        stmLine.Write(bytReply, 0, bytReply.Length)
                        stmLine.Flush()
                    End If
                End If
            Loop
        End Using
    End Sub

    ''' <summary>The length of the request that starts the buffer: 0 while unknown, -1 for an unknown function.</summary>
    Private Function FrameLength(ByVal lstFrame As List(Of Byte)) As Integer
        If lstFrame.Count < 2 Then
            Return 0
        End If
        Select Case lstFrame(1)
            Case &H3
                Return 8
            Case &H10
                Return If(lstFrame.Count < 7, 0, 9 + lstFrame(6))
            Case Else
                Return -1
        End Select
    End Function

    Private Function Answer(ByVal bytRequest As Byte()) As Byte()
        Dim intSlave As Integer = bytRequest(0)
        If Crc16(bytRequest, bytRequest.Length - 2) <> (bytRequest(bytRequest.Length - 2) Or (CInt(bytRequest(bytRequest.Length - 1)) << 8)) _
            OrElse Not mRegisters.ContainsKey(intSlave) Then
            Return Nothing
        End If
        Dim dicRegisters As Dictionary(Of Integer, UShort) = mRegisters(intSlave)
        Dim intAddress As Integer = (CInt(bytRequest(2)) << 8) Or bytRequest(3)
        Dim intCount As Integer = (CInt(bytRequest(4)) << 8) Or bytRequest(5)
        Dim lstReply As New List(Of Byte) From {bytRequest(0), bytRequest(1)}
        For i As Integer = 0 To intCount - 1
            If Not dicRegisters.ContainsKey(intAddress + i) Then
                lstReply = New List(Of Byte) From {bytRequest(0), CByte(bytRequest(1) Or &H80), &H2}
                Return WithCrc(lstReply)
            End If
        Next
        If bytRequest(1) = &H3 Then
            lstReply.Add(CByte(intCount * 2))
            For i As Integer = 0 To intCount - 1
                lstReply.Add(CByte(dicRegisters(intAddress + i) >> 8))
                lstReply.Add(CByte(dicRegisters(intAddress + i) And &HFF))
            Next
        Else
            For i As Integer = 0 To intCount - 1
                dicRegisters(intAddress + i) = CUShort((CInt(bytRequest(7 + 2 * i)) << 8) Or bytRequest(8 + 2 * i))
            Next
            lstReply.AddRange(New Byte() {bytRequest(2), bytRequest(3), bytRequest(4), bytRequest(5)})
        End If
        Return WithCrc(lstReply)
    End Function

    Private Function WithCrc(ByVal lstReply As List(Of Byte)) As Byte()
        Dim intCrc As Integer = Crc16(lstReply.ToArray(), lstReply.Count)
        lstReply.Add(CByte(intCrc And &HFF))
        lstReply.Add(CByte(intCrc >> 8))
        Return lstReply.ToArray()
    End Function

    Private Function Crc16(ByVal bytData As Byte(), ByVal intLength As Integer) As Integer
        Dim intCrc As Integer = &HFFFF
        For i As Integer = 0 To intLength - 1
            intCrc = intCrc Xor bytData(i)
            For intBit As Integer = 1 To 8
                intCrc = If((intCrc And 1) = 1, (intCrc >> 1) Xor &HA001, intCrc >> 1)
            Next
        Next
        Return intCrc
    End Function

End Module
