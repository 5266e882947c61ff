' Shows measurement records in a grid bound to gMeasData.MeasData and drives a device through
' gComm with buttons that fetch data, set the device clock, clear the device's data and save the
' records to a file. On load the version is appended to the title, Startup runs, the grid columns
' are bound, and then the saved window placement is applied. On close, communication is cancelled
' before the placement is saved. Each communication button opens the port with gSetting, disables
' the btnCom* buttons, sends one command, waits a second, closes the port, re-enables the buttons
' and then reports the result unless communication was cancelled. dsp_mes_data writes the row
' numbers and OK/NG text into the grid after a fetch, and CellFormatting colours any row whose
' result text is MSG_RESULT_NG.
Option Explicit On 

Imports System.Reflection

Public Class frmMain

#Region "グリッドコラム"

    ''' <summary>
    ''' Each value is a column index in dgvList: gcDAT_NO is 0 and gcDIF_LFT_AFT is 12, giving 13
    ''' columns. dsp_init, dsp_mes_data and dgvList_CellFormatting index Columns and Cells by these
    ''' values, so their order must match the grid's column order.
    ''' </summary>
    Public Enum grdCOL_List
        gcDAT_NO = 0                      'No.
        gcRESULT                          '結果
        gcCOW_NO                          'COW NO.
        gcDATE                            '測定日付
        gcTIME                            '測定時刻
        gcABS_RGT_FRT                     'ABS Right front
        gcABS_RGT_AFT                     'ABS After right
        gcABS_LFT_FRT                     'ABS Left front
        gcABS_LFT_AFT                     'ABS After left
        gcDIF_RGT_FRT                     'DIF Right front 
        gcDIF_RGT_AFT                     'DIF After right 
        gcDIF_LFT_FRT                     'DIF Left front 
        gcDIF_LFT_AFT                     'DIF After left 
    End Enum


#End Region

#Region "フォームイベント処理"

    ''' <summary>
    ''' The window placement is restored last, after the grid is set up, and the call passes the
    ''' form's current bounds and state along with the section key PSCT_SYS_MAIN_WND.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        '初期処理
        Text &= GetVersionStr()
        Call Startup()
        Call dsp_init()
        Call LoadSysParamWnd(gAcsPrmInf, Me, PSCT_SYS_MAIN_WND, Me.Left, Me.Top, Me.Width, Me.Height, Me.WindowState)

    End Sub

    ''' <summary>
    ''' Communication is cancelled first, so a command still running is stopped before the window
    ''' placement is written under the same section key that was used on load.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '終了処理
        Call gComm.ComCancel()                          '通信中止

        Call SaveSysParamWnd(gAcsPrmInf, Me, PSCT_SYS_MAIN_WND)

    End Sub

#End Region

#Region "画面制御処理"

    ''' <summary>
    ''' Header texts use vbCrLf so that each measurement header shows on two lines, for example
    ''' "ABS" above "Right front".
    ''' </summary>
    Private Sub dsp_init()

        'グリッドの初期化
        With dgvList

            'ヘッダー
            .Columns(grdCOL_List.gcABS_RGT_FRT).HeaderText = "ABS" & vbCrLf & "Right front"
            .Columns(grdCOL_List.gcABS_RGT_AFT).HeaderText = "ABS" & vbCrLf & "After right"
            .Columns(grdCOL_List.gcABS_LFT_FRT).HeaderText = "ABS" & vbCrLf & "Left front"
            .Columns(grdCOL_List.gcABS_LFT_AFT).HeaderText = "ABS" & vbCrLf & "After left"
            .Columns(grdCOL_List.gcDIF_RGT_FRT).HeaderText = "DIF" & vbCrLf & "Right front"
            .Columns(grdCOL_List.gcDIF_RGT_AFT).HeaderText = "DIF" & vbCrLf & "After right"
            .Columns(grdCOL_List.gcDIF_LFT_FRT).HeaderText = "DIF" & vbCrLf & "Left front"
            .Columns(grdCOL_List.gcDIF_LFT_AFT).HeaderText = "DIF" & vbCrLf & "After left"

            ' Turning off auto generation before DataSource is assigned keeps only the grid's own
            ' columns, instead of adding a column for every field of the data source.
            .AutoGenerateColumns = False                                    'コラム自動生成の抑止

            'コラムのデータソース項目名設定
            Dim sList As Object(,) = New Object(12, 2) {}
            ' Each row of sList describes one grid column: element 0 is the grid column index,
            ' element 1 is a CMeasData.enmField value, and element 2 is the display format. New
            ' Object(12, 2) gives upper bounds of 12 and 2, which is 13 rows of 3 entries, one row
            ' per grid column.
            sList(grdCOL_List.gcDAT_NO, 0) = grdCOL_List.gcDAT_NO
            sList(grdCOL_List.gcDAT_NO, 1) = CMeasData.enmField.intNo
            sList(grdCOL_List.gcDAT_NO, 2) = ""
            sList(grdCOL_List.gcRESULT, 0) = grdCOL_List.gcRESULT
            sList(grdCOL_List.gcRESULT, 1) = CMeasData.enmField.strResult
            sList(grdCOL_List.gcRESULT, 2) = ""
            sList(grdCOL_List.gcCOW_NO, 0) = grdCOL_List.gcCOW_NO
            sList(grdCOL_List.gcCOW_NO, 1) = CMeasData.enmField.intCowNo
            sList(grdCOL_List.gcCOW_NO, 2) = ""
            sList(grdCOL_List.gcDATE, 0) = grdCOL_List.gcDATE
            sList(grdCOL_List.gcDATE, 1) = CMeasData.enmField.strDate
            sList(grdCOL_List.gcDATE, 2) = ""
            sList(grdCOL_List.gcTIME, 0) = grdCOL_List.gcTIME
            sList(grdCOL_List.gcTIME, 1) = CMeasData.enmField.strTime
            sList(grdCOL_List.gcTIME, 2) = ""

            sList(grdCOL_List.gcABS_RGT_FRT, 0) = grdCOL_List.gcABS_RGT_FRT
            sList(grdCOL_List.gcABS_RGT_FRT, 1) = CMeasData.enmField.dblAbsRgtFrt
            ' The format "0.0" shows one decimal place, so 2 is shown as "2.0". An empty format,
            ' as in the first five rows, leaves the default display.
            sList(grdCOL_List.gcABS_RGT_FRT, 2) = "0.0"
            sList(grdCOL_List.gcABS_RGT_AFT, 0) = grdCOL_List.gcABS_RGT_AFT
            sList(grdCOL_List.gcABS_RGT_AFT, 1) = CMeasData.enmField.dblAbsRgtAft
            sList(grdCOL_List.gcABS_RGT_AFT, 2) = "0.0"
            sList(grdCOL_List.gcABS_LFT_FRT, 0) = grdCOL_List.gcABS_LFT_FRT
            sList(grdCOL_List.gcABS_LFT_FRT, 1) = CMeasData.enmField.dblAbsLftFrt
            sList(grdCOL_List.gcABS_LFT_FRT, 2) = "0.0"
            sList(grdCOL_List.gcABS_LFT_AFT, 0) = grdCOL_List.gcABS_LFT_AFT
            sList(grdCOL_List.gcABS_LFT_AFT, 1) = CMeasData.enmField.dblAbsLftAft
            sList(grdCOL_List.gcABS_LFT_AFT, 2) = "0.0"
            sList(grdCOL_List.gcDIF_RGT_FRT, 0) = grdCOL_List.gcDIF_RGT_FRT
            sList(grdCOL_List.gcDIF_RGT_FRT, 1) = CMeasData.enmField.dblDifRgtFrt
            sList(grdCOL_List.gcDIF_RGT_FRT, 2) = "0.0"
            sList(grdCOL_List.gcDIF_RGT_AFT, 0) = grdCOL_List.gcDIF_RGT_AFT
            sList(grdCOL_List.gcDIF_RGT_AFT, 1) = CMeasData.enmField.dblDifRgtAft
            sList(grdCOL_List.gcDIF_RGT_AFT, 2) = "0.0"
            sList(grdCOL_List.gcDIF_LFT_FRT, 0) = grdCOL_List.gcDIF_LFT_FRT
            sList(grdCOL_List.gcDIF_LFT_FRT, 1) = CMeasData.enmField.dblDifLftFrt
            sList(grdCOL_List.gcDIF_LFT_FRT, 2) = "0.0"
            sList(grdCOL_List.gcDIF_LFT_AFT, 0) = grdCOL_List.gcDIF_LFT_AFT
            sList(grdCOL_List.gcDIF_LFT_AFT, 1) = CMeasData.enmField.dblDifLftAft
            sList(grdCOL_List.gcDIF_LFT_AFT, 2) = "0.0"

            ' GetUpperBound(0) is 12, so all 13 rows of sList are applied.
            For n As Integer = 0 To sList.GetUpperBound(0)
                Dim nIdxCol As Integer = CInt(sList(n, 0))                          'データソースインデックス
                Dim nIdxData As Integer = CInt(sList(n, 1))                         'データソースインデックス
                Dim sFormat As String = CStr(sList(n, 2))                           '表示フォーマット
                ' Enum.GetName turns the field number back into its member name, for example
                ' dblAbsRgtFrt becomes "dblAbsRgtFrt". That name is used as the DataPropertyName,
                ' so the enmField member names must match the field names of MeasData.
                Dim sDataSrc As String = System.Enum.GetName(GetType(CMeasData.enmField), nIdxData) 'データソース項目名取得
                .Columns(nIdxCol).DataPropertyName = sDataSrc                       'データソース項目名のバインド
                .Columns(nIdxCol).DefaultCellStyle.Format = sFormat                 'フォーマット設定
            Next

            ' The data source is assigned only after every DataPropertyName is set, so the columns
            ' bind by name as soon as rows appear.
            .DataSource = gMeasData.MeasData                                    'バインドするデータソースを設定

        End With

        '手動でのプロパティ指定（2重バッファリング設定）
        Dim objType As Type = GetType(DataGridView)                            '使用するプロパティのあるタイプを取得
        ' DoubleBuffered is not public on DataGridView, so it is read through reflection with
        ' Instance and NonPublic flags and then set to True to cut flicker while the grid redraws.
        Dim pi As PropertyInfo = objType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic) '非公開のインスタンスプロパティを取得
        pi.SetValue(dgvList, True, Nothing)                                     '2重バッファリングのプロパティ値を設定

    End Sub

    ''' <summary>
    ''' This assumes that grid row n shows data row n, since both are indexed by the same nRow.
    ''' </summary>
    Private Sub dsp_mes_data()

        '測定データ展開
        With dgvList
            With gMeasData.MeasData
                For nRow As Integer = 0 To .Rows.Count - 1    '全行

                    '行データ取得
                    Dim row As System.Data.DataRow = .Rows(nRow)
                    ' The No. cell is 1-based, so data row 0 is shown as 1.
                    Dim rowDsp As DataGridViewRow = dgvList.Rows(nRow)

                    'No.
                    rowDsp.Cells(grdCOL_List.gcDAT_NO).Value = nRow + 1

                    '結果
                    Dim nRes As Integer = CInt(row.Item(CMeasData.enmField.intResult))
                    Dim sRes As String
                    ' A result of 0 is OK and any other number is NG; the NG text is what
                    ' dgvList_CellFormatting colours.
                    If nRes = 0 Then
                        sRes = MSG_RESULT_OK
                    Else
                        sRes = MSG_RESULT_NG
                    End If
                    ' The OK/NG text goes into the Result cell, and dgvList_CellFormatting colours
                    ' the row based on that text.
                    rowDsp.Cells(grdCOL_List.gcRESULT).Value = sRes

                Next
            End With
        End With

    End Sub

