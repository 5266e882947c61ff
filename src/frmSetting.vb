''' <summary>
''' Modal dialog that edits the COM port stored in gSetting. On load it fills the combo box with the
''' port names from gComm and shows the current port. OK copies the combo text back into
''' gSetting.ComPort and writes it to the parameter file through SavePrmInfo, while Cancel only
''' closes the form. Display shows the form and uses mCfmFlg to report which way it was closed, so
''' Startup must already have created gComm and filled gSetting.
''' </summary>
Public Class frmSetting

#Region " Declaration "
    '==============================================================================
    '  Parameters
    '==============================================================================
    Private mCfmFlg As Boolean   '// 確認フラグ
    ''' <summary>
    ''' mCfmFlg stays True when the form is closed by Cancel or the window's close box; only the OK
    ''' handler clears it before closing.
    ''' </summary>
    Private mInpChg As Boolean   '// 入力値変更フラグ

#End Region

    '==============================================================================
    '  Function :
    '
    '  Parameters :
    '
    '==============================================================================
    '------------------------------------------------------------------------------
    '   Display - DialogBox表示処理
    '------------------------------------------------------------------------------
    Public Function Display() As Boolean
        ' Reset before each showing so that a reused form instance does not carry over a False
        ' from an earlier OK.
        mCfmFlg = True

        '------ DialogBox表示
        Me.ShowDialog()
        ' Display therefore returns False when OK saved the port and True for any other way of
        ' closing.
        Display = mCfmFlg
    End Function

    '------------------------------------------------------------------------------
    '   dsp_lst_com_port - COMポート一覧表示
    '------------------------------------------------------------------------------
    Private Sub dsp_lst_com_port()
        Dim cports() As String
        Dim i As Integer
        '------ リストボックス クリア
        cports = gComm.GetComPortList
        With cmbComPort
            .Items.Clear()

            '------ リストボックスへの登録
            For i = 0 To cports.GetUpperBound(0)
                .Items.Add(cports(i))
            Next
        End With
    End Sub

    '------------------------------------------------------------------------------
    '   dsp_prm - パラメータ表示
    '------------------------------------------------------------------------------
    Private Sub dsp_prm()
        cmbComPort.Text = gSetting.ComPort
    End Sub

    '------------------------------------------------------------------------------
    '   upd_prm - パラメータ更新
    '------------------------------------------------------------------------------
    Private Sub upd_prm()
        ' Whatever text is in the combo box is taken as is, including a typed name that is not in
        ' the list or an empty string; nothing is checked here.
        gSetting.ComPort = cmbComPort.Text
    End Sub

    '==============================================================================
    '  Event :
    '
    '  Parameters :
    '
    '==============================================================================
    '------------------------------------------------------------------------------
    '   frmSetting_Load - フォームロード処理
    '------------------------------------------------------------------------------
    Private Sub frmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------ COMポート一覧表示
        dsp_lst_com_port()
        ' Set after the list is filled so that the stored port, e.g. the default COM1, appears as
        ' the current choice.
        cmbComPort.Text = gSetting.ComPort
    End Sub

    '------------------------------------------------------------------------------
    '   btnCfmOK_Click - OKボタン押下
    '------------------------------------------------------------------------------
    Private Sub btnCfmOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCfmOK.Click
        ' Order matters: gSetting must be updated first, because SavePrmInfo writes
        ' gSetting.ComPort and not the combo text.
        Call upd_prm()
        Call SavePrmInfo()
        ' Cleared only after the save has run, so Display returns False only when the OK path got
        ' this far.
        mCfmFlg = False
        Me.Close()
    End Sub

    '------------------------------------------------------------------------------
    '   btnCfmCancel_Click - キャンセルボタン押下
    '------------------------------------------------------------------------------
    Private Sub btnCfmCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCfmCancel.Click
        ' Leaves gSetting and the parameter file unchanged and mCfmFlg True.
        Me.Close()
    End Sub
End Class
