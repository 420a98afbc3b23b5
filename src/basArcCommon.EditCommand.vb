' Dispatches the editing command held in the shared EditCommand string. Some branches only swap
' ArcMap's current tool to a built-in editor sketch tool. Others run a module routine on the layer
' named by EditFeatureClassName, then execute a built-in command looked up by a fixed UID, and
' finally refresh the active view. fncGetSelPoint serves the selection-based branches: it checks
' that every selected feature in the named layer matches the requested geometry kind, then copies
' their vertices into module-level header and point arrays before the branch's routine is called.
' Those arrays, like gTolerance, gcArrowSize and CheckPolygonFlg, are state shared across
' basArcCommon.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor

Partial Module basArcCommon

    'GetPointコマンドで使用する関数
    Public Function subGetPoint(ByVal pDoc As IDocument, ByVal pApp As IApplication, _
                   ByVal pEd As IEditSketch) As Boolean

        ' pUid is reused by every branch that runs a built-in command; only its Value changes
        ' between branches.
        Dim pUid As New UID
        Dim pCmdItem As ICommandItem
        ' The split-input form is created on every call, but it is shown (modally) and disposed
        ' only in the R_SOHAN_MSH mesh branch.
        Dim pSplitInput As frmSplitInput
        pSplitInput = New frmSplitInput

        Try

            ' Resets the shared tolerance to its default on every call, before any branch runs, so
            ' a value left by an earlier command does not carry over.
            gTolerance = 0.0000015 '公差のデフォルト

            ' Under Option Compare Text these comparisons ignore case. Point and arc creation do
            ' no work here beyond making the matching built-in editor sketch tool current.
            If EditCommand = "点作成" Or EditCommand = "アーク作成" Then  'Toolsからでは、一旦ArcGISのToolに置き換える必要あり

                Dim pBars As ICommandBars = My.ArcMap.Application.Document.CommandBars
                Dim pToolUID As New UID
                If EditCommand = "アーク作成" Then
                    pToolUID.Value = "esriEditor.LineFeatureTool"
                End If
                If EditCommand = "点作成" Then
                    pToolUID.Value = "esriEditor.PointFeatureTool"
                End If
                ' The tool is looked up by ProgID without recursing or creating it, and the result
                ' is assigned as the current tool as returned.
                Dim pToolItem As ICommandItem = pBars.Find(pToolUID, False, False)
                My.ArcMap.Application.CurrentTool = pToolItem

            ElseIf EditCommand = "メッシュ作成" Then

                ' The mesh routine is chosen by layer display name first, then by feature class
                ' name; an unmatched name does nothing in this branch.
                If EditLayerName = "２次メッシュ" Then
                    Mesh2_Make()
                ElseIf EditLayerName = "３次メッシュ" Then
                    Mesh3_Make()
                ElseIf EditFeatureClassName = "R_SOHAN_MSH" Then
                    ' Flag 2 requires a polygon selection. The dialog opens only when
                    ' fncGetSelPoint returns False, which means the selected polygons' vertices
                    ' were copied into the shared polygon arrays.
                    If Not fncGetSelPoint(EditFeatureClassName, 2) = True Then
                        pSplitInput.ShowDialog()
                        pSplitInput.Dispose()
                    End If
                End If

            Else


                ' Flag 1 requires arcs. CheckPolygonFlg is cleared just before the single-polygon
                ' build, and only when the copy succeeded.
                If EditCommand = "ポリゴン定義" Then
                    If Not fncGetSelPoint(EditFeatureClassName, 1) = True Then
                        CheckPolygonFlg = False
                        fncMakeSinglePlg(EditFeatureClassName)
                    End If

                    ' Most branches end this way: they look up a built-in command by a fixed UID
                    ' and execute it, even when the selection check failed. If the command is not
                    ' found, Exit Try skips the refresh and Return True, so the function ends with
                    ' the default False.
                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "一括ポリゴン定義" Then
                    ' Answering No leaves through Exit Try, so nothing is built and False is
                    ' returned.
                    If MsgBox("この処理には時間がかかります" & vbCrLf & _
                              "続行してよろしいですか？", vbYesNo, "一括ポリゴン定義") = vbNo Then
                        Exit Try
                    End If

                    If Not fncGetSelPoint(EditFeatureClassName, 1) = True Then
                        ' A failed batch build stops before the built-in command. A failed
                        ' selection check, by contrast, still lets the command run.
                        If Not fncMakePluralPlg(EditFeatureClassName) Then 'アーク結合処理
                            Exit Try
                        End If
                    End If

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "ポリゴン編集" Then

                    ' Topology editing is set up only when fncGetSelPrg, called with 0, returns
                    ' False.
                    If Not fncGetSelPrg(EditFeatureClassName, 0) = True Then 'ポリゴンを１つのみ選択

                        Dim pEx As New ExportDMFiles
                        Dim sArcLayerName As String = String.Empty
                        ' A Nothing result returns False at once, before any layer is added to the
                        ' topology.
                        sArcLayerName = pEx.fncGetArcLayerName(EditFeatureClassName)
                        If sArcLayerName Is Nothing Then
                            Return False
                        End If

                        ' Both layers are added to the map topology first, and only then is
                        ' topology editing started, so the session starts with both layers in
                        ' place.
                        Dim pTopologyLayerNames As New ArrayList
                        pTopologyLayerNames.Add(sArcLayerName)
                        pTopologyLayerNames.Add(EditFeatureClassName)
                        funcAddLayerToMapTopology(My.ArcMap.Application, pTopologyLayerNames)
                        funcTopologyEditStart(My.ArcMap.Application)

                    End If

                ElseIf EditCommand = "アーク方向表示" Then

                    ' The arrow size is derived from the shared display size: for example,
                    ' gvlArrowHyoujiSize of 3 gives 3 * 2 + 8 = 14.
                    gcArrowSize = gvlArrowHyoujiSize * 2 + 8
                    ' The True call runs only when fncArcArrowAll returns False.
                    If Not fncArcArrowAll(EditFeatureClassName) Then
                        fncArcArrow(EditFeatureClassName, True) '点のみのチェック
                    End If

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "アーク方向非表示" Then

                    ' Hiding reuses the same routine as the show branch, passing False instead of
                    ' True, and performs no selection check.
                    fncArcArrow(EditFeatureClassName, False)

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "アーク方向反転" Then

                    ' Reversal works on the layer directly, without copying any selection first.
                    fncArcRev(EditFeatureClassName)

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "アーク結合" Then

                    ' Arcs are joined only after the selected arcs have been copied with flag 1;
                    ' the built-in command below runs either way.
                    If Not fncGetSelPoint(EditFeatureClassName, 1) = True Then 'たまに、アークでもアーク分割ｋらのアークが選ばれる


                        fncArcAdd(EditFeatureClassName) 'アーク結合処理

                    End If
                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "アーク分割" Then

                    ' Splitting runs no built-in command afterwards and goes straight to the view
                    ' refresh.
                    fncArcSplit(EditFeatureClassName) 'アーク分割処理

                ElseIf EditCommand = "属性データ編集" Then

                    ' Attribute editing uses a different fixed UID and runs no module routine
                    ' first.
                    pUid.Value = "{44276914-98C1-11D1-8464-0000F875B9C6}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "無属性図形チェック" Then

                    ' Both check branches run their routine and then the same built-in command as
                    ' the other branches.
                    fncAtrChk(EditFeatureClassName)

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()

                ElseIf EditCommand = "ポリゴンチェック" Then

                    fncPrgArcChk(EditFeatureClassName)

                    pUid.Value = "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}"
                    pCmdItem = pDoc.CommandBars.Find(pUid, False, False)
                    If pCmdItem Is Nothing Then
                        Exit Try
                    End If
                    pCmdItem.Execute()
                Else
                    ' An unrecognised command only shows this message; the view is still refreshed
                    ' and True is returned.
                    MsgBox("コマンドが選択されていません。", MsgBoxStyle.Critical, "コマンド")
                End If

            End If

            ' Reached by every branch that neither left through Exit Try nor returned early.
            My.ArcMap.Document.ActiveView.Refresh()

            Return True

        Catch ex As Exception
            ' Errors are logged only when gLogDMChk is set. Either way False is returned, the same
            ' result as an Exit Try path.
            If gLogDMChk Then
                subMyLogWrite("subGetPoint: " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try

    End Function

    '表層選択で使用
    Private Function fncGetSelPoint(ByVal pFeatureName As String, ByVal pSyoriFlg As Integer) As Boolean
        '************************************************************************************************
        '関数名       :fncGetSelPoint
        '機能         :選択図形(ポイントを基準にする）
        '返り値       :True:成功/False:失敗
        '機能説明     :
        'パラメータ説明
        '           :pFeatureName 図形名
        '           :pSyoriFlg 処理フラグ 0:Point 1:Arc 2:Polygon
        '備考         :
        '************************************************************************************************
        'カーソル宣言
        Dim lngCnt As Long '図形名数
        ' lngLoopCnt indexes the header arrays, one slot per feature returned by the cursor.
        Dim lngLoopCnt As Long
        ' Holds the Id field index, or -1 when FindField finds no such field; this is checked
        ' before lID is read.
        Dim pID As Long
        ' In the first pass this is the total vertex count used to size the point array. In the
        ' second pass it is reset and reused as the running offset.
        Dim lngPointCount As Long
        Dim pMxDoc As IMxDocument
        Dim pFeature As IFeature
        Dim pSelFeatCursor As IFeatureCursor
        Dim pFeatureSelection As IFeatureSelection
        Dim pUID As New UID
        Dim pEnumLayer As IEnumLayer
        Dim pFeatLayer As IFeatureLayer
        Dim pMap As IMap

        Dim pPoint As IPoint '点
        Dim pPointColl As IPointCollection 'アーク、領域
        Dim pSelSet As ISelectionSet

        ' Returns True whenever it stops early (missing layer, empty selection, wrong geometry or
        ' exception) and False only after the arrays are filled. Callers in subGetPoint therefore
        ' go ahead on False.
        Try
            Using comReleaser1 As New ComReleaser

                '-----------------------------------------------------------
                'レイヤーIPointのIDを取得
                fncGetSelPoint = False
                pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
                pMxDoc = My.ArcMap.Document
                pMap = pMxDoc.FocusMap
                ' Layers are enumerated recursively, including those nested in group layers,
                ' filtered by this UID. fncFindLayer then picks the one named pFeatureName.
                pEnumLayer = pMap.Layers(pUID, True) 'True:再帰的にレイヤーを取得する（下に含まれるサブレイヤも取得）
                pFeatLayer = fncFindLayer(pEnumLayer, pFeatureName, True) 'レイヤーの検索
                If pFeatLayer Is Nothing Then
                    MsgBox(pFeatureName & "レイヤーがありません。", vbCritical, "エラー")
                    fncGetSelPoint = True
                    Exit Function
                Else
                    pID = pFeatLayer.FeatureClass.FindField("Id")
                    ' Option Strict Off lets the layer be used through IFeatureSelection without
                    ' an explicit cast.
                    pFeatureSelection = pFeatLayer
                    pSelSet = pFeatureSelection.SelectionSet

                    If pSelSet.Count < 1 Then
                       MsgBox(pFeatLayer.Name & "が選択されていません。", MsgBoxStyle.Exclamation, "コマンド")
                       fncGetSelPoint = True
                       Exit Function
                    End If

                    pSelFeatCursor = Nothing
                    ' The cursor comes back through the ByRef argument. Recycling is False, so
                    ' each NextFeature returns its own feature object. The ComReleaser frees the
                    ' cursor when Using ends, including on Exit Function.
                    pSelSet.Search(Nothing, False, pSelFeatCursor)
                    comReleaser1.ManageLifetime(pSelFeatCursor)
                    pFeature = pSelFeatCursor.NextFeature()
                    lngLoopCnt = 0
                    lngPointCount = 0
                    ' The first pass only validates and counts: for example, two arcs with 3 and 5
                    ' vertices give 8. A geometry type other than the three listed is neither
                    ' counted nor rejected.
                    Do Until pFeature Is Nothing

                        Select Case pFeature.Shape.GeometryType
                            Case esriGeometryType.esriGeometryPoint
                                ' One mismatching feature rejects the whole selection before any
                                ' shared array is resized.
                                If Not pSyoriFlg = 0 Then
                                    fncGetSelPoint = True
                                    MsgBox("選択された図形はポイント図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                    Exit Function
                                End If
                                lngPointCount = lngPointCount + 1
                            Case esriGeometryType.esriGeometryPolyline
                                If Not pSyoriFlg = 1 Then
                                    fncGetSelPoint = True
                                    MsgBox("選択された図形はアーク図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                    Exit Function
                                End If
                                pPointColl = pFeature.Shape
                                lngPointCount = lngPointCount + pPointColl.PointCount
                            Case esriGeometryType.esriGeometryPolygon
                                If Not pSyoriFlg = 2 Then
                                    fncGetSelPoint = True
                                    MsgBox("選択された図形はポリゴン図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                    Exit Function
                                End If
                                pPointColl = pFeature.Shape
                                lngPointCount = lngPointCount + pPointColl.PointCount
                        End Select
                        pFeature = pSelFeatCursor.NextFeature()
                    Loop

                End If
                ' Cleared so the second Search hands back a fresh cursor; the first cursor is
                ' released by comReleaser1.
                pSelFeatCursor = Nothing

            End Using

            Using comReleaser2 As New ComReleaser
                ' The second pass repeats the same type checks while copying coordinates, so it
                ' can still exit early after the arrays have been resized.
                pSelSet.Search(Nothing, False, pSelFeatCursor)
                comReleaser2.ManageLifetime(pSelFeatCursor)
                pFeature = pSelFeatCursor.NextFeature()

                If pSyoriFlg = 0 Then
                    ' ReDim n gives an upper bound of n: for the 3- and 5-vertex arcs, ptHeadArc
                    ' gets slots 0 to 2 and ptPointArc slots 0 to 8. Only the arrays of the
                    ' requested kind are rebuilt.
                    ReDim ptHeadPnt(pSelSet.Count)
                    '+1 のヘッダー数分の配列確保処理
                    ReDim ptPointPnt(lngPointCount)
                ElseIf pSyoriFlg = 1 Then
                    ReDim ptHeadArc(pSelSet.Count)
                    '+1 のヘッダー数分の配列確保処理
                    ReDim ptPointArc(lngPointCount)
                ElseIf pSyoriFlg = 2 Then
                    ReDim ptHeadPgn(pSelSet.Count)
                    '+1 のヘッダー数分の配列確保処理
                    ReDim ptPointPgn(lngPointCount)
                End If

                ' lngPointCount is reused as the running offset into the point array, so each
                ' header's lPosition is the sum of the vertex counts before it.
                lngLoopCnt = 0
                lngPointCount = 0
                Do Until pFeature Is Nothing
                    Select Case pFeature.Shape.GeometryType
                        Case esriGeometryType.esriGeometryPoint
                            If Not pSyoriFlg = 0 Then
                                fncGetSelPoint = True
                                MsgBox("選択された図形はポイント図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                Exit Function
                            End If
                            pPoint = pFeature.Shape
                            ' Each point gets a one-vertex header pointing at its own slot in
                            ' ptPointPnt.
                            ptHeadPnt(lngLoopCnt).lRecCnt = 1
                            ptHeadPnt(lngLoopCnt).lPosition = lngPointCount
                            lngPointCount = lngPointCount + 1
                            ptPointPnt(ptHeadPnt(lngLoopCnt).lPosition).dX = pPoint.X
                            ptPointPnt(ptHeadPnt(lngLoopCnt).lPosition).dY = pPoint.Y
                        Case esriGeometryType.esriGeometryPolyline
                            If Not pSyoriFlg = 1 Then
                                fncGetSelPoint = True
                                MsgBox("選択された図形はアーク図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                Exit Function
                            End If
                            pPointColl = pFeature.Shape
                            ' With arcs of 3 and 5 vertices, the headers get lPosition 0 and 3
                            ' with lRecCnt 3 and 5, and the coordinates fill slots 0–2 and 3–7.
                            ptHeadArc(lngLoopCnt).lRecCnt = pPointColl.PointCount
                            ptHeadArc(lngLoopCnt).lPosition = lngPointCount
                            ' lID is set only when the layer has an Id field and the value is not
                            ' null; otherwise it keeps the default from ReDim. Option Strict Off
                            ' converts the field value implicitly.
                            If Not pID = -1 Then
                                If Not pFeature.Value(CInt(pID)) Is DBNull.Value Then
                                    ptHeadArc(lngLoopCnt).lID = pFeature.Value(CInt(pID))
                                End If
                            End If
                            lngPointCount = lngPointCount + pPointColl.PointCount
                            For lngCnt = 0 To pPointColl.PointCount - 1
                                ptPointArc(ptHeadArc(lngLoopCnt).lPosition + lngCnt).dX = pPointColl.Point(lngCnt).X
                                ptPointArc(ptHeadArc(lngLoopCnt).lPosition + lngCnt).dY = pPointColl.Point(lngCnt).Y
                            Next lngCnt
                        Case esriGeometryType.esriGeometryPolygon
                            If Not pSyoriFlg = 2 Then
                                fncGetSelPoint = True
                                MsgBox("選択された図形はポリゴン図形ではありません。", vbInformation + vbOKOnly, "図形選択")
                                Exit Function
                            End If
                            pPointColl = pFeature.Shape
                            ' Polygon headers carry only a count and an offset; no Id is read for
                            ' them.
                            ptHeadPgn(lngLoopCnt).lRecCnt = pPointColl.PointCount
                            ptHeadPgn(lngLoopCnt).lPosition = lngPointCount
                            lngPointCount = lngPointCount + pPointColl.PointCount
                            For lngCnt = 0 To pPointColl.PointCount - 1
                                ptPointPgn(ptHeadPgn(lngLoopCnt).lPosition + lngCnt).dX = pPointColl.Point(lngCnt).X
                                ptPointPgn(ptHeadPgn(lngLoopCnt).lPosition + lngCnt).dY = pPointColl.Point(lngCnt).Y
                            Next lngCnt
                    End Select
                    pFeature = pSelFeatCursor.NextFeature()
                    ' The index advances for every feature, so a feature of an unlisted geometry
                    ' type leaves its header slot at default values.
                    lngLoopCnt = lngLoopCnt + 1
                Loop

            End Using

            ' SelectionChanged is raised on the map only after a successful copy; every early exit
            ' skips it.
            CType(pMap, ISelectionEvents).SelectionChanged()

        Catch ex As Exception
            ' The error is logged only when gLogDMChk is True, and True is returned like the other
            ' early exits.
            If Not gLogDMChk = False Then
                subMyLogWrite("fncGetSelPoint(コマンド実行メイン) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncGetSelPoint = True
            Exit Function
        End Try

    End Function

End Module
