''' <summary>
''' Talks to slave devices over a serial port: it builds register read and write request frames,
''' each ending in a CRC-16 sent low byte first, and checks the reply frames. Callers set parameters
''' with SetParameter, then StartCommunication starts a background thread and opens the port.
''' ReadRegister and WriteRegister build a frame and hand it to RequestMessage. RequestMessage
''' passes the frame to that thread through the shared mCommData and two events, then pumps the UI
''' until the thread signals completion. The thread sends the frame, collects bytes until an
''' inter-byte silence, the timeout timer or a port error ends the reply, validates the reply and
''' retries failures. Results come back through the shared mResult and reach callers as "ErrNNN"
''' strings; StopCommunication closes the port and ends the thread.
''' </summary>
Public Class ClsCommTerminal

#Region "宣言部"
    ''-------------------------------------------------------------------------------
    '' 定数の宣言
    ''-------------------------------------------------------------------------------
    '' CRC生成時のフィクス値
    Const C_CRC16_FIXVALUE As UShort = &HA001US

    '' データビット数
    Const C_COMM_DATABITS As Integer = 8

    '' エラーコード
    Private Const C_RESERR_FORMAT As String = "Err{0:000}"

    '' ファンクションコード
    Const C_FUNC_ERRMASK As Byte = &H80
    ''' <summary>
    ''' Function codes for reading and writing registers. The _ERR values are the same codes with
    ''' the 0x80 bit of C_FUNC_ERRMASK set, which a device returns in place of the requested code to
    ''' report a failed request.
    ''' </summary>
    Const C_FUNC_READ As Byte = &H3
    Const C_FUNC_READ_ERR As Byte = &H83
    Const C_FUNC_WRITE As Byte = &H10
    Const C_FUNC_WRITE_ERR As Byte = &H90

    ''-------------------------------------------------------------------------------
    '' オブジェクトの宣言
    ''-------------------------------------------------------------------------------
    Private Shared mCommData As S_COMM_DATA                         '通信制御用
    ''' <summary>
    ''' Written by the communication thread after each attempt and by OnErrorReceived on a port
    ''' error; ComPortOpen sets it when opening fails. RequestMessage returns whatever it holds once
    ''' the thread signals completion.
    ''' </summary>
    Private Shared mResult As E_TERMINAL_RESULT                     '通信結果
    Private Shared mCommPort As System.IO.Ports.SerialPort          '通信ポート用
    ''' <summary>
    ''' Exception code taken from byte 2 of a device error reply in CheckResponseData and formatted
    ''' later by MakeErrCodeString; for example, 2 gives "Err002".
    ''' </summary>
    Private Shared mErrCode As Integer

    ''-------------------------------------------------------------------------------
    '' 変数の宣言
    ''-------------------------------------------------------------------------------
    Private Shared mInitState As Boolean = False
    ''' <summary>
    ''' Set by StopCommunication to end the thread loop and to make ReadRegister and WriteRegister
    ''' skip result handling; StartCommunication clears it.
    ''' </summary>
    Private Shared mCancel As Boolean = False
    Private Shared mCommThread As Threading.Thread = Nothing
    ''' <summary>
    ''' mStartEvent wakes the communication thread for one request; mFinalEvent tells the waiting
    ''' caller that the request, including all retries, is finished.
    ''' </summary>
    Private Shared mStartEvent As New Threading.AutoResetEvent(False)
    Private Shared mFinalEvent As New Threading.AutoResetEvent(False)
    ''' <summary>
    ''' One-shot timer armed for each attempt with the response timeout; its callback sets
    ''' mCommData.isTimeout to end the receive loop.
    ''' </summary>
    Private Shared mRxTimer As Threading.Timer = Nothing

    'パラメータ
    Private Shared mstrCommPortNo As String = ""
    Private Shared mstrCommBaudrate As String = ""
    Private Shared mstrCommStopBit As String = ""
    Private Shared mstrCommParity As String = ""
    Private Shared mstrCommSendWait As String = ""
    ''' <summary>
    ''' After SetParameter this holds the timeout in milliseconds as text, not the seconds that were
    ''' passed in.
    ''' </summary>
    Private Shared mstrCommTimeout As String = ""
    Private Shared mstrCommRetry As String = ""


    Private Enum E_TERMINAL_COM_STATE
        E_IDEL              '通信無し
        E_WAIT_READ         '応答待ち
        E_WAIT_WRITE        '応答待ち
    End Enum

    '通信処理結果
    Private Enum E_TERMINAL_RESULT
        E_NORMAL            'No Error
        E_RESERR_FUNC       '機能コードエラー
        E_RESERR_REGADR     'レジスタアドレスエラー
        E_RESERR_DATA       'データエラー
        E_RESERR_UNKNOWN    'オペレーション返報用（受信エラーから返す）
        E_UNKNOWN_FUNC      '受信エラー（未知の機能コード）
        E_UNMATCH_FUNC      '受信エラー（機能コードの不一致）
        E_UNMATCH_MSGLEN    '受信エラー（電文の不一致）
        E_UNMATCH_DATALEN   '受信エラー（データ長の不一致）
        E_UNMATCH_REGNUMS   '受信エラー（レジスタ数の不一致）
        E_UNMATCH_SLAVEADR  '受信エラー（スレーブアドレスの不一致）
        E_UNMATCH_REGADR    '受信エラー（レジスタアドレスの不一致）
        E_INVALID_CRC       '受信エラー（CRCの不一致）
        E_PORTOPEN_ERR      'ポートオープンエラー
        E_FRAMING_ERR       'フレーミングエラー
        E_OVERRUN_ERR       'オーバーランエラー
        E_PARITY_ERR        'パリティエラー
        E_RXBUF_FULL        '受信バッファフル
        E_TXBUF_FULL        '送信バッファフル
        E_RETRY_OVER        'リトライオーバー
        E_TIMEOUT           'タイムアウト
        E_RUNTIME_ERR       '実行時エラー
    End Enum

    ''' <summary>
    ''' 送受信データ格納構造体
    ''' </summary>
    Private Structure S_COMM_DATA
        ''' <summary>
        ''' The caller's frame is stored here for the communication thread, and the reply bytes come
        ''' back in recvData.
        ''' </summary>
        Public sendData As Byte()         '送信データ
        Public recvData As Byte()         '受信データ
        Public timeout As Integer       'タイムアウト
        Public retryMax As Integer      '最大リトライ回数
        ''' <summary>
        ''' Flags set from other threads (the port error handler and the timer callback) and polled
        ''' by the receive loop in CommunicationData; both are cleared at the start of each attempt.
        ''' </summary>
        Public isCommError As Boolean   '受信エラーあり？
        Public isTimeout As Boolean     'タイムアウト検知あり？
    End Structure

    Private Shared mintPortOpenRes As Integer = 0
    ''' <summary>
    ''' 0 after the last successful ComPortOpen, 13 after a failed one.
    ''' </summary>
    Public Shared ReadOnly Property GetPortOpenErrCode() As Integer
        Get
            Return mintPortOpenRes
        End Get
    End Property


#End Region
#Region "パラメータの設定"
    ''' <summary>
    ''' パラメータ設定
    ''' </summary>
    ''' <param name="strCommPoertNo">Comポート名（例：COM１）</param>
    ''' <param name="strCommBaudrate">通信速度（例：9600）</param>
    ''' <param name="strCommStopBit">ストップビット（1:StopBits.One, 2:StopBits.Two)</param>
    ''' <param name="strCommParity">パリティ（0:parity.none, 1:parity.odd, 2：parity.even, 3:parity.mark, 4:parity.spcec)</param>
    ''' <param name="strCommSendWait">送信データの間隔（ミリ秒）</param>
    ''' <param name="strCommTimeout">受信タイムアウト（秒）</param>
    ''' <param name="strCommRetry">リトライ数</param>
    Public Shared Sub SetParameter(ByVal strCommPoertNo As String, ByVal strCommBaudrate As String, _
                                   ByVal strCommStopBit As String, ByVal strCommParity As String, _
                                   ByVal strCommSendWait As String, ByVal strCommTimeout As String, _
                                   ByVal strCommRetry As String)
        ' Values are kept as text and converted where they are used. If the timeout is not
        ' numeric, CInt throws and the empty Catch swallows it, so the timeout and retry count
        ' keep their earlier values.
        Try
            mstrCommPortNo = strCommPoertNo
            mstrCommBaudrate = strCommBaudrate
            mstrCommStopBit = strCommStopBit
            mstrCommParity = strCommParity
            mstrCommSendWait = strCommSendWait
            ' Seconds become milliseconds stored as text; for example, "3" is stored as "3000".
            mstrCommTimeout = CInt(strCommTimeout) * 1000  'バックグランドで処理しているため、ミリ
            mstrCommRetry = strCommRetry
        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' COMポートオープン
    ''' </summary>
    ''' <returns>戻り値を0にするときは正常終了</returns>
    Public Shared Function ComPortOpen() As Integer
        Dim iFunctionReturnValue As Integer
        iFunctionReturnValue = 0

        ' The port name is "COM" followed by the number, so "3" gives COM3. Baud rate, parity and
        ' stop bits are converted implicitly from their strings: parity "2" becomes Parity.Even
        ' and stop bits "1" becomes StopBits.One, always with 8 data bits.
        Try
            'ポートオープン
            '20110107 最後の引数に停止ビットを追加
            mCommPort = My.Computer.Ports.OpenSerialPort("COM" & mstrCommPortNo, _
                                                            mstrCommBaudrate, _
                                                            mstrCommParity, _
                                                            C_COMM_DATABITS, _
                                                            mstrCommStopBit)

            DebugWriteLine("■■■ポートオープン■■■")
            iFunctionReturnValue = 0   '正常
            mintPortOpenRes = 0
        Catch ex As Exception
            DebugWriteLine("ポートオープンエラー")
            mResult = E_TERMINAL_RESULT.E_PORTOPEN_ERR

            ' Any exception, such as a busy port or a non-numeric setting, returns 13 and records
            ' E_PORTOPEN_ERR in mResult.
            iFunctionReturnValue = 13   '異常
            mintPortOpenRes = 13

        Finally
        End Try

        Return iFunctionReturnValue
    End Function


#Region "Public Functions"
    ''' <summary>
    ''' レジスタ読み込み
    ''' </summary>
    ''' <param name="reg">レジスタ情報</param>
    ''' <returns>取得結果</returns>
    Public Shared Function ReadRegister(ByVal reg As ClsRegisterReg) As ClsRegisterReg
        Dim result As E_TERMINAL_RESULT
        Dim recvData As Byte()
        Dim sendMsg As Byte()
        Dim U16W As UShort
        Dim u16GetValue As UShort
        Dim u32GetValue As UInteger

        Try
            reg.RegisterValue = ""
            ' The read request is 8 bytes: slave address, function code, register address
            ' high/low, register count high/low, then CRC low/high. For example, slave "1",
            ' address "100" and length "2" give 01 03 00 64 00 02 followed by the CRC.
            sendMsg = New Byte(7) {}
            recvData = Nothing

            'スレーブアドレス
            sendMsg(0) = Byte.Parse(reg.SlaveAddress)

            'Function Code
            sendMsg(1) = C_FUNC_READ

            'レジスタアドレス
            U16W = UShort.Parse(reg.RegisterAddress)
            sendMsg(2) = HIBYTE(U16W)
            sendMsg(3) = LOBYTE(U16W)

            'チャンネル
            U16W = UShort.Parse(reg.RegisterLength)
            sendMsg(4) = HIBYTE(U16W)
            sendMsg(5) = LOBYTE(U16W)

            ' The CRC covers the first six bytes and is placed low byte first.
            U16W = MakeCRC16(sendMsg, 6)
            sendMsg(6) = LOBYTE(U16W)
            sendMsg(7) = HIBYTE(U16W)

            ' Blocks until the communication thread finishes every attempt; recvData receives the
            ' reply bytes through the ByRef argument.
            result = RequestMessage(sendMsg, recvData, CInt(mstrCommTimeout), CInt(mstrCommRetry))

            'キャンセル中は結果処理を行わない
            If mCancel = False Then

                ' Reached only when no cancel was requested; on a cancel, RegisterValue stays the
                ' empty string set at the start.
                If result = E_TERMINAL_RESULT.E_NORMAL Then
                    If reg.RegisterLength.Equals("1") = True Then
                        ' The value starts after the slave address, function code and byte count.
                        ' Going through hex text reinterprets the unsigned word as signed, so
                        ' bytes FF FF give "ffff" and then -1.
                        u16GetValue = MAKEWORD(recvData(3), recvData(4))
                        reg.RegisterValue = Convert.ToInt16(u16GetValue.ToString("x"), 16).ToString
                    Else
                        ' Any length other than "1" reads four bytes as one big-endian 32-bit
                        ' value, with the first register as the high word; for example, 00 01 00
                        ' 02 gives 65538. The hex round trip makes values from 0x80000000 upward
                        ' negative.
                        u32GetValue = MAKEDWORD(recvData(3), recvData(4), recvData(5), recvData(6))
                        reg.RegisterValue = Convert.ToInt32(u32GetValue.ToString("x"), 16).ToString
                    End If
                Else
                    ' Device errors, validation failures, port errors and timeouts become "ErrNNN"
                    ' strings in RegisterValue instead of a number.
                    reg.RegisterValue = MakeErrCodeString(result)
                End If
            End If
        Catch ex As Exception
            ' Parse failures, such as a non-numeric SlaveAddress, land here and give "Err999".
            reg.RegisterValue = MakeErrCodeString(E_TERMINAL_RESULT.E_RUNTIME_ERR)
        End Try

        Return reg
    End Function

    ''' <summary>
    ''' レジスタ書き込み
    ''' </summary>
    ''' <param name="reg">レジスタ情報</param>
    ''' <returns>書き込み結果（"0":正常終了、0以外:エラー番号）</returns>
    Public Shared Function WriteRegister(ByVal reg As ClsRegisterReg) As String
        Dim retErr As String = ""
        Dim result As E_TERMINAL_RESULT
        Dim recvData As Byte() = Nothing
        Dim sendMsg As Byte()
        Dim U16W As UShort
        Dim intGetValue As Integer
        Dim shortGetValue As Short
        Dim u32GetValue As UInteger
        Try

            ' Length "1" needs 11 bytes for one register; any other length gets 13 bytes carrying
            ' four data bytes.
            If reg.RegisterLength.Equals("1") = True Then
                ReDim sendMsg(10)
            Else
                ReDim sendMsg(12)
            End If

            'スレーブアドレス
            sendMsg(0) = Byte.Parse(reg.SlaveAddress)

            'Function Code
            sendMsg(1) = C_FUNC_WRITE

            'レジスタアドレス
            U16W = UShort.Parse(reg.RegisterAddress)
            sendMsg(2) = HIBYTE(U16W)
            sendMsg(3) = LOBYTE(U16W)

            'レジスタ数
            U16W = UShort.Parse(reg.RegisterLength)
            sendMsg(4) = HIBYTE(U16W)
            sendMsg(5) = LOBYTE(U16W)

            ' The byte count is twice the register count; for example, 2 registers give 4.
            sendMsg(6) = CByte(U16W * 2)

            If reg.RegisterLength.Equals("1") = True Then

                ' A negative value is carried as its two's-complement word through hex text; for
                ' example, -1 becomes "ffff" and then 0xFFFF.
                shortGetValue = Short.Parse(reg.RegisterValue)
                U16W = Convert.ToUInt16(shortGetValue.ToString("x"), 16)
                'データ
                sendMsg(7) = HIBYTE(U16W)
                sendMsg(8) = LOBYTE(U16W)

                U16W = MakeCRC16(sendMsg, 9)
                sendMsg(9) = LOBYTE(U16W)
                sendMsg(10) = HIBYTE(U16W)
            Else
                ' The same conversion at 32 bits, so -2 becomes 0xFFFFFFFE. The high word is sent
                ' first, and each word is sent high byte first.
                intGetValue = Integer.Parse(reg.RegisterValue)
                u32GetValue = Convert.ToUInt32(intGetValue.ToString("x"), 16)
                'データ
                U16W = u32GetValue >> 16 '上位
                sendMsg(7) = HIBYTE(U16W)
                sendMsg(8) = LOBYTE(U16W)
                U16W = u32GetValue And &HFFFF '下位
                sendMsg(9) = HIBYTE(U16W)
                sendMsg(10) = LOBYTE(U16W)

                ' The CRC covers the 11 bytes before it and is placed low byte first.
                U16W = MakeCRC16(sendMsg, 11)
                sendMsg(11) = LOBYTE(U16W)
                sendMsg(12) = HIBYTE(U16W)
            End If

            ' For a write only the result matters; CheckResponseData checks the echoed reply on
            ' the communication thread.
            result = RequestMessage(sendMsg, recvData, CInt(mstrCommTimeout), CInt(mstrCommRetry))

            ' The result is an empty string on success or while cancelling, and an error code when
            ' an exception is caught.
            If mCancel = False Then
                ' Failures give strings such as "Err304" for a timeout or "Err303" for a reply
                ' that fails validation.
                If result <> E_TERMINAL_RESULT.E_NORMAL Then
                    retErr = MakeErrCodeString(result)
                End If
            End If

        Catch ex As Exception
            retErr = MakeErrCodeString(E_TERMINAL_RESULT.E_RUNTIME_ERR)
        End Try

        Return retErr
    End Function

    ''' <summary>
    ''' 通信開始：通信スレッドの起動
    ''' </summary>
    Public Shared Function StartCommunication() As Boolean
        Try
            StartCommunication = False
            ' Marks that StopCommunication has a thread to stop.
            mInitState = True
            DebugWriteLine("■■■送受信スレッドを起動した■■■:メイン")

            mCancel = False
            ' Reset before the thread starts, so the thread blocks at WaitOne until the first
            ' RequestMessage instead of acting on a stale signal.
            mStartEvent.Reset()

            mCommThread = New Threading.Thread(AddressOf CommunicationThread)
            mCommThread.Name = "CommunicationThread"
            mCommThread.Start()

            ' Spins while pumping UI messages until the new thread reaches WaitSleepJoin, its
            ' state while blocked on mStartEvent, so the thread and its timer exist before the
            ' port is opened.
            While (mCommThread.ThreadState <> Threading.ThreadState.WaitSleepJoin)
                Application.DoEvents()
            End While
            DebugWriteLine("■■■送受信スレッドの起動・開始を確認した■■■:メイン")

            Dim rc As Integer = 0
            ' The port is opened only after the thread is waiting, and it must be open before the
            ' first request because InitializeComm and CommunicationData use mCommPort directly.
            ' Returns False on an open failure or any exception, because the result stays False
            ' until it is set.
            rc = ComPortOpen()
            If 0 = rc Then
                '成功
                StartCommunication = True
            Else
                '失敗
                StartCommunication = False
            End If


        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' 通信終了：通信スレッドの停止
    ''' </summary>
    Public Shared Sub StopCommunication()
        Try
            ' Without a prior StartCommunication there is no thread to join.
            If mInitState = False Then
                Exit Sub
            End If

            If IsNothing(mCommPort) = False Then
                If mCommPort.IsOpen = True Then
                    mCommPort.Close()
                End If
            End If

            ' mCancel is set before signalling, so the woken thread sees it right after WaitOne
            ' and exits; setting mFinalEvent releases any RequestMessage still waiting.
            mCancel = True
            mStartEvent.Set()
            mFinalEvent.Set()

            ' Waits for the thread's Finally block, which disposes the timer.
            mCommThread.Join()

            DebugWriteLine("■■■送受信スレッドの終了を確認した■■■:メイン")
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "非同期送受信制御"
    ''' <summary>
    ''' 非同期送受信要求メソッド
    ''' </summary>
    ''' <param name="sendData">送信データ</param>
    ''' <param name="recvData">受信データ</param>
    ''' <param name="timeout">受信タイムアウト(msec)</param>
    ''' <returns>処理結果</returns>
    Private Shared Function RequestMessage(ByRef sendData As Byte(), _
                                           ByRef recvData As Byte(), _
                                           ByVal timeout As Integer, _
                                           ByVal retryMax As Integer) As E_TERMINAL_RESULT

        Try

            ' The request is placed in the shared mCommData before mStartEvent is set, so the
            ' thread reads a complete request.
            mCommData.sendData = sendData
            mCommData.recvData = recvData
            mCommData.timeout = timeout
            mCommData.retryMax = retryMax

            DebugWriteLine("■■■送受信開始イベントをセットした■■■:メイン")
            ' Reset first so that a signal left over from a previous request, or from the thread's
            ' exit, cannot end the wait early.
            mFinalEvent.Reset()
            mStartEvent.Set()

            '送受信完了していればループを抜ける
            Do
                ' Polls every 100 ms while pumping UI messages, and stops when the thread signals
                ' completion or is no longer alive.
                Application.DoEvents()
            Loop While mFinalEvent.WaitOne(100, False) = False And mCommThread.IsAlive = True

            ' Only an attempt that received its bytes without error fills this, so callers read it
            ' only when the result is E_NORMAL.
            recvData = mCommData.recvData

        Catch ex As Exception
        Finally
            ' Assigned in Finally, so the last mResult is returned even if the wait throws.
            RequestMessage = mResult
        End Try

    End Function

    ''' <summary>
    ''' 通信スレッド
    ''' </summary>
    Private Shared Sub CommunicationThread()
        Try
            DebugWriteLine("■■■起動しました■■■:送受信スレッド")

            'キャンセル指示が設定されていないかぎりループを継続する
            mRxTimer = New Threading.Timer(AddressOf OnReadTimeout)

            ' Each pass serves one request: wait for mStartEvent, run up to retryMax + 1 attempts,
            ' then set mFinalEvent.
            While mCancel = False
                'スレッドを停止（通信スレッドの開始イベントがセットまで停止）
                mStartEvent.WaitOne()
                ' The AutoResetEvent already resets when it releases the thread; this explicit
                ' Reset also drops a signal that was set again before this point.
                mStartEvent.Reset()

                ' StopCommunication sets mCancel before signalling, so a wake-up for shutdown ends
                ' the loop without sending anything.
                If mCancel = True Then
                    Exit While
                End If

                DebugWriteLine("■■■送受信開始イベントを取得したので通信を行う■■■:送受信スレッド")
                'デバイスを初期化
                InitializeComm()

                ' The count is decremented after every attempt and the loop stops once it drops
                ' below zero, so retryMax 2 gives three attempts and retryMax 0 gives one.
                Dim svRetryCount As Integer = mCommData.retryMax
                Do
                    'データ通信実行
                    mResult = CommunicationData(mCommData)

                    'キャンセル
                    If mCancel = True Then
                        Exit Do
                    End If

                    '通信成功
                    If mResult = E_TERMINAL_RESULT.E_NORMAL Then
                        'チェック（返答（応答）電文のチェックを行う）
                        mResult = CheckResponseData(mCommData)

                        ' Only a valid reply or a device error reply ends the loop early; a
                        ' validation failure such as a bad CRC falls through and is retried.
                        Select Case mResult
                            Case E_TERMINAL_RESULT.E_NORMAL
                            '正常：仕事終わり
                                DebugWriteLine("正常応答受信")
                                Exit Do

                            Case E_TERMINAL_RESULT.E_RESERR_FUNC, _
                                 E_TERMINAL_RESULT.E_RESERR_REGADR, _
                                 E_TERMINAL_RESULT.E_RESERR_DATA, _
                                 E_TERMINAL_RESULT.E_RESERR_UNKNOWN
                            'エラー電文：上に返すためにリトライは行わない
                                DebugWriteLine("エラー電文応答受信はリトライしない")
                                Exit Do

                            Case Else
                        End Select
                    ElseIf mResult = E_TERMINAL_RESULT.E_TIMEOUT Then
                        DebugWriteLine("受信タイムアウトもリトライする")
                    Else
                        'それ以外：リトライの必要あり
                    End If

                    ' After the last attempt, mResult keeps that attempt's own result, such as
                    ' E_TIMEOUT.
                    If svRetryCount > 0 Then
                        DebugWriteLine("リトライ開始:" & CStr(svRetryCount))
                    Else
                        DebugWriteLine("リトライオーバーエラー")
                    End If

                    svRetryCount -= 1
                Loop Until (svRetryCount < 0) Or (mCancel = True)
                '一連の処理を終了
                mFinalEvent.Set()
            End While
        Catch ex As Exception
        Finally
            ' Runs on normal exit and on exception: the timer is disposed and mFinalEvent is set,
            ' so a caller still waiting in RequestMessage is released.
            If Not mRxTimer Is Nothing Then
                mRxTimer.Dispose()
                mRxTimer = Nothing
            End If
            mStartEvent.Reset()
            mFinalEvent.Set()
            DebugWriteLine("送受信スレッド:■■■送受信スレッド終了！！■■■")
        End Try
    End Sub
#End Region

#Region "通信関連制御メソッド"
    ''' <summary>
    ''' 通信ポートを初期化する
    ''' </summary>
    Private Shared Sub InitializeComm()
        Try
            'モードによって通信ポートの設定を変更する
            RemoveHandler mCommPort.ErrorReceived, AddressOf OnErrorReceived
            ' Removing the handler before adding it keeps exactly one ErrorReceived handler
            ' attached, even though this runs for every request.
            AddHandler mCommPort.ErrorReceived, AddressOf OnErrorReceived
            Dim intWaitDataTime As Integer = Integer.Parse(mstrCommSendWait)
            ' The send-wait setting becomes the per-byte read timeout: once bytes have arrived, a
            ' silence this long ends the reply, so "50" gives 50 ms. A non-numeric value throws
            ' here, and the Catch leaves the earlier settings on the port.
            mCommPort.ReadTimeout = intWaitDataTime

            mCommPort.Handshake = IO.Ports.Handshake.None '未設定
            mCommPort.DtrEnable = True                    'DTRを直ぐに排出する
            mCommPort.ReceivedBytesThreshold = 1 '受信バイト数（バッファ書込み要求）
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 通信を行う
    ''' </summary>
    ''' <param name="param">通信パラメータ</param>
    ''' <returns>処理結果</returns>
    Private Shared Function CommunicationData(ByRef param As S_COMM_DATA) As E_TERMINAL_RESULT
        Try
            Dim recvUalue As New System.Collections.ArrayList
            Dim recvByte As Byte

            ' mCommData is passed in ByRef, so param and mCommData are the same storage, and the
            ' flags cleared here and set by the handlers are the ones the loop below reads.
            mCommData.isCommError = False
            mCommData.isTimeout = False
            CommunicationData = E_TERMINAL_RESULT.E_NORMAL

            '受信バッファクリア
            mCommPort.DiscardInBuffer()
            ' Leftover bytes from an earlier exchange are discarded so they cannot be taken as
            ' part of this reply.
            mCommPort.DiscardOutBuffer()
            recvUalue.Clear()

            '送信
            DebugWrite("[SEND]:")
            DebugDump(param.sendData)
            mCommPort.Write(param.sendData, 0, param.sendData.Length)

            'タイムアウト検知起動
            mRxTimer.Change(param.timeout, Threading.Timeout.Infinite)
            'データが受信されるまで無限ループ
            '（エラーやキャンセルは、無限ループを抜ける事で通信を中断する）
            Do
                ' ReadByte either returns one byte or throws TimeoutException after ReadTimeout. A
                ' timeout before any byte keeps waiting; a timeout after at least one byte ends
                ' the frame.
                Try
                    recvByte = mCommPort.ReadByte()
                    recvUalue.Add(recvByte)
                Catch ex As TimeoutException
                    If recvUalue.Count > 0 Then
                        Exit Do
                    End If
                End Try

                '通信エラー
                If mCommData.isCommError = True Then
                    ' OnErrorReceived has already stored the error kind in mResult, so that
                    ' becomes this attempt's result.
                    CommunicationData = mResult
                    Exit Do
                End If

                'タイムアウト検知
                If mCommData.isTimeout = True Then
                    ' Only the response timer ends a wait in which no byte arrives; for example,
                    ' with a 3000 ms timeout a silent device ends here after about 3 s.
                    CommunicationData = E_TERMINAL_RESULT.E_TIMEOUT
                    Exit Do
                End If
            Loop
            'タイムアウトタイマ停止
            mRxTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)

            ' Reply bytes are copied only for a complete, uncancelled receive, so a failed attempt
            ' leaves recvData as it was.
            If (CommunicationData = E_TERMINAL_RESULT.E_NORMAL) And (mCancel = False) Then
                ReDim param.recvData(recvUalue.Count - 1)
                For dataCount As Integer = 0 To recvUalue.Count - 1
                    param.recvData(dataCount) = CType(recvUalue(dataCount), Byte)
                Next

                DebugWrite("[RECV]:")
                DebugDump(param.recvData)
            End If
        Catch ex As Exception
            ' Exceptions, such as writing to a port that is not open, count as E_RUNTIME_ERR and
            ' are retried like other failures.
            CommunicationData = E_TERMINAL_RESULT.E_RUNTIME_ERR
        Finally
            ' Disarming the timer here as well stops it firing into the next attempt when an
            ' exception skipped the earlier Change.
            mRxTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
        End Try
    End Function
#End Region

#Region "各種イベントハンドラ"
    ''' <summary>
    ''' エラー受信
    ''' </summary>
    Private Shared Sub OnErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs)
        Try
            ' Runs on a port event thread, not the communication thread. It records the error kind
            ' and raises isCommError so the receive loop returns that kind.
            Select Case e.EventType
                Case IO.Ports.SerialError.Frame
                    mResult = E_TERMINAL_RESULT.E_FRAMING_ERR
                Case IO.Ports.SerialError.Overrun
                    mResult = E_TERMINAL_RESULT.E_OVERRUN_ERR
                Case IO.Ports.SerialError.RXParity
                    mResult = E_TERMINAL_RESULT.E_PARITY_ERR
                Case IO.Ports.SerialError.RXOver
                    mResult = E_TERMINAL_RESULT.E_RXBUF_FULL
                Case IO.Ports.SerialError.TXFull
                    mResult = E_TERMINAL_RESULT.E_TXBUF_FULL
            End Select
            DebugWriteLine("受信エラー:" & e.EventType.ToString)
            mCommData.isCommError = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 受信データタイムアウト
    ''' </summary>
    ''' <param name="state">Thredingからの引き渡しdデータ</param>
    Private Shared Sub OnReadTimeout(ByVal state As Object)
        Try
            DebugWriteLine("受信タイムアウトエラー")
            ' Runs on a thread-pool thread when the armed timer expires; the receive loop checks
            ' this flag after each byte or read timeout.
            mCommData.isTimeout = True
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "通信トラフィック制御"
    ''' <summary>
    ''' 受信データチェック
    ''' </summary>
    ''' <returns>チェック結果</returns>
    Private Shared Function CheckResponseData(ByRef param As S_COMM_DATA) As E_TERMINAL_RESULT
        Try
            Dim rLen As Integer = param.recvData.Length
            Dim RxIndex As Integer

            'スレーブアドレスのチェック
            If (rLen < 1) OrElse Not (param.recvData(0).Equals(param.sendData(0))) Then
                DebugWriteLine("要求スレーブアドレス不一致")
                Return E_TERMINAL_RESULT.E_UNMATCH_SLAVEADR
            End If

            'オペレーションの規定外エラー
            If (rLen < 2) OrElse (Not (param.recvData(1).Equals(C_FUNC_READ) Or _
                                       param.recvData(1).Equals(C_FUNC_READ_ERR) Or _
                                       param.recvData(1).Equals(C_FUNC_WRITE) Or _
                                       param.recvData(1).Equals(C_FUNC_WRITE_ERR))) Then

                DebugWriteLine("ファンクションコード規定外")
                Return E_TERMINAL_RESULT.E_UNKNOWN_FUNC
            End If

            Dim rcvFunc As Byte = param.recvData(1)

            'ファンクションコードチェック
            If Not ((rcvFunc And (Not C_FUNC_ERRMASK)).Equals(param.sendData(1))) Then
                DebugWriteLine("要求ファンクションコード不一致")
                Return E_TERMINAL_RESULT.E_UNMATCH_FUNC
            End If

            ' NGエラー
            If Not ((rcvFunc And (C_FUNC_ERRMASK)).Equals(CType(0, Byte))) Then
                If (rLen >= 3) Then
                    mErrCode = param.recvData(2)
                    Return E_TERMINAL_RESULT.E_RESERR_UNKNOWN
                End If
            End If

            '応答データ格納開始位置
            Dim sOffset As Integer

            Dim dataLen As Integer

            '     #ファンクションコード単位の処理として古いものを利用
            Select Case rcvFunc

                Case C_FUNC_READ
                    'データ長チェック（データ本体のみのチェック）
                    dataLen = MAKEWORD(param.sendData(4), param.sendData(5))
                    If (rLen < 3) OrElse _
                       (rLen < (CInt(param.recvData(2)) + 3)) Then
                        DebugWriteLine("電文長不一致")
                        Return E_TERMINAL_RESULT.E_UNMATCH_MSGLEN
                    End If
                    ' The data ends after the 3-byte header plus the byte count; for example, byte
                    ' count 4 gives sOffset 7 and a 9-byte frame with the CRC.
                    sOffset = (param.recvData(2) + 3)     '運転・機器状態の応答はデータ長で回答してくる
                    If Not (param.recvData(2).Equals(CType(dataLen * 2, Byte))) Then
                        DebugWriteLine("要求データ長不一致")
                        Return E_TERMINAL_RESULT.E_UNMATCH_DATALEN
                    End If

                ' A write reply echoes the request's register address and count, so bytes 2 to 5
                ' must match and the frame is 8 bytes long.
                Case C_FUNC_WRITE
                    'レジスタアドレスのチェック:書き込みのみ有り
                    If (rLen < 4) OrElse _
                       Not ((param.recvData(2).Equals(param.sendData(2))) And (param.recvData(3).Equals(param.sendData(3)))) Then
                        DebugWriteLine("要求レジスタアドレス不一致")
                        Return E_TERMINAL_RESULT.E_UNMATCH_REGADR
                    End If

                    'レジスタ数のチェック:書き込みのみ有り
                    If (rLen < 6) OrElse _
                       Not ((param.recvData(4).Equals(param.sendData(4))) And (param.recvData(5).Equals(param.sendData(5)))) Then
                        DebugWriteLine("要求レジスタ数不一致")
                        Return E_TERMINAL_RESULT.E_UNMATCH_REGNUMS
                    End If

                    sOffset = 6
                ' Reached only by error replies shorter than 3 bytes, because all other codes were
                ' handled above; such replies always fail the exact-length CRC check below.
                Case Else
                    sOffset = 3
            End Select

            'CRCチェック
            If (rLen.Equals(sOffset + 2) = True) Then
                ' The frame must be exactly sOffset + 2 bytes long; any extra or missing byte, and
                ' any exception in the checks, ends as E_INVALID_CRC. The received CRC sits low
                ' byte first, so its bytes are swapped going into MAKEWORD.
                Dim crc As UShort = MakeCRC16(param.recvData, sOffset)
                Dim recvCrc As UShort = MAKEWORD(param.recvData(sOffset + 1), param.recvData(sOffset + 0))
                If recvCrc.Equals(crc) Then
                    '正常応答
                    Return E_TERMINAL_RESULT.E_NORMAL
                End If
            End If
        Catch ex As Exception
        End Try

        DebugWriteLine("CRCチェック異常")
        Return E_TERMINAL_RESULT.E_INVALID_CRC
    End Function

    ''' <summary>
    ''' コード返還
    ''' </summary>
    ''' <param name="result">処理結果</param>
    ''' <returns>エラーコード</returns>
    Private Shared Function MakeErrCodeString(ByVal result As E_TERMINAL_RESULT) As String
        MakeErrCodeString = ""
        Try
            ' Many results share a code: every validation failure gives Err303 and every line
            ' error gives Err302. A device error passes its own exception code through, so 3 gives
            ' "Err003", and unlisted values such as E_RUNTIME_ERR give Err999.
            Select Case result
                Case E_TERMINAL_RESULT.E_RESERR_UNKNOWN
                    'Err_300:応答エラー(mErrCode)
                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, mErrCode)

                Case E_TERMINAL_RESULT.E_UNKNOWN_FUNC, _
                     E_TERMINAL_RESULT.E_UNMATCH_FUNC, _
                     E_TERMINAL_RESULT.E_UNMATCH_MSGLEN, _
                     E_TERMINAL_RESULT.E_UNMATCH_DATALEN, _
                     E_TERMINAL_RESULT.E_UNMATCH_REGNUMS, _
                     E_TERMINAL_RESULT.E_UNMATCH_SLAVEADR, _
                     E_TERMINAL_RESULT.E_UNMATCH_REGADR, _
                     E_TERMINAL_RESULT.E_INVALID_CRC

                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, 303)

                Case E_TERMINAL_RESULT.E_PORTOPEN_ERR
                    'Err_301:COMポートオープンエラー
                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, 301)

                Case E_TERMINAL_RESULT.E_FRAMING_ERR, _
                     E_TERMINAL_RESULT.E_OVERRUN_ERR, _
                     E_TERMINAL_RESULT.E_PARITY_ERR, _
                     E_TERMINAL_RESULT.E_RXBUF_FULL, _
                     E_TERMINAL_RESULT.E_TXBUF_FULL, _
                     E_TERMINAL_RESULT.E_RETRY_OVER
                    'Err_302:シリアルポート受信エラー
                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, 302)

                Case E_TERMINAL_RESULT.E_TIMEOUT
                    'Err_304:通信タイムアウト
                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, 304)

                Case Else
                    'Err_999:不明なエラー
                    MakeErrCodeString = String.Format(C_RESERR_FORMAT, 999)
            End Select
        Catch ex As Exception
        End Try
    End Function


#End Region

#Region "CRC16関連ヘルパーメソッド"
    ''' <summary>
    ''' CRC計算
    ''' </summary>
    ''' <param name="bytMsg">対象メッセージ</param>
    ''' <param name="intLength">メッセージ長</param>
    ''' <returns>CRC値</returns>
    Private Shared Function MakeCRC16(ByRef bytMsg As Byte(), ByVal intLength As Integer) As UShort
        Try
            ' Starts from 0xFFFF and XORs each byte into the low byte. For each of the 8 bits, the
            ' register then shifts right and is XORed with C_CRC16_FIXVALUE when the dropped bit
            ' was 1. Only the first intLength bytes count, and a length of 0 returns 0xFFFF.
            MakeCRC16 = UInt16.MaxValue

            Dim intMsgCounter As Integer = 0

            While (intLength > 0)
                MakeCRC16 = CType(MakeCRC16 Xor bytMsg(intMsgCounter), UInt16)
                For n As Integer = 1 To C_COMM_DATABITS
                    Dim lowestBit As Integer = MakeCRC16 And 1
                    MakeCRC16 >>= 1
                    If lowestBit = 1 Then
                        MakeCRC16 = CType(MakeCRC16 Xor C_CRC16_FIXVALUE, UInt16)
                    End If
                Next
                intMsgCounter += 1
                intLength -= 1
            End While
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Upper byte of a word, so 0x1234 gives 0x12; LOBYTE gives 0x34.
    ''' </summary>
    Private Shared Function HIBYTE(ByVal src As UShort) As Byte
        Return CType(((src >> &H8) And &HFF), Byte)
    End Function

    Private Shared Function LOBYTE(ByVal src As UShort) As Byte
        Return CType(((src) And &HFF), Byte)
    End Function

