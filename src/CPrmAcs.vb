' Reads and writes INI-style parameters in the file named by ParamFileName through the Win32
' GetPrivateProfileString and WritePrivateProfileString ANSI calls. Every public read goes through
' ReadIniPrm, which grows its buffer until the result fits and tidies single values;
' ReadParamValue then keeps the text before any null, while the list readers split the
' null-separated names with get_ini_prm_itm. The section-name list is cached in cach_sct_lst and
' discarded by each write or clear, so the next call rereads the file. Failures are reported
' through err_dsp_wkr and returned as nonzero codes, 0 meaning success.
Imports System.Runtime.InteropServices

Public Class CPrmAcs

    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = 4096

    Private mParamFileName As String
    ''' <summary>
    ''' Section names from the last full read; Nothing means they must be read from the file again.
    ''' </summary>
    Private cach_sct_lst As Collection              ' 前回セクションリストデータ

    ''' <summary>
    ''' Declare Ansi marshals strings as ANSI; lpReturnedString is a ByVal String preallocated by
    ''' the caller, and what the API writes into it is copied back into that String.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
                ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
                ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, _
                ByVal lpFileName As String) As Integer

#Region "プロパティ"
    '===============================================================================
    '   機能:   Property INIファイル名設定
    '===============================================================================
    Public Property ParamFileName() As String
        Get
            Return (mParamFileName)
        End Get
        Set(ByVal Value As String)
            mParamFileName = Value
        End Set
    End Property
#End Region

#Region "パラメータデータ読込"
    '===============================================================================
    '   機能:   パラメータリスト取得
    '   入力:   sct_nm  ｆセクション名
    '           key_nm  ｆキー名
    '           def_val =   キーが見つからない場合戻す値
    '   出力:   prm_buf =   パラメータ値
    '   返送:   True            success
    '           False           エラー
    '===============================================================================
    Public Function ReadParamValue(ByVal sct_nm As String, ByVal key_nm As String, _
                ByVal def_val As String, _
                ByRef prm_buf As String) As Integer
        Dim prm As String
        Dim ret_code As Integer

        prm = ""
        ' ReadIniPrm returns 0 even for an absent key, in which case the API hands back def_val
        ' itself.
        ret_code = ReadIniPrm(sct_nm, key_nm, def_val, prm, mParamFileName)
        If ret_code = 0 Then
            prm_buf = get_ini_prm(prm)
        Else
            ' On a nonzero code the caller still gets def_val, and the code is passed back to
            ' report the failure.
            prm_buf = def_val
        End If

        Return (ret_code)
    End Function

    '===============================================================================
    '   機能:   パラメータリスト取得
    '   入力:   sct_nm  ｆセクション名
    '   出力:   prm_lst =   パラメータ値コレクション
    '   返送:   Integer     0   success
    '                      0＜  エラー
    '===============================================================================
    Public Function ReadParamListKey(ByVal sct_nm As String, ByRef prm_lst As Collection) As Integer
        Dim prm As String
        Dim prm_itm As String
        Dim ret_code As Integer

        prm = ""
        prm_lst = New Collection

        '--- パラメータ取得
        ret_code = ReadIniPrm(sct_nm, Nothing, Nothing, prm, mParamFileName)
        If ret_code <> 0 Then
            Return (ret_code)
        End If

        '--- パラメータから，データリストを作る X00000X00010...
        prm_itm = get_ini_prm_itm(prm)
        Do While prm_itm <> ""
            prm_lst.Add(prm_itm)
            prm_itm = get_ini_prm_itm()
        Loop

        Return (0)
    End Function

    '===============================================================================
    '   機能:   パラメータリスト取得
    '               全てのセクション
    '   出力:   prm_lst =   パラメータ値コレクション
    '   返送:   Integer     0   success
    '                      0＜  エラー
    '===============================================================================
    Public Function ReadParamListSection(ByRef prm_lst As Collection) As Integer
        Dim prm As String
        Dim prm_itm As String
        Dim i As Integer

        prm = ""
        ' Only the first call, or the first after a write or clear, reads the file.
        If cach_sct_lst Is Nothing Then
            cach_sct_lst = New Collection

            '--- パラメータ取得
            i = ReadIniPrm(Nothing, Nothing, Nothing, prm, mParamFileName)
            If i <> 0 Then
                ' The cache is reset so a failed read is retried on the next call instead of an
                ' empty list staying cached.
                cach_sct_lst = Nothing
                Return (i)
            End If

            '--- パラメータから，データリストを作る X00000X00010...
            prm_itm = get_ini_prm_itm(prm)
            Do While prm_itm <> ""
                cach_sct_lst.Add(prm_itm)
                prm_itm = get_ini_prm_itm()
            Loop
        End If

        ' The cached Collection itself is returned, so every caller shares the same object until
        ' the cache is cleared.
        prm_lst = cach_sct_lst

        Return (0)
    End Function
