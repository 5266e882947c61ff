''' <summary>
''' Frames from the unit, parsed by CComm's own message classes.
''' </summary>
Public Class FrameTests

    ' A frame as the unit sends it: STX, data, ETX and the checksum, as CComMsg builds it.
    Friend Shared Function UnitFrame(ByVal data As String) As String
        ' An empty command code leaves only the data between STX and ETX, and GetSendMsg adds the
        ' checksum that the receiving side checks.
        Dim msg As New CComm.CComMsg
        msg.mCmdCode = ""
        msg.mData = data
        Return msg.GetSendMsg()
    End Function

    <Fact>
    Public Sub GetMeasData_FillsRowsFromTwoReadings()
        Dim rsp As New CComm.CRspGetData
        Dim mes As New CMeasData
        Dim dat_no As Integer = 1

        ' Two 32-character blocks in one frame; going by the assertions, the first holds status
        ' 00, cow 012C (300), date and time bytes, and eight value bytes read as tenths, so 7B
        ' gives 12.3 and FF gives 25.5.
        rsp.SetRecvMsg(UnitFrame("00012C180C1F173B7B000102030405FF" & "010002180101000000000000000000FA"))
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspOk, rsp.mRspRslt)
        ' GetMeasData numbers the rows from dat_no and advances it, so starting at 1 the two rows
        ' get 1 and 2 and dat_no ends at 3.
        Assert.True(rsp.GetMeasData(mes, dat_no))

        Assert.Equal(3, dat_no)
        Assert.Equal(2, mes.DataCount)
        Dim row As DataRow = mes.MeasData.Rows(0)
        Assert.Equal(0, row(CMeasData.enmField.intResult))
        Assert.Equal(300, row(CMeasData.enmField.intCowNo))
        Assert.Equal("2024/12/31", row(CMeasData.enmField.strDate))
        Assert.Equal("23:59", row(CMeasData.enmField.strTime))
        Assert.Equal(New Double() {12.3, 0, 0.1, 0.2, 0.3, 0.4, 0.5, 25.5}, _
                     Enumerable.Range(CMeasData.enmField.dblAbsRgtFrt, 8).Select(Function(i) CDbl(row(i))).ToArray())
        Assert.Equal(1, row(CMeasData.enmField.intNo))
        Assert.Equal("OK", row(CMeasData.enmField.strResult))
        row = mes.MeasData.Rows(1)
        ' A status byte of 01 sets intResult to 1 and the text result to NG, where 00 gives OK.
        Assert.Equal(1, row(CMeasData.enmField.intResult))
        Assert.Equal(2, row(CMeasData.enmField.intNo))
        Assert.Equal("NG", row(CMeasData.enmField.strResult))
    End Sub

    <Fact>
    Public Sub SetRecvMsg_RejectsBadFrames()
        Dim rsp As New CComm.CRspGetData
        Dim frame As String = UnitFrame(New String("0"c, 32))

        ' Only the two checksum characters are replaced, so the length and framing stay valid and
        ' only the checksum check fails.
        rsp.SetRecvMsg(frame.Substring(0, frame.Length - 2) & "00")
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspErrChkSum, rsp.mRspRslt)
        Assert.Equal("Check-sum error", rsp.GetErrMsg())

        ' Thirty characters of data instead of a whole 32-character block is a length error.
        rsp.SetRecvMsg(UnitFrame(New String("0"c, 30)))
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspErrLgh, rsp.mRspRslt)
        Assert.Equal("Message length error", rsp.GetErrMsg())

        ' A NAK carries two characters that name the error, and GetErrMsg turns them into text; a
        ' NAK with only one character is too short, which gives the length error below.
        rsp.SetRecvMsg(CComm.COM_NAK & "31")
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspErrNak, rsp.mRspRslt)
        Assert.Equal("Error reply : 1.Command error", rsp.GetErrMsg())

        rsp.SetRecvMsg(CComm.COM_NAK & "3")
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspErrLgh, rsp.mRspRslt)
    End Sub

    <Fact>
    Public Sub GetMeasData_RejectsBlockWithBadHexAndAddsNothing()
        Dim rsp As New CComm.CRspGetData
        Dim mes As New CMeasData
        Dim dat_no As Integer = 1

        ' The second block has XX where hex is expected; although the first block is valid, no row
        ' is kept and dat_no stays at 1.
        rsp.SetRecvMsg(UnitFrame(New String("0"c, 32) & "00" & "XX" & New String("0"c, 28)))
        Assert.Equal(CComm.CComMsg.enmRspRslt.RspOk, rsp.mRspRslt)
        Assert.False(rsp.GetMeasData(mes, dat_no))
        Assert.Equal(0, mes.DataCount)
        Assert.Equal(1, dat_no)
    End Sub

End Class
