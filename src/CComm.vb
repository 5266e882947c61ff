' Drives a request/reply protocol with a measuring device over a serial line. It opens and probes
' COM ports, frames each command as STX + command code + data + ETX + two hex checksum digits, and
' reads CRLF-terminated replies. ComCommand is the core round trip: ComSend discards stale input
' and writes the frame, ComReceive polls ReadLine in short slices until a line arrives or time
' runs out, and the nested message classes parse the reply into mRspRslt. CmdDateSet, CmdGetData
' and CmdDataClear build on ComCommand. CmdGetData answers each data reply with ACK or NAK and
' appends the parsed records to gMeasData until an empty data frame arrives. The cancel flag set
' by ComCancel is cleared only when ComOpen opens the port successfully.
Option Explicit On
Imports System.IO.Ports


Public Class CComm
    ' プロトコル
    Public Const COM_STX As Char = ChrW(&H2)
    ''' <summary>
    ''' Standard ASCII framing characters: a command or data frame is wrapped in STX…ETX, and a bare
    ''' ACK or NAK character starts a short acknowledgement reply.
    ''' </summary>
    Public Const COM_ETX As Char = ChrW(&H3)
    Public Const COM_ACK As Char = ChrW(&H6)
    Public Const COM_NAK As Char = ChrW(&H15)
    ' コマンドコード
    Public Const CMD_DATE As String = "1"
    ''' <summary>
    ''' Command codes go into the frame right after STX. Each command class sets one of them in its
    ''' constructor.
    ''' </summary>
    Public Const CMD_GET_DATA As String = "2"
    Public Const CMD_CLEAR As String = "3"
    ' 応答長
    Public Const RSP_LGH_ACK As Integer = 1
    ''' <summary>
    ''' An ACK reply is exactly the ACK character. A NAK reply is the NAK character plus two hex
    ''' digits of the error-code character, so SetRecvMsg rejects any other length as RspErrLgh.
    ''' </summary>
    Public Const RSP_LGH_NAK As Integer = 3
    ' エラーコード
    Public Const NAK_ERR_CMD As String = "1"
    ''' <summary>
    ''' NAK error codes are single characters. CCmdNak sends one as the two hex digits of its
    ''' character code, so "2" goes out as "32".
    ''' </summary>
    Public Const NAK_ERR_CHK_SUM As String = "2"
    ''' <summary>
    ''' Pairs of NAK code and message text. GetErrMsg looks up the text for mErrCode here through
    ''' GetCodLstDat.
    ''' </summary>
    Public Shared NAK_ERR_MSG(,) As Object = { _
        {NAK_ERR_CMD, MSG_ERR_NAK_CMD}, _
        {NAK_ERR_CHK_SUM, MSG_ERR_NAK_SUM}}
    ''' <summary>
    ''' The Win32 Sleep blocks the calling thread for the given milliseconds. The wait loops pair it
    ''' with DoEvents so the UI keeps responding during pauses.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Int32)
    ' 通信ポート
    ' ------------------------------------------------------------
    Private WithEvents mComPort As New CSerialPort
    ' ポート名
    Public PortName As String = "COM1"
    ' ボーレート
    Public BaudRate As Integer = 9600
    ' データビット
    Public DataBits As Integer = 8
    ' パリティービット
    Public Parity As IO.Ports.Parity = IO.Ports.Parity.None
    ' ストップビット
    Public StopBits As IO.Ports.StopBits = IO.Ports.StopBits.One

    ''' <summary>
    ''' Lets the DataReceived handler show its error dialog only once until the flag is cleared
    ''' again.
    ''' </summary>
    Private mDatRcvErrFlg As Boolean
    ''' <summary>
    ''' The serial error type last shown. ErrorReceived shows a dialog only when the type changes.
    ''' ComOpen and ComSend reset it to the enum's default value so that the next error is shown.
    ''' </summary>
    Private mErrRcvTyp As SerialError
    ''' <summary>
    ''' Set by ComCancel and polled by ComCommand and CmdGetData, which then return ComOk early.
    ''' </summary>
    Private mComCancel As Boolean

    ' シリアルポート
    ReadOnly Property ComPort() As CSerialPort
        Get
            ' Returns the same port instance this class uses, so any change a caller makes to it
            ' also affects ComSend and ComReceive.
            Return mComPort
        End Get
    End Property
    ' ポートオープンステータス
    ReadOnly Property IsOpen() As Boolean
        Get
            Return mComPort.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Returns the installed port names in ascending numeric order, rebuilt as "COM" plus the
    ''' number, so COM10 sorts after COM2 rather than before it.
    ''' </summary>
    Public Function GetComPortList() As String()
        Dim comPortName As String
        Dim portNoStr As String = ""

        ' System.IO.Ports.SerialPort.GetPortNames関数の内容のままだと、Comポートを２桁以上搭載した機器の場合
        ' 正しい順番でComポートをつかまえてくれないバグ？があるため、修正しコードをかいていますっ
        Dim portNames() As String = System.IO.Ports.SerialPort.GetPortNames
        Dim port_no() As Integer
        ' Parallel array holding the numeric port number for each name.
        ReDim port_no(portNames.GetUpperBound(0))

        Dim i As Integer
        For i = 0 To portNames.GetUpperBound(0)
            comPortName = portNames(i)
            ' Takes the characters at positions 4 and 5 (1-based): "COM12" gives "1" and then "2",
            ' so 12, while "COM3" gives "3" plus an empty string, so 3. Only one or two digits are
            ' read.
            portNoStr = Mid(comPortName, 4, 1)
            Dim chr2 As String = Mid(comPortName, 5, 1)
            If IsNumeric(chr2) Then
                portNoStr &= chr2
            End If

            ' Val turns the digit string into a number, so "12" becomes 12.
            port_no(i) = CInt(Val(portNoStr))
            If gModeLogCom Then
                gComLog.LogWrite("COM Port-" & i.ToString & "." & portNames(i) _
                             & ":" & port_no(i).ToString)
            End If
        Next

        ' COMポート名昇順に並び替え
        Array.Sort(port_no)
        ' Sorting the numbers and rebuilding the names gives, for example, ["COM10","COM2"] →
        ' [10,2] → [2,10] → ["COM2","COM10"].
        For i = 0 To portNames.GetUpperBound(0)
            portNames(i) = "COM" & port_no(i).ToString
        Next
        Return portNames
    End Function

    ''' <summary>
    ''' Finds the ports that can currently be opened by briefly opening and closing each one on the
    ''' shared port object. If a port was open on entry, it is closed first and reopened by name at
    ''' the end.
    ''' </summary>
    Public Function GetComPortFreeList() As String()
        Dim no, comNo As Integer
        ' 空いているCOMポート名を取得
        ' ---------------------------
        Dim rsltPortNames(-1) As String
        Dim PortNames() As String = GetComPortList()
        Dim portName As String = ""
        Dim tmr As UInteger

        With mComPort
            ' The shared port object must be closed before it can be pointed at another port name.
            ' The name is remembered so the connection can be restored afterwards.
            If .IsOpen Then
                portName = .PortName
                .Close()
                TmrMsStart(tmr)
                ' Waits until the timer value reaches 500, sleeping 100 at a time and pumping
                ' messages, so the driver has time to release the port.
                Do Until TmrMsElapse(tmr) >= 500
                    My.Application.DoEvents()
                    Sleep(100)
                Loop
            End If
        End With

        no = 0
        ' Each probe changes only PortName. Baud rate and the other settings stay as they were on
        ' the shared object.
        For comNo = 0 To PortNames.GetUpperBound(0)
            With mComPort
                ' A port that throws on Open (busy or missing) is skipped silently, so only ports
                ' that opened and closed without error reach the result.
                Try
                    .PortName = PortNames(comNo)
                    .Open()
                    TmrMsStart(tmr)
                    Do Until TmrMsElapse(tmr) >= 500
                        My.Application.DoEvents()
                        Sleep(100)
                    Loop
                    .Close()
                    ' The result array grows by one for each free port. It stays zero-length when
                    ' no port can be opened.
                    ReDim Preserve rsltPortNames(no)
                    rsltPortNames(no) = PortNames(comNo)
                    no = no + 1
                Catch ex As System.Exception
                End Try
                ' Waits after every probe, successful or not, before trying the next port.
                TmrMsStart(tmr)
                Do Until TmrMsElapse(tmr) >= 500
                    My.Application.DoEvents()
                    Sleep(100)
                Loop
            End With
        Next

        ' Restores the port that was open on entry. Only its name is set again; the other settings
        ' are unchanged.
        If portName <> "" Then
            TmrMsStart(tmr)
            Do Until TmrMsElapse(tmr) >= 500
                My.Application.DoEvents()
                Sleep(100)
            Loop
            mComPort.PortName = portName
            mComPort.Open()
        End If
        Return rsltPortNames
    End Function

    ' シリアルポートオープン
    Friend Function ComOpen(ByVal com_setting As typSetting, _
                           Optional ByVal silent As Boolean = False) As Boolean
        ' Copies port name, baud rate and parity from the settings record. DataBits and StopBits
        ' keep their current field values.
        PortName = com_setting.ComPort
        BaudRate = com_setting.ComBaurate
        Parity = com_setting.ComParity
        Return ComOpen(silent)
    End Function
    ''' <summary>
    ''' Applies the public setting fields to the port and opens it. Returns False on failure and
    ''' shows a dialog unless silent is True.
    ''' </summary>
    Public Function ComOpen(Optional ByVal silent As Boolean = False) As Boolean
        Dim rc As Boolean = True
        Try
            With mComPort
                .PortName = PortName
                .BaudRate = BaudRate
                .DataBits = DataBits
                .Parity = Parity
                .StopBits = StopBits
                ' ReadLine gives up after 100 ms. ComReceive counts these 100 ms slices to build
                ' its longer overall timeout.
                .ReadTimeout = 100
                ' WriteLine appends CRLF to every sent frame, and ReadLine splits replies on CRLF.
                .NewLine = vbCrLf
                .Open()
            End With
            ' A successful open clears the error-dialog state and any earlier cancel request.
            mDatRcvErrFlg = False
            mErrRcvTyp = Nothing
            mComCancel = False
        Catch ex As System.TimeoutException
            ' A timeout during open leaves rc True, so the call still reports success. Here the
            ' cancel flag is not cleared.
            mDatRcvErrFlg = False
            mErrRcvTyp = Nothing
        Catch ex As System.Exception
            If silent = False Then
                Dim inner As String = ""
                If ex.InnerException IsNot Nothing Then
                    inner = ex.InnerException.Message
                End If
                MessageBox.Show(MSG_ERR_COM_POT & vbCrLf & ex.Message _
                   & vbCrLf & inner _
                   , My.Application.Info.ProductName _
                   , MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Any other exception reports failure. ComOpenAuto relies on this to move on to the
            ' next port.
            rc = False
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Tries the ports in the ascending order given by GetComPortList and keeps the first one that
    ''' opens. On failure, PortName is left as the last name tried.
    ''' </summary>
    Public Function ComOpenAuto() As Boolean
        ' 自動オープン
        Dim i As Integer
        Dim portNames() As String

        portNames = GetComPortList()
        For i = 0 To portNames.GetUpperBound(0)
            PortName = portNames(i)
            ' Silent mode keeps a dialog from appearing for each port that fails during the scan.
            If ComOpen(True) Then
                Return True
            End If
        Next
        Return False
    End Function

    ' シリアルポートクローズ
    Public Sub ComClose()
        Try
            With mComPort
                ' Buffers are discarded only while the port is open. Close is called either way.
                If .IsOpen Then
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                End If
                ' An IOException while closing is ignored. Any other exception is reported in a
                ' dialog.
                .Close()
            End With
        Catch ex As System.IO.IOException
        Catch ex As System.Exception
            Dim inner As String = ""
            If ex.InnerException IsNot Nothing Then
                inner = ex.InnerException.Message
            End If
            MessageBox.Show(MSG_ERR_COM_POT & vbCrLf & ex.Message _
                   & vbCrLf & inner _
                   , My.Application.Info.ProductName _
                   , MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' キャンセル
    ' -------------------------
    Public Sub ComCancel()
        ' Only raises the flag. Running exchanges notice it at their next check, and a reply
        ' already being read is not interrupted.
        mComCancel = True
    End Sub
    ReadOnly Property IsComCancel() As Boolean
        Get
            Return mComCancel
        End Get
    End Property

    ''' <summary>
    ''' Writes one frame followed by CRLF. Returns ComSendError after showing a dialog when the
    ''' write throws.
    ''' </summary>
    Public Function ComSend(ByVal msg As String) As enmComResult
        Dim rc As enmComResult = CComm.enmComResult.ComOk
        Try
            mDatRcvErrFlg = False
            mErrRcvTyp = Nothing
            ' Dropping unread input first means the next ReadLine returns a reply to this frame,
            ' not a leftover line.
            mComPort.DiscardInBuffer()
            mComPort.WriteLine(msg)
            If gModeLogCom Then
                gComLog.LogWrite("SND:" & msg)
            End If
        Catch ex As System.Exception
            Dim inner As String = ""
            If ex.InnerException IsNot Nothing Then
                inner = ex.InnerException.Message
            End If
            MessageBox.Show(MSG_ERR_COM_POT & vbCrLf & ex.Message _
                   & vbCrLf & inner _
                   , My.Application.Info.ProductName _
                   , MessageBoxButtons.OK, MessageBoxIcon.Error)
            rc = enmComResult.ComSendError
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Reads one CRLF-terminated line into msg. With the 100 ms ReadTimeout and the default tmout
    ''' of 5000, up to 50 empty reads are allowed before ComRecvTmout is returned.
    ''' </summary>
    Public Function ComReceive(ByRef msg As String, _
                               Optional ByVal tmout As Integer = 5000) As enmComResult
        Dim wait_time As Integer
        Dim rc As enmComResult = CComm.enmComResult.ComOk

        Do
            Application.DoEvents()
            ' A closed port returns ComOk with an empty msg. ComCommand treats an empty reply as
            ' the end of the exchange, not as an error.
            If mComPort.IsOpen = False Then
                msg = ""
                Return enmComResult.ComOk
            End If
            Try
                msg = mComPort.ReadLine()
                If gModeLogCom Then
                    gComLog.LogWrite("RCV:" & msg)
                End If
            Catch ex As System.TimeoutException
                ' Only time spent in timed-out reads is counted. Time spent in DoEvents is not
                ' added to wait_time.
                wait_time += mComPort.ReadTimeout
                If wait_time >= tmout Then
                    rc = enmComResult.ComRecvTmout
                    Exit Do
                End If
                ' A timeout below the limit tries ReadLine again. A received line or any other
                ' error falls through to Exit Do below.
                Continue Do
            Catch ex As System.Exception
                ' Unexpected read errors are shown and reported as ComRecvError. ComCommand turns
                ' that into RspErrCom.
                Dim inner As String = ""
                If ex.InnerException IsNot Nothing Then
                    inner = ex.InnerException.Message
                End If
                MessageBox.Show(MSG_ERR_COM_POT & vbCrLf & ex.Message _
                   & vbCrLf & inner _
                   , My.Application.Info.ProductName _
                   , MessageBoxButtons.OK, MessageBoxIcon.Error)
                rc = enmComResult.ComRecvError
            End Try
            Exit Do
        Loop

        Return rc
    End Function

    ''' <summary>
    ''' Each DataReceived event clears the flag. Any dialog from this handler is shown at most once
    ''' while the flag stays set.
    ''' </summary>
    Private Sub mComPort_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles mComPort.DataReceived
        Try
            mDatRcvErrFlg = False
        Catch ex As System.TimeoutException
        Catch ex As System.IO.IOException
        Catch ex As System.Exception
            If mDatRcvErrFlg = False Then
                mDatRcvErrFlg = True
                Dim inner As String = ""
                If ex.InnerException IsNot Nothing Then
                    inner = ex.InnerException.Message
                End If
                MessageBox.Show(MSG_ERR_COM_RCV & vbCrLf & ex.Message _
                               & vbCrLf & inner _
                                , My.Application.Info.ProductName _
                                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub

    Private Sub mComPort_ErrorReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles mComPort.ErrorReceived
        ' A repeat of the same error type is not shown again until mErrRcvTyp is reset by ComOpen
        ' or ComSend.
        If e.EventType <> mErrRcvTyp Then
            mErrRcvTyp = e.EventType
            MessageBox.Show(MSG_ERR_COM_RCV & vbCrLf & e.EventType.ToString _
                           , My.Application.Info.ProductName _
                           , MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ' コマンド処理
    ' ------------
    Public Function ComCommand(ByVal cmd_msg As CComMsg _
                              , ByVal rsp_msg As CComMsg _
                              , Optional ByVal retry_cnt As Integer = 3) As enmComResult
        ' Sends the command and parses the reply into rsp_msg. ComOk is also returned on cancel,
        ' on a closed port and on an empty reply, so callers must check rsp_msg.mRspRslt as well:
        ' it is cleared first, so it is then RspInit and not the result of an earlier reply.
        Dim rsp As String = ""
        ' Holds the result of the last attempt. It is what the method returns after all retries
        ' are used up.
        Dim rsltComRcv As enmComResult

        ' Clearing first makes mRspRslt RspInit, which CmdGetData reads as "no reply, stop" when
        ' ComCommand returns early.
        rsp_msg.Clear()
        ' Runs retry_cnt + 1 attempts: the default 3 gives four sends, and 0 gives exactly one.
        For cnt As Integer = 0 To retry_cnt
            ' 停止
            ' -------
            If mComCancel Then
                Return enmComResult.ComOk
            End If
            ' ポートクローズ
            ' ----------------
            If mComPort.IsOpen = False Then
                Return (enmComResult.ComOk)
            End If
            ' コマンド送信
            ' --------------
            Dim rsltComSnd As enmComResult = ComSend(cmd_msg.GetSendMsg)
            If rsltComSnd <> enmComResult.ComOk Then
                Return rsltComSnd
            End If
            ' コマンド受信
            ' -------------
            rsltComRcv = ComReceive(rsp, 5000)
            ' Reply handling: a valid reply ends the loop, while a NAK or a malformed reply is
            ' recorded and the command is sent again after a pause.
            Select Case rsltComRcv
                Case enmComResult.ComOk
                    ' An empty line comes from a closed port during receive. It ends the exchange
                    ' with ComOk and mRspRslt still RspInit.
                    If rsp = "" Then
                        Return enmComResult.ComOk
                    End If
                    ' ---------------
                    rsp_msg.SetRecvMsg(rsp)
                    ' The reply parsed into rsp_msg stays there, so the caller reads its data or
                    ' error after the loop.
                    If rsp_msg.mRspRslt = CComMsg.enmRspRslt.RspOk Then
                        Exit For
                    ElseIf rsp_msg.mRspRslt = CComMsg.enmRspRslt.RspErrNak Then
                        rsltComRcv = enmComResult.ComRecvNak
                    Else
                        rsltComRcv = enmComResult.ComRecvMsgError
                    End If
                ' After a timeout, mRspRslt becomes RspErrTmout so that GetErrMsg can report it if
                ' this was the last attempt.
                Case enmComResult.ComRecvTmout
                    rsp_msg.mRspRslt = CComMsg.enmRspRslt.RspErrTmout
                    ' A timeout goes straight to the next attempt and skips the 500 ms pause,
                    ' because up to 5 s has already passed inside ComReceive.
                    Continue For
                Case enmComResult.ComRecvError
                    rsp_msg.mRspRslt = CComMsg.enmRspRslt.RspErrCom
            End Select
            ' Pauses 500 ms after a NAK, a bad reply or a receive error before sending again.
            Sleep(500)
            Application.DoEvents()
        Next
        ' Returns the last attempt's result: ComOk with RspOk after a valid reply, or the last
        ' error after the retries run out.
        Return (rsltComRcv)
    End Function

    ' 日付設定
    ' --------
    Public Function CmdDateSet(ByVal dte As Date _
                                     , Optional ByRef err_msg As String = "") As enmComResult
        ' Sends the date-set command with up to three resends. err_msg is filled from the final
        ' reply state, and is empty only for RspOk.
        Dim setDateCmd As New CCmdDateSet
        Dim rspMsg As New CComMsg

        ' コマンド
        ' --------
        setDateCmd.DataItem = dte
        ' Any reply that parses without error counts as success, including a bare ACK. The payload
        ' is not checked further.
        Dim rslt As enmComResult = ComCommand(setDateCmd, rspMsg, 3)
        err_msg = rspMsg.GetErrMsg
        Return rslt
    End Function

    ' 取込みデータ要求
    ' ----------------
    Public Function CmdGetData(Optional ByRef err_msg As String = "") As enmComResult
        ' Fetches stored measurements record block by record block. Each block goes into gMeasData
        ' and is acknowledged until the device sends an empty data frame.
        Dim cmdAck As CCmdAck
        Dim cmdNak As CCmdNak
        ' Only the command code is sent, with no data, so the frame is STX "2" ETX plus checksum
        ' "37" (2+50+3 = 55 = &H37).
        Dim getDataCmd As New CCmdGetData()
        Dim sndMsg As CComMsg = Nothing
        ' A single response object is reused for every reply. ComCommand clears it before each
        ' exchange, so it always holds the latest reply.
        Dim rspMsg As New CRspGetData()
        Dim rslt As enmComResult

        ' 最初のコマンド送信
        '   応答がない時は、無応答と判断しエラー
        ' -------------------------------------
        Dim rtry As Integer = 0
        ' First request: up to four single-attempt exchanges. Both a good reply and a malformed
        ' reply end the loop, because the data loop below answers a malformed reply with NAK.
        While True
            rslt = ComCommand(getDataCmd, rspMsg, 0)
            Select Case rslt
                Case enmComResult.ComOk, enmComResult.ComRecvMsgError
                    Exit While
            End Select
            rtry = rtry + 1
            ' The fourth failure makes rtry 4, which ends the loop. The check that follows then
            ' returns that failure with its error text.
            If rtry > 3 Then
                Exit While
            End If
        End While
        If rtry > 3 Then
            err_msg = rspMsg.GetErrMsg
            Return rslt
        End If

        ' 送信メッセージ作成
        ' ------------------
        sndMsg = Nothing
        ' The ACK and NAK objects are created once and reused. sndMsg points at whichever one
        ' should answer the current reply.
        cmdAck = New CCmdAck
        cmdNak = New CCmdNak

        ' データ継続コマンド
        ' ------------------
        Dim idx As Integer = 1
        ' rtry now counts resends after a timeout or received NAK, and retry_nak counts the NAKs
        ' sent without a good record in between.
        rtry = 0        ' エラーカウンタリセット
        Dim retry_nak As Integer = 0
        While True
            ' A cancel stops the transfer between replies without sending ACK or NAK. Rows already
            ' added stay in gMeasData.
            If mComCancel Then
                Return enmComResult.ComOk
            End If
            Select Case rslt
                Case enmComResult.ComOk, enmComResult.ComRecvMsgError
                    ' mRspRslt says whether the last reply parsed. Together with mRspCode it
                    ' decides between ACK, NAK and finishing.
                    Select Case rspMsg.mRspRslt
                        ' No reply was parsed: cancel, closed port or empty line inside
                        ' ComCommand. The method ends quietly as success.
                        Case CComMsg.enmRspRslt.RspInit
                            err_msg = ""
                            Return enmComResult.ComOk
                        Case CComMsg.enmRspRslt.RspOk
                            ' Only an STX data frame carries records. An ACK or NAK reply parsed
                            ' as RspOk falls to the NAK branch below.
                            If rspMsg.mRspCode = COM_STX Then
                                ' An empty data frame, for example STX ETX "05" (checksum 2+3 =
                                ' 5), marks the end. It gets a final ACK without waiting for a
                                ' reply.
                                If rspMsg.mData = "" Then
                                    ComSend(cmdAck.GetSendMsg)
                                    Exit While  ' 通信終了
                                End If
                                ' A good data frame resets the timeout/NAK resend counter.
                                rtry = 0
                                Dim rslt_get As Boolean
                                ' idx carries the next record number across replies. GetMeasData
                                ' advances it by the number of rows added.
                                rslt_get = rspMsg.GetMeasData(gMeasData, idx)
                                If rslt_get Then
                                    retry_nak = 0
                                    sndMsg = cmdAck
                                Else
                                    ' The block was received intact, but a field was not hex. The
                                    ' device is asked to resend with the command-error NAK code.
                                    rspMsg.mRspRslt = CComMsg.enmRspRslt.RspErrFmt
                                    cmdNak.mErrCode = NAK_ERR_CMD
                                    sndMsg = cmdNak
                                End If
                            Else
                                ' ここで来るとまずい⇒応答データをデータと誤認
                                rspMsg.mRspRslt = CComMsg.enmRspRslt.RspErrFmt
                                ' Uses NAK code "1", sent as "31".
                                cmdNak.mErrCode = NAK_ERR_CMD
                                sndMsg = cmdNak
                            End If
                        ' A checksum mismatch is answered with NAK code "2", which goes out as NAK
                        ' "32".
                        Case CComMsg.enmRspRslt.RspErrChkSum
                            cmdNak.mErrCode = NAK_ERR_CHK_SUM
                            sndMsg = cmdNak
                        ' Length errors and other parse failures are answered with the
                        ' command-error NAK code.
                        Case Else
                            cmdNak.mErrCode = NAK_ERR_CMD
                            sndMsg = cmdNak
                    End Select
                ' After a timeout or a received NAK, sndMsg is unchanged, so the same ACK or NAK
                ' is sent again, up to three more times.
                Case enmComResult.ComRecvTmout, enmComResult.ComRecvNak
                    If rtry >= 3 Then
                        Exit While
                    End If
                    rtry += 1
            ' Send errors, receive errors and exceeded retries end the transfer with that result.
            Case enmComResult.ComSendError, enmComResult.ComMesRetryOver, _
                enmComResult.ComRecvError
                    Exit While
                Case Else
                    Exit While
            End Select
            ' More than three NAKs sent in a row, counting resends after a timeout, give up with
            ' ComMesRetryOver. A successfully parsed block resets the count.
            If sndMsg Is cmdNak Then
                If retry_nak >= 3 Then
                    rslt = enmComResult.ComMesRetryOver
                    Exit While
                End If
                retry_nak += 1
            End If

            ' Each answer is a single-attempt exchange. Its reply (the next block, a NAK or
            ' nothing) drives the next pass of the loop.
            rslt = ComCommand(sndMsg, rspMsg, 0)
        End While
        ' err_msg reflects the last reply state. It is empty when that reply was RspOk, as after
        ' the end-of-data frame.
        err_msg = rspMsg.GetErrMsg
        Return rslt
    End Function

    ' データクリア
    ' ------------
    Public Function CmdDataClear(Optional ByRef err_msg As String = "") As enmComResult
        ' Sends the data-clear command with up to three resends and returns the same result and
        ' error text as CmdDateSet.
        Dim clearDataCmd As New CCmdDataClear
        Dim rspMsg As New CComMsg

        Dim rslt As enmComResult = ComCommand(clearDataCmd, rspMsg, 3)
        err_msg = rspMsg.GetErrMsg
        Return rslt
    End Function

    ' 通信処理結果
    ' ------------
    Public Enum enmComResult
        ''' <summary>
        ''' Values from 10 upward are receive-side results. ComOk and ComSendError are 0 and 1.
        ''' </summary>
        ComOk
        ComSendError                    ' =1
        ComRecvTmout = 10               ' =10
        ComRecvMsgError                 ' =11
        ComRecvNak                      ' =12
        ComRecvError                    ' =13
        ComMesRetryOver                 ' = 14
    End Enum

    ' 通信メッセージ基本クラス
    ' ========================
    Public Class CComMsg
        ''' <summary>
        ''' Payload fields shared by commands and replies. A command fills mCmdCode and mData;
        ''' SetRecvMsg fills the others from a reply.
        ''' </summary>
        Public mCmdCode As String
        Public mData As String
        ''' <summary>
        ''' RspInit means nothing has been parsed since the last Clear. CmdGetData treats it as the
        ''' end of the exchange.
        ''' </summary>
        Public mRspRslt As CComMsg.enmRspRslt = CComMsg.enmRspRslt.RspInit
        ''' <summary>
        ''' First character of the last reply: STX, ACK or NAK. CmdGetData checks it to tell data
        ''' frames from acknowledgements.
        ''' </summary>
        Public mRspCode As Char
        ''' <summary>
        ''' A single character for a NAK. CCmdNak reads it with Asc, so it must not be empty when
        ''' sent.
        ''' </summary>
        Public mErrCode As String      ' エラーコード
        Public mErrComMsg As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns every field to its empty state. ComCommand calls this before each exchange, so
        ''' no result from an earlier reply remains.
        ''' </summary>
        Public Sub Clear()
            mCmdCode = ""
            mData = ""
            mRspRslt = CComMsg.enmRspRslt.RspInit
            mRspCode = Nothing
            mErrCode = ""
            mErrComMsg = ""
        End Sub

        ''' <summary>
        ''' Copies every field, including the parse result.
        ''' </summary>
        Public Sub Copy(ByVal src As CComMsg)
            mCmdCode = src.mCmdCode
            mData = src.mData
            mRspRslt = src.mRspRslt
            mRspCode = src.mRspCode
            mErrCode = src.mErrCode
            mErrComMsg = src.mErrComMsg
        End Sub

        ''' <summary>
        ''' Copies only the payload and leaves codes and results unchanged.
        ''' </summary>
        Public Sub DataCopy(ByVal src As CComMsg)
            mData = src.mData
        End Sub

        ''' <summary>
        ''' Builds STX + code + data + ETX and appends the checksum as two uppercase hex digits. For
        ''' code "3" with no data: 2+51+3 = 56 = &amp;H38, so the frame ends in "38".
        ''' </summary>
        Public Overridable Function GetSendMsg() As String
            Dim msg As String
            Dim sum As Integer

            msg = COM_STX & mCmdCode & mData & COM_ETX
            ' The checksum covers the whole frame from STX through ETX, the same span SetRecvMsg
            ' checks on replies.
            sum = CalChkSum(msg, Len(msg))
            msg = msg & sum.ToString("X2")

            Return (msg)
        End Function

        ''' <summary>
        ''' Parses one received line. msg must not be empty, because its first character selects the
        ''' frame type; ComCommand returns before calling this for an empty line.
        ''' </summary>
        Public Sub SetRecvMsg(ByVal msg As String)
            mRspCode = CChar(msg.Substring(0, 1))
            Select Case mRspCode
                Case CComm.COM_STX
                    Dim etx As Integer
                    Dim sumOfCall, sumOfRecv As Integer

                    ' The first ETX ends the payload. Everything after it is read as the hex
                    ' checksum.
                    etx = msg.IndexOf(CComm.COM_ETX)
                    If etx < 0 Then     ' ETXなし
                        mRspRslt = CComm.CComMsg.enmRspRslt.RspErrFmt
                        Return
                    End If
                    ' The payload is the text between STX and ETX. For STX "AB" ETX it is "AB",
                    ' from index 1 with length etx - 1.
                    mData = msg.Substring(1, etx - 1)
                    ' Val with "&h" reads the trailing hex digits, so "0F" gives 15.
                    sumOfRecv = CInt(Val("&h" & msg.Substring(etx + 1)))
                    ' Sums characters 0 through etx, i.e. STX, payload and ETX. This matches how
                    ' GetSendMsg builds the checksum.
                    sumOfCall = CalChkSum(msg, etx + 1)
                    If sumOfRecv <> sumOfCall Then
                        mRspRslt = CComm.CComMsg.enmRspRslt.RspErrChkSum
                        Return
                    End If
                    ' 応答データチェック
                    ' ------------------
                    mRspRslt = CheckRcvMsg(mData)
                    If mRspRslt <> CComm.CComMsg.enmRspRslt.RspOk Then
                        Return
                    End If

                ' A valid one-character ACK falls through to the end of the Select and becomes
                ' RspOk.
                Case CComm.COM_ACK
                    ' ACK
                    ' ---
                    '  1 バイト固定
                    ' ------------
                    If Len(msg) <> RSP_LGH_ACK Then
                        ' An ACK reply with extra characters is rejected as RspErrLgh.
                        mRspRslt = CComm.CComMsg.enmRspRslt.RspErrLgh
                        Return
                    End If
                    ' An ACK carries no payload, so the payload fields are emptied.
                    mCmdCode = ""
                    mData = ""
                    mErrCode = ""

                ' A NAK reply is a failure even when well formed. It sets RspErrNak and returns
                ' before reaching RspOk.
                Case CComm.COM_NAK
                    ' NAK
                    ' ---
                    '  3 バイト固定
                    ' ------------
                    If Len(msg) <> RSP_LGH_NAK Then
                        ' A NAK reply that is not exactly 3 characters is rejected as RspErrLgh.
                        mRspRslt = CComm.CComMsg.enmRspRslt.RspErrLgh
                        Return
                    End If
                    mCmdCode = ""
                    mData = ""
                    ' Two hex digits become the error character: "32" → &H32 = 50 → "2", which is
                    ' NAK_ERR_CHK_SUM.
                    mErrCode = Chr(CInt(Val("&h" & msg.Substring(1, 2))))
                    mRspRslt = CComm.CComMsg.enmRspRslt.RspErrNak
                    Return

                ' Any other first character is an unknown frame and counts as a format error.
                Case Else
                    ' 未知の応答
                    mRspRslt = CComm.CComMsg.enmRspRslt.RspErrFmt
                    Return
            End Select
            ' Reached only by a valid STX frame or a valid ACK.
            mRspRslt = CComm.CComMsg.enmRspRslt.RspOk
        End Sub

        ''' <summary>
        ''' Adds the character codes of the first lgh characters and keeps the low 8 bits. A total
        ''' of &amp;H1F5 becomes &amp;HF5, so the result is always 0–255.
        ''' </summary>
        Private Function CalChkSum(ByVal msg As String, ByVal lgh As Integer) As Integer
            Dim sum As Integer = 0

            For i As Integer = 0 To lgh - 1
                sum = sum + Asc(msg.Substring(i, 1))
            Next
            ' Masking keeps the value within the two hex digits carried in a frame.
            sum = sum And &HFFI
            Return sum
        End Function

        ''' <summary>
        ''' The base class accepts any payload. Subclasses override this to check reply-specific
        ''' layout.
        ''' </summary>
        Protected Overridable Function CheckRcvMsg(ByVal msg As String) As enmRspRslt
            Return enmRspRslt.RspOk
        End Function

        ' メッセージ応答結果
        ' ---------------------
        Public Enum enmRspRslt
            ''' <summary>
            ''' RspInit is the value set by Clear. It means no reply has been parsed yet.
            ''' </summary>
            RspInit
            RspOk                       ' = 1     応答データ正常
            RspErrFmt                   ' = 2     応答フォーマットエラー
            RspErrChkSum                ' = 3     応答CHK-SUMエラー
            RspErrLgh                   ' = 4     応答データ長不一致
            RspErrNak                   ' = 5     NAK
            RspErrCom                   ' = 6     通信エラー
            RspErrTmout                 ' = 7     応答タイムアウト
        End Enum

        ''' <summary>
        ''' Maps the parse result to user text. RspOk gives an empty string, and RspInit falls
        ''' through to the general error message.
        ''' </summary>
        Public Function GetErrMsg() As String
            Dim msg As String
            Select Case mRspRslt
                Case enmRspRslt.RspOk
                    msg = ""
                Case enmRspRslt.RspErrChkSum
                    msg = MSG_ERR_COM_SUM
                Case enmRspRslt.RspErrLgh
                    msg = MSG_ERR_COM_LGH
                Case enmRspRslt.RspErrFmt
                    msg = MSG_ERR_COM_FMT
                Case enmRspRslt.RspErrNak
                    ' A NAK message shows the raw code, then the text from NAK_ERR_MSG for that
                    ' code.
                    msg = MSG_ERR_COM_NAK & mErrCode & "."
                    msg &= GetCodLstDat(NAK_ERR_MSG, mErrCode)
                Case enmRspRslt.RspErrTmout
                    msg = MSG_ERR_COM_TMO
                Case enmRspRslt.RspErrCom
                    ' mErrComMsg is only reset by Clear in this class, so it is usually empty
                    ' here.
                    msg = MSG_ERR_COM_RCV & " [" & mErrComMsg & "]"
                Case Else
                    msg = MSG_ERR_COM_OTH
            End Select
            Return msg
        End Function
    End Class
    '===================
    Public Class CCmdAck
        Inherits CComMsg

        ''' <summary>
        ''' An ACK is sent as the single ACK character, with no frame or checksum. ComSend still
        ''' appends CRLF.
        ''' </summary>
        Public Overrides Function GetSendMsg() As String
            Dim msg As String

            msg = COM_ACK

            Return (msg)
        End Function

    End Class
    '===================
    Public Class CCmdNak
        Inherits CComMsg

        Public Overrides Function GetSendMsg() As String
            Dim msg As String
            Dim codeStr As String

            ' Sends the error character as two hex digits of its code, so "1" becomes "31". Asc
            ' raises an error if mErrCode is empty.
            codeStr = Asc(mErrCode).ToString("X2")

            ' Three characters in total, the same layout that SetRecvMsg expects from a device
            ' NAK.
            msg = COM_NAK & codeStr

            Return (msg)
        End Function
    End Class
    '========================
    '  日付設定
    '  --------
    Public Class CCmdDateSet
        Inherits CComMsg

        ''' <summary>
        ''' Sets the date command code. The payload is set through DataItem.
        ''' </summary>
        Public Sub New()
            mCmdCode = CMD_DATE
        End Sub

        ''' <summary>
        ''' The payload holds six two-character fields: year mod 100, month, day, hour, minute and
        ''' second.
        ''' </summary>
        Public Property DataItem() As Date
            Get
                Dim s As String
                ' Each pair is read as hex, so "1A" becomes 26. mData must hold at least 12
                ' characters.
                s = Convert.ToInt32(mData.Substring(0, 2), 16).ToString
                s = s & "/" & Convert.ToInt32(mData.Substring(2, 2), 16).ToString
                s = s & "/" & Convert.ToInt32(mData.Substring(4, 2), 16).ToString
                s = s & " " & Convert.ToInt32(mData.Substring(6, 2), 16).ToString
                s = s & ":" & Convert.ToInt32(mData.Substring(8, 2), 16).ToString
                s = s & ":" & Convert.ToInt32(mData.Substring(10, 2), 16).ToString
                ' A string that does not form a valid date returns Nothing, which is Date's
                ' default value.
                If Not IsDate(s) Then
                    Return Nothing
                End If
                Return CDate(s)
            End Get
            Set(ByVal val As Date)
                Dim s As String
                ' Only the last two digits of the year are sent. Each field is written by FmtHex
                ' with width 2.
                s = FmtHex(val.Year Mod 100, 2)
                s = s & FmtHex(val.Month, 2)
                s = s & FmtHex(val.Day, 2)
                s = s & FmtHex(val.Hour, 2)
                s = s & FmtHex(val.Minute, 2)
                s = s & FmtHex(val.Second, 2)
                ' Fields are joined in the same order the getter reads them back.
                mData = s
            End Set
        End Property
    End Class
    '=============================
    '  データ要求コマンド
    '  ------------------
    Public Class CCmdGetData
        Inherits CComMsg

        ''' <summary>
        ''' Sets the get-data command code. No payload is sent.
        ''' </summary>
        Public Sub New()
            mCmdCode = CMD_GET_DATA
        End Sub

    End Class
    ''' <summary>
    ''' Parses one data reply into measurement rows. Each record is 32 hex characters (16 bytes):
    ''' result (1), number (2), date (3), time (2) and eight readings (1 each).
    ''' </summary>
    Public Class CRspGetData
        Inherits CComMsg

        ' 各計測項目レングス
        Public Const MES_ITM_MSG_LGH As Integer = 32
        ' 計測値のフィールドインデックス
        ' ------------------------------
        Private mFLD_IDX_MES_VAL As CMeasData.enmField() = { _
                                                        CMeasData.enmField.dblAbsRgtFrt, _
                                                        CMeasData.enmField.dblAbsRgtAft, _
                                                        CMeasData.enmField.dblAbsLftFrt, _
                                                        CMeasData.enmField.dblAbsLftAft, _
                                                        CMeasData.enmField.dblDifRgtFrt, _
                                                        CMeasData.enmField.dblDifRgtAft, _
                                                        CMeasData.enmField.dblDifLftFrt, _
                                                        CMeasData.enmField.dblDifLftAft}
        ''' <summary>
        ''' The command code is set as for the request. Reply parsing does not use it.
        ''' </summary>
        Public Sub New()
            mCmdCode = CMD_GET_DATA
        End Sub

        ''' <summary>
        ''' A payload that is not a whole number of 32-character records fails as RspErrLgh. An
        ''' empty payload passes, since 0 Mod 32 is 0.
        ''' </summary>
        Protected Overrides Function CheckRcvMsg(ByVal msg As String) As enmRspRslt
            ' メッセージ長チェック
            ' --------------------
            If msg.Length Mod MES_ITM_MSG_LGH <> 0 Then
                ' For example, a 40-character payload gives 40 Mod 32 = 8, so the reply is
                ' rejected.
                Return enmRspRslt.RspErrLgh
            End If
            Return enmRspRslt.RspOk
        End Function

        ' 応答メッセージから計測データをDBにストア
        ' ----------------------------------------
        Public Function GetMeasData(ByVal mes_dat As CMeasData, _
                                    ByRef dat_no As Integer) As Boolean
            ' Converts every record in mData into a new row of mes_dat.MeasData. Rows are added
            ' only when every record parses.
            Dim insRow As DataRow
            Dim insDataSet As DataRow() = Nothing
            Dim idx As Integer = 0
            Dim i As Integer

            ' Steps through the payload one record at a time: 64 characters give starts 0 and 32.
            For pos As Integer = 0 To mData.Length - 1 Step MES_ITM_MSG_LGH
                ' NewRow builds rows that are not yet in the table. A failure part-way through
                ' adds none of this reply's records.
                insRow = mes_dat.MeasData.NewRow
                ' Each record is numbered dat_no + idx, so records keep consecutive numbers across
                ' replies.
                If GetMeasDataItem(mData, pos, dat_no + idx, insRow) = False Then
                    Return False
                End If
                ' Parsed rows are held here until the whole block has been read.
                ReDim Preserve insDataSet(idx)
                insDataSet(idx) = insRow
                idx = idx + 1
            Next

            ' All rows of the block are added only after every record has parsed.
            For i = 0 To idx - 1
                mes_dat.MeasData.Rows.Add(insDataSet(i))
            Next
            ' Advances the caller's counter: starting at 1, a two-record block adds rows 1 and 2
            ' and leaves dat_no at 3.
            dat_no += idx
            Return True
        End Function

        ''' <summary>
        ''' Reads one 32-character record starting at itm_pos into dat_row. Returns False at the
        ''' first field that is not valid hex.
        ''' </summary>
        Public Function GetMeasDataItem(ByVal rcv_dat As String, _
                                   ByVal itm_pos As Integer, _
                                   ByVal dat_no As Integer, _
                                   ByVal dat_row As DataRow) As Boolean
            Dim temp As String
            Dim ival As Integer

            ' 第１計測値
            ' ----------------
            Dim pos As Integer = itm_pos
            ' Each field is two hex characters. The "&h" prefix lets IsNumeric and Val read them
            ' as a hex number.
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ' The first byte is the result code. It later decides whether strResult shows the OK
            ' or NG text.
            dat_row(CMeasData.enmField.intResult) = Val(temp)
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ' The next two bytes form a 16-bit number, high byte first.
            ival = CInt(Val(temp))
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ' For example, "01" and "2C" give 1*256 + 44 = 300.
            ival = CInt(ival * 256 + Val(temp))
            dat_row(CMeasData.enmField.intCowNo) = ival
            ' 日付
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ' The year byte is an offset from 2000.
            ival = CInt(Val(temp))
            ' The date text is the year, then month and day as two-digit decimals separated by
            ' "/". Month "0C" becomes "12".
            Dim strVal As String = (ival + 2000).ToString
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ival = CInt(Val(temp))
            ' ToString("00") pads single-digit values, so 5 becomes "05".
            strVal = strVal & "/" & ival.ToString("00")
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ival = CInt(Val(temp))
            strVal = strVal & "/" & ival.ToString("00")
            ' The record carries only hour and minute, with no seconds.
            dat_row(CMeasData.enmField.strDate) = strVal
            ' 時間
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ' The hour is the first time byte, written as two decimal digits.
            ival = CInt(Val(temp))
            strVal = ival.ToString("00")
            temp = "&h" & rcv_dat.Substring(pos, 2)
            If Not IsNumeric(temp) Then
                Return False
            End If
            pos += 2
            ival = CInt(Val(temp))
            strVal = strVal & ":" & ival.ToString("00")
            ' The time is stored as "hh:mm" text.
            dat_row(CMeasData.enmField.strTime) = strVal

            ' 各計測値
            For i As Integer = 0 To mFLD_IDX_MES_VAL.GetUpperBound(0)
                ' The eight remaining bytes fill the reading fields in the order of
                ' mFLD_IDX_MES_VAL.
                temp = "&h" & rcv_dat.Substring(pos, 2)
                If Not IsNumeric(temp) Then
                    Return False
                End If
                pos += 2
                ' Readings are sent in tenths: "7B" = 123 gives 12.3.
                dat_row(mFLD_IDX_MES_VAL(i)) = Val(temp) / 10
            Next
            ' The row number comes from the caller, not from the record itself.
            dat_row(CMeasData.enmField.intNo) = dat_no

            ' A result byte of 0 shows the OK text. Any other value shows the NG text.
            If dat_row(CMeasData.enmField.intResult) = 0 Then
                temp = MSG_RESULT_OK
            Else
                temp = MSG_RESULT_NG
            End If
            ' The text form of the result is stored next to the numeric code.
            dat_row(CMeasData.enmField.strResult) = temp

            Return (True)
        End Function

    End Class
    '=======================
    '  データクリアコマンド
    '  --------------------
    Public Class CCmdDataClear
        Inherits CComMsg

        ''' <summary>
        ''' Sets the data-clear command code. No payload is sent.
        ''' </summary>
        Public Sub New()
            mCmdCode = CMD_CLEAR
        End Sub
    End Class

End Class
