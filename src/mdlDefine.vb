''' <summary>
''' Holds the program's fixed values and the state that every other module shares. The constants
''' give result codes, directory and file names, INI defaults, section and key names for the two INI
''' files, and the message texts shown to the user. The public variables are filled by Startup and
''' LoadPrmInfo in mdlCommon and are then read and changed elsewhere, for example by the settings
''' dialog that edits gSetting.ComPort. Nothing here runs code, so the order of initialisation is
''' set entirely by Startup.
''' </summary>
Module mdlDefine
#Region " Constants "
    '==============================================================================
    '  Function : 定数定義
    '
    '===============================================================================
    '------ エラーコード定義
    Public Const OK As Integer = 0          '// 00:正常終了
    Public Const NG As Integer = 1          '// 01:判定結果NG
    Public Const FAIL As Integer = 2        '// 02:システムエラー

    '------ ディレクトリ名定義
    Public Const FILE_DIR_PRM As String = "C:\MilkChkFiles"    '// パラメータ用ディレクト
    ''' <summary>
    ''' Subfolder of the parameter directory where Startup places both the error log and the
    ''' communication log.
    ''' </summary>
    Public Const FILE_DIR_SYS_LOG As String = "SysLog"         '// Logディレクトリ

    '------ ファイル名定義
    Public Const FILE_INI_PRM As String = "MilkChkPrm.ini"     '// パラメータ保存ファイル

    '------ 拡張子定義
    Public Const FILE_ERR_LOG_EXT As String = "log"
    ''' <summary>
    ''' Combined with the assembly name to name the system INI that sits next to the executable.
    ''' </summary>
    Public Const FILE_INI_EXT As String = "ini"
    ''' <summary>
    ''' Matches the *.csv pattern in MSG_MES_FIL_FLT.
    ''' </summary>
    Public Const FILE_LOG_EXT As String = "csv"

    '------ INIファイル初期値
    Public Const INI_COM_PORT As String = "COM1"        '// COMポート番号初期値
    ''' <summary>
    ''' Default for gSetting.ComBaurate when the parameter file has no COM BAURATE key. It passes
    ''' through CStr and then Val, so it arrives as 38400 either way.
    ''' </summary>
    Public Const INI_COM_BAURATE As Integer = 38400     '// Baurate初期値
    ''' <summary>
    ''' 0 corresponds to IO.Ports.Parity.None.
    ''' </summary>
    Public Const INI_COM_PARITY As Integer = 0          '// Parity初期値

    '------ セクション名定義
    '------ *System
    Public Const PSCT_SYS_COMMON As String = "COMMON"           '// コモン
    ''' <summary>
    ''' Section that holds the main window's LEFT, TOP, WIDTH, HEIGHT and STATE keys.
    ''' </summary>
    Public Const PSCT_SYS_MAIN_WND As String = "MAIN WINDOW"    '// メインウィンドウ
    '------ *Parameter
    Public Const PSCT_PRM_COMMON As String = "COMMON"           '// コモン
    ''' <summary>
    ''' SETTING is the parameter INI section that LoadPrmInfo reads and SavePrmInfo writes. The
    ''' COMMON section name exists in both INI files; which file is meant depends only on whether
    ''' gAcsSysInf or gAcsPrmInf reads it.
    ''' </summary>
    Public Const PSCT_PRM_SETTING As String = "SETTING"         '// 設定情報

    '------ キー名定義
    '------ *System
    '------ +Common
    Public Const PKEY_SYS_PRM_DIR As String = "PARAMETER DIRECTORY"     '// パラメータ格納ディレクトリ
    '------ *MainWindow
    Public Const PKEY_SYS_WND_LEFT As String = "LEFT"       '// 座標：左
    Public Const PKEY_SYS_WND_TOP As String = "TOP"              '// 座標：上
    Public Const PKEY_SYS_WND_WIDTH As String = "WIDTH"          '// 幅
    Public Const PKEY_SYS_WND_HEIGHT As String = "HEIGHT"        '// 高さ
    Public Const PKEY_SYS_WND_STATE As String = "STATE"          '// 状態
    '------ *Parameter
    '------ +Setting
    Public Const PKEY_PRM_COM_POT As String = "COM PORT"        '// COM Port
    ''' <summary>
    ''' These keys, together with COM PORT above, all live in the SETTING section. COM LOGGING holds
    ''' the text TRUE or FALSE, which is matched without regard to letter case when read.
    ''' </summary>
    Public Const PKEY_PRM_COM_BAU As String = "COM BAURATE"     '// Baurate
    Public Const PKEY_PRM_COM_PRT As String = "COM PARITY"      '// Parity
    Public Const PKEY_PRM_COM_LOG As String = "COM LOGGING"     '// 通信ログ

    '------ メッセージ定義
    Public Const MSG_GET_DATA As String = "Measured data was read."
    Public Const MSG_DATE_SET_CHK As String = "Do you set the date and time?"
    Public Const MSG_DATE_SET As String = "The date and time were set."
    Public Const MSG_DATA_CLR_CHK As String = "Do you clear measured data?"
    Public Const MSG_DATA_CLR As String = "Measured data was cleared."
    Public Const MSG_SAVE_DATA As String = "Measured data was saved."
    Public Const MSG_MES_SAV_HDR As String = "Please designate the file which saves measured data."
    ''' <summary>
    ''' Pairs of a description and a pattern separated by pipes, in the form that a file dialog's
    ''' Filter property expects.
    ''' </summary>
    Public Const MSG_MES_FIL_FLT As String = "Measurement data file (*.csv)|*.csv|All files (*.*)|*.*"
    Public Const MSG_ERR_PRG As String = "Program error"
    '------ *パラメータ
    Public Const MSG_ERR_PRM_RD As String = "Parameter file Read error" & vbNewLine _
                                            & "$" & vbNewLine _
                                            & "File: $" & vbNewLine _
                                            & "SECTION: $" & vbNewLine _
                                            & "KEY: $"
    ''' <summary>
    ''' Both templates mark each value slot with a $ character. The read message has four: an
    ''' unlabeled one, then file, section and key. The write message also has four: file, section,
    ''' key and data.
    ''' </summary>
    Public Const MSG_ERR_PRM_WT As String = "Parameter file Write error" & vbNewLine _
                                            & "File: $" & vbNewLine _
                                            & "SECTION: $" & vbNewLine _
                                            & "KEY: $" & vbNewLine _
                                            & "DATA: $"
    '------ *通信
    Public Const MSG_ERR_COM_POT As String = "Communication port error"
    Public Const MSG_ERR_COM_RCV As String = "Communication port reception error"
    Public Const MSG_ERR_COM_SUM As String = "Check-sum error"
    Public Const MSG_ERR_COM_LGH As String = "Message length error"
    Public Const MSG_ERR_COM_FMT As String = "Format error"
    ''' <summary>
    ''' Ends with a colon and a space so that a reply detail can be appended after it.
    ''' </summary>
    Public Const MSG_ERR_COM_NAK As String = "Error reply : "
    Public Const MSG_ERR_COM_TMO As String = "No response"
    Public Const MSG_ERR_COM_OTH As String = "Other errors"

    Public Const MSG_ERR_NAK_CMD As String = "Command error"
    Public Const MSG_ERR_NAK_SUM As String = "Check-sum error"
    Public Const MSG_ERR_COM_RSP As String = "An error occurred by communication."

    Public Const MSG_ERR_COM_MES_GET As String = "Measured data reading error"

    '------ *ファイル
    Public Const MSG_ERR_FILE_WT As String = "An error occurred by writing in of a file."

    '------ *結果表示文字列
    Public Const MSG_RESULT_OK As String = "OK"
    Public Const MSG_RESULT_NG As String = "NG"
#End Region
#Region " Module Variables "
    '==============================================================================
    '  Function : モジュール変数定義
    '
    '===============================================================================
    '------ ログ出力
    Public gModeLogCom As Boolean                   '// 通信ログ出力

    '------ システムログ　インスタンス化
    Public gErrLog As CEventLog                     '// エラーログ
    ''' <summary>
    ''' Writes to &lt;assembly&gt;Com.log in the same SysLog folder as gErrLog.
    ''' </summary>
    Public gComLog As CEventLog

    '------ パラメータファイルパラメータクラス
    Public gAcsSysInf As CPrmAcs                    '// システム情報ファイルパラメータ
    ''' <summary>
    ''' Startup sets its file name only after the parameter directory is known, so it must not be
    ''' read before that point.
    ''' </summary>
    Public gAcsPrmInf As CPrmAcs                    '// パラメータファイルパラメータ

    '------ パラメータファイルパス
    Public gPrmDir As String                        '// パラメータディレクトリ
    ''' <summary>
    ''' Startup copies gPrmDir here, and the parameter INI path is built from this value.
    ''' </summary>
    Public gPrmFilePath As String                   '// パラメータカレントディレクト

    '------ 登録パラメータ
    Public Structure typSetting
        ''' <summary>
        ''' Port name such as COM1, chosen in the settings dialog and saved to the parameter INI.
        ''' </summary>
        Dim ComPort As String
        Dim ComBaurate As Integer
        ''' <summary>
        ''' Assigned from Val of the INI text, so a stored 2 becomes Parity.Even.
        ''' </summary>
        Dim ComParity As IO.Ports.Parity
    End Structure
    ''' <summary>
    ''' A module-level structure field, so member assignments such as gSetting.ComPort change the
    ''' shared value in place. Copying it into a local variable and editing that copy would not.
    ''' </summary>
    Public gSetting As typSetting                    '// セッティング

    '------ 通信クラス
    Public gComm As CComm

    '------ 測定データ格納クラス
    Public gMeasData As CMeasData
#End Region
End Module
