''' <summary>
''' Files that the program writes: the CSV of SAVE and the rotating logs.
''' </summary>
Public Class FileTests
    Inherits TempFolder

    <Fact>
    Public Sub WriteFile_WritesHeaderAndOneLineARow()
        ' The row is built straight into MeasData, so WriteFile is checked apart from any parsing
        ' of unit frames.
        Dim mes As New CMeasData
        Dim file_nm As String = IO.Path.Combine(mDir, "data.csv")
        Dim row As DataRow = mes.MeasData.NewRow
        row(CMeasData.enmField.intNo) = 1
        row(CMeasData.enmField.strResult) = "NG"
        row(CMeasData.enmField.intCowNo) = 300
        row(CMeasData.enmField.strDate) = "2024/12/31"
        row(CMeasData.enmField.strTime) = "23:59"
        ' The eight ABS and DIF fields are reached as dblAbsRgtFrt plus an offset, which works
        ' only while they stay consecutive in enmField; they get 0.5 through 7.5 in order.
        For i As Integer = 0 To 7
            row(CMeasData.enmField.dblAbsRgtFrt + i) = i + 0.5
        Next
        mes.MeasData.Rows.Add(row)

        Assert.True(mes.WriteFile(file_nm))

        ' The file is read back as Shift_JIS, and a header plus one line per row gives two lines.
        Dim lines() As String = IO.File.ReadAllLines(file_nm, Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.Equal(2, lines.Length)
        Assert.Equal("No.,Result,Cow No.,DATE,TIME,ABS Right front,ABS After right,ABS Left front,ABS After left," _
                     & "DIF Right front,DIF After right,DIF Left front,DIF After left", lines(0))
        ' The doubles are written in their shortest form, so 0.5 stays "0.5" and 7.5 stays "7.5".
        Assert.Equal("1,NG,300,2024/12/31,23:59,0.5,1.5,2.5,3.5,4.5,5.5,6.5,7.5", lines(1))
    End Sub

    <Fact>
    Public Sub LogWrite_AppendsStampedLinesAndRotates()
        Dim log As New CEventLog
        log.LogPathName = mDir
        log.LogFileName = "MilkChk.log"
        ' With a 40-byte limit, two stamped lines fit in MilkChk0.log and the third goes to
        ' MilkChk1.log; the file number goes before the extension.
        log.LogFileSize = 40
        Call log.LogStart()

        log.LogWrite("first")
        log.LogWrite("second")
        Dim lines() As String = IO.File.ReadAllLines(IO.Path.Combine(mDir, "MilkChk0.log"))
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(", second", lines(1))
        ' Each line is a time stamp, a comma and the message, so the text before the first comma
        ' must parse as a date.
        Assert.True(IsDate(lines(0).Substring(0, lines(0).IndexOf(","))))

        log.LogWrite("third")
        Assert.Equal("third", IO.File.ReadAllText(IO.Path.Combine(mDir, "MilkChk1.log")).Split(","c)(1).Trim())
        ' Padding MilkChk1.log past the limit sends the next write back to MilkChk0.log, which
        ' starts afresh, so only "fourth" is left in it.
        IO.File.AppendAllText(IO.Path.Combine(mDir, "MilkChk1.log"), New String("x"c, 40))
        log.LogWrite("fourth")
        lines = IO.File.ReadAllLines(IO.Path.Combine(mDir, "MilkChk0.log"))
        Assert.Single(lines)
        Assert.EndsWith(", fourth", lines(0))
    End Sub

End Class
