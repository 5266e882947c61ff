''' <summary>
''' CComm over its own CSerialPort against the unit's stand-in (stubs/milkunit, found through the
''' MILKUNIT variable) on a pseudo-terminal.
''' </summary>
Public Class UnitTests
    Inherits TempFolder

    Private ReadOnly mUnit As Process

    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Function PtyRead Lib "libc" Alias "read" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function PtyWrite Lib "libc" Alias "write" (ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function PtyClose Lib "libc" Alias "close" (ByVal fd As Integer) As Integer

    Public Sub New()
        ' Six readings, two frames: status 00 for the odd numbers, 01 for the even ones.
        Dim readings As New List(Of String)
        For n As Integer = 1 To 6
            ' Each line is the status, the reading number as four hex digits, then fixed date and
            ' value bytes; n=1 gives status 00 (OK), n=2 gives 01 (NG), and the number also fills
            ' the cow number.
            readings.Add((1 - n Mod 2).ToString("X2") & n.ToString("X4") & "1A0C10091E" & "7B7C7D7E05060708")
        Next
        IO.File.WriteAllLines(IO.Path.Combine(mDir, "readings.txt"), readings)

        Dim psi As New ProcessStartInfo(Environment.GetEnvironmentVariable("MILKUNIT"), "COM1 readings.txt")
        psi.WorkingDirectory = mDir
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        mUnit = Process.Start(psi)
        Assert.EndsWith("6 readings", mUnit.StandardOutput.ReadLine())

        ' The port is the COM1 path inside the temp folder.
        gSetting.ComPort = IO.Path.Combine(mDir, "COM1")
        gSetting.ComBaurate = INI_COM_BAURATE
        gSetting.ComParity = INI_COM_PARITY
        ' CmdGetData fills gMeasData, so a new one keeps out rows from earlier tests.
        gMeasData = New CMeasData
        gComm = New CComm
        Assert.True(gComm.ComOpen(gSetting, True))
    End Sub

    Public Overrides Sub Dispose()
        gComm.ComClose()
        gModeLogCom = False
        mUnit.Kill()
        mUnit.WaitForExit()
        MyBase.Dispose()
    End Sub

    ' The next line that the stand-in printed and that starts with head.
    Private Function UnitPrinted(ByVal head As String) As String
        Dim line As String
        Do
            line = mUnit.StandardOutput.ReadLine()
        Loop Until line Is Nothing OrElse line.StartsWith(head)
        Return line
    End Function

    <Fact>
    Public Sub CmdGetData_DownloadsEveryReading()
        Dim err_msg As String = Nothing

        Assert.Equal(CComm.enmComResult.ComOk, gComm.CmdGetData(err_msg))

        Assert.Equal("", err_msg)
        ' Six readings sent over two frames must arrive in order as rows 1 to 6, with OK and NG
        ' alternating.
        Assert.Equal(New Integer() {1, 2, 3, 4, 5, 6}, _
                     gMeasData.MeasData.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(CMeasData.enmField.intNo))).ToArray())
        Assert.Equal(New String() {"OK", "NG", "OK", "NG", "OK", "NG"}, _
                     gMeasData.MeasData.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(CMeasData.enmField.strResult))).ToArray())
        Assert.Equal(6, gMeasData.MeasData.Rows(5)(CMeasData.enmField.intCowNo))
    End Sub

    <Fact>
    Public Sub CmdGetData_EndsAtAnEmptyLineWithoutStoringTheBlockAgain()
        ' The test plays the unit on a pseudo-terminal of its own: one block, then an empty line.
        Dim master As Integer = posix_openpt(&H102)     ' O_RDWR Or O_NOCTTY
        ' Each call returns 0 on success and -1 on failure, so a sum of 0 means both succeeded.
        Assert.Equal(0, grantpt(master) + unlockpt(master))
        gComm.ComClose()
        gSetting.ComPort = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(master))
        Assert.True(gComm.ComOpen(gSetting, True))
        Dim unit As Task = Task.Run(Sub()
                                        Dim c(0) As Byte
                                        For Each reply As String In {FrameTests.UnitFrame("00012C180C1F173B7B000102030405FF"), ""}
                                            ' Bytes are read one at a time until a line feed ends
                                            ' the request or a read returns other than one byte,
                                            ' and then the next reply is sent with CRLF.
                                            Do
                                            Loop Until PtyRead(master, c, New IntPtr(1)).ToInt32() <> 1 OrElse c(0) = 10
                                            Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(reply & vbCrLf)
                                            PtyWrite(master, bytes, New IntPtr(bytes.Length))
                                        Next
                                    End Sub)
        Dim err_msg As String = Nothing

        ' The empty second reply ends the download with ComOk, and the single block is stored only
        ' once.
        Assert.Equal(CComm.enmComResult.ComOk, gComm.CmdGetData(err_msg))

        Assert.Equal("", err_msg)
        Assert.Equal(1, gMeasData.DataCount)
        ' Waiting on the task confirms that both replies were sent before the port and the master
        ' are closed.
        unit.Wait()
        gComm.ComClose()
        PtyClose(master)
    End Sub

    <Fact>
    Public Sub CmdDateSet_SendsTheClock()
        Assert.Equal(CComm.enmComResult.ComOk, gComm.CmdDateSet(New Date(2025, 3, 9, 14, 5, 59)))

        Assert.Equal("CLOCK: 2025/03/09 14:05:59", UnitPrinted("CLOCK:"))
    End Sub

    <Fact>
    Public Sub CmdDataClear_LeavesNoReadings()
        Assert.Equal(CComm.enmComResult.ComOk, gComm.CmdDataClear())

        ' The overload without an error argument is used here; reading back after the clear gives
        ' no rows.
        Assert.Equal(CComm.enmComResult.ComOk, gComm.CmdGetData())
        Assert.Equal(0, gMeasData.DataCount)
    End Sub

    <Fact>
    Public Sub ComLog_GetsSentAndReceivedLines()
        gComLog = New CEventLog
        gComLog.LogPathName = mDir
        gComLog.LogFileName = "MilkChkCom.log"
        Call gComLog.LogStart()
        ' With gModeLogCom on, each frame sent and each reply received is written to gComLog.
        gModeLogCom = True

        gComm.CmdDataClear()

        Dim lines() As String = IO.File.ReadAllLines(IO.Path.Combine(mDir, "MilkChkCom0.log"))
        ' A clear is one frame out (STX, "3", ETX and the two checksum characters) and a bare ACK
        ' back.
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(", SND:" & CComm.COM_STX & "3" & CComm.COM_ETX & "38", lines(0))
        Assert.EndsWith(", RCV:" & CComm.COM_ACK, lines(1))
    End Sub

End Class
