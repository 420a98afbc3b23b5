' Lets the user pick a folder, lists the .shp files in it, and copies the features of the selected
' shapefiles into feature classes of the geodatabase named by GDBNAME. The folder button fills the
' list. The import button runs hasErrors and then importShape. For each selected name, importShape
' looks up master tables in MASTERMDB, checks the dataset type against KUBUN, copies features
' field by field and then adds a layer. labInputFolder is the shared state: it holds either the
' placeholder or a folder path ending in a backslash, which importShape joins directly to file
' names. Option Compare Text makes the = and <> string comparisons in this form case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Public Class frmImportSHP
    
    ''' <summary>
    ''' Placeholder for labInputFolder; both the folder button and hasErrors treat a label equal to
    ''' it as no folder chosen.
    ''' </summary>
    Private Const PLEASESELECT = "（選択してください）"
    Private Const RESULT_Text As String = "シェープファイルのインポートが完了しました"
    Private Const RESULT_Title As String = "シェープファイルのインポート"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' この呼び出しは、Windows Form デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        initializeControls()
    End Sub

    ''' <summary>
    ''' コントロールを初期化します。
    ''' </summary>
    ''' <remarks>画面の表示比率にあわせてフォームおよびコントロールリーのを設定します</remarks>
    Private Sub initializeControls()
        ' Builds the scaling object from the form's window handle, so the form must already be
        ' created.
        Dim objDispRate As clsDisplayRate
        Try
            '画面の表示比率に合わせてフォームおよびコントロールリーのを再設定します.
            objDispRate = New clsDisplayRate(Me.Handle)

            '一覧の幅を設定する.
            If objDispRate.X = 1.0 Then
                ' The fixed width applies only at exactly 100% horizontal scaling; at any other
                ' rate the designer width is kept.
                Me.Width = 637
            End If
            ' Height always scales with the vertical rate, e.g. Y = 1.25 gives 320 * 1.25 = 400
            ' pixels.
            Me.Height = Convert.ToInt32(320 * objDispRate.Y)
            pnlShapeSelect.Location = New Point(12, 12)
            pnlShapeSelect.Visible = True
            btnImport.Text = "インポート"
            ' Starting with the placeholder keeps Import blocked by hasErrors until a folder is
            ' chosen.
            labInputFolder.Text = PLEASESELECT
            lstImportFileList.Items.Clear()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' DataGridViewコントロールを初期化する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initializeDataGridView()


        Try


        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' フォルダー選択ダイアログを呼び出し、シェープファイルのフォルダーを選択します
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnFolderSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolderSelect.Click
        Dim strInputFolder As String
        Dim item As ListViewItem
        Dim importFiles As String()
        Dim importFile As String

        Try
            FolderBrowserDialog1.Description = "入力シェープファイルのフォルダーを設定して下さい"
            ' Reopens the dialog at the last chosen folder, or with no preset path while the
            ' placeholder is showing.
            If labInputFolder.Text = PLEASESELECT Then
                FolderBrowserDialog1.SelectedPath = ""
            Else
                FolderBrowserDialog1.SelectedPath = labInputFolder.Text
            End If
            FolderBrowserDialog1.ShowDialog()
            ' The dialog result is not read: a cancel leaves SelectedPath at the preset value, so
            ' the label becomes the previous folder, or an empty string if the placeholder was
            ' showing.
            labInputFolder.Text = FolderBrowserDialog1.SelectedPath
            FolderBrowserDialog1.Dispose()
            ' importShape builds paths as folder text & file name & ".shp", so the folder text
            ' must end with a backslash. A cancelled dialog with no folder leaves it empty.
            If labInputFolder.Text <> "" And Strings.Right(labInputFolder.Text, 1) <> "\" Then

                labInputFolder.Text = labInputFolder.Text & "\"
            End If
            strInputFolder = labInputFolder.Text

            item = New ListViewItem
            '既存の一覧の情報がクリアする
            lstImportFileList.Items.Clear()

            ' Reached after the list is cleared, so an empty label leaves nothing selectable;
            ' hasErrors also rejects the empty label.
            If strInputFolder.Length = 0 Or strInputFolder = PLEASESELECT Then
                Exit Sub
            End If

            ' 一覧にシェープファイルの名前がセットする、取込対象ファイルコントロールのリストフィールドにセットする
            importFiles = System.IO.Directory.GetFiles(strInputFolder, "*.shp")

            ' Only names without extension are listed; importShape appends ".shp" again. A
            ' three-letter pattern such as *.shp also matches extensions that merely begin with
            ' shp.
            For Each importFile In importFiles

                lstImportFileList.Items.Add(System.IO.Path.GetFileNameWithoutExtension(importFile))

            Next

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "入力シェープファイルのフォルダー選択")
            If gLogDMChk Then
                subMyLogWrite("btnFolderSelect_Click(入力シェープファイルのフォルダー選択) Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 「インポート」ボタンのクリックイベントを処理します
    ''' </summary>
    ''' <param name="sender">このイベントのイベント元</param>
    ''' <param name="e">イベントオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click

        Try

            ' Validation runs first, so importShape always sees a folder and at least one selected
            ' name.
            If hasErrors() Then Exit Sub

            importShape()
            MsgBox(RESULT_Text, MsgBoxStyle.Information, RESULT_Title)
            ' The form is disposed only after a full run; any exception from importShape leaves it
            ' open so the user can retry.
            Me.Hide()
            Me.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, RESULT_Title)
            If gLogDMChk Then
                subMyLogWrite("btnImport_Click(シェープファイルのインポート) Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' 「キャンセル」ボタンのクリックイベントを処理します
    ''' </summary>
    ''' <param name="sender">このイベントのイベント元</param>
    ''' <param name="e">イベントオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Try
            Me.Hide()
            Me.Dispose()

        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("btnCancel_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' すべてを選択するボタンをクリックしたら、一覧のすべて行を選択する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnLoadFile_AllSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFile_AllSel.Click
        Try
            ' With a multi-select list, every row ends up selected, which importShape then
            ' imports.
            For i As Integer = 0 To lstImportFileList.Items.Count - 1
                lstImportFileList.SetSelected(i, True)
            Next
        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("btnLoadFile_AllClear_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' すべてを解除するボタンをクリックしたら、一覧のすべて選択状態を解除する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnLoadFile_AllClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFile_AllClear.Click
        Try

            lstImportFileList.ClearSelected()

        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("btnLoadFile_AllClear_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' シェープファイルのインポート処理を行うメソッド
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function importShape() As Boolean

        Dim bolImportShp As Boolean = False
        Dim arrImportFileList As ArrayList
        Dim strErrLogName As String
        Dim strOriFeatureClass As String
        Dim pFeatureWork As IFeatureWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim pMap As IMap
        Dim pFeatureClass As IFeatureClass
        Dim strFeatureClass, strDataset As String
        Dim pshpFeatureWorkspace As IFeatureWorkspace
        Dim pshpWorkspaceFactory As IWorkspaceFactory
        Dim strLayerName As String
        Dim strSystemFields As Array
        Dim hsSystemFields As HashSet(Of String)
        Dim fieldName As Object
        Dim strShapeFileName As String
        Dim strKey(,) As String
        Dim strFields() As String
        Dim strWhere As String
        Dim strRiverInfo(,) As String
        Dim strSuikeiInfo(,) As String
        Dim strRiverCode As String
        Dim destFeature As IFeature
        Dim destFeatureClass As IFeatureClass
        Dim strFieldName As String
        Dim destFields As IFields
        Dim srcFeature As IFeature
        Dim featureCursor As IFeatureCursor
        Dim index As Integer
        Dim blockCode As String


        Try
            ' ERRLOGFlg is cleared per run and read after the loop to decide whether to open the
            ' log in Notepad.
            ERRLOGFlg = False
            ' The 14-digit timestamp prefix gives each run its own log file.
            ERRLOGFileName = ERRLOGPath & ".\" & Now.ToString("yyyyMMddHHmmss") & "_シェープファイルインポートエラー.txt"
            strErrLogName = "シェープファイルインポートエラー.txt"

            '一覧にシェープファイルの名前がセットする
            arrImportFileList = basVBCommon.Selection2List(lstImportFileList)

            ' ArcMap作業ファイルに接続する
            pMap = My.ArcMap.Document.FocusMap
            pWorkspaceFactory = Nothing
            ' The factory is chosen from the last three characters of GDBNAME, ignoring case: a
            ' path ending in .mdb opens as a personal geodatabase, one ending in .gdb as a file
            ' geodatabase. Any other ending leaves the factory Nothing, and OpenFromFile then
            ' throws.
            If Strings.Right(GDBNAME, 3).ToUpper = "MDB" Then
                pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactoryClass
            ElseIf Strings.Right(GDBNAME, 3).ToUpper = "GDB" Then
                pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass
            End If
            pFeatureWork = pWorkspaceFactory.OpenFromFile(GDBNAME, 0)
            strOriFeatureClass = String.Empty

            'シェープファイル用の SHP ワークスペース ファクトリを定義する
            pshpWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass

            pshpFeatureWorkspace = Nothing
            pFeatureClass = Nothing
            strLayerName = String.Empty

            ' Each selected name is handled on its own; a rejected file jumps to passed and the
            ' loop moves on to the next name.
            For Each strShapeFileName In arrImportFileList
                ' GetDirectoryName strips the file part and the trailing backslash, so the
                ' workspace is the chosen folder itself.
                pshpFeatureWorkspace = pshpWorkspaceFactory.OpenFromFile(System.IO.Path.GetDirectoryName(labInputFolder.Text & strShapeFileName & ".shp"), 0)
                '既存の属性データが常に更新する
                '属性IDがあった場合
                pFeatureClass = pshpFeatureWorkspace.OpenFeatureClass(strShapeFileName)
                strFields = {"ShapeFileName", "Name", "LCode", "FeatureClassName", "Type", "Type2"}
                ' Single quotes are doubled so that a name containing ' stays inside the SQL
                ' literal; the master stores names with the .shp extension.
                strWhere = " from シェープマスター Where ShapeFileName = '" & Replace(strShapeFileName, "'", "''") & ".shp'"
                strKey = Nothing

                ' A return of 0 is treated as no match. Otherwise the first row of strKey is read,
                ' its columns following strFields: 1 Name, 2 LCode, 3 FeatureClassName, 4 Type, 5
                ' Type2.
                If 0 = GetMdb2ListInfo(MASTERMDB, strFields, strWhere, strKey, "") Then

                    subMyLogWrite(strShapeFileName & ".shp は河川ツール対象レイヤーではありません。", strErrLogName, True)

                Else

                    ' Only the first matching master row is used, even if several rows share the
                    ' file name.
                    strOriFeatureClass = strKey(0, 3)

                    ' KUBUN decides which Type values are refused. "ダム" refuses 河川環境 and "河川"
                    ' refuses ダム環境, while any other KUBUN accepts only 河川図 or 流域図. A refusal is
                    ' logged and the file is skipped.
                    Select Case KUBUN

                        Case Is = "ダム"

                            If strKey(0, 4) = "河川環境" Then
                                subMyLogWrite(strShapeFileName & ".shp はダム環境情報地図にインポートできません。[データセット名：" & strKey(0, 4) & "]", strErrLogName, True)

                                GoTo passed

                            End If

                        Case Is = "河川"

                            If strKey(0, 4) = "ダム環境" Then
                                subMyLogWrite(strShapeFileName & ".shp は河川環境情報地図にインポートできません。[データセット名：" & strKey(0, 4) & "]", strErrLogName, True)

                                GoTo passed

                            End If

                        Case Else

                            If strKey(0, 4) <> "河川図" And strKey(0, 4) <> "流域図" Then
                                subMyLogWrite(strShapeFileName & ".shp は河川基盤地図にインポートできません。[データセット名：" & strKey(0, 4) & "]", strErrLogName, True)

                                GoTo passed

                            End If

                    End Select

                    ' 該当する既存の河川コードを確定する
                    srcFeature = pFeatureClass.Search(New ESRI.ArcGIS.Geodatabase.QueryFilter, True).NextFeature()
                    ' The river code comes from the first feature only and is taken to cover the
                    ' whole file. An empty shapefile leaves the code empty and is logged as not a
                    ' target.
                    index = -1
                    strRiverCode = String.Empty
                    If srcFeature IsNot Nothing Then

                        index = srcFeature.Fields.FindField("河川コード")
                        ' FindField returns -1 for a missing field; this also happens when the
                        ' field name was stored in an encoding that does not decode to the
                        ' expected name.
                        If index < 0 Then
                            subMyLogWrite(strShapeFileName & ".shp の属性項目「河川コード」が存在しない、あるいは文字化けしています。シェープファイルの文字コードを Shift-JIS にして、河川コードを追加してください。", strErrLogName, True)
                            GoTo passed
                        End If

                        strRiverCode = srcFeature.Value(index).ToString().Trim()

                    End If

                    ' Reached both for an empty shapefile and for a blank river code.
                    If 0 = strRiverCode.Length Then

                        subMyLogWrite(strShapeFileName & ".shp は河川ツール対象レイヤーではありません。属性項目「河川コード」が存在しません。", strErrLogName, True)

                    Else
                        strFields = {"地整都道府県コード", "水系コード"}
                        ' The river master maps the detailed river code to the two codes used to
                        ' find the water system.
                        strWhere = " from 河川マスタ Where 河川コード詳細 = '" & Replace(strRiverCode, "'", "''") & "'"
                        strRiverInfo = Nothing

                        If 0 = GetMdb2ListInfo(MASTERMDB, strFields, strWhere, strRiverInfo, "") Then
                            subMyLogWrite(strShapeFileName & ".shp は河川ツール対象レイヤーではありません。該当する水系が存在しません。[河川コード＝" & strRiverCode & "]", strErrLogName, True)

                        Else

                            ' マスタ「水系マスタ」から、該当する水系を取得する
                            strFields = {"水系名", "地整都道府県コード", "水系コード", "代表測地系"}
                            ' The two codes are inserted without quotes, so the query compares
                            ' them as numbers.
                            strWhere = "from 水系マスタ Where 地整都道府県コード = " & strRiverInfo(0, 0) & " And 水系コード = " & strRiverInfo(0, 1)
                            strSuikeiInfo = Nothing
                            If 0 = GetMdb2ListInfo(MASTERMDB, strFields, strWhere, strSuikeiInfo, "") Then
                                subMyLogWrite(strShapeFileName & ".shp は河川ツール対象レイヤーではありません。該当する水系が存在しません。", strErrLogName, True)
                            Else

                                ' These fields are never copied. The HashSet uses the default
                                ' case-sensitive comparer, so Option Compare Text does not apply
                                ' to its Contains check.
                                strSystemFields = {"OBJECTID", "SHAPE", "SHAPE_Leng", "FID"}
                                hsSystemFields = New HashSet(Of String)
                                For Each fieldName In strSystemFields
                                    hsSystemFields.Add(fieldName)
                                Next
                                ' レイヤーがない場合、レイヤーをインポートする
                                If Nothing Is OBVOZO.ArcGIS.RiverCensus.basArcCommon.fncGetLayerObjct_FC(strKey(0, 3)) Then

                                    ' 対象ブロックのレイヤーを追加する
                                    CopyFeatureClass(MASTERGDB, GDBNAME, strKey(0, 3), strKey(0, 4))
                                End If


                                ' If the map has no layer for the feature class, CopyFeatureClass
                                ' above first copies it from MASTERGDB into GDBNAME, so it can be
                                ' opened here.
                                destFeatureClass = pFeatureWork.OpenFeatureClass(strOriFeatureClass)

                                ' データ更新する
                                destFeature = Nothing
                                destFields = destFeatureClass.Fields
                                strFieldName = String.Empty
                                featureCursor = pFeatureClass.Search(New ESRI.ArcGIS.Geodatabase.QueryFilter, True)
                                srcFeature = featureCursor.NextFeature

                                blockCode = String.Empty
                                index = 0
                                ' Code page 932 is Shift-JIS, used to count bytes the way
                                ' shapefile attribute names are limited.
                                Dim jpEnc = System.Text.Encoding.GetEncoding(932)

                                While srcFeature IsNot Nothing

                                    destFeature = Nothing
                                    ' Each source feature becomes a new row; rows already in the
                                    ' destination are kept.
                                    destFeature = destFeatureClass.CreateFeature
                                    destFeature.Shape = srcFeature.Shape
                                    For a = 0 To destFields.FieldCount - 1

                                        ' Destination names are trimmed to match the source's
                                        ' 10-byte limit. Whole characters are dropped, e.g. a name
                                        ' of six two-byte characters is 12 bytes; one character is
                                        ' removed to reach 10 bytes.
                                        strFieldName = destFields.Field(a).Name
                                        'フィールドは最大10バイトまでにする
                                        ' Whole characters are dropped, so a two-byte character is
                                        ' never cut in half.
                                        Do While jpEnc.GetByteCount(strFieldName) > 10
                                            strFieldName = Strings.Left(strFieldName, strFieldName.Length - 1)
                                        Loop

                                        index = srcFeature.Fields.FindField(strFieldName)

                                        ' A destination field with no source counterpart keeps the
                                        ' value CreateFeature gave it.
                                        If -1 = index Then
                                            Continue For
                                        End If

                                        ' The system-field check uses the truncated name, after
                                        ' the source lookup.
                                        If hsSystemFields.Contains(strFieldName) Then
                                            Continue For
                                        End If

                                        ' The branch follows the source field type, but the value
                                        ' is written to destination position a.
                                        Select Case srcFeature.Fields.Field(index).Type
                                            Case esriFieldType.esriFieldTypeDouble
                                                Dim dblValue As Double = 0
                                                ' A failed parse leaves 0, so unparsable numbers are
                                                ' stored as 0 rather than raising an error.
                                                Double.TryParse(srcFeature.Value(index), dblValue)
                                                destFeature.Value(a) = dblValue
                                            Case esriFieldType.esriFieldTypeInteger
                                                Dim intValue As Integer = 0
                                                Integer.TryParse(srcFeature.Value(index), intValue)
                                                destFeature.Value(a) = intValue
                                            Case esriFieldType.esriFieldTypeString
                                                ' String values are trimmed.
                                                destFeature.Value(a) = srcFeature.Value(index).ToString().Trim()
                                            Case esriFieldType.esriFieldTypeDate
                                                Dim dtValue As DateTime = Nothing
                                                DateTime.TryParse(srcFeature.Value(index), dtValue)
                                                ' The date is written as text. A failed parse leaves
                                                ' DateTime.MinValue, giving 0001/01/01, and "/" is
                                                ' replaced by the current culture's date separator.
                                                destFeature.Value(a) = dtValue.ToString("yyyy/MM/dd")
                                            Case Else
                                                destFeature.Value(a) = srcFeature.Value(index)
                                        End Select
                                    Next

                                    ' Each feature is stored as soon as it is built, so an
                                    ' exception midway leaves earlier rows already written.
                                    destFeature.Store()

                                    srcFeature = featureCursor.NextFeature

                                End While

                                ' The layer name is Name, with LCode in parentheses when present,
                                ' e.g. Name "A" and LCode "1" give "A(1)".
                                strLayerName = strKey(0, 1)
                                If strKey(0, 2).Length > 0 Then
                                    strLayerName = strLayerName & "(" & strKey(0, 2) & ")"
                                End If

                                ' 地理データベースからレイヤーを作成する
                                ' レイヤー表示順の情報を追加する
                                CreateLayerFromGeodatabaseName(GDBNAME, strKey(0, 3), strLayerName, strKey(0, 5))

                            End If
                        End If
                    End If ' footer strRiverCode.Length = 0
                End If ' footer GetMdb2ListInfo
' Target of every GoTo that skips a refused file.
passed:
            Next


            ' Rescaling runs once, after all files, including when every file was refused.
            MapRescale()

        Catch ex As Exception
            Throw ex
        End Try
        
        ' Runs after the loop and before the caller's completion message; an exception skips it
        ' because it is rethrown first.
        If OBVOZO.ArcGIS.RiverCensus.basArcCommon.ERRLOGFlg Then System.Diagnostics.Process.Start("Notepad", OBVOZO.ArcGIS.RiverCensus.basArcCommon.ERRLOGFileName)

        ' Only True is ever returned; failures arrive as exceptions, and btnImport_Click ignores
        ' the value.
        Return True

    End Function

    ''' <summary>
    ''' エラーチェックを行うメソッド
    ''' </summary>
    ''' <returns>エラーがあれば真を、なければ偽を返します</returns>
    ''' <remarks></remarks>
    Private Function hasErrors() As Boolean
        ' Both checks add to one message, so a missing folder and an empty selection are reported
        ' together on two lines.
        Dim errMsg As String
        Try
            errMsg = String.Empty

            ' シェープファイルのフォルダーのチェック
            If 0 = labInputFolder.Text.Length Or PLEASESELECT = labInputFolder.Text Then
                ' The separator is added only when an earlier line exists, so the message never
                ' starts with a line break.
                If errMsg.Length > 0 Then
                    errMsg = errMsg & vbCrLf
                End If
                errMsg = errMsg & "・シェープファイルのフォルダーを入力してください。"
            End If

            ' 選択したシェープファイルのチェック
            If lstImportFileList.SelectedItems.Count = 0 Then
                ' The selection check runs even when the folder is missing, since the list may
                ' still hold names from before.
                If errMsg.Length > 0 Then
                    errMsg = errMsg & vbCrLf
                End If
                errMsg = errMsg & "・シェープファイルを選択してください。"
            End If

            ' エラーメッセージで返す
            If errMsg.Length > 0 Then
                ' Shows every problem in a single box, then returns True to stop the import.
                MsgBox(errMsg, MsgBoxStyle.Exclamation, RESULT_Title)

                Return True
            End If

            Return False

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
