''' <summary>
''' Appends text messages to a rotating set of log files in LogPathName, named from LogFileName's
''' body, a file number and its extension, so "event.log" with LogFileCount 2 gives event0.log and
''' event1.log. LogFileName splits the name once, get_log_fil_nm rebuilds a full path for a given
''' number, and mLogCurNo holds the number of the file in use. LogStart should run after the path,
''' name, count and size are set, since it picks the starting file from the sizes on disk. LogWrite
''' then appends, and when the current file has grown past LogFileSize it moves to the next number,
''' wrapping to 0, and deletes that file first.
''' </summary>
Public Class CEventLog

    Private Const LOG_FILE_CNT As Integer = 2
    ''' <summary>
    ''' Default size limit of 102400 bytes, compared against FileLen, which reports bytes.
    ''' </summary>
    Private Const LOG_SZ_MAX As Long = 100 * 1024

    Public LogPathName As String = ""
    Private mLogFileNameBdy As String
    Private mLogFileNameExt As String
    Public LogFileCount As Integer = LOG_FILE_CNT
    Public LogFileSize As Long = LOG_SZ_MAX

    Public LogFormat As Integer = LOG_FMT_TIME '出力書式
    Const LOG_FMT_REAL As Integer = 0 '指定された文字列のみをそのまま出力
    Const LOG_FMT_TIME As Integer = 1 '時刻付きで出力       18:40:01, 指定された文字列
    Const LOG_FMT_REAL_CR As Integer = 2 '指定された文字列の末尾に改行を追加して出力
    Const LOG_FMT_TIME_CON As Integer = 3 '改行せずに，連続して時刻付きで出力   18:40:01, 指定された文字列

    ''' <summary>
    ''' Number of the file LogWrite appends to; it stays 0 until LogStart or a rotation changes it.
    ''' </summary>
    Private mLogCurNo As Integer = 0

    Public Sub New()
        LogFileName = ""
    End Sub

    '================================================================================
    '   機能:   Add logファイル名指定
    '================================================================================
    Public Property LogFileName() As String
        Get
            Return mLogFileNameBdy & "." & mLogFileNameExt
        End Get
        Set(ByVal Value As String)
            Dim dot_p As Integer

            ' Only the first dot splits the name, so "app.err.log" gives body "app" and extension
            ' "err.log"; with no dot the extension is empty.
            dot_p = InStr(Value, ".")
            If dot_p = 0 Then
                mLogFileNameBdy = Value
                mLogFileNameExt = ""
            Else
                mLogFileNameBdy = Left(Value, dot_p - 1)
                mLogFileNameExt = Mid(Value, dot_p + 1)
            End If
        End Set
    End Property

    '================================================================================
    '   機能:   Log書込開始
    '================================================================================
    Public Sub LogStart()
        Dim log_fil_nm As String
        Dim i As Integer
        Dim fil_size As Long

        For i = 0 To LogFileCount - 1
            log_fil_nm = get_log_fil_nm(i)
            On Error Resume Next
            fil_size = 0
            ' A missing file makes FileLen raise; On Error Resume Next skips it with fil_size left
            ' at 0, so a file that does not exist yet counts as having room and is chosen.
            fil_size = FileLen(log_fil_nm)
            If fil_size < LogFileSize Then Exit For
        Next i
        ' i reaches LogFileCount only when every file was at or over the limit; then writing
        ' restarts at file 0, which is deleted so it begins empty.
        If i < LogFileCount Then
            mLogCurNo = i
            Exit Sub
        End If

        mLogCurNo = 0
        log_fil_nm = get_log_fil_nm(mLogCurNo)
        Kill(log_fil_nm)
    End Sub

    '================================================================================
    '   機能:   Add log書込
    '   入力:   msg =   書込文字列
    '================================================================================
    Public Sub LogWrite(ByVal msg As String)
        Dim log_fil_nm As String
        Dim fil_size As Long
        Dim disp_msg As String

        log_fil_nm = get_log_fil_nm(mLogCurNo)

        On Error Resume Next
        ' When the current file does not exist, Err.Number is set and no rotation happens; the
        ' write below creates it.
        fil_size = FileLen(log_fil_nm)

        '--- エラー
        If Err.Number = 0 Then
            '--- ファイルサイズオーバー
            If fil_size > LogFileSize Then
                '--- 次のログファイルに書き込む
                mLogCurNo = mLogCurNo + 1
                ' With LogFileCount 2, going past file 1 wraps to file 0, which is then deleted.
                If mLogCurNo >= LogFileCount Then
                    mLogCurNo = 0
                End If

                '--- 過去の指定されたログファイルを削除
                log_fil_nm = get_log_fil_nm(mLogCurNo)
                Kill(log_fil_nm)
            End If
        End If

        ' From here any failure jumps to the end label, so a failed write is dropped without
        ' raising to the caller.
        On Error GoTo log_wr_err
        disp_msg = ""
        With My.Computer.FileSystem
            ' A LogFormat outside 0 to 3 leaves disp_msg empty, so nothing is appended.
            Select Case LogFormat
                Case LOG_FMT_REAL                                   '指定された文字列のみをそのまま出力
                    disp_msg = msg
                Case LOG_FMT_TIME                                   '時刻付きで出力       18:40:01, 指定された文字列
                    disp_msg = Now & ", " & msg & vbCrLf
                Case LOG_FMT_REAL_CR                                '指定された文字列の末尾に改行を追加して出力
                    disp_msg = msg & vbCrLf
                Case LOG_FMT_TIME_CON                               '改行せずに，連続して時刻付きで出力   18:40:01, 指定された文字列
                    disp_msg = Now & ", " & msg
            End Select

            ' Append mode True adds to the end of the file and creates it when absent.
            .WriteAllText(log_fil_nm, disp_msg, True)
        End With

log_wr_err:
    End Sub

    '================================================================================
    '   機能:   Add logファイル名取得
    '   入力:   log_no  =   log file No
    '================================================================================
    Private Function get_log_fil_nm(ByVal log_no As Integer) As String
        Dim log_fil_nm As String

        ' With body "event", extension "log", number 1 and LogPathName "logs", this gives
        ' "logs\event1.log"; a path already ending in a backslash gets no second one.
        log_fil_nm = mLogFileNameBdy & log_no & "." & mLogFileNameExt
        If Right(LogPathName, 1) = "\" Then
            log_fil_nm = LogPathName & log_fil_nm
        Else
            log_fil_nm = LogPathName & "\" & log_fil_nm
        End If

        get_log_fil_nm = log_fil_nm
    End Function

End Class
