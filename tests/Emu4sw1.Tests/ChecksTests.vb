''' <summary>The checks the settings rest on: ConfigInfo.xml, model files, sub-unit register addresses.</summary>
Public Class ChecksTests

    ''' <summary>
    ''' Writes the configuration to one temporary file that every call overwrites, then returns what
    ''' ReadFileData makes of it. The baud rate changes only through a literal replace of the
    ''' "&lt;CommBaudrate&gt;19200&lt;" text, so the default leaves the text from Config as it is.
    ''' </summary>
    Private Shared Function ReadsConfig(ByVal strTerminals As String, Optional ByVal strBaudrate As String = "19200") As Boolean
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "ChecksConfig.xml")
        File.WriteAllText(strFile, ProgramFolder.Config("1", strTerminals).Replace("<CommBaudrate>19200<", "<CommBaudrate>" & strBaudrate & "<"))
        Return New ClsConfigInfo().ReadFileData(strFile)
    End Function

    ''' <summary>
    ''' Wraps the given point fields in one terminal with id 1, slave address 1 and model code 0000,
    ''' holding a single point with id 1.
    ''' </summary>
    Private Shared Function Point0000(ByVal strFields As String) As String
        Return "<Terminal id=""1""><Name>T</Name><SlaveAddress>1</SlaveAddress><ModelCode>0000</ModelCode><Points><Point id=""1"">" & _
            strFields & "</Point></Points></Terminal>"
    End Function

    <Fact>
    Public Sub ConfigurationChecksRejectBadValues()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ProgramFolder.RunStartup()
        ' A complete point. Each assert below changes one thing in it, or in its terminal, against
        ' the accepted baseline.
        Const C_FIELDS As String = "<Name>P</Name><MeasureItemId>0</MeasureItemId><RegisterAddress>100</RegisterAddress><RegisterLength>1</RegisterLength>" & _
            "<MeasureType>0</MeasureType><Unit>V</Unit><Multiplier>0.1</Multiplier><NumDecimalPlace>1</NumDecimalPlace>"

        Assert.True(ReadsConfig(Point0000(C_FIELDS)))
        ' No terminals and a baud rate of 1234 are expected to fail the read.
        Assert.False(ReadsConfig("", "1234"))
        ' The same point without its Unit element is expected to fail.
        Assert.False(ReadsConfig(Point0000(C_FIELDS.Replace("<Unit>V</Unit>", ""))))
        ' The replace matches only the terminal's id, because the point's id="1" is followed by
        ' <Name>P, not <Name>T. So only the terminal id changes: "1-3" is expected to pass, while
        ' "1-4" and "0-1" are expected to fail.
        Assert.True(ReadsConfig(Point0000(C_FIELDS).Replace("id=""1""><Name>T", "id=""1-3""><Name>T")))
        Assert.False(ReadsConfig(Point0000(C_FIELDS).Replace("id=""1""><Name>T", "id=""1-4""><Name>T")))
        Assert.False(ReadsConfig(Point0000(C_FIELDS).Replace("id=""1""><Name>T", "id=""0-1""><Name>T")))
    End Sub

    <Fact>
    Public Sub ModelFilesAreCheckedAndSubUnitsFollowTheirMainModel()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ' Model files go in the Language/0409/Models folder of the program folder. Each file is
        ' named by its model code.
        Dim strModels As String = Path.Combine(ProgramFolder.Dir, "Language", "0409", "Models")
        ' 00A0 is a main unit (UnitType 0). 00A1 to 00A9 are sub-units (UnitType 1) that name 00A0
        ' as their main model, each with one circuit and offset 10.
        Dim strMain As String = ProgramFolder.C_MODEL_0001.Replace("<ModelInfo>", "<ModelInfo UnitType=""0"">")
        File.WriteAllText(Path.Combine(strModels, "00A0.xml"), strMain)
        For i As Integer = 1 To 9
            File.WriteAllText(Path.Combine(strModels, "00A" & i & ".xml"), ProgramFolder.C_MODEL_0001.Replace("<ModelInfo>", _
                "<ModelInfo UnitType=""1""><MainUnitItems><Item id=""1""><ModelCode>00A0</ModelCode><SubFront>0</SubFront></Item></MainUnitItems>" & _
                "<CircuitInfo><CircuitNum>1</CircuitNum><OffsetValue>10</OffsetValue></CircuitInfo>"))
        Next
        ' A sub-unit listed before the main model it names.
        File.Copy(Path.Combine(strModels, "00A1.xml"), Path.Combine(strModels, "0050.xml"))
        ' 00B0 changes MultiplierId, 00B1 renames the ConfigItems element and 00B2 sets a register
        ' address of 65536, one past the 16-bit range. All three are expected to be left out of
        ' the list below.
        File.WriteAllText(Path.Combine(strModels, "00B0.xml"), ProgramFolder.C_MODEL_0001.Replace("<MultiplierId>1</MultiplierId>", "<MultiplierId>2</MultiplierId>"))
        File.WriteAllText(Path.Combine(strModels, "00B1.xml"), ProgramFolder.C_MODEL_0001.Replace("<ConfigItems>", "<ConfigItemz>").Replace("</ConfigItems>", "</ConfigItemz>"))
        File.WriteAllText(Path.Combine(strModels, "00B2.xml"), ProgramFolder.C_MODEL_0001.Replace("<RegisterAddress>100<", "<RegisterAddress>65536<"))
        ' A list SubItem after a numeric one needs no Minimum and Maximum.
        File.WriteAllText(Path.Combine(strModels, "00C0.xml"), ProgramFolder.C_MODEL_0001.Replace("<Unit>A</Unit></SubItem>", _
            "<Unit>A</Unit></SubItem><SubItem id=""2""><Name>Mode</Name><RegisterAddress>12</RegisterAddress><RegisterLength>1</RegisterLength><SetType>0</SetType>" & _
            "<DefaultValue>0</DefaultValue><Unit /><ListItems><ListItem id=""1""><Display>Normal</Display><Value>0</Value></ListItem></ListItems></SubItem>"))

        Dim clsModels As New ClsModelInfo()
        clsModels.ReadFileData(strModels)

        ' Besides 0001, the expected list keeps 0050 even though its code sorts before the main
        ' model 00A0 it names. It keeps all ten 00A files and 00C0, and drops every 00B file.
        Assert.Equal({"0001", "0050", "00A0", "00A1", "00A2", "00A3", "00A4", "00A5", "00A6", "00A7", "00A8", "00A9", "00C0"}, _
                     clsModels.GetModels().Cast(Of String()).Select(Function(m) m(0)))
    End Sub

    <Fact>
    Public Sub SubUnitRegisterAddressFollowsTheUnitsBeforeIt()
        ' Main model "4" has three sub-units, all with use address 10 and start address 4, and
        ' circuit counts 2, 99 and 1.
        Dim prRegInfo As New S_REGADDR_ITEMS With {.strMainModelID = "4", .strMainModelCode = "00A0", .arSubUnit = New SortedList(Of Integer, S_SUBUNIT_ITEMS)}
        prRegInfo.arSubUnit.Add(1, New S_SUBUNIT_ITEMS With {.strSubModelID = "4-1", .iSubCurcuitNum = 2, .iSubUseAddr = 10, .iSubStartAddr = 4})
        prRegInfo.arSubUnit.Add(2, New S_SUBUNIT_ITEMS With {.strSubModelID = "4-2", .iSubCurcuitNum = 99, .iSubUseAddr = 10, .iSubStartAddr = 4})
        prRegInfo.arSubUnit.Add(3, New S_SUBUNIT_ITEMS With {.strSubModelID = "4-3", .iSubCurcuitNum = 1, .iSubUseAddr = 10, .iSubStartAddr = 4})
        ' arRelativeRegInfo is shared state, so it is cleared before and after the test. Other
        ' tests then never see these entries.
        arRelativeRegInfo.Clear()
        arRelativeRegInfo.Add(prRegInfo)

        ' Relative address 3 on sub-unit 4-1, circuit A, is expected to give 7. On 4-2 circuit B
        ' and on 4-3 it is expected to give 37.
        Assert.Equal("7", CalRelativeRegisterAddressForAcquisition("1", "4-1", "A", "3"))
        Assert.Equal("37", CalRelativeRegisterAddressForAcquisition("1", "4-2", "B", "3"))
        Assert.Equal("37", CalRelativeRegisterAddressForAcquisition("1", "4-3", "-", "3"))
        ' With an empty first argument the address is expected back unchanged. An unknown
        ' sub-unit, 9-1, is expected to give an empty string.
        Assert.Equal("3", CalRelativeRegisterAddressForAcquisition("", "5", "-", "3"))
        Assert.Equal("", CalRelativeRegisterAddressForAcquisition("1", "9-1", "A", "3"))
        arRelativeRegInfo.Clear()
    End Sub

End Class
