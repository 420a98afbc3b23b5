<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIniSetting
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudArrowSize = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nudDMOut = New System.Windows.Forms.NumericUpDown()
        Me.chkMeshFolderName = New System.Windows.Forms.CheckBox()
        Me.chkMeshBorderCut = New System.Windows.Forms.CheckBox()
        Me.chkErrlog = New System.Windows.Forms.CheckBox()
        Me.chkEditTipText = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.nudArrowSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDMOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "アーク方向矢印のサイズ (ArrowSize)"
        '
        'nudArrowSize
        '
        Me.nudArrowSize.Location = New System.Drawing.Point(260, 12)
        Me.nudArrowSize.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudArrowSize.Name = "nudArrowSize"
        Me.nudArrowSize.Size = New System.Drawing.Size(70, 19)
        Me.nudArrowSize.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(161, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "DM出力の小数点以下桁数 (DMOut)"
        '
        'nudDMOut
        '
        Me.nudDMOut.Location = New System.Drawing.Point(260, 40)
        Me.nudDMOut.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudDMOut.Name = "nudDMOut"
        Me.nudDMOut.Size = New System.Drawing.Size(70, 19)
        Me.nudDMOut.TabIndex = 3
        '
        'chkMeshFolderName
        '
        Me.chkMeshFolderName.AutoSize = True
        Me.chkMeshFolderName.Location = New System.Drawing.Point(14, 72)
        Me.chkMeshFolderName.Name = "chkMeshFolderName"
        Me.chkMeshFolderName.Size = New System.Drawing.Size(220, 16)
        Me.chkMeshFolderName.TabIndex = 4
        Me.chkMeshFolderName.Text = "メッシュフォルダー名 (MeshFolderName)"
        Me.chkMeshFolderName.UseVisualStyleBackColor = True
        '
        'chkMeshBorderCut
        '
        Me.chkMeshBorderCut.AutoSize = True
        Me.chkMeshBorderCut.Location = New System.Drawing.Point(14, 98)
        Me.chkMeshBorderCut.Name = "chkMeshBorderCut"
        Me.chkMeshBorderCut.Size = New System.Drawing.Size(300, 16)
        Me.chkMeshBorderCut.TabIndex = 5
        Me.chkMeshBorderCut.Text = "手動分割した図形もメッシュ境界で切断する (MeshBorderCut)"
        Me.chkMeshBorderCut.UseVisualStyleBackColor = True
        '
        'chkErrlog
        '
        Me.chkErrlog.AutoSize = True
        Me.chkErrlog.Location = New System.Drawing.Point(14, 124)
        Me.chkErrlog.Name = "chkErrlog"
        Me.chkErrlog.Size = New System.Drawing.Size(180, 16)
        Me.chkErrlog.TabIndex = 6
        Me.chkErrlog.Text = "エラーログを出力する (Errlog)"
        Me.chkErrlog.UseVisualStyleBackColor = True
        '
        'chkEditTipText
        '
        Me.chkEditTipText.AutoSize = True
        Me.chkEditTipText.Location = New System.Drawing.Point(14, 150)
        Me.chkEditTipText.Name = "chkEditTipText"
        Me.chkEditTipText.Size = New System.Drawing.Size(220, 16)
        Me.chkEditTipText.TabIndex = 7
        Me.chkEditTipText.Text = "編集時のヒントを表示する (EditTipText)"
        Me.chkEditTipText.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(148, 184)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 25)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(242, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 25)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmIniSetting
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 221)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudArrowSize)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudDMOut)
        Me.Controls.Add(Me.chkMeshFolderName)
        Me.Controls.Add(Me.chkMeshBorderCut)
        Me.Controls.Add(Me.chkErrlog)
        Me.Controls.Add(Me.chkEditTipText)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIniSetting"
        Me.Text = "動作設定"
        CType(Me.nudArrowSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDMOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudArrowSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudDMOut As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMeshFolderName As System.Windows.Forms.CheckBox
    Friend WithEvents chkMeshBorderCut As System.Windows.Forms.CheckBox
    Friend WithEvents chkErrlog As System.Windows.Forms.CheckBox
    Friend WithEvents chkEditTipText As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
