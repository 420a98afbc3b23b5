<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dcwEditLayer
    Inherits System.Windows.Forms.UserControl

    'UserControl がコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.lstLayer = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstCommand = New System.Windows.Forms.ListBox()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "編集対象レイヤー"
        '
        'lstLayer
        '
        Me.lstLayer.FormattingEnabled = True
        Me.lstLayer.ItemHeight = 12
        Me.lstLayer.Location = New System.Drawing.Point(8, 22)
        Me.lstLayer.Name = "lstLayer"
        Me.lstLayer.Size = New System.Drawing.Size(200, 136)
        Me.lstLayer.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 166)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "コマンド"
        '
        'lstCommand
        '
        Me.lstCommand.FormattingEnabled = True
        Me.lstCommand.ItemHeight = 12
        Me.lstCommand.Location = New System.Drawing.Point(8, 182)
        Me.lstCommand.Name = "lstCommand"
        Me.lstCommand.Size = New System.Drawing.Size(200, 172)
        Me.lstCommand.TabIndex = 3
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(8, 362)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(96, 25)
        Me.btnSelectAll.TabIndex = 4
        Me.btnSelectAll.Text = "全件選択"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(112, 362)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(96, 25)
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.Text = "削除"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'dcwEditLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstLayer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstCommand)
        Me.Controls.Add(Me.btnSelectAll)
        Me.Controls.Add(Me.btnDelete)
        Me.Name = "dcwEditLayer"
        Me.Size = New System.Drawing.Size(216, 395)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstLayer As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstCommand As System.Windows.Forms.ListBox
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
End Class
