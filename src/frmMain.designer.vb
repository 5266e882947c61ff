<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle1 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle2 = New System.Windows.Forms.DataGridViewCellStyle
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnComSetting = New System.Windows.Forms.Button
        Me.dgvList = New System.Windows.Forms.DataGridView
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnComSave = New System.Windows.Forms.Button
        Me.btnComDataClr = New System.Windows.Forms.Button
        Me.btnComDateSet = New System.Windows.Forms.Button
        Me.btnComReceive = New System.Windows.Forms.Button
        Me.sfdBrows = New System.Windows.Forms.SaveFileDialog
        Me.clmNo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmResult = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmCowNo = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmDate = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmTime = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmAbsRgtFront = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmAbsRgtAfter = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmAbsLftFront = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmAbsLftAfter = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmDifRgtFront = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmDifRgtAfter = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmDifLftFront = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmDifLftAfter = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnExit)
        Me.GroupBox1.Controls.Add(Me.btnComSetting)
        Me.GroupBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(9, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(910, 62)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(782, 14)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(120, 40)
        Me.btnExit.TabIndex = 14
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnComSetting
        '
        Me.btnComSetting.Location = New System.Drawing.Point(7, 14)
        Me.btnComSetting.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.btnComSetting.Name = "btnComSetting"
        Me.btnComSetting.Size = New System.Drawing.Size(120, 40)
        Me.btnComSetting.TabIndex = 13
        Me.btnComSetting.Text = "Setting"
        Me.btnComSetting.UseVisualStyleBackColor = True
        '
        'dgvList
        '
        Me.dgvList.AllowUserToAddRows = False
        Me.dgvList.AllowUserToDeleteRows = False
        Me.dgvList.AllowUserToResizeRows = False
        Me.dgvList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmNo, Me.clmResult, Me.clmCowNo, Me.clmDate, Me.clmTime, Me.clmAbsRgtFront, Me.clmAbsRgtAfter, Me.clmAbsLftFront, Me.clmAbsLftAfter, Me.clmDifRgtFront, Me.clmDifRgtAfter, Me.clmDifLftFront, Me.clmDifLftAfter})

        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvList.DefaultCellStyle = DataGridViewCellStyle12
        Me.dgvList.Location = New System.Drawing.Point(9, 72)
        Me.dgvList.Name = "dgvList"
        Me.dgvList.ReadOnly = True
        Me.dgvList.RowHeadersVisible = False
        Me.dgvList.RowTemplate.Height = 21
        Me.dgvList.Size = New System.Drawing.Size(768, 367)
        Me.dgvList.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.btnComSave)
        Me.GroupBox2.Controls.Add(Me.btnComDataClr)
        Me.GroupBox2.Controls.Add(Me.btnComDateSet)
        Me.GroupBox2.Controls.Add(Me.btnComReceive)
        Me.GroupBox2.Location = New System.Drawing.Point(783, 65)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(136, 374)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        '
        'btnComSave
        '
        Me.btnComSave.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnComSave.Location = New System.Drawing.Point(8, 236)
        Me.btnComSave.Margin = New System.Windows.Forms.Padding(3, 20, 3, 3)
        Me.btnComSave.Name = "btnComSave"
        Me.btnComSave.Size = New System.Drawing.Size(120, 50)
        Me.btnComSave.TabIndex = 17
        Me.btnComSave.Text = "SAVE"
        Me.btnComSave.UseVisualStyleBackColor = True
        '
        'btnComDataClr
        '
        Me.btnComDataClr.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnComDataClr.Location = New System.Drawing.Point(8, 163)
        Me.btnComDataClr.Margin = New System.Windows.Forms.Padding(3, 20, 3, 3)
        Me.btnComDataClr.Name = "btnComDataClr"
        Me.btnComDataClr.Size = New System.Drawing.Size(120, 50)
        Me.btnComDataClr.TabIndex = 16
        Me.btnComDataClr.Text = "DATA CLEAR"
        Me.btnComDataClr.UseVisualStyleBackColor = True
        '
        'btnComDateSet
        '
        Me.btnComDateSet.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnComDateSet.Location = New System.Drawing.Point(8, 90)
        Me.btnComDateSet.Margin = New System.Windows.Forms.Padding(3, 20, 3, 3)
        Me.btnComDateSet.Name = "btnComDateSet"
        Me.btnComDateSet.Size = New System.Drawing.Size(120, 50)
        Me.btnComDateSet.TabIndex = 15
        Me.btnComDateSet.Text = "DATE && TIME"
        Me.btnComDateSet.UseVisualStyleBackColor = True
        '
        'btnComReceive
        '
        Me.btnComReceive.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnComReceive.Location = New System.Drawing.Point(8, 17)
        Me.btnComReceive.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.btnComReceive.Name = "btnComReceive"
        Me.btnComReceive.Size = New System.Drawing.Size(120, 50)
        Me.btnComReceive.TabIndex = 14
        Me.btnComReceive.Text = "Received data"
        Me.btnComReceive.UseVisualStyleBackColor = True
        '
        'clmNo
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.clmNo.DefaultCellStyle = DataGridViewCellStyle4
        Me.clmNo.HeaderText = "No."
        Me.clmNo.Name = "clmNo"
        Me.clmNo.ReadOnly = True
        Me.clmNo.Width = 52
        '
        'clmResult
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.clmResult.DefaultCellStyle = DataGridViewCellStyle5
        Me.clmResult.HeaderText = "Result"
        Me.clmResult.Name = "clmResult"
        Me.clmResult.ReadOnly = True
        Me.clmResult.Width = 69
        '
        'clmCowNo
        '
        Me.clmCowNo.HeaderText = "Cow No."
        Me.clmCowNo.Name = "clmCowNo"
        Me.clmCowNo.ReadOnly = True
        Me.clmCowNo.Width = 57
        '
        'clmDate
        '
        Me.clmDate.HeaderText = "DATE"
        Me.clmDate.Name = "clmDate"
        Me.clmDate.ReadOnly = True
        Me.clmDate.Width = 85
        '
        'clmTime
        '
        Me.clmTime.HeaderText = "TIME"
        Me.clmTime.Name = "clmTime"
        Me.clmTime.ReadOnly = True
        Me.clmTime.Width = 61
        '
        'clmAbsRgtFront
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmAbsRgtFront.DefaultCellStyle = DataGridViewCellStyle6
        Me.clmAbsRgtFront.HeaderText = "ABS Right front"
        Me.clmAbsRgtFront.Name = "clmAbsRgtFront"
        Me.clmAbsRgtFront.ReadOnly = True
        Me.clmAbsRgtFront.Width = 62
        '
        'clmAbsRgtAfter
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmAbsRgtAfter.DefaultCellStyle = DataGridViewCellStyle7
        Me.clmAbsRgtAfter.HeaderText = "ABS After right"
        Me.clmAbsRgtAfter.Name = "clmAbsRgtAfter"
        Me.clmAbsRgtAfter.ReadOnly = True
        Me.clmAbsRgtAfter.Width = 62
        '
        'clmAbsLftFront
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmAbsLftFront.DefaultCellStyle = DataGridViewCellStyle8
        Me.clmAbsLftFront.HeaderText = "ABS Left front"
        Me.clmAbsLftFront.Name = "clmAbsLftFront"
        Me.clmAbsLftFront.ReadOnly = True
        Me.clmAbsLftFront.Width = 62
        '
        'clmAbsLftAfter
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmAbsLftAfter.DefaultCellStyle = DataGridViewCellStyle9
        Me.clmAbsLftAfter.HeaderText = "ABS After left"
        Me.clmAbsLftAfter.Name = "clmAbsLftAfter"
        Me.clmAbsLftAfter.ReadOnly = True
        Me.clmAbsLftAfter.Width = 62
        '
        'clmDifRgtFront
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmDifRgtFront.DefaultCellStyle = DataGridViewCellStyle10
        Me.clmDifRgtFront.HeaderText = "DIF Right front"
        Me.clmDifRgtFront.Name = "clmDifRgtFront"
        Me.clmDifRgtFront.ReadOnly = True
        Me.clmDifRgtFront.Width = 62
        '
        'clmDifRgtAfter
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmDifRgtAfter.DefaultCellStyle = DataGridViewCellStyle11
        Me.clmDifRgtAfter.HeaderText = "DIF After right"
        Me.clmDifRgtAfter.Name = "clmDifRgtAfter"
        Me.clmDifRgtAfter.ReadOnly = True
        Me.clmDifRgtAfter.Width = 62
        '
        'clmDifLftFront
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmDifLftFront.DefaultCellStyle = DataGridViewCellStyle1
        Me.clmDifLftFront.HeaderText = "DIF Left front"
        Me.clmDifLftFront.Name = "clmDifLftFront"
        Me.clmDifLftFront.ReadOnly = True
        Me.clmDifLftFront.Width = 62
        '
        'clmDifLftAfter
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmDifLftAfter.DefaultCellStyle = DataGridViewCellStyle2
        Me.clmDifLftAfter.HeaderText = "DIF After left"
        Me.clmDifLftAfter.Name = "clmDifLftAfter"
        Me.clmDifLftAfter.ReadOnly = True
        Me.clmDifLftAfter.Width = 62
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(928, 446)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.dgvList)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmMain"
        Me.Text = "MILK Checker  Ver."
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnComSetting As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents dgvList As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnComReceive As System.Windows.Forms.Button
    Friend WithEvents btnComDateSet As System.Windows.Forms.Button
    Friend WithEvents btnComDataClr As System.Windows.Forms.Button
    Friend WithEvents btnComSave As System.Windows.Forms.Button
    Friend WithEvents sfdBrows As System.Windows.Forms.SaveFileDialog
    Friend WithEvents clmNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmResult As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCowNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAbsRgtFront As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAbsRgtAfter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAbsLftFront As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAbsLftAfter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDifRgtFront As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDifRgtAfter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDifLftFront As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDifLftAfter As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
