''' <summary>
''' Starts the program and moves settings between INI files and the shared globals in mdlDefine.
''' Startup runs its steps in a fixed order: command line, default paths, system INI, parameter
''' directory, the two logs, parameter INI, and then the communication and measurement objects.
''' GetCmdOption only sets gModeLogCom, which LoadPrmInfo then passes as the default for the file's
''' logging key, so a value in the file takes precedence over the switch. SavePrmInfo writes back
''' only the COM port, so baud rate, parity and logging are read here but never saved.
''' </summary>
Module mdlCommon
    '==============================================================================
    '  Function : 共通関数
    '
    '  Parameters :
    '
    '===============================================================================
    '------------------------------------------------------------------------------
    '   Startup - 起動処理
    '------------------------------------------------------------------------------
    Public Sub Startup()
        ' Must run before LoadPrmInfo, which uses gModeLogCom as the default for the COM LOGGING
        ' key. After the usage message the program ends.
        If GetCmdOption() Then End      '// コマンドオプション取得

        ' Must come before LoadSysInfo, which reads through the gAcsSysInf object created here and
        ' replaces the gPrmDir default set here.
        Call VarInit()                  '// 変数初期値設定

        Call LoadSysInfo()              '// システム情報ファイル読込み

        ' The directory named by the system INI is created before any log or parameter file is
        ' placed under it.
        Call MakeDir(gPrmDir)           '// パラメータディレクトリ作成
        gPrmFilePath = gPrmDir

        '------ 各オブジェクト生成
        gErrLog = New CEventLog         '// エラーログオブジェクト
        ' Both logs share the SysLog subfolder of the parameter directory, so this one MakeDir
        ' covers gComLog too. They differ only by file name: an assembly named MilkChk gives
        ' MilkChk.log and MilkChkCom.log.
        gErrLog.LogPathName = MakeFilePath(gPrmDir, FILE_DIR_SYS_LOG)
        Call MakeDir(gErrLog.LogPathName)
        gErrLog.LogFileName = My.Application.Info.AssemblyName & "." & FILE_ERR_LOG_EXT
        Call gErrLog.LogStart()

        gComLog = New CEventLog
        gComLog.LogPathName = MakeFilePath(gPrmDir, FILE_DIR_SYS_LOG)
        gComLog.LogFileName = My.Application.Info.AssemblyName & "Com." & FILE_ERR_LOG_EXT
        Call gComLog.LogStart()

        '------ パラメータファイルパス設定
        gAcsPrmInf.ParamFileName = MakeFilePath(gPrmFilePath, FILE_INI_PRM)
        ' Needs gAcsPrmInf.ParamFileName, which is set just above. This call fills gSetting and
        ' can replace the gModeLogCom value taken from the command line.
        Call LoadPrmInfo()              '// パラメータファイル読込み

        '------ オブジェクト生成
        gComm = New CComm

        gMeasData = New CMeasData
    End Sub

    '------------------------------------------------------------------------------
    '   GetCmdOption - コマンドオプション取得
    '------------------------------------------------------------------------------
    Public Function GetCmdOption() As Boolean
        Dim strCmdOpt As String
        Dim nLen As Integer
        Dim i As Integer
        Dim strParam As String
        Dim nBuff(0) As String '// get_tok用バッファ
        Dim swiFlg As Boolean
        Dim numParam As Integer

        ' Cleared first so that an early return on an empty command line leaves logging off unless
        ' the parameter file turns it on.
        gModeLogCom = False

        '------ 初期設定
        strCmdOpt = Command()
        If strCmdOpt = "" Then
            GetCmdOption = False
            Exit Function
        End If

        '------ 英字は大文字に変換
        strCmdOpt = UCase(Trim(strCmdOpt))

        ' Anything that does not start with a slash, or that starts with /?, is answered with the
        ' usage text.
        If Left(strCmdOpt, 1) <> "/" Then
            GoTo ERROR_PRN
        End If

        If Left(strCmdOpt, 2) = "/?" Then
            GoTo ERROR_PRN
        End If

        '------ / でメッセージを分割
        nLen = GetTokLst(strCmdOpt, "/", nBuff)
        ' The loop starts at index 1 and skips whatever precedes the first slash; the check above
        ' ensures that part is empty. For "/LC" the switch text is "LC".
        For i = 1 To nLen - 1
            '------ - でコマンドを分割
            strCmdOpt = Trim(nBuff(i))
            ' A leading dash turns a switch off: /-LC leaves gModeLogCom False, while /LC sets it
            ' True.
            If Left(strCmdOpt, 1) = "-" Then
                strCmdOpt = Mid(strCmdOpt, 2)
                swiFlg = False
            Else
                swiFlg = True
            End If

            strParam = ""
            ' Text after the first remaining dash is split off, so /LC-ABC still matches LC.
            numParam = InStr(strCmdOpt, "-")
            If numParam > 0 Then
                strParam = Mid(strCmdOpt, numParam + 1)
                strCmdOpt = Left(strCmdOpt, numParam - 1)
            End If

            '------ オプション解析
            Select Case strCmdOpt
                Case "LC"
                    '------ 通信ログ モード
                    If swiFlg = True Then
                        gModeLogCom = True
                    End If
                ' Any unknown switch ends the whole parse with the usage message, even if earlier
                ' switches were valid.
                Case Else
                    GoTo ERROR_PRN
            End Select
        Next
        ' False tells Startup to continue.
        Return False

