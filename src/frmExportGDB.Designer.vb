<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportGDB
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
        Me.txtOutputFolder = New System.Windows.Forms.TextBox()
        Me.btnFolderSelect = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMeshCd = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.clbLayerKanri = New System.Windows.Forms.CheckedListBox()
        Me.btnLayer_AllSel = New System.Windows.Forms.Button()
        Me.btnLayer_AllClear = New System.Windows.Forms.Button()
        Me.chkLayerKanriFile = New System.Windows.Forms.CheckBox()
        Me.chkCombination = New System.Windows.Forms.CheckBox()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "出力先フォルダー："
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(14, 28)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(515, 19)
        Me.txtOutputFolder.TabIndex = 1
        '
        'btnFolderSelect
        '
        Me.btnFolderSelect.Location = New System.Drawing.Point(535, 27)
        Me.btnFolderSelect.Name = "btnFolderSelect"
        Me.btnFolderSelect.Size = New System.Drawing.Size(30, 21)
        Me.btnFolderSelect.TabIndex = 2
        Me.btnFolderSelect.Text = "..."
        Me.btnFolderSelect.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(226, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "２次メッシュコード（カンマ区切り）："
        '
        'txtMeshCd
        '
        Me.txtMeshCd.Location = New System.Drawing.Point(14, 74)
        Me.txtMeshCd.Name = "txtMeshCd"
        Me.txtMeshCd.Size = New System.Drawing.Size(551, 19)
        Me.txtMeshCd.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(185, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "出力するレイヤー（レイヤー管理）："
        '
        'clbLayerKanri
        '
        Me.clbLayerKanri.CheckOnClick = True
        Me.clbLayerKanri.FormattingEnabled = True
        Me.clbLayerKanri.Location = New System.Drawing.Point(14, 120)
        Me.clbLayerKanri.Name = "clbLayerKanri"
        Me.clbLayerKanri.Size = New System.Drawing.Size(440, 144)
        Me.clbLayerKanri.TabIndex = 6
        '
        'btnLayer_AllSel
        '
        Me.btnLayer_AllSel.Location = New System.Drawing.Point(460, 120)
        Me.btnLayer_AllSel.Name = "btnLayer_AllSel"
        Me.btnLayer_AllSel.Size = New System.Drawing.Size(105, 25)
        Me.btnLayer_AllSel.TabIndex = 7
        Me.btnLayer_AllSel.Text = "すべて選択"
        Me.btnLayer_AllSel.UseVisualStyleBackColor = True
        '
        'btnLayer_AllClear
        '
        Me.btnLayer_AllClear.Location = New System.Drawing.Point(460, 151)
        Me.btnLayer_AllClear.Name = "btnLayer_AllClear"
        Me.btnLayer_AllClear.Size = New System.Drawing.Size(105, 25)
        Me.btnLayer_AllClear.TabIndex = 8
        Me.btnLayer_AllClear.Text = "すべて解除"
        Me.btnLayer_AllClear.UseVisualStyleBackColor = True
        '
        'chkLayerKanriFile
        '
        Me.chkLayerKanriFile.AutoSize = True
        Me.chkLayerKanriFile.Checked = True
        Me.chkLayerKanriFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLayerKanriFile.Location = New System.Drawing.Point(14, 274)
        Me.chkLayerKanriFile.Name = "chkLayerKanriFile"
        Me.chkLayerKanriFile.Size = New System.Drawing.Size(263, 16)
        Me.chkLayerKanriFile.TabIndex = 9
        Me.chkLayerKanriFile.Text = "レイヤー管理ファイル（kankyo.ctl）を出力する"
        Me.chkLayerKanriFile.UseVisualStyleBackColor = True
        '
        'chkCombination
        '
        Me.chkCombination.AutoSize = True
        Me.chkCombination.Location = New System.Drawing.Point(14, 296)
        Me.chkCombination.Name = "chkCombination"
        Me.chkCombination.Size = New System.Drawing.Size(113, 16)
        Me.chkCombination.TabIndex = 10
        Me.chkCombination.Text = "アークを結合する"
        Me.chkCombination.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(307, 322)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(126, 25)
        Me.btnExport.TabIndex = 11
        Me.btnExport.Text = "エクスポート"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(439, 322)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(126, 25)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmExportGDB
        '
        Me.AcceptButton = Me.btnExport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(579, 359)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.chkCombination)
        Me.Controls.Add(Me.chkLayerKanriFile)
        Me.Controls.Add(Me.btnLayer_AllClear)
        Me.Controls.Add(Me.btnLayer_AllSel)
        Me.Controls.Add(Me.clbLayerKanri)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtMeshCd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnFolderSelect)
        Me.Controls.Add(Me.txtOutputFolder)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExportGDB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "エクスポート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnFolderSelect As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMeshCd As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents clbLayerKanri As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnLayer_AllSel As System.Windows.Forms.Button
    Friend WithEvents btnLayer_AllClear As System.Windows.Forms.Button
    Friend WithEvents chkLayerKanriFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkCombination As System.Windows.Forms.CheckBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
