Option Compare Text

''' <summary>
''' 動作設定：RiverCensus.ini の [View] の設定を表示し、OK で保存する
''' </summary>
Public Class frmIniSetting

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows Form デザイナで必要です。
        InitializeComponent()

        ' ConverterSetting opens this form without loading the base settings, so BasePath2 (the
        ' folder of the user's ini) may still be empty: it is set the way the other commands set
        ' it. Mode 999 is none of create/import/export/edit, so no geodatabase is asked for.
        If BasePath2 = "" Then InitLoadBaseSetting(999)
        initializeControls()
    End Sub

    ''' <summary>
    ''' iniファイルの設定をコントロールに表示します。
    ''' </summary>
    Private Sub initializeControls()
        Try
            If IniFileIO_Kasen(0) = False Then
                MsgBox("iniファイルの読み込みに失敗しました。" & vbCrLf & "規定値を読み込みます。", MsgBoxStyle.Exclamation, "iniファイル")
            End If
            nudArrowSize.Value = Math.Min(Math.Max(gvlArrowHyoujiSize, nudArrowSize.Minimum), nudArrowSize.Maximum)
            nudDMOut.Value = Math.Min(Math.Max(gvlDMOutputScale, nudDMOut.Minimum), nudDMOut.Maximum)
            chkMeshFolderName.Checked = gZFNameHaveDName
            chkMeshBorderCut.Checked = gCutShpByMesh
            chkErrlog.Checked = gLogDMChk
            chkEditTipText.Checked = gEditTipText
        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("frmIniSetting(動作設定の読み込み) Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The install folder could not be found (the registry message was shown): nothing to edit.
    ''' </summary>
    Private Sub frmIniSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If BasePath2 = "" Then Me.Close()
    End Sub

    ''' <summary>
    ''' 「OK」ボタン：設定をグローバル変数に入れ、iniファイルに保存します
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            gvlArrowHyoujiSize = CLng(nudArrowSize.Value)
            gvlDMOutputScale = CLng(nudDMOut.Value)
            gZFNameHaveDName = chkMeshFolderName.Checked
            gCutShpByMesh = chkMeshBorderCut.Checked
            gLogDMChk = chkErrlog.Checked
            gEditTipText = chkEditTipText.Checked
            If IniFileIO_Kasen(1) = False Then
                MsgBox("iniファイルの書き込みに失敗しました。", MsgBoxStyle.Exclamation, "iniファイル")
            End If
            Me.Close()
        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("btnOK_Click(動作設定の保存) Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 「キャンセル」ボタン：何も保存せずに閉じます
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