#End Region

#Region "パラメータデータ書込"

    '===============================================================================
    '   機能:   パラメータリスト書込
    '             すべてのパラメータ値を書込
    '   入力:   sct_nm  =   セクション名
    '           key_nm  =   キー名
    '           wt_prm  =   書込値
    '   返送:   True            success
    '           False           エラー
    '===============================================================================
    Public Function WriteParamValue(ByVal sct_nm As String, ByVal key_nm As String, _
                ByVal wt_prm As String) As Integer
        WriteParamValue = WriteIniPrm(sct_nm, key_nm, wt_prm, mParamFileName)
        ' The cache is dropped whether or not the write succeeded.
        cach_sct_lst = Nothing          ' 追加されたかもしれないのでキャッシュ消去
    End Function
#End Region

#Region "パラメータデータクリア"

    '===============================================================================
    '   機能:   パラメータファイルのクリア
    '   返送:   True            success
    '           False           エラー
    '===============================================================================
    Public Function ClearParamFile() As Integer
        On Error GoTo ClearParamFile_err
        With My.Computer.FileSystem
            ' Overwrites the file with empty text rather than deleting it.
            .WriteAllText(mParamFileName, "", False)
        End With
        cach_sct_lst = Nothing          ' キャッシュ消去
        Return (0)

' Reached only through On Error, since the success path returns above.
ClearParamFile_err:
        err_dsp_wkr(Err.Number & "." & Err.Description & vbCrLf & "ClearParamFileｴﾗｰ: " & mParamFileName, MsgBoxStyle.Critical, "")
        Return (1)
    End Function

#End Region

