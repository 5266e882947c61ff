' Shared helpers for a Windows Forms program: error messages with logging and optional hooks,
' recursive clearing and enabling of controls, saving and restoring window placement through a
' CPrmAcs object, path and token handling, two-column code list lookups, radio button groups, CSV
' field building and a millisecond timer. The ErrMsgPrg, ErrMsgPrgMsg and ErrMsgRtm routines all
' pass through ErrMsg, which writes to gErrLog when it is set, calls the handler object registered
' by SetErrMsgEvtHdlr before and after the message box, and shows the box through DspMsg. The Save
' and Load window routines work in pairs on the same section name. The control helpers walk nested
' containers by recursion, with an optional Like pattern on control names.
Option Strict Off
Option Explicit On 
Module mdlTool
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' Held as Object, so ErrMsgBeforeDsp and ErrMsgAfterDsp are bound late at run time, which
    ''' Option Strict Off allows; an object without those methods fails only when ErrMsg calls them.
    ''' </summary>
    Private err_msg_hdlr As Object
    Public Function DspMsg(ByVal msg As String, ByVal btn As MsgBoxStyle, ByVal titl As String) As MsgBoxResult
        return MsgBox(msg, btn ,titl)
    End Function
    Public Function DspMsgCmn(ByVal msg As String, ByVal btn As MsgBoxStyle) As MsgBoxResult
        ' The title is the product name from the assembly information.
        Return DspMsg(msg, btn, My.Application.Info.ProductName)
    End Function
    Public Sub ErrMsg(ByVal msg As String, ByVal btn As MsgBoxStyle, Optional ByVal titl As String = "")
        ' An empty title falls back to the product name for the log line and the box.
        Dim tmp_titl As String = _
            IIf(titl = "", My.Application.Info.ProductName, titl)
        If Not gErrLog Is Nothing Then
            ' A log line looks like "Disk full [MyApp]".
            gErrLog.LogWrite(msg & " [" & tmp_titl & "]")
        End If
        If Not err_msg_hdlr Is Nothing Then
            ' The hook receives the caller's titl as given, which may be empty, not the resolved
            ' tmp_titl.
            err_msg_hdlr.ErrMsgBeforeDsp(msg, btn, titl)
        End If
        DspMsg(msg, btn, tmp_titl)
        If Not err_msg_hdlr Is Nothing Then
            err_msg_hdlr.ErrMsgAfterDsp(msg, btn, titl)
        End If
    End Sub
    Public Sub ErrMsgPrg(Optional ByVal fnc_nm As String = "")
        'プログラム内で発生したエラー時のエラーメッセージ表示
        'Err オブジェクトにエラーがセットされていること。

        '戻り値: なし

        'fnc_nm: (I)呼び出し元関数名

        Dim msg As String

        ' Builds three lines: MSG_ERR_PRG with the optional "[fnc_nm]", then "number.description",
        ' then LastDllError and Source. Err must still hold the error here, because a call that
        ' clears Err first would show 0 and an empty description.
        msg = MSG_ERR_PRG
        If fnc_nm = "" Then
            msg = msg & vbCrLf
        Else
            msg = msg & " [" & fnc_nm & "]" & vbCrLf
        End If
        msg = msg & Err.Number & "." & Err.Description & vbCrLf
        msg = msg & Err.LastDllError & " " & Err.Source
        ErrMsg(msg, MsgBoxStyle.Critical)

    End Sub
    Public Sub ErrMsgPrgMsg(ByVal msg As String, _
            Optional ByVal fnc_nm As String = "")
        'プログラム内で発生したエラー時のエラーメッセージ表示
        'カスタムメッセージ設定

        '戻り値: なし

        'msg: (I)メッセージ
        'fnc_nm: (I)呼び出し元関数名

        Dim msg_all As String

        ' Err is not read here, and an empty fnc_nm leaves "Program error " with a trailing space.
        msg_all = "Program error " & fnc_nm & vbCrLf
        msg_all = msg_all & msg
        ErrMsg(msg_all, MsgBoxStyle.Critical)

    End Sub
    Public Sub ErrMsgRtm(ByVal msg As String, Optional ByVal titl As String = "")
        'ランタイムエラー時のエラーメッセージ表示
        'Err オブジェクトにエラーがセットされていること。

        '戻り値: なし

        'msg: (I)メッセージ
        'titl: (I)タイトル

        Dim msg_all As String

        msg_all = msg & vbCrLf
        ' The parentheses join the number and description, e.g. "53.File not found", before they
        ' are appended.
        msg_all = msg_all & (Err.Number & "." & Err.Description)

        ' An empty titl becomes the product name inside ErrMsg.
        ErrMsg(msg_all, MsgBoxStyle.Critical, titl)

    End Sub
    ''' <summary>
    ''' Calls DspMsg directly, so input errors are neither logged nor passed to the registered hook.
    ''' </summary>
    Public Sub ErrMsgInp(ByVal msg As String, ByVal titl As String)
        'ユーザの入力内容によるエラーメッセージ表示

        DspMsg(msg, MsgBoxStyle.Exclamation, titl)

    End Sub
    ''' <summary>
    ''' Passing Nothing turns the hooks off, since ErrMsg tests for Nothing before each call.
    ''' </summary>
    Public Sub SetErrMsgEvtHdlr(ByVal evt_hdlr As Object)
        'エラーメッセージ表示に伴なう制御(マルチスレッド用)

        'evt_hdlr: (I)イベントハンドラを持つオブジェクト

        err_msg_hdlr = evt_hdlr

    End Sub
    Public Sub ClearLabel(ByVal container As Control, _
            Optional ByVal ctrl_name As String = "")
        'ラベルのクリア

        'container: (I)クリアするラベル(群)を直接または間接的に含むコンテナ
        'ctrl_name: (I)取得対象とするコントロールのプロパティ名

        Dim ctrl As Control
        ' Labels are cleared when no pattern is given, or when their Name matches the Like
        ' pattern, e.g. "lbl*" matches "lblName".
        For Each ctrl In container.Controls
            If TypeOf ctrl Is Label Then
                If ctrl_name = "" Then
                    ctrl.Text = ""
                ElseIf ctrl.Name Like ctrl_name Then
                    ctrl.Text = ""
                End If
            End If
            ' Recursion enters every child that has children, whether or not the container itself
            ' matched the pattern.
            If ctrl.HasChildren Then
                ClearLabel(ctrl, ctrl_name)
            End If
        Next
    End Sub
    Public Sub ClearText(ByVal container As Control, _
            Optional ByVal ctrl_name As String = "")
        'テキストボックスのクリア

        'container: (I)クリアするテキストボックス(群)を直接または間接的に含むコンテナ
        'ctrl_name: (I)取得対象とするコントロールのプロパティ名

        Dim ctrl As Control
        For Each ctrl In container.Controls
            ' Combo boxes in DropDownList style are left alone; only TextBoxes and editable combos
            ' are cleared.
            If TypeOf ctrl Is TextBox OrElse _
               (TypeOf ctrl Is ComboBox AndAlso _
                    CType(ctrl, ComboBox).DropDownStyle <> ComboBoxStyle.DropDownList) Then
                If ctrl_name = "" Then
                    ctrl.Text = ""
                ElseIf ctrl.Name Like ctrl_name Then
                    ctrl.Text = ""
                End If
            End If
            If ctrl.HasChildren Then
                ClearText(ctrl, ctrl_name)
            End If
        Next
    End Sub
    Public Sub LoadSysParamWnd(ByVal prm_acs As CPrmAcs, ByVal frm As Form, ByVal sct_nm As String, _
            ByVal def_lft As Single, ByVal def_top As Single, _
            ByVal def_wdh As Single, ByVal def_hgt As Single, _
            ByVal def_stt As Integer)

        'ウィンドウの状態をレジストリから取得

        'prm_acs: (I)パラメータファイルの操作を行うオブジェクト
        'frm: (I/O)ウィンドウ
        'sct_nm: (I)セクション名
        'def_lft: (I)左座標のデフォルト値
        'def_top: (I)上座標のデフォルト値
        'def_wdh: (I)幅のデフォルト値
        'def_hgt: (I)高さのデフォルト値
        'def_stt: (I)状態のデフォルト値

        Dim tmp_val As String

        tmp_val = ""

        ' The form is set to Normal first so the bounds read next apply to the normal window; the
        ' stored state is applied last and may maximize or minimize it again.
        If Not frm.WindowState = FormWindowState.Normal Then
            frm.WindowState = FormWindowState.Normal
        End If

        ' Val turns the read text into a number, e.g. "120" gives 120; text that does not start
        ' with a number gives 0.
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_LEFT, def_lft, tmp_val)
        frm.Left = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_TOP, def_top, tmp_val)
        frm.Top = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_WIDTH, def_wdh, tmp_val)
        frm.Width = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_HEIGHT, def_hgt, tmp_val)
        frm.Height = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_STATE, def_stt, tmp_val)
        ' The number is converted to FormWindowState late bound: 0 Normal, 1 Minimized, 2
        ' Maximized.
        frm.WindowState = Val(tmp_val)

    End Sub
    Public Sub SaveSysParamWnd(ByVal prm_acs As CPrmAcs, _
            ByVal frm As Form, ByVal sct_nm As String)

        'ウィンドウの状態をレジストリに保存

        'prm_acs: (I)パラメータファイルの操作を行うオブジェクト
        'frm: (I)ウィンドウ
        'sct_nm: (I)セクション名

        Dim frm_stt As Integer

        ' The state is captured before forcing Normal, so the bounds written are the normal-window
        ' bounds and not the maximized ones. The form stays in Normal state after the call.
        frm_stt = frm.WindowState
        frm.WindowState = FormWindowState.Normal
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_LEFT, frm.Left)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_TOP, frm.Top)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_WIDTH, frm.Width)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_HEIGHT, frm.Height)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_STATE, frm_stt)

    End Sub
    Public Sub LoadSysParamDlg(ByVal prm_acs As CPrmAcs, ByVal frm As Form, ByVal sct_nm As String, _
            ByVal def_lft As Single, ByVal def_top As Single, ByVal def_stt As Integer)

        'ダイアログボックスの状態をレジストリから取得

        'prm_acs: (I)パラメータファイルの操作を行うオブジェクト
        'frm: (I/O)ウィンドウ
        'sct_nm: (I)セクション名
        'def_lft: (I)左座標のデフォルト値
        'def_top: (I)上座標のデフォルト値
        'def_stt: (I)状態のデフォルト値

        Dim tmp_val As String

        tmp_val = ""

        If Not frm.WindowState = FormWindowState.Normal Then
            frm.WindowState = FormWindowState.Normal
        End If

        ' The dialog version reads only position and state; the dialog keeps its designed size.
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_LEFT, def_lft, tmp_val)
        frm.Left = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_TOP, def_top, tmp_val)
        frm.Top = Val(tmp_val)
        prm_acs.ReadParamValue(sct_nm, PKEY_SYS_WND_STATE, def_stt, tmp_val)
        frm.WindowState = Val(tmp_val)

    End Sub
    Public Sub SaveSysParamDlg(ByVal prm_acs As CPrmAcs, ByVal frm As Form, ByVal sct_nm As String)

        'ダイアログボックスの状態をレジストリに保存

        'prm_acs: (I)パラメータファイルの操作を行うオブジェクト
        'frm: (I)ウィンドウ
        'sct_nm: (I)セクション名

        Dim frm_stt As Integer

        ' Same order as SaveSysParamWnd: capture the state, go Normal, then write the normal
        ' position.
        frm_stt = frm.WindowState
        frm.WindowState = FormWindowState.Normal
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_LEFT, frm.Left)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_TOP, frm.Top)
        prm_acs.WriteParamValue(sct_nm, PKEY_SYS_WND_STATE, frm_stt)

    End Sub
    Public Function MakeFilePath(ByVal pth As String, ByVal fil As String) As String
        'パス名とファイル名からファイルパス(フルパス)を作成

        'pth: (I)パス
        'fil: (I)ファイル名

        Dim c As String

        ' "C:\data" with "a.txt" gives "C:\data\a.txt"; "C:\" or "C:" get no extra separator
        ' ("C:a.txt"); an empty path returns the file name alone.
        If pth = "" Then
            MakeFilePath = fil
        Else
            c = Microsoft.VisualBasic.Right(pth, 1)
            If c = "\" Or c = ":" Then
                MakeFilePath = pth & fil
            Else
                MakeFilePath = pth & "\" & fil
            End If
        End If

    End Function
    ''' <summary>
    ''' A path is treated as absolute when its second character is a colon ("C:..." and also
    ''' "C:a.txt") or when it starts with a backslash (including "\\server\share"); anything else,
    ''' including "", is relative.
    ''' </summary>
    Public Function CheckAbsPath(ByVal pth As String) As Boolean
        'パス名が絶対パスか？

        '戻り値: True=絶対パス False=相対パス
        'pth: (I)パス

        If Mid(pth, 2, 1) = ":" Then
            CheckAbsPath = True
        ElseIf Mid(pth, 1, 1) = "\" Then
            CheckAbsPath = True
        Else
            CheckAbsPath = False
        End If

    End Function
    Public Function MakeDir(ByVal dir_nm As String) As Integer
        'ディレクトリの作成

        'Makeディレクトリ関数:

        '戻り値: Makeディレクトリステータス

        'dir_nm:(I) ディレクトリ名

        Dim dir_inf As IO.DirectoryInfo

        Try
            ' CreateDirectory also creates missing parent folders and succeeds when the folder
            ' already exists. The result is 0 on success, and 2 after the error is shown for any
            ' exception.
            dir_inf = IO.Directory.CreateDirectory(dir_nm)

            MakeDir = 0

        Catch ex As Exception

            ErrMsg(ex.Message, MsgBoxStyle.Critical)
            MakeDir = 2

        End Try

    End Function
    Public Function GetVersionStr() As String
        'バージョン情報取得
        '戻り値: バージョン文字列

        Dim file_nam As String
        Dim file_ver_inf As System.Diagnostics.FileVersionInfo
        Dim Major As Integer
        Dim Minor As Integer
        Dim Revision As Integer

        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetExecutingAssembly()
        file_nam = asm.Location

        ' Reads the file version resource of the running assembly's file, not the assembly
        ' version.
        file_ver_inf = System.Diagnostics.FileVersionInfo.GetVersionInfo(file_nam)

        Major = file_ver_inf.FileMajorPart
        Minor = file_ver_inf.FileMinorPart
        Revision = file_ver_inf.FilePrivatePart

        ' Build part is skipped and minor is padded to two digits, e.g. 1, 2, 5 gives "1.02.5".
        GetVersionStr = _
            Major.ToString & "." & _
            Minor.ToString("00") & "." & _
            Revision.ToString

    End Function
    Public Function FmtHex(ByVal num As Long, ByVal lgh As Integer) As String
        '16進数文字列作成
        '16進数長が指定長より短い場合はゼロパディングする。

        '戻り値: 16進文字列

        'num: (I)数値
        'lgh: (I)長さ

        Dim s As String

        ' PadLeft only lengthens: FmtHex(255, 4) gives "00FF", but &H12345 with length 4 stays
        ' "12345".
        s = Hex(num)
        FmtHex = s.PadLeft(lgh, "0"c)

    End Function
    ''' <summary>
    ''' Splits on trm, trims each token and keeps empty ones; an empty or blank buffer returns 0 and
    ''' leaves tok unchanged.
    ''' </summary>
    Public Function GetTokLst(ByVal buf As String, ByVal trm As String, ByRef tok() As String) As Integer
        '文字列のリストを作成

        '戻り値: トークン数

        'buf: (I)解析対称バッファ
        'trm: (I)トークン区切り
        'tok: (O)トークンリスト

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim tmp_buf As String

        tmp_buf = Trim(buf)

        If tmp_buf = "" Then
            GetTokLst = 0
            Exit Function
        End If

        i = 1
        j = 0
        Do While True
            ' The array grows by one slot per token, so tok always ends with exactly the count
            ' returned.
            ReDim Preserve tok(j)
            ' For "a, b,,c" with ",": k=2 gives "a", k=5 gives "b", k=6 gives "", then no match
            ' gives "c", and the count is 4. A trailing delimiter, as in "a,", adds an empty last
            ' token.
            k = InStr(i, tmp_buf, trm, CompareMethod.Binary)
            If k = 0 Then
                tok(j) = Trim(Mid(tmp_buf, i))
                Exit Do
            End If
            tok(j) = Trim(Mid(tmp_buf, i, k - i))
            ' The search restarts one position past the start of the match, so trm is stepped over
            ' as a single character.
            i = k + 1
            j = j + 1
        Loop

        GetTokLst = j + 1

    End Function
    Public Function GetCodLstIdx(ByVal cod_lst(,) As Object, _
            ByRef srh_key As Object, ByVal key_idx As Integer) As Integer
        '検索キーに一致したコードリストのインデックスを取得する。
        '該当なしの場合は-1を返す。

        '戻り値: コードリストインデックス

        'cod_lst:(I) コードリスト
        'srh_key:(I)  検索キー
        'key_idx:(I)  キーインデックス

        Dim i As Integer

        ' Scans rows 0 to UBound of the first dimension and compares the key_idx column with = on
        ' Objects, bound late; the first matching row wins.
        For i = 0 To UBound(cod_lst)
            If cod_lst(i, key_idx) = srh_key Then
                Return i
            End If
        Next

        Return -1

    End Function
    Public Function GetCodLstDat(ByVal cod_lst(,) As Object, _
            ByRef cod_key As Object) As Object
        'コードキーに一致したコード値を取得する。
        'コードキーが重複した場合、先に検索に掛かったコード値を返す。

        '戻り値: コード値

        Dim idx As Integer

        ' Column 0 holds keys and column 1 holds values. Nothing on no match cannot be told apart
        ' from a stored value of Nothing.
        idx = GetCodLstIdx(cod_lst, cod_key, 0)
        If idx < 0 Then
            Return Nothing
        End If
        Return cod_lst(idx, 1)

    End Function
    Public Function GetCodLstKey(ByVal cod_lst(,) As Object, _
            ByRef cod_dat As Object) As Object
        'コード値に一致したコードキーを取得する。
        'コード値が重複した場合、先に検索に掛かったコードキーを返す。

        '戻り値: コードキー

        Dim idx As Integer

        idx = GetCodLstIdx(cod_lst, cod_dat, 1)
        If idx < 0 Then
            Return Nothing
        End If
        Return cod_lst(idx, 0)

    End Function
    Public Function GetRdioBtnChked(ByVal rdo_btn() As RadioButton) As Integer
        'オン状態となっているオプションボタンのインデックスを取得する。
        '該当するオプションボタンがない場合は-1を返す。

        '戻り値:オプションボタンインデックス

        'rdo_btn():(I/O) オプションボタン配列

        Dim i As Integer

        ' The first checked button wins; an empty array returns -1.
        For i = 0 To UBound(rdo_btn)
            If rdo_btn(i).Checked Then
                Return i
            End If
        Next

        Return -1

    End Function
    Public Sub SetRdioBtnChked(ByVal rdo_btn() As RadioButton, ByVal idx As Integer)
        'オプションボタンのチェックOn/Offを設定する。
        '設定するインデックスが範囲外の場合は、全てOffに設定する。

        'rdo_btn():(I/O) オプションボタン配列
        'idx      : (I)  インデックス

        Dim i As Integer

        ' Every button is cleared first because the array may span several containers, where
        ' automatic unchecking of siblings does not reach.
        For i = 0 To UBound(rdo_btn)
            rdo_btn(i).Checked = False
        Next

        If idx < 0 Or idx > UBound(rdo_btn) Then
            Exit Sub
        End If

        rdo_btn(idx).Checked = True

    End Sub
    Public Function GetCsvStr(ByVal dat As String) As String
        'CSVへ出力可能な文字列へ変換する。

        '戻り値: 変換後の文字列

        'dat: (I)元の文字列

        Dim s As String

        ' Inner quotes are doubled and the whole value is quoted, e.g. ab"c becomes "ab""c".
        s = Replace(dat, """", """""")
        Return """" & s & """"

    End Function
    ''' <summary>
    ''' CStr formats with the current culture and adds no quotes.
    ''' </summary>
    Public Function GetCsvNum(ByVal dat) As String
        'CSVへ出力可能な数値へ変換する。

        '戻り値: 変換後の文字列

        'dat: (I)元の数値

        Return CStr(dat)


    End Function
    Public Function CsvJoinStr(ByVal csv_str As String, ByVal itm As String) As String
        'CSVに文字列項目を追加する。

        '戻り値:追加後のCSV文字列

        'csv_str: (I)元のCSV文字列
        'itm    : (I)追加する項目

        Dim s As String

        ' Nothing starts a new record, but an empty string does not: CsvJoinStr("", "x") gives
        ' ,"x".
        s = """" & itm.Replace("""", """""") & """"
        If Not csv_str Is Nothing Then
            s = csv_str & "," & s
        End If
        CsvJoinStr = s

    End Function
    Public Function CsvJoinNum(ByVal csv_str As String, ByVal itm As Object) As String
        'CSVに数値項目を追加する。

        '戻り値:追加後のCSV文字列

        'csv_str: (I)元のCSV文字列
        'itm    : (I)追加する項目

        Dim s As String

        ' Numbers are appended unquoted through ToString.
        s = itm.ToString
        If Not csv_str Is Nothing Then
            s = csv_str & "," & s
        End If
        CsvJoinNum = s

    End Function
    ''' <summary>
    ''' TickCount is a signed millisecond count that wraps; subtracting Integer.MinValue shifts it
    ''' into 0 to 4294967295, e.g. -5 becomes 2147483643, so it fits a UInt32.
    ''' </summary>
    Public Sub TmrMsStart(ByRef uTmr As UInt32)
        'タイマーのカウントを開始する。

        'uTmr: タイマー

        uTmr = CType(My.Computer.Clock.TickCount - CLng(Integer.MinValue), UInt32)

    End Sub
    Public Function TmrMsElapse(ByVal uTmr As UInt32) As UInt32
        'タイマーのカウントを停止する。経過時間を取得する。

        '戻り値: 経過時間

        'uTmr: タイマー

        Dim uNowTmr As UInt32

        uNowTmr = CType(My.Computer.Clock.TickCount - CLng(Integer.MinValue), UInt32)
        ' A later reading is normally larger, and the difference is the elapsed time.
        If uTmr <= uNowTmr Then
            Return uNowTmr - uTmr
        Else
            ' The counter has wrapped: a start of 4294967290 and a now of 4 give 4294967295 -
            ' 4294967286 + 1 = 10. Intervals longer than the full range of about 49.7 days cannot
            ' be told apart.
            Return UInt32.MaxValue - (uTmr - uNowTmr) + 1UI
        End If

    End Function
    Public Sub SetControlEnabled(ByVal container As Control, ByVal enable As Boolean, _
        Optional ByVal ctrl_name As String = "")
        'コントロールの使用状態変更

        'container: (I)コントロール状態を変更するコントロールを直接あるいは間接的に含むコンテナ
        'enable: (I)True=使用可能 False=使用不可能
        'ctrl_name: (I)コントロール名(ワイルドカード使用可能。)

        Dim ctrl As Control
        ' Every control, containers included, is switched when it matches. With a pattern, a
        ' non-matching panel is left as it is while matching controls inside it still change.
        For Each ctrl In container.Controls
            If ctrl_name = "" Then
                ctrl.Enabled = enable
            ElseIf ctrl.Name Like ctrl_name Then
                ctrl.Enabled = enable
            End If
            If ctrl.HasChildren Then
                SetControlEnabled(ctrl, enable, ctrl_name)
            End If
        Next

    End Sub
    Public Sub SetButtoEnabled(ByVal container As Control, ByVal enable As Boolean, _
        Optional ByVal ctrl_name As String = "")
        'Button の 使用状態変更

        'container: (I)コントロール状態を変更するコントロールを直接あるいは間接的に含むコンテナ
        'enable: (I)True=使用可能 False=使用不可能
        'ctrl_name: (I)コントロール名(ワイルドカード使用可能。)

        Dim ctrl As Control
        For Each ctrl In container.Controls
            ' Only Button controls are changed, but recursion still enters every container.
            If TypeOf ctrl Is Button Then
                If ctrl_name = "" Then
                    ctrl.Enabled = enable
                ElseIf ctrl.Name Like ctrl_name Then
                    ctrl.Enabled = enable
                End If
            End If
            If ctrl.HasChildren Then
                SetButtoEnabled(ctrl, enable, ctrl_name)
            End If
        Next

    End Sub
End Module
