' Runs one logging pass. It reads language, model and communication settings from files next to
' the executable, opens the communication link, reads the register of every point on every
' configured terminal and scales each value. It then closes the link and writes a measurement CSV
' and a LastResult.csv status file. Main calls the steps in a fixed order, and they share
' module-level state: Initialize sets the measure date and the configuration objects, GetParameter
' builds the output path from that date, GetMeasureData fills two lists with one entry per point,
' and the export functions write those lists. All register reads go through GetRegisterValue,
' which keeps successful results for the rest of the process.
Option Explicit On 
Option Strict On

Imports System.IO

Module DataLogging
    '=====================================================================================
    ' Class Name	: DataLogging
    ' Description	: 데이터로깅 메인 함수.
    '=====================================================================================
    '-- Config 파일 관련 ----------------------------------------------------------------
    Private Const C_CFG_MODEL_INDEX As Integer = 2
    Private Const C_CFG_POINT_MEASURE_ITEMID_INDEX As Integer = 1

    '-- Communication field -------------------------------------------------------------
    Private Const C_STR_RESULT_SUCCESS As String = "Good"
    ''' <summary>
    ''' Terminals with this model code take address, length, unit and scaling from the point itself
    ''' instead of from a model definition.
    ''' </summary>
    Private Const C_MODEL_CODE_ANY As String = "0000"
    ''' <summary>
    ''' Register length used when reading a model's multiplier exponent register; it is kept as text
    ''' because GetRegisterValue builds its cache key from strings.
    ''' </summary>
    Private Const C_MULTIP0LIER_REG_ADDR_LENGTH As String = "1"

    '-- File name format 관련 -----------------------------------------------------------
    Private Const C_FILE_NAME_FORMAT_1MIN As String = "01M{0:yyMMdd}.csv"
    ''' <summary>
    ''' Output file names for the two schedules. {0:yyMMdd} renders the measure date as two-digit
    ''' year, month and day, so every run on the same day gets the same file name for its schedule.
    ''' </summary>
    Private Const C_FILE_NAME_FORMAT_1HOUR As String = "H{0:yyMMdd}.csv"

    '-- Message 관련 --------------------------------------------------------------------
    Private Const C_DBG_EMPTY_PARAMETER As String = "Empty input parameter"

    '-- Class variables ----------------------------------------------------------------
    Private mMeasureDate As DateTime
    ''' <summary>
    ''' Created in Initialize, but the connection and register calls below go through members of the
    ''' ClsCommTerminal type, not through this field.
    ''' </summary>
    Private mClsCommTerminal As ClsCommTerminal
    Private mClsConfigInfo As ClsConfigInfoData
    Private mClsModelInfo As ClsModelInfoData
    Private mExportFilepath As String
    ''' <summary>
    ''' mMeasureDatas and mResultDatas each get one entry per point, in the same order; the first
    ''' feeds the measurement CSV and the second feeds LastResult.csv.
    ''' </summary>
    Private mMeasureDatas As ArrayList
    Private mResultDatas As ArrayList       ' 측정 항목별 collection 결과
    ''' <summary>
    ''' StartConnection sets this and EndConnection clears it, so the error handler in Main closes
    ''' the link only while it is open.
    ''' </summary>
    Private mConnecteResult As Boolean      ' Connection 상태



    '-- Language 관련 ------------------------------------------------------------------
    Private mLanguageLCID As String

    <STAThread()> _
    Public Sub Main()
        Try
            ' Every failure path exits with code 1, so the caller can tell a failed run from a
            ' successful one by the exit code.
            If Not Initialize() Then Environment.Exit(1)

            ' GetParameter must run after Initialize, because it builds the file name from
            ' mMeasureDate.
            If Not GetParameter() Then Environment.Exit(1)

            If Not StartConnection() Then Environment.Exit(1)

            ' Has no return value; a failed read is recorded per point instead of stopping the
            ' run, so both files are still written when some points fail.
            GetMeasureData()

            EndConnection()

            If Not ExportMeasureFile() Then Environment.Exit(1)

            ' Runs only after the measurement CSV has been written; if that write fails,
            ' LastResult.csv is not produced.
            If Not ExportLastResultFIle() Then Environment.Exit(1)
        Catch ex As Exception
            ' The exception is reported on the error output. The connection is closed only if it
            ' was opened, no files are written, and the process exits with code 1.
            Console.Error.WriteLine(ex.ToString())
            If mConnecteResult Then
                EndConnection()
            End If
            Environment.Exit(1)
        End Try
    End Sub


    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: Initialize
    ' Description	: Parameter입력을 위한 초기설정.
    '=====================================================================================
    Private Function Initialize() As Boolean
        '-- Fields --
        Dim strConfigInfoFilePath As String
        Dim sLanguageFilePath As String
        Dim strModelInfoDirPath As String

        ' The date is taken once and reused for the output file name and for the dates stored in
        ' both exported files, so they agree even if the run crosses midnight.
        mMeasureDate = Date.Now

        sLanguageFilePath = Path.Combine(GetAppCurrentDirectory, "Language.set")

        gClsLanguage = New ClsLanguage()
        ' A return of 0 from ReadFileData means the language file was read. Any other value falls
        ' back to LCID "0409" and stores it in gClsLanguage, so later language lookups use the
        ' same code.
        If gClsLanguage.ReadFileData(sLanguageFilePath) = 0 Then
            mLanguageLCID = gClsLanguage.GetLCID
        Else
            mLanguageLCID = "0409"
            gClsLanguage.SetLCID(mLanguageLCID)
        End If

        ' Model definitions come from a per-language folder, <startup>\Language\<LCID>\Models; for
        ' example, Language\0409\Models when the fallback is used.
        strModelInfoDirPath = Path.Combine(GetAppCurrentDirectory, "Language")
        strModelInfoDirPath = Path.Combine(strModelInfoDirPath, mLanguageLCID)
        strModelInfoDirPath = Path.Combine(strModelInfoDirPath, "Models")

        mClsModelInfo = New ClsModelInfoData(strModelInfoDirPath)

        strConfigInfoFilePath = Path.Combine(GetAppCurrentDirectory, "ConfigInfo.xml")

        mClsConfigInfo = New ClsConfigInfoData(strConfigInfoFilePath)

        mClsCommTerminal = New ClsCommTerminal

        mMeasureDatas = New ArrayList
        mResultDatas = New ArrayList

        mConnecteResult = False

        ' Has no failure return; an error in one of the constructors surfaces as an exception,
        ' which Main catches.
        Return True
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: GetParameter
    ' Description	: Parameter입력을 위한 초기설정.
    '=====================================================================================
    Private Function GetParameter() As Boolean
        '-- Fields --
        Dim sFileName As String
        Dim sSubDir As String = ""
        Dim sDirPath As String

        sDirPath = Path.Combine(GetAppCurrentDirectory, "LogData")
        ' SchTasksQuery decides the schedule. Only "1M" and "1H" are accepted; any other result
        ' makes GetParameter fail, so Main exits before connecting.
        sSubDir = SchTasksQuery()

        Select Case sSubDir

            Case "1M"
                sFileName = String.Format(C_FILE_NAME_FORMAT_1MIN, mMeasureDate)
                sDirPath = Path.Combine(sDirPath, "1MIN")
                ' For "1M" the path becomes <startup>\LogData\1MIN\01M<yyMMdd>.csv; for "1H" it
                ' becomes LogData\1HOUR\H<yyMMdd>.csv.
                mExportFilepath = Path.Combine(sDirPath, sFileName)
            Case "1H"
                sFileName = String.Format(C_FILE_NAME_FORMAT_1HOUR, mMeasureDate)
                sDirPath = Path.Combine(sDirPath, "1HOUR")
                mExportFilepath = Path.Combine(sDirPath, sFileName)

            Case Else
                Return False
        End Select

        Return True
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: GetMeasureData
    ' Description	: 측정 항목별 데이타 취득
    '=====================================================================================
    Private Sub GetMeasureData()
        Dim clsMeasuringData As ClsMeasuringData
        Dim lResult As Decimal

        ' Terminals and then their points are taken in the order of the dictionaries' Values. Each
        ' point adds exactly one measuring entry and one result entry, whether its read succeeds
        ' or not.
        For Each clsTerm As ClsTerminal In mClsConfigInfo.getTerminals.Values
            '// 각 Terminal('단말기') 별로

            For Each clsPoint As ClsPoint In clsTerm.Points.Values
                '// 해당 Terminal의 모든 Point('계측점')에 대해

                Dim clsResultItem As ClsResultItem  '// 항목별 최종 결과 객체.
                Dim sAddress As String      ' 측정해야할 Point의  Address
                Dim sLen As String          ' 측정해야할 Point의  Length
                Dim sDataValue As String    ' 측정된 값
                Dim sLastDataValue As String ' 최종 측정된 값(숫자)
                Dim singlMultiplier As Decimal     ' 곱해지는 수
                Dim lCount As Decimal        ' 배율(10이 곱해지는 수. 즉, Multiplier=10^lCount)
                Dim sResult As String       ' '통신 결과'
                Dim clsModel As ClsModel    ' Model정보.
                Dim clsMeasureItem As ClsMeasureItem

                clsMeasuringData = New ClsMeasuringData

                ' Address and length stay empty unless one of the branches below assigns them.
                sAddress = ""
                sLen = ""
                sDataValue = ""

                clsMeasuringData.PointID = clsPoint.PointID
                clsMeasuringData.Name = clsPoint.Name

                If clsTerm.ModelCode = C_MODEL_CODE_ANY Then
                    'clsTerm.ModelCode가 C_MODEL_CODE_ANY인 경우
                    clsMeasuringData.Unit = clsPoint.Unit
                    clsMeasuringData.MeasureType = clsPoint.MeasureType.ToString

                    clsMeasuringData.Multiplier = clsPoint.Multiplier
                    clsMeasuringData.NumDecimalPlace = clsPoint.NumDecimalPlace
                    clsMeasuringData.MaximumCountValue = clsPoint.MaximumCountValue.ToString

                    '// Address, Length 확정
                    sAddress = clsPoint.RegisterAddress.ToString
                    sLen = clsPoint.RegisterLength.ToString
                Else                '// Model이 C_MODEL_CODE_ANY가 아닌 경우
                    '// Model정보 취득
                    clsModel = mClsModelInfo.GetModel(clsTerm.ModelCode)

                    ' If the model or measure item lookup returns Nothing, the entry gets no unit,
                    ' type or multiplier, and address and length stay empty; the register read
                    ' below still runs with those values.
                    If clsModel IsNot Nothing Then
                        '// Model 정보가 취득되었다면..
                        clsMeasureItem = clsModel.GetMesureItem(clsPoint.MeasureItemId)

                        If clsMeasureItem IsNot Nothing Then
                            '// Measure Item 정보가 취득되었다면..
                            clsMeasuringData.Unit = clsMeasureItem.Unit     '단위
                            clsMeasuringData.MeasureType = clsMeasureItem.MeasureType.ToString    '측정종류
                            clsMeasuringData.MaximumCountValue = clsMeasureItem.MaximumCountValue '카운터 최대값

                            ' A MultiplierID of "0" means the point's own multiplier and decimal
                            ' places apply and no multiplier register is read.
                            If "0" = clsMeasureItem.MultiplierID Then
                                clsMeasuringData.Multiplier = clsPoint.Multiplier               '배율
                                clsMeasuringData.NumDecimalPlace = clsPoint.NumDecimalPlace     '소수점위치
                            Else
                                '// 배율의 Address, Length 확정
                                sDataValue = GetRegisterValue(clsTerm.SlaveAddress.ToString, clsMeasureItem.MultiplierRegisterAddress.ToString, C_MULTIP0LIER_REG_ADDR_LENGTH)

                                '// 가져온 배율을 곱하여 실제 배율을 구함.
                                If Decimal.TryParse(sDataValue, lCount) Then
                                    ' The register holds a power-of-ten exponent. A value of 2
                                    ' gives multiplier 100 with 0 decimal places; a value of -2
                                    ' gives 0.01, and its places are counted from the text below.
                                    ' The ^ operator works on Double before CDec converts the
                                    ' result.
                                    singlMultiplier = CDec(10 ^ lCount)
                                    clsMeasuringData.Multiplier = singlMultiplier.ToString

                                    If 0 <= lCount Then
                                        '// 배율의 제곱수가 0 이상일 경우
                                        '// → (즉 배율 값이 1 이상인 경우)
                                        clsMeasuringData.NumDecimalPlace = "0"
                                    Else
                                        ' For a negative exponent, the decimal places are the
                                        ' digits after the decimal separator in the multiplier
                                        ' text. For example, "0.01" gives 2.
                                        Dim split() As String = clsMeasuringData.Multiplier.Split(CChar(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
                                        ' If the multiplier text contains no current-culture
                                        ' decimal separator, split has only one element and zero
                                        ' places are used.
                                        If 1 < split.Length Then
                                            clsMeasuringData.NumDecimalPlace = split(1).Length.ToString
                                        Else
                                            clsMeasuringData.NumDecimalPlace = "0"

                                        End If
                                    End If
                                Else
                                    ' A non-numeric exponent register leaves the value unscaled:
                                    ' multiplier 1 and no decimal places.
                                    clsMeasuringData.Multiplier = "1"
                                    clsMeasuringData.NumDecimalPlace = "0"
                                End If

                            End If

                            '// Address, Length 확정
                            sAddress = clsMeasureItem.RegisterAddress.ToString
                            sLen = clsMeasureItem.RegisterLength.ToString
                        End If
                    End If
                End If

                sResult = C_STR_RESULT_SUCCESS

                ' Reads the address and length chosen above; GetRegisterValue may answer from its
                ' cache without contacting the terminal.
                sLastDataValue = GetRegisterValue(clsTerm.SlaveAddress, sAddress, sLen)
                ' Both parses always run (And, not AndAlso), and singlMultiplier is re-read from
                ' the entry's multiplier text, so whichever branch set the multiplier is used. For
                ' example, raw 1234 with multiplier "0.01" stores "12.34". If either parse fails,
                ' the raw register text becomes the result and Value is left unset, so the point
                ' is marked failed even when only the multiplier text is unparsable.
                If (Decimal.TryParse(sLastDataValue, lResult) And Decimal.TryParse(clsMeasuringData.Multiplier, singlMultiplier)) Then
                    clsMeasuringData.Value = (lResult * singlMultiplier).ToString
                Else
                    sResult = sLastDataValue
                End If

                mMeasureDatas.Add(clsMeasuringData)

                clsResultItem = New ClsResultItem
                ' Only the exact text "Good" counts as success. Any other result, including
                ' Nothing, which VB compares as an empty string, sets FailedState.
                If sResult = C_STR_RESULT_SUCCESS Then
                    clsResultItem.FailedState = False
                Else
                    clsResultItem.FailedState = True
                End If

                clsResultItem.PointID = clsPoint.PointID                     ' 포인트ID
                clsResultItem.PointName = clsPoint.Name                 ' 포인트명
                clsResultItem.TermName = clsTerm.Name
                clsResultItem.Result = sResult     '// 선행 결과로 할당.

                mResultDatas.Add(clsResultItem)
            Next            '  각 Terminal의 모든 Point 별로
        Next                '// 각 Terminal 별로
    End Sub

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: StartConnection
    ' Description	: 파워스캐너장비와의 연결을 설정한다.
    '=====================================================================================
    Private Function StartConnection() As Boolean
        ' Port, baud rate, stop bit, parity, send wait, timeout and retry count all come from
        ' ConfigInfo.xml through mClsConfigInfo, and they must be set before StartCommunication
        ' opens the link.
        ClsCommTerminal.SetParameter(mClsConfigInfo.CommPortNo, mClsConfigInfo.CommBaudrate, mClsConfigInfo.CommStopBit, mClsConfigInfo.CommParity, mClsConfigInfo.CommSendWait, mClsConfigInfo.CommTimeout, mClsConfigInfo.CommRetry)
        mConnecteResult = ClsCommTerminal.StartCommunication

        Return mConnecteResult
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: EndConnection
    ' Description	: 파워스캐너장비와의 연결망을 종료한다.
    '=====================================================================================
    Private Sub EndConnection()
        ' Called on the normal path and from Main's error handler; resetting the flag stops the
        ' handler from closing the link a second time after it was already closed.
        ClsCommTerminal.StopCommunication()
        mConnecteResult = False
    End Sub

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: GetRegisterValue
    ' Description	:   다른 응용S/W와 교환하기 위하여  레지스터값을 취득한다.
    '
    ' Parameter	    : strSlaveAddr 단말기의 통신주소
    '                 : strAddr      취득하려는 레지스터의 주소
    '                 : strRegLen    취득하려는 레지스터의 길이
    '=====================================================================================
    Private Function GetRegisterValue(ByRef strSlaveAddr As String, _
                                      ByRef strAddr As String, _
                                      ByRef strRegLen As String) As String
        '-- Static variables --
        Static clsHashtable As New Hashtable

        '-- Fields --
        Dim strKey As String
        Dim clsRegisterReg As ClsRegisterReg
        Dim clsRegisterResult As ClsRegisterReg
        Dim strRegisterValue As String


        ' For example, slave "1", address "100" and length "2" give the key "S1_A100_L2". Points
        ' or multiplier reads that ask for the same register in one run reach the terminal only
        ' once, because the Static table lives for the whole process.
        strKey = "S" & strSlaveAddr _
               & "_A" & strAddr _
               & "_L" & strRegLen

        clsRegisterReg = New ClsRegisterReg
        clsRegisterResult = New ClsRegisterReg
        If clsHashtable.ContainsKey(strKey) Then
            strRegisterValue = clsHashtable(strKey).ToString
        Else

            clsRegisterReg.SlaveAddress = strSlaveAddr
            clsRegisterReg.RegisterAddress = strAddr
            clsRegisterReg.RegisterLength = strRegLen

            clsRegisterResult = ClsCommTerminal.ReadRegister(clsRegisterReg)
            strRegisterValue = clsRegisterResult.RegisterValue

            ' Nothing is never cached, so a read that returned Nothing is retried the next time
            ' its key is requested. Any non-Nothing text is cached, whether or not it parses as a
            ' number.
            If Not strRegisterValue Is Nothing Then
                clsHashtable.Add(strKey, strRegisterValue)
            End If
        End If

        Return strRegisterValue
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: ExportMeasureFile
    ' Description	: 취득된측정데이타를 파일로 출력한다.
    '=====================================================================================
    Private Function ExportMeasureFile() As Boolean
        '-- Fields --
        Dim clsMeasuringData As ClsMeasuringData
        Dim tmpMeasureData As ClsMeasuringData
        Dim bResult As Boolean
        Dim clsMeasuringResult As ClsMeasuringResult

        bResult = False

        clsMeasuringResult = New ClsMeasuringResult

        clsMeasuringResult.MeasurementDate = mMeasureDate

        ' Entries are added in the order GetMeasureData produced them. The CSV goes to the path
        ' set in GetParameter, and a return of 0 from WriteFile is the only success value.
        For Each tmpMeasureData In mMeasureDatas
            clsMeasuringData = CType(tmpMeasureData, ClsMeasuringData)
            clsMeasuringResult.AddMeasureData(clsMeasuringData)
        Next

        If 0 = clsMeasuringResult.WriteFile(mExportFilepath) Then
            bResult = True
        End If

        Return bResult
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: ExportLastResultFIle
    ' Description	: Last Result File 생성
    '=====================================================================================
    Private Function ExportLastResultFIle() As Boolean
        '-- Fields --
        Dim clsResultItem As ClsResultItem
        Dim bResult As Boolean
        Dim clsLsatResult As ClsLastResult
        Dim strFilePath As String

        ' The status file has a fixed name in the startup folder and does not depend on the 1M/1H
        ' schedule.
        strFilePath = Path.Combine(GetAppCurrentDirectory, "LastResult.csv")

        bResult = False

        clsLsatResult = New ClsLastResult

        ' 수집 날짜 지정
        clsLsatResult.CollectionDate = mMeasureDate

        For Each tmpResult As ClsResultItem In mResultDatas
            clsResultItem = CType(tmpResult, ClsResultItem)
            clsLsatResult.AddResultItem(clsResultItem)
        Next

        ' As with the measurement file, a return of 0 from WriteLastResultFile is the only success
        ' value.
        If 0 = clsLsatResult.WriteLastResultFile(strFilePath) Then
            bResult = True
        End If

        Return bResult
    End Function

    '=====================================================================================
    ' Class Name	: DataLogging
    ' Function Name	: GetAppCurrentDirectory
    ' Description	: 프로참 실행 경로를 반환
    '=====================================================================================
    Private Function GetAppCurrentDirectory() As String
        Dim sCurPath As String
        ' Application.StartupPath is the folder of the executable, not the working directory, so
        ' every path in this module resolves next to the program no matter where it is started.
        sCurPath = System.Windows.Forms.Application.StartupPath
        Return sCurPath
    End Function

End Module