#End Region

#Region "Win32API.lib創作"
    ''' <summary>
    ''' Joins two bytes high byte first; for example, 0x12 and 0x34 give 0x1234.
    ''' </summary>
    Private Shared Function MAKEWORD(ByVal hiByte As Byte, ByVal loByte As Byte) As UShort
        MAKEWORD = hiByte
        MAKEWORD <<= &H8
        MAKEWORD = MAKEWORD Or loByte
    End Function

    ''' <summary>
    ''' Joins four bytes most significant first; for example, 12 34 56 78 gives 0x12345678.
    ''' </summary>
    Private Shared Function MAKEDWORD(ByVal hhByte As Byte, ByVal hlByte As Byte, ByVal lhByte As Byte, ByVal llByte As Byte) As UInteger
        MAKEDWORD = hhByte
        MAKEDWORD <<= &H8
        MAKEDWORD = MAKEDWORD Or hlByte
        MAKEDWORD <<= &H8
        MAKEDWORD = MAKEDWORD Or lhByte
        MAKEDWORD <<= &H8
        MAKEDWORD = MAKEDWORD Or llByte
    End Function

#End Region

#Region "デバッグ"
    ''' <summary>
    ''' Writes each byte as two hex digits and starts a new line after every 16 bytes.
    ''' </summary>
    Private Shared Sub DebugDump(ByRef src As Byte())
        For i As Integer = 0 To src.Length - 1
            DebugWrite(src(i).ToString("X2") & " ")
            If (i Mod 16 = 15) Then
                DebugWriteLine("")
            End If
        Next
        DebugWriteLine("")
    End Sub

    Private Shared Sub DebugWrite(ByVal msg As String)
        Try
        Catch ex As Exception

        End Try
    End Sub

    Private Shared Sub DebugWriteLine(ByVal msg As String)
        Try
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
