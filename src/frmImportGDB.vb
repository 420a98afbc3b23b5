' Option Compare Text makes every string comparison in this form case-insensitive, including the
' Me.Tag mode checks, the KUBUN checks, the file-name tests and the Mesh2/Mesh3 layer-name test.
' The form runs in one of several modes kept in Me.Tag. In "1" (folder import), the user picks a
' folder, then selects six-digit numeric subfolders or kankyo.ctl. In "Add", layers picked from
' the master table are copied into the geodatabase and added to the map. In "LayerKanri", a loaded
' control file is shown in Panel3, and the next press of btnImport ends the import. A successful
' or failed run closes and disposes the form, and opens the run's error log in Notepad when one
' was flagged.
Option Compare Text
#Region "Imports"
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports System.Data.OleDb
#End Region

''' <summary>
''' インポートフォームクラス
''' </summary>
Public Class frmImportGDB

    ' ReadMe
    ' データセットを増やす場合: DataSetListを修正してください。
    ' コンボボックス選択時の調査項目の表示を変える場合:
    '   cboDataset_SelectedIndexChanged内、または
    ' それが呼び出すSetLayerList内のSELECTクエリにWHEREを追加してください。
    Private DataSetList_Kasen() As String =
        New String() {"河川図", "流域図", "河川環境", "ダム環境"}
    ''' <summary>
    ''' Same contents as DataSetList_Kasen, but btnLayerAdd_Click picks one list by KUBUN, so
    ''' editing one list leaves the other mode unchanged.
    ''' </summary>
    Private DataSetList_Dam() As String =
        New String() {"河川図", "流域図", "河川環境", "ダム環境"}
    ''' <summary>
    ''' Survey items offered only when cboDataset shows "河川環境"; the Dam list below has one extra
    ''' entry and is used for "ダム環境".
    ''' </summary>
    Private KoumokuList_Kasen() As String =
        New String() {"魚類調査", "底生動物調査", "植物調査", "鳥類調査",
                      "両生類・爬虫類・哺乳類調査", "陸上昆虫類調査", "河川環境基図作成調査"}
    Private KoumokuList_Dam() As String =
        New String() {"魚類調査", "底生動物調査", "植物調査", "鳥類調査",
                      "両生類・爬虫類・哺乳類調査", "陸上昆虫類調査", "ダム環境基図作成調査",
                      "動植物プランクトン"}
    ''' <summary>
    ''' One row per master-table row returned by SetLayerList: column 0 is the "Name(LCode)" label,
    ''' 1 the feature class name, 2 Type, 3 Type2; row i matches item i of lstAddLayerList, so
    ''' btnImport_Click can read it through SelectedIndices.
    ''' </summary>
    Private LayerArray(,) As String
    ''' <summary>
    ''' Names picked in lstImportFolderList for the current run; btnImport_Click empties it in
    ''' LayerKanri mode and sets it to Nothing once the import finishes.
    ''' </summary>
    Private ImportList As New ArrayList
    ''' <summary>
    ''' Also works as a sentinel: btnFolderSelect_Click compares the label with it to decide whether
    ''' the folder dialog starts with no path.
    ''' </summary>
    Private Const PLEASESELECT As String = "（選択してください）"
    Private Const NonSELECTION As String = "ファイルまたはフォルダーが選択されていません"
    Private Const NonSELECTION_TITLE As String = "インポート"

    'レイヤー管理ファイルを開く際に、複数選択されている場合
    Private Const NG_SELECTION As String = "レイヤー管理ファイルを開く際は、" & vbCrLf &
                                                "複数選択できません"

    '図葉記述ファイルが選択されたフォルダ内に存在しない場合
    Private Const NG_ZUYOUKIJYUTUFILE As String = "図葉記述ファイルが見つかりません"
    Private Const NG_ZUYOUKIJYUTUFILE_TITLE As String = "インポート"

    '-------------------------------------------------------------------------------
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        InitForm()
    End Sub
    ''' <summary>
    ''' Puts the form back into folder-import mode. Cancel also calls it, so Cancel returns to the
    ''' first panel rather than closing the form.
    ''' </summary>
    Private Sub InitForm()
        Try

            ' Width is forced to 637 only when the X rate is exactly 1; otherwise the designer
            ' width stays.
            Dim DispRate As New clsDisplayRate(Me.Handle)
            If DispRate.X = 1 Then
                Me.Width = 637
            End If

            ' The base height of 320 is scaled by the Y rate, e.g. a rate of 1.25 gives 400.
            Me.Height = Convert.ToInt32(320 * DispRate.Y)

            ' All three panels share the same position, so only their Visible flags decide which
            ' one the user sees.
            Panel1.Top = 10
            Panel1.Left = 0

            labInputFolder.Text = PLEASESELECT

            Panel2.Top = 10
            Panel2.Left = 0

            Panel3.Top = 10
            Panel3.Left = 0

            'UI表示モードを初期化する
            Me.Tag = "1"
            ' Only Panel1 is shown in mode "1"; btnImport_Click treats any Tag other than "Add" or
            ' "LayerKanri" as a folder import.
            Panel1.Visible = True
            Panel2.Visible = False
            Panel3.Visible = False
            btnLayerAdd.Visible = True
            btnImport.Text = "インポート"

            ' btnLayerAdd_Click appends items without clearing first, so this clear keeps a second
            ' visit to add mode after Cancel from listing every dataset twice.
            cboDataset.Items.Clear()
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("InitForm Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

#Region "レイヤー追加コントロール"
    ''' <summary>
    ''' Switches to add mode and fills cboDataset according to KUBUN. If KUBUN matches none of the
    ''' three values, the combo stays empty, and SetLayerList stops on the empty dataset text.
    ''' </summary>
    Private Sub btnLayerAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnLayerAdd.Click
        Me.Tag = "Add"
        Panel1.Visible = False
        Panel2.Visible = True
        btnLayerAdd.Visible = False
        btnImport.Text = "レイヤー追加"

        Try

            If KUBUN = "ダム" Then

                For i As Integer = 0 To DataSetList_Dam.Length - 1
                    cboDataset.Items.Add(DataSetList_Dam(i))
                Next

            ElseIf KUBUN = "河川" Then

                For i As Integer = 0 To DataSetList_Kasen.Length - 1
                    cboDataset.Items.Add(DataSetList_Kasen(i))
                Next
            ElseIf KUBUN = "基盤図" Then
                cboDataset.Items.Add("河川図")
                cboDataset.Items.Add("流域図")
            End If
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("btnLayerAdd_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub
#End Region

#Region "インポートコントロール"
    ''' <summary>
    ''' インポート処理
    ''' </summary>
    Private Sub btnImport_Click(sender As System.Object, e As System.EventArgs) Handles btnImport.Click
        ' Non-empty only when the single selected entry is the control file; it then sends the
        ' press into the LayerKanri branch instead of a folder import.
        Dim SinryoukeiPath As String = ""

        '--2013/12/2--ADD---S
        ERRLOGFlg = False
        ' The yyyyMMddHHmmss prefix gives each run its own log name. ERRLOGFlg is reset just
        ' above, so only errors flagged during this run lead to the failure message and the
        ' Notepad launch at the end.
        ERRLOGFileName = ERRLOGPath & ".\" & Format(Now(), "yyyyMMddHHmmss") & "ERRORLOG.txt"
        '--2013/12/2--ADD---E

        Try

            If Me.Tag = "Add" Then

                ' Walks the selections from last to first, so feature classes are copied and
                ' layers added in reverse of list order.
                For i As Integer = lstAddLayerList.SelectedItems.Count - 1 To 0 Step -1
                    Dim FeatureName As String = LayerArray(lstAddLayerList.SelectedIndices(i), 1)
                    Dim DatasetName As String = LayerArray(lstAddLayerList.SelectedIndices(i), 2)
                    Dim LayerName As String = LayerArray(lstAddLayerList.SelectedIndices(i), 0)
                    Dim GroupLayerName As String = LayerArray(lstAddLayerList.SelectedIndices(i), 3)
                    ' The layer is added to the map only when CopyFeatureClass returns True for that
                    ' feature class.
                    If CopyFeatureClass(MASTERGDB, GDBNAME, FeatureName, DatasetName) = True Then
                        Call CreateLayerFromGeodatabaseName(GDBNAME, FeatureName, LayerName, GroupLayerName)
                    End If

                Next
            Else
                ' The second press after the control file has been shown switches to "Import" and
                ' ends the import. The first press has already written the control file, so
                ' ImportList is emptied and no folder is read.
                If Me.Tag = "LayerKanri" Then
                    Me.Tag = "Import"
                    btnLayerAdd.Visible = False
                    ImportList.Clear()
                Else
                    ' An empty selection stops with a message before any folder is read.
                    ImportList = Selection2List(lstImportFolderList)
                    If ImportList.Count = 0 Then
                        MsgBox(NonSELECTION, MsgBoxStyle.Information, NonSELECTION_TITLE)
                        Exit Sub
                    Else
                        If ImportList.Count() = 1 Then
                            ' The list stores the name as "kankyo.ctl", so the test must ignore
                            ' case. If the control file is selected together with folders, it
                            ' stays in ImportList and is handled like a folder name below.
                            If ImportList(0).ToString().ToUpper() = "KANKYO.CTL" Then
                                SinryoukeiPath = labInputFolder.Text + "KANKYO.CTL"
                            End If
                        End If
                        If SinryoukeiPath <> "" Then
                            Dim ErrMsg As String = ""
                            ' The folder label always ends with a backslash (see
                            ' btnFolderSelect_Click), so plain concatenation gives the file path.
                            ' A read failure throws into the Catch below, which closes the form.
                            If Not LayerKanriRead(dbgLayerkanri, labInputFolder.Text & "KANKYO.CTL", ErrMsg) Then
                                Throw New Exception("レイヤー管理ファイルを読み込めませんでした。")
                            End If
                            ' Shows the loaded control file in Panel3 and stores "LayerKanri", so
                            ' the next press takes the branch that ends the import.
                            Panel1.Visible = False
                            Panel2.Visible = False
                            Panel3.Visible = True
                            btnLayerAdd.Visible = False
                            Me.Tag = "LayerKanri"
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Each entry becomes a full folder path with a trailing backslash, e.g. folder 533945
            ' gives "<input folder>533945\".
            Dim ImportFolderList As ArrayList = New ArrayList
            For i As Integer = 0 To ImportList.Count - 1
                ImportFolderList.Add(labInputFolder.Text + ImportList(i) + "\")

                ' GetCsvFile_ZUYOU reads the descriptor file named after the folder when it is
                ' present, e.g. folder 533945 gives ...\533945\533945.txt.
                If Dir(labInputFolder.Text + ImportList(i) + "\" + ImportList(i) + ".txt") <> "" Then
                    GetCsvFile_ZUYOU(labInputFolder.Text + ImportList(i) + "\" + ImportList(i) + ".txt")
                End If
            Next

            ' The same four variables are passed to every ReadKasenDMfrom2Mesh call below, one
            ' folder after another.
            Dim lngRecordMax As Integer = 0
            Dim lngAreaMax As Integer
            Dim KasenDM(0) As String

            Dim KasenAreaList(,) As String = Nothing

            For i As Integer = 0 To ImportFolderList.Count - 1
                ReadKasenDMfrom2Mesh(ImportFolderList(i), KasenDM, lngRecordMax, lngAreaMax, KasenAreaList)

            Next

            'インポート前の処理はここまで！！

            '--2015/01/26--ADD----S
            Dim lstGDB = New List(Of String)(KasenDM)
            lstGDB.Sort()
            Dim ResultList As String() = lstGDB.Distinct().ToArray()
            Dim dicGDB = New Dictionary(Of Integer, String)()
            Dim idx As Integer = 0
            Dim GDBLst As String
            For Each GDBLst In ResultList
                dicGDB.Add(idx, GDBLst)
                idx += 1
            Next

            Dim dicImpGDB = New Dictionary(Of Integer, String)()
            ' Takes column 3 of the first lngAreaMax rows of KasenAreaList; when lngAreaMax is 0,
            ' the dictionary stays empty and nothing is checked.
            For i As Integer = 0 To lngAreaMax - 1
                dicImpGDB.Add(i, KasenAreaList(i, 3))
            Next

            For Each Values As String In dicImpGDB.Values

                ' A name in the area list that is absent from the collected names is only logged,
                ' and only when a map layer by that name exists and gLogDMChk is on; nothing is
                ' removed.
                If dicGDB.ContainsValue(Values) = False Then
                    Dim pLayer As ILayer = fncGetLayerObjct(Values)

                    'レイヤが存在した場合
                    If pLayer IsNot Nothing Then
                        If gLogDMChk = True Then
                            subMyLogWrite("インポート元に存在しません。【" & pLayer.Name & "】", "システムエラー.txt", True)
                        End If

                    End If
                End If
            Next

            ' Lets pending window messages run before the table of contents and the view are
            ' refreshed.
            Application.DoEvents()

            ImportList = Nothing
            ' The contents are refreshed before the view is redrawn and rescaled, and the progress
            ' bar is hidden last.
            My.ArcMap.Document.UpdateContents()
            My.ArcMap.Document.ActivatedView.Refresh()
            MapRescale()

            My.ArcMap.Application.StatusBar.ProgressBar.Hide()

            '表示コントロール（追加）のときにはlstAddLayerなので処理をしない
            '--2014/2/13--CHG---S
            If Me.Tag <> "Add" Then
                ' After a LayerKanri run, Tag is "Import" here, so this visibility pass runs for
                ' both folder and control-file imports.
                Dim pLayerColl As List(Of ILayer) = fncGetLayerObjctAll()
                Dim pLayer As ILayer
                Dim pFLayer As IFeatureLayer
                Dim sLName As String
                For Each pLayer In pLayerColl
                    pFLayer = pLayer

                    sLName = CType(pLayer, IDataset).BrowseName
                    ' Mesh2 and Mesh3 keep their visibility. Every other layer is shown only when
                    ' its feature class holds at least one feature; FeatureCount(Nothing) counts
                    ' all rows with no filter.
                    If sLName <> "Mesh2" AndAlso sLName <> "Mesh3" Then
                        If pFLayer.FeatureClass.FeatureCount(Nothing) = 0 Then
                            pLayer.Visible = False
                        Else
                            pLayer.Visible = True
                        End If
                    End If
                Next
            End If
            '--2014/2/13--CHG---E


            If ERRLOGFlg = True Then
                ' ERRLOGFlg chooses the closing message, so a run can reach this point without
                ' throwing and still report failure.
                MsgBox("インポートに失敗しました。詳細はログを参照してください。", MsgBoxStyle.Information, "インポート")
            Else
                MsgBox("インポートが終了しました。", MsgBoxStyle.Information, "インポート")
            End If

            ' The form is closed and disposed here and also in the Catch block. The code after End
            ' Try uses only ERRLOGFlg and ERRLOGFileName, not form state.
            Close()
            Dispose()

        Catch ex As Exception
            ' On any exception the map is still rescaled and the form closed. The log write after
            ' Dispose uses only the exception.
            MapRescale()
            MsgBox("インポートに失敗しました。" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "インポート")
            Close()
            Dispose()
            If gLogDMChk = True Then
                subMyLogWrite("btnImport_Click(インポートボタン押下時の処理) Error: " & ex.Message, "システムエラー.txt", False)
            End If

        End Try

        ' Runs after both the success and the failure path, so the per-run log opens after the
        ' form is gone.
        If ERRLOGFlg = True Then
            System.Diagnostics.Process.Start("Notepad", ERRLOGFileName)

        End If

        ERRLOGFileName = ""
    End Sub


    ''' <summary>
    ''' Opens the dialog at the last chosen folder unless the label still shows the placeholder. A
    ''' cancelled dialog returns an empty path and leaves the previous folder text as it was.
    ''' </summary>
    Private Sub btnFolderSelect_Click(sender As System.Object, e As System.EventArgs) Handles btnFolderSelect.Click
        Dim strTarget As String
        Dim li As ListViewItem

        Try
            FolderBrowserDialog1.Description = "レイヤー管理ファイルまたはデータの存在するフォルダーを選択してください"

            If labInputFolder.Text = PLEASESELECT Then
                FolderBrowserDialog1.SelectedPath = ""
            Else
                FolderBrowserDialog1.SelectedPath = labInputFolder.Text
            End If

            FolderBrowserDialog1.ShowDialog()

            'キャンセルクリック時は""
            If FolderBrowserDialog1.SelectedPath <> "" Then
                labInputFolder.Text = FolderBrowserDialog1.SelectedPath
            End If

            FolderBrowserDialog1.Dispose()

            ' Every later path is built by plain concatenation, so the label must end with a
            ' backslash.
            If Strings.Right(labInputFolder.Text, 1) <> "\" Then
                labInputFolder.Text = labInputFolder.Text + "\"
            End If

            strTarget = labInputFolder.Text

            li = New ListViewItem()

            lstImportFolderList.Items.Clear()

            ' The control file, when present, is listed first, ahead of the folders.
            If Dir(strTarget + "kankyo.ctl") <> "" Then
                'List　に登録
                lstImportFolderList.Items.Add("kankyo.ctl")
            End If

            'ディレクトリ名の取得
            '--2016/10/06--CHG-----S
            Dim strPath As String = Dir(strTarget, FileAttribute.ReadOnly Or FileAttribute.Directory)
            ' Dir with the Directory attribute also returns plain files, so GetAttr keeps only
            ' directories; of those, only names that are numeric and six characters long are
            ' listed, e.g. "533945" but not "53394A" or "5339451".
            Do While strPath <> ""
                If strPath <> "." And strPath <> ".." Then
                    If (GetAttr(strTarget + strPath) And FileAttribute.Directory) = FileAttribute.Directory Then
                        If IsNumeric(strPath) And Len(strPath) = 6 Then
                            lstImportFolderList.Items.Add(strPath)
                        End If
                    End If
                End If
                ' Dir() with no argument continues the enumeration started above, so no other Dir
                ' call may run inside this loop.
                strPath = Dir()
            Loop
            '--2016/10/06--CHG-----E

        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("btnFolderSelect_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub

#Region "インポートフォルダフォルダーリストコントロール"

    Private Sub btnLoadFolder_AllSel_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadFolder_AllSel.Click
        For i As Integer = 0 To lstImportFolderList.Items.Count - 1
            lstImportFolderList.SetSelected(i, True)
        Next
    End Sub
    Private Sub btnLoadFolder_AllClear_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadFolder_AllClear.Click
        Try
            lstImportFolderList.ClearSelected()
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("btnLoadFolder_AllClear_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub
#End Region

#Region "追加レイヤリストコントロール"
    Private Sub btnAddLayer_AllSel_Click(sender As System.Object, e As System.EventArgs) Handles btnAddLayer_AllSel.Click
        Try
            For i As Integer = 0 To lstAddLayerList.Items.Count - 1
                lstAddLayerList.SetSelected(i, True)
            Next
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("btnAddLayer_AllSel_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try

    End Sub
    Private Sub btnAddLayer_AllClear_Click(sender As System.Object, e As System.EventArgs) Handles btnAddLayer_AllClear.Click
        Try

            lstAddLayerList.ClearSelected()
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("btnAddLayer_AllClear_Click Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Only the two environment datasets get survey items.
    ''' </summary>
    Private Sub cboDataset_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboDataset.SelectedIndexChanged
        ' The survey-item combo is refilled for the two environment datasets and cleared for the
        ' others. SetLayerList then filters Type2 by whatever text the combo shows, including the
        ' two placeholder texts set here.
        Try
            If cboDataset.Text = "河川環境" Then
                cboKoumoku.Items.Clear()
                For i As Integer = 0 To KoumokuList_Kasen.Length - 1
                    cboKoumoku.Items.Add(KoumokuList_Kasen(i))
                Next
                cboKoumoku.Text = PLEASESELECT
            ElseIf cboDataset.Text = "ダム環境" Then
                cboKoumoku.Items.Clear()
                For i As Integer = 0 To KoumokuList_Dam.Length - 1
                    cboKoumoku.Items.Add(KoumokuList_Dam(i))
                Next
                cboKoumoku.Text = PLEASESELECT
            Else
                cboKoumoku.Items.Clear()
                cboKoumoku.Text = "選択項目はありません"
            End If

            SetLayerList()
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("cboSuikeiSetting_SelectedIndexChanged Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try

    End Sub
    Private Sub cboKoumoku_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboKoumoku.SelectedIndexChanged
        SetLayerList()
    End Sub

    ''' <summary>
    ''' Queries the master table for the chosen dataset and survey item, then rebuilds LayerArray
    ''' and lstAddLayerList together so their row indexes stay aligned.
    ''' </summary>
    Private Sub SetLayerList()

        Dim aryFldName(4) As String
        aryFldName(0) = "Name"
        aryFldName(1) = "LCode"
        aryFldName(2) = "FeatureClassName"
        aryFldName(3) = "Type"
        aryFldName(4) = "Type2"

        Dim aryVal(,) As String = Nothing

        Dim SQLStr As String
        Dim ListCount As Integer
        Try
            If cboDataset.Text = "" Then
                Exit Sub
            End If

            If cboKoumoku.Text = "" Then
                ' Single quotes are doubled before being put in the SQL literal, e.g. a'b becomes
                ' a''b. The Ver filter is applied only in the branch that also filters Type2.
                SQLStr = " From レイヤマスター Where Type='" & Replace(cboDataset.Text, "'", "''") & "'"
            Else
                SQLStr = " From レイヤマスター Where Type='" & Replace(cboDataset.Text, "'", "''") & "' and Type2='" & Replace(cboKoumoku.Text, "'", "''") & "' and Ver='" & Replace(VER, "'", "''") & "'"
            End If


            '検索（該当のレイヤリストを取得する）
            Dim ErrMsg As String = ""
            ' Returns the row count and fills aryVal with the columns in aryFldName order, so
            ' aryVal(i, 2) is FeatureClassName.
            ListCount = GetMdb2ListInfo(MASTERMDB, aryFldName, SQLStr, aryVal, ErrMsg)

            ' When no rows match, the list is emptied, so no row of the previous query can be
            ' picked.
            If ListCount = 0 Then
                lstAddLayerList.Items.Clear()
                Exit Sub
            End If

            ' ReDim without Preserve drops the rows of the previous query; the array is sized
            ' exactly to the new result, with four columns.
            ReDim LayerArray(ListCount - 1, 3)

            lstAddLayerList.Items.Clear()
            For i As Integer = 0 To ListCount - 1
                ' The display label joins Name and LCode, e.g. Name "X" with LCode "12" gives
                ' "X(12)".
                LayerArray(i, 0) = aryVal(i, 0) & "(" & aryVal(i, 1) & ")"
                LayerArray(i, 1) = aryVal(i, 2)
                LayerArray(i, 2) = aryVal(i, 3)
                LayerArray(i, 3) = aryVal(i, 4)

                lstAddLayerList.Items.Add(LayerArray(i, 0))
            Next
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("SetLayerList Error: " & ex.Message, "システムエラー.txt", False)
            End If
        End Try

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Resets the form to folder-import mode instead of closing it.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        InitForm()
    End Sub

End Class