ERROR_PRN:
        '------ 要求パラメータ以外のものを発見した場合、
        '       Usageを表示し、プログラムは終了する。
        MsgBox("Usage: MilkChk.exe [/lc]" & vbNewLine _
            & "       /lc       : 通信ﾛｸﾞ出力ﾓｰﾄﾞ" & vbNewLine, MsgBoxStyle.Information, My.Application.Info.Description)
        ' True makes Startup end the program.
        Return True
    End Function

    '------------------------------------------------------------------------------
    '   VarInit - 変数の初期化
    '------------------------------------------------------------------------------
    Public Sub VarInit()
        gAcsSysInf = New CPrmAcs        '// システム情報ファイルパラメータクラス生成
        ' The system INI sits beside the executable and is named after the assembly, e.g.
        ' MilkChk.ini for an assembly named MilkChk.
        gAcsSysInf.ParamFileName = MakeFilePath(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & "." & FILE_INI_EXT)
        gAcsPrmInf = New CPrmAcs        '// パラメータファイルパラメータクラス生成

        ' Default that LoadSysInfo falls back to when the system INI gives no directory.
        gPrmDir = FILE_DIR_PRM
    End Sub

    '------------------------------------------------------------------------------
    '   LoadSysInfo - システムINIファイル読込み
    '------------------------------------------------------------------------------
    Public Sub LoadSysInfo()
        Dim strVal As String
        With gAcsSysInf
            '------ パラメータディレクトリ
            strVal = ""
            ' gPrmDir is passed as the default, so C:\MilkChkFiles applies when the PARAMETER
            ' DIRECTORY key is absent. The result then replaces gPrmDir outright.
            .ReadParamValue(PSCT_SYS_COMMON, PKEY_SYS_PRM_DIR, gPrmDir, strVal)
            gPrmDir = strVal
        End With
    End Sub

    '------------------------------------------------------------------------------
    '   LoadPrmInfo - パラメータファイル読込み
    '------------------------------------------------------------------------------
    Public Sub LoadPrmInfo()
        Dim strVal As String

        With gAcsPrmInf
            '------ COMポート
            strVal = ""
            .ReadParamValue(PSCT_PRM_SETTING, PKEY_PRM_COM_POT, INI_COM_PORT, strVal)
            gSetting.ComPort = strVal

            '------ Baurate
            .ReadParamValue(PSCT_PRM_SETTING, PKEY_PRM_COM_BAU, CStr(INI_COM_BAURATE), strVal)
            ' Val stops at the first character that is not numeric and gives 0 for text with no
            ' leading number. So "38400" gives 38400, and "abc" gives 0.
            gSetting.ComBaurate = Val(strVal)

            '------ Parity
            .ReadParamValue(PSCT_PRM_SETTING, PKEY_PRM_COM_PRT, CStr(INI_COM_PARITY), strVal)
            ' The number is mapped onto IO.Ports.Parity, where 0 is None, 1 is Odd and 2 is Even.
            ' The default 0 therefore means no parity.
            gSetting.ComParity = Val(strVal)

            '------ 通信ログ出力 モード
            .ReadParamValue(PSCT_PRM_SETTING, PKEY_PRM_COM_LOG, gModeLogCom.ToString, strVal)
            ' Only TRUE in any letter case turns logging on; any other text, including an empty
            ' value, turns it off.
            gModeLogCom = (strVal.ToUpper = "TRUE")
        End With
    End Sub

    '------------------------------------------------------------------------------
    '   SavePrmInfo - パラメータファイル書込み
    '------------------------------------------------------------------------------
    Public Sub SavePrmInfo()

        ' Only the COM PORT key is written, so the baud rate, parity and logging values in the
        ' file stay as they were.
        With gAcsPrmInf

            '------ COM番号
            .WriteParamValue(PSCT_PRM_SETTING, PKEY_PRM_COM_POT, gSetting.ComPort)
        End With
    End Sub

End Module