#End Region

#Region "ボタンイベント処理"

    Private Sub btnComSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComSetting.Click
        '設定ボタン
        frmSetting.Display()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        '終了ボタン
        Me.Close()
    End Sub

    ''' <summary>
    ''' The buffer is cleared before the port is opened, so the old data is gone even if ComOpen
    ''' fails and the method exits early.
    ''' </summary>
    Private Sub btnComReceive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComReceive.Click
        '受信ボタン
        Dim sErr As String = Nothing                                    'エラー文字列

        '受信バッファ初期化
        gMeasData.Clear()

        With gComm

            'オープン
            If Not .ComOpen(gSetting, False) Then Exit Sub              'ポートオープン

            ' Every button whose name matches btnCom* is disabled while the command runs, which
            ' stops a second command from starting before the port is closed.
            Call SetButtoEnabled(Me, False, "btnCom*")                  'ボタンdisabled

            Dim nRc As CComm.enmComResult = .CmdGetData(sErr)           '測定データ取得コマンド発行

            ' The grid is filled whatever nRc is, so any rows that were received are shown even
            ' when the command reports an error.
            Call dsp_mes_data()                                         '測定データ展開

            Call Sleep(1000)                                            'sleep

            Call .ComClose()                                            'ポートクローズ

            Call SetButtoEnabled(Me, True, "btnCom*")                   'ボタンenabled

            ' On a cancel, the port has already been closed and the buttons re-enabled, and both
            ' the success message and the error message are skipped.
            If .IsComCancel Then Exit Sub                               '通信キャンセルなら抜ける

            'コマンド結果判定
            If nRc = CComm.enmComResult.ComOk Then
                Call DspMsgCmn(MSG_GET_DATA, MsgBoxStyle.Information)
            Else
                ' sErr is appended after a blank line to give the details of a failed response.
                Call ErrMsg(MSG_ERR_COM_RSP & vbCrLf & vbCrLf & sErr, MsgBoxStyle.Critical, "")
            End If

        End With

    End Sub

    ''' <summary>
    ''' The confirmation defaults to No (DefaultButton2), so an accidental Enter does not change the
    ''' device clock.
    ''' </summary>
    Private Sub btnComDateSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComDateSet.Click
        '時刻設定ボタン
        Dim sErr As String = Nothing                                    'エラー文字列

        '確認メッセージ
        If Not DspMsgCmn(MSG_DATE_SET_CHK, _
                         MsgBoxStyle.Information Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            Exit Sub
        End If

        With gComm

            'オープン
            If Not .ComOpen(gSetting, False) Then Exit Sub              'ポートオープン

            Call SetButtoEnabled(Me, False, "btnCom*")                  'ボタンdisabled

            ' Now() is read when the command is built, so the device gets the PC time at the
            ' moment of sending.
            Dim nRc As CComm.enmComResult = .CmdDateSet(Now(), sErr)    '時刻設定コマンド発行

            Call Sleep(1000)                                            'sleep

            Call .ComClose()                                             'ポートクローズ

            Call SetButtoEnabled(Me, True, "btnCom*")                   'ボタンenabled

            If .IsComCancel Then Exit Sub                               '通信キャンセルなら抜ける

            'コマンド結果判定
            If nRc = CComm.enmComResult.ComOk Then
                Call DspMsgCmn(MSG_DATE_SET, MsgBoxStyle.Information)
            Else
                Call ErrMsg(MSG_ERR_COM_RSP & vbCrLf & vbCrLf & sErr, MsgBoxStyle.Critical, "")
            End If

        End With

    End Sub

    ''' <summary>
    ''' The same open, send, close and report sequence as the clock button is used, with a
    ''' confirmation that defaults to No before the device data is cleared.
    ''' </summary>
    Private Sub btnComDataClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComDataClr.Click
        'データクリアボタン
        Dim sErr As String = Nothing                                    'エラー文字列

        '確認メッセージ
        If Not DspMsgCmn(MSG_DATA_CLR_CHK, _
                         MsgBoxStyle.Information Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            Exit Sub
        End If

        With gComm

            'オープン
            If Not .ComOpen(gSetting, False) Then Exit Sub              'ポートオープン

            Call SetButtoEnabled(Me, False, "btnCom*")                  'ボタンdisabled

            Dim nRc As CComm.enmComResult = .CmdDataClear(sErr)         'データクリアコマンド発行

            Call Sleep(1000)                                            'sleep

            Call .ComClose()                                             'ポートクローズ

            Call SetButtoEnabled(Me, True, "btnCom*")                   'ボタンenabled

            If .IsComCancel Then Exit Sub                               '通信キャンセルなら抜ける

            'コマンド結果判定
            If nRc = CComm.enmComResult.ComOk Then
                Call DspMsgCmn(MSG_DATA_CLR, MsgBoxStyle.Information)
            Else
                Call ErrMsg(MSG_ERR_COM_RSP & vbCrLf & vbCrLf & sErr, MsgBoxStyle.Critical, "")
            End If

        End With

    End Sub

    ''' <summary>
    ''' With no records, the method returns silently without showing a dialog or a message.
    ''' </summary>
    Private Sub btnComSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComSave.Click
        '保存ボタン

        'データの存在チェック
        If gMeasData.DataCount = 0 Then Exit Sub

        Dim blRc As Boolean

        With sfdBrows
            .Title = MSG_MES_SAV_HDR                                            '保存ダイアログのタイトル設定
            .Filter = MSG_MES_FIL_FLT                                           'フィルタ
            ' HH is the 24-hour clock, so 14:05:09 gives 140509 for the time part.
            .FileName = Now().ToString("yyMMddHHmmss")                          'ファイル名初期値設定
            ' If the dialog is cancelled, nothing is written.
            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            ' The success message appears only when WriteFile returns True, and nothing is shown
            ' here when it returns False.
            blRc = gMeasData.WriteFile(.FileName)
            If blRc Then Call DspMsgCmn(MSG_SAVE_DATA, MsgBoxStyle.Information)
        End With

    End Sub

#End Region

#Region "その他"

    ''' <summary>
    ''' The handler runs for every cell that is painted. For the Result column, it sets the style of
    ''' the whole row, so an NG result gives the entire row the pink background (255, 220, 255).
    ''' </summary>
    Private Sub dgvList_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvList.CellFormatting
        '表示データ設定
        With dgvList
            If e.ColumnIndex = grdCOL_List.gcRESULT Then                '結果
                Dim clrBack, clrFore As Color
                ' The comparison is against the displayed text that dsp_mes_data wrote, so any
                ' value other than MSG_RESULT_NG resets the row to the window colours.
                If e.Value = MSG_RESULT_NG Then
                    clrBack = Color.FromArgb(255, 220, 255)             'NGなら色分け
                    clrFore = SystemColors.WindowText
                Else
                    clrBack = SystemColors.Window
                    clrFore = SystemColors.WindowText
                End If
                .Rows(e.RowIndex).DefaultCellStyle.BackColor = clrBack
                .Rows(e.RowIndex).DefaultCellStyle.ForeColor = clrFore
            End If
            ' The selection colours are copied from the cell's normal colours for every cell, so a
            ' selected row keeps its OK or NG colouring instead of taking the system highlight.
            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
            e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
        End With
    End Sub

#End Region


End Class