#Region "INIファイル入出力"

    '===============================================================================
    '   機能:   INIファイル読込
    '   入力:   sct_nm  ｆセクション名
    '           key_nm  ｆキー名
    '           def_val =   キーが見つからない場合戻す値
    '   出力:   prm_buf =   パラメータ値
    '   返送:   True            success
    '           False           エラー
    '===============================================================================
    Private Function ReadIniPrm(ByVal sct_nm As String, ByVal key_nm As String, _
                                ByVal def_val As String, _
                                ByRef prm_buf As String, _
                                ByVal ini_fnm As String) As Integer
        Dim i As Integer
        Dim msg As String
        Dim ln_no As Integer                             'カウンタ用
        Dim ret_no As Long
        Dim buf_len As Long
        Dim rd_buf As String

        prm_buf = ""
        ln_no = 1
        Do
            ' Buffers grow by 2048 characters per attempt, up to 20480 on the tenth; a result
            ' still not fitting after that is reported and gives code 2.
            If ln_no > 10 Then

                err_dsp_wkr(MSG_ERR_PRG & vbCrLf _
                            & "ReadIniPrm() GetPrivateProfileString Buffer Overflow " & vbCrLf _
                            & "File:" & ini_fnm & vbCrLf _
                            & "SECTION:" & sct_nm & " KEY:" & key_nm, _
                            MsgBoxStyle.Critical, "")
                Return (2)
            End If
            rd_buf = Space(ln_no * 2048)                                                   '領域取得
            buf_len = Len(rd_buf)
            ret_no = GetPrivateProfileString(sct_nm, key_nm, def_val, rd_buf, buf_len, ini_fnm)
            ' A return of 0 means an empty result or a failure; LastDllError decides, and the
            ' codes listed here count as success with prm_buf left empty.
            If ret_no = 0 Then
                i = Err.LastDllError
                Select Case i
                    Case 0
                        Return (0)
                    Case 2, 18, 997
                        Return (0)
                    Case Else
                        If i = 1400 Then Return (0)

                        msg = MSG_ERR_PRM_RD
                        ' Each Replace changes only the first remaining "$", so the template's
                        ' placeholders are filled in order with description, file, section and
                        ' key.
                        msg = Replace(msg, "$", Err.Description, 1, 1)
                        msg = Replace(msg, "$", ini_fnm, 1, 1)
                        msg = Replace(msg, "$", sct_nm, 1, 1)
                        msg = Replace(msg, "$", key_nm, 1, 1)
                        err_dsp_wkr(msg, MsgBoxStyle.Critical, "")
                        Return (1)
                End Select
            End If
            ' The API truncates a result that does not fit and returns a length near buf_len, so a
            ' return of buf_len - 2 or more is taken as possibly truncated and the loop repeats;
            ' for example 2046 from a 2048 buffer retries with 4096.
            ln_no = ln_no + 1
        Loop Until ret_no < (buf_len - 2)
        ' Only the ret_no characters that the call returned are kept, without the terminating null
        ' and the unused buffer, so the quote check below sees the value's last character.
        rd_buf = Left(rd_buf, ret_no)

        '--- タブ以降の文字を取り除く
        i = InStr(rd_buf, vbTab)
        ' For a stored value "10", tab, "comment" only "10" is kept.
        If i > 0 Then
            rd_buf = Left(rd_buf, i - 1)
        End If

        '   余分なスペースをとる
        rd_buf = Trim(rd_buf)

        '   両端に " があればとる
        If Left(rd_buf, 1) = """" And Right(rd_buf, 1) = """" Then
            ' After Trim has removed outer spaces, quotes let a value keep its own: a stored " a "
            ' in quotes becomes a with one space on each side.
            rd_buf = Mid(rd_buf, 2, Len(rd_buf) - 2)
        End If

        prm_buf = rd_buf
        Return (0)
    End Function

    '===============================================================================
    '   機能:   iniファイル書込
    '   入力:   sct_nm =   セクション名
    '           key_nm  =   キー名
    '           wt_prm  =   書込文字列
    '           ini_fnm =   iniﾌｧｲﾙ名
    '   返送:   True            success
    '           False           エラー
    '===============================================================================
    Private Function WriteIniPrm(ByVal sct_nm As String, ByVal key_nm As String, _
                                 ByVal wt_prm As String, _
                                 ByVal ini_fnm As String) As Integer
        Dim msg As String
        Dim ret_no As Long

        ' Returns 1 whenever the API reports failure, but shows a message only when LastDllError
        ' is set.
        ret_no = WritePrivateProfileString(sct_nm, key_nm, wt_prm, ini_fnm)
        If ret_no = 0 Then
            If Err.LastDllError <> 0 Then
                msg = MSG_ERR_PRM_WT
                msg = Replace(msg, "$", ini_fnm, 1, 1)
                msg = Replace(msg, "$", sct_nm, 1, 1)
                msg = Replace(msg, "$", key_nm, 1, 1)
                msg = Replace(msg, "$", wt_prm, 1, 1)
                err_dsp_wkr(msg, MsgBoxStyle.Critical, "")
            End If
            Return (1)
        Else
            Return (0)
        End If
    End Function

    '===============================================================================
    '   機能:   初期化パラメータ値取得
    '            NULLまでの文字列を返す
    '   入力:   prm_buf =   iniパラメータ
    '   返送：     パラメータ値
    '===============================================================================
    Private Function get_ini_prm(ByVal prm_buf As String) As String
        Dim ret_vl As String
        Dim ep As Integer

        '--- 値の中にcharacter(0)があると、それで文字列が終了するとみなされる。
        ep = InStr(prm_buf, vbNullChar)
        ' Without a null character the whole buffer is the value.
        If ep = 0 Then
            ret_vl = prm_buf
        Else
            ret_vl = Left(prm_buf, ep - 1)
        End If

        Return (ret_vl)
    End Function

    '===============================================================================
    '   機能:   LISTデータ取得
    '   入力:   prm_buf =   iniパラメータ
    '   返送：     パラメータ値無い時は ""
    '===============================================================================
    Private Function get_ini_prm_itm(Optional ByVal prm_buf As String = "") As String
        ' These Static locals keep the list and read position between calls on this instance: a
        ' non-empty prm_buf starts a new list and a call without it returns the next item, so one
        ' list must be read to its end before another starts.
        Static prm_lst As String
        Static p As Integer
        Static e As Integer

        If prm_buf <> "" Then
            prm_lst = prm_buf
            p = 1                           ' 開始位置
            e = 0                           ' 終端位置
        End If

        ' p is 0 only before any list has been given on this instance.
        If p = 0 Then Return ("")           ' データが無い

        '--- 値の中にcharacter(0)があると、それで文字列が終了するとみなされる。
        e = InStr(p, prm_lst, vbNullChar)
        If e = 0 Then Return ("")           ' 終端 (0が続く場合)
        ' Two nulls in a row mark the end of the list.
        If e = p Then Return ("")           ' 次も 0

        get_ini_prm_itm = Mid(prm_lst, p, e - p)
        ' Skips the null so the next call starts at the following item.
        p = e + 1                           ' 次の開始位置

    End Function

#End Region

#Region "エラー処理"

    '===============================================================================
    '   機能:   ワーニングメッセージをファイルに書込む
    '   入力:   msg =   表示文字列
    '           btn =   ボタンの種類 (デフォルト＝OKボタン)
    '           titl = タイトル (空白)
    '===============================================================================
    Private Sub err_dsp_wkr(ByVal msg As String, ByVal btn As Integer, _
                            Optional ByVal titl As String = "")
        ' MsgBoxStyle.OkOnly is 0, so btn reaches ErrMsg unchanged.
        ErrMsg(msg, btn + MsgBoxStyle.OkOnly, titl)
    End Sub


#End Region

End Class
