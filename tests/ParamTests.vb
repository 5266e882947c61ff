''' <summary>
''' The parameter file, through CPrmAcs and the kernel32 stand-in.
''' </summary>
Public Class ParamTests
    Inherits TempFolder

    Public Sub New()
        ' Each test gets a new CPrmAcs whose file lies in its own temp folder, because the
        ' accessor and the settings are shared globals.
        gAcsPrmInf = New CPrmAcs
        gAcsPrmInf.ParamFileName = MakeFilePath(mDir, FILE_INI_PRM)
    End Sub

    <Fact>
    Public Sub SavePrmInfo_ComPortIsReadBackByLoadPrmInfo()
        gSetting.ComPort = "COM7"
        Call SavePrmInfo()
        ' Resetting gSetting makes the assertions show that the port came back from the file and
        ' not from memory.
        gSetting = New typSetting

        Call LoadPrmInfo()

        Assert.Equal("COM7", gSetting.ComPort)
        Assert.Equal(INI_COM_BAURATE, gSetting.ComBaurate)
        ' The value is stored without quotes under the key "COM PORT".
        Assert.Contains("COM PORT=COM7", IO.File.ReadAllText(IO.Path.Combine(mDir, FILE_INI_PRM)))
    End Sub

    <Fact>
    Public Sub LoadPrmInfo_TakesAQuotedValueWithoutItsQuotes()
        ' The file is written by hand in INI form, with the value in double quotes.
        IO.File.WriteAllText(gAcsPrmInf.ParamFileName, "[SETTING]" & vbCrLf & "COM PORT=""COM7""" & vbCrLf)

        Call LoadPrmInfo()

        Assert.Equal("COM7", gSetting.ComPort)
    End Sub

    <Fact>
    Public Sub LoadPrmInfo_MissingFileGivesDefaults()
        ' These are set first so that LoadPrmInfo must overwrite them with the defaults when no
        ' file exists; loading also leaves no file behind.
        gSetting.ComPort = "COM7"
        gSetting.ComBaurate = 9600
        gSetting.ComParity = IO.Ports.Parity.Even

        Call LoadPrmInfo()

        Assert.Equal(INI_COM_PORT, gSetting.ComPort)
        Assert.Equal(INI_COM_BAURATE, gSetting.ComBaurate)
        Assert.Equal(CType(INI_COM_PARITY, IO.Ports.Parity), gSetting.ComParity)
        Assert.False(IO.File.Exists(IO.Path.Combine(mDir, FILE_INI_PRM)))
    End Sub

    <Fact>
    Public Sub SaveSysParamWnd_PlaceIsRestoredByLoadSysParamWnd()
        Using frm As New Form
            frm.SetBounds(120, 80, 640, 480)
            ' The first form is disposed before loading, so the second form's bounds can come only
            ' from the parameter file.
            Call SaveSysParamWnd(gAcsPrmInf, frm, PSCT_SYS_MAIN_WND)
        End Using

        Using frm As New Form
            ' The stored place and Normal state win over the default bounds and the Maximized
            ' default passed here.
            Call LoadSysParamWnd(gAcsPrmInf, frm, PSCT_SYS_MAIN_WND, 0, 0, 300, 200, FormWindowState.Maximized)
            Assert.Equal(New Drawing.Rectangle(120, 80, 640, 480), frm.Bounds)
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
        End Using
    End Sub

End Class
