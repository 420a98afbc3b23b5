Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor

''' <summary>
''' 編集コマンド実行ボタン（編集対象レイヤ選択ウィンドウで選んだコマンドを subGetPoint で実行）
''' </summary>
Public Class MapPointEdit
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

        '初期状態を使用不能に設定
        Me.Enabled = False

    End Sub

    ''' <summary>
    ''' ボタンをクリック：EditCommand のコマンドを EditFeatureClassName のレイヤーに実行
    ''' </summary>
    Protected Overrides Sub OnClick()
        subGetPoint(CType(My.ArcMap.Document, IDocument), My.ArcMap.Application, CType(My.ArcMap.Editor, IEditSketch))
    End Sub

    ''' <summary>
    ''' ボタンの状態更新：編集中のみ使用可
    ''' </summary>
    Protected Overrides Sub OnUpdate()
        Me.Enabled = My.ArcMap.Editor.EditState <> esriEditState.esriStateNotEditing
    End Sub
End Class
