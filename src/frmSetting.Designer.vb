<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblComPort = New System.Windows.Forms.Label
        Me.cmbComPort = New System.Windows.Forms.ComboBox
        Me.btnCfmCancel = New System.Windows.Forms.Button
        Me.btnCfmOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblComPort
        '
        Me.lblComPort.AutoSize = True
        Me.lblComPort.Location = New System.Drawing.Point(37, 29)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(77, 16)
        Me.lblComPort.TabIndex = 0
        Me.lblComPort.Text = "COM Port"
        '
        'cmbComPort
        '
        Me.cmbComPort.FormattingEnabled = True
        Me.cmbComPort.Location = New System.Drawing.Point(162, 26)
        Me.cmbComPort.Name = "cmbComPort"
        Me.cmbComPort.Size = New System.Drawing.Size(115, 24)
        Me.cmbComPort.TabIndex = 1
        '
        'btnCfmCancel
        '
        Me.btnCfmCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCfmCancel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCfmCancel.Location = New System.Drawing.Point(278, 102)
        Me.btnCfmCancel.Name = "btnCfmCancel"
        Me.btnCfmCancel.Size = New System.Drawing.Size(110, 40)
        Me.btnCfmCancel.TabIndex = 11
        Me.btnCfmCancel.Text = "キャンセル"
        Me.btnCfmCancel.UseVisualStyleBackColor = True
        '
        'btnCfmOK
        '
        Me.btnCfmOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCfmOK.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCfmOK.Location = New System.Drawing.Point(162, 102)
        Me.btnCfmOK.Name = "btnCfmOK"
        Me.btnCfmOK.Size = New System.Drawing.Size(110, 40)
        Me.btnCfmOK.TabIndex = 10
        Me.btnCfmOK.Text = "OK"
        Me.btnCfmOK.UseVisualStyleBackColor = True
        '
        'frmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 154)
        Me.Controls.Add(Me.btnCfmCancel)
        Me.Controls.Add(Me.btnCfmOK)
        Me.Controls.Add(Me.cmbComPort)
        Me.Controls.Add(Me.lblComPort)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setting"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents cmbComPort As System.Windows.Forms.ComboBox
    Friend WithEvents btnCfmCancel As System.Windows.Forms.Button
    Friend WithEvents btnCfmOK As System.Windows.Forms.Button
End Class
