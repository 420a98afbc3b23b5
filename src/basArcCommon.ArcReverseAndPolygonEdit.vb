' Edits features of a named ArcMap layer through the running editor: it reverses the direction of
' selected polylines, selects features whose editable attributes are all blank, and carries a
' polygon's vertex moves back to that polygon. fncGetSelPrg snapshots one selected polygon into
' shared header and point arrays, with flag 0 for the before-edit copy and flag 1 for the
' after-edit copy. Both snapshots must be filled before fncChgPrg compares them, passes changed
' coordinates to fncChgPrgToArc and rewrites the polygon. Functions return True on the early stops
' and failures they report, and False when they run through. fncArcRev, fncAtrChk and fncChgPrg
' log exceptions to a text file only when gLogDMChk is set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Drawing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile

Partial Module basArcCommon
    
#Region "アークの反転"
    ''' <summary>
    ''' Reverses every selected polyline of the layer inside one editor operation, so the batch can
    ''' be undone as one step; other geometry types in the selection are passed over. Returns True
    ''' when the layer is missing, nothing is selected or an exception occurs; when the editor is
    ''' not editing it returns False and changes nothing.
    ''' </summary>
    Private Function fncArcRev(ByVal psFeatureName As String) As Boolean
        Try
            Using pCom As New ComReleaser
                Dim bArrowNotSet As Boolean
                Dim pPolyline As IPointCollection
                Dim lpCnt As Long

                fncArcRev = False

                Dim pDoc As IMxDocument = My.ArcMap.Document
                Dim pLayer As ILayer = fncGetLayerObjct(psFeatureName)
                If pLayer Is Nothing Then                       '基になるレイヤー取得失敗ならば処理中止
                    MsgBox(EditLayerName + "のレイヤーがありません。", MsgBoxStyle.Critical, "エラー")
                    fncArcRev = True
                    Exit Function
                End If
                Dim pFSel As IFeatureSelection = pLayer
                Dim pSelSet As ISelectionSet = pFSel.SelectionSet
                If pSelSet.Count < 1 Then                       '選択図形があるかチェック
                    MsgBox(EditLayerName + "が選択されていません。", MsgBoxStyle.Exclamation, "コマンド")
                    fncArcRev = True
                    Exit Function
                End If

                Dim pUID As New UID                             'ESRI.ArcGIS.Editorのeditorをセット
                pUID.Value = "esriEditor.Editor"
                ' The editor extension is found by its ProgID through gApp; StartOperation below
                ' is only valid inside an edit session, so the session is checked first.
                Dim pEd As IEditor = gApp.FindExtensionByCLSID(pUID)
                If pEd.EditState = esriEditState.esriStateNotEditing Then   'エディット中でない場合 -> 処理を抜ける
                    Exit Function
                End If
                pEd.StartOperation()                            'エディット開始
                Try
                    Dim pFCursor As IFeatureCursor = Nothing
                    ' Recycling is False, so each feature from the cursor is a separate object
                    ' that can take a new shape and be stored.
                    pSelSet.Search(Nothing, False, pFCursor)
                    pCom.ManageLifetime(pFCursor)

                    Dim pIF As IFeature = pFCursor.NextFeature
                    Dim pObjPnt As IPoint = New ESRI.ArcGIS.Geometry.Point
                    While Not pIF Is Nothing
                        ' Only polylines are reversed; features of any other type are left
                        ' unchanged but still advance the cursor.
                        If pIF.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                            pPolyline = pIF.Shape               'ポリラインにシェープを設定
                            ' The shared ptPointArc buffer gets PointCount + 1 slots; only indexes
                            ' 0 to PointCount - 1 are written and read.
                            ReDim ptPointArc(pPolyline.PointCount)
                            For lpCnt = 0 To pPolyline.PointCount - 1
                                ptPointArc(lpCnt).dX = pPolyline.Point(lpCnt).X      '座標取得
                                ptPointArc(lpCnt).dY = pPolyline.Point(lpCnt).Y
                            Next lpCnt
                            Dim pLine As IPointCollection = New Polyline
                            Dim pParts As IGeometryCollection = pPolyline   'パーツ（点数）
                            Dim pPath As IPointCollection = New Path
                            ' lPart starts at the last part, so the first reversed points are
                            ' matched against that part's size. Example: parts of 3 and 2 points
                            ' give 5 reversed points; the first 2 fill a path sized like part 1,
                            ' and the next 3 fill a path sized like part 0.
                            Dim lPart As Long = pParts.GeometryCount - 1
                            For lpCnt = 0 To pPolyline.PointCount - 1   'アークの反転
                                ' New index lpCnt takes old index PointCount - lpCnt - 1. With 4
                                ' points, new 0 is old 3 and new 3 is old 0. The coordinates were
                                ' copied out first, so the source shape is only read. The parts
                                ' come out last first, each as a part of its own.
                                pObjPnt.X = ptPointArc(pPolyline.PointCount - lpCnt - 1).dX
                                pObjPnt.Y = ptPointArc(pPolyline.PointCount - lpCnt - 1).dY
                                pPath.AddPoint(pObjPnt)
                                ' A path is closed as soon as it holds as many points as the
                                ' current source part, so each source part keeps its point count
                                ' in the new shape.
                                If pPath.PointCount = CType(pParts.Geometry(lPart), IPointCollection).PointCount Then
                                    CType(pLine, IGeometryCollection).AddGeometry(pPath)
                                    pPath = New Path
                                    lPart = lPart - 1
                                End If
                            Next lpCnt
                            ' Assigning the shape only changes the feature object; Store writes it
                            ' to the feature class.
                            pIF.Shape = pLine
                            bArrowNotSet = fncArrowSet(pIF)       '矢印方向を設定

                            pIF.Store()
                            pPolyline = Nothing
                            pLine = Nothing
                        End If
                        pIF = pFCursor.NextFeature
                    End While

                    ' Closing the operation under this name makes the batch of reversals one
                    ' undoable step in the editor.
                    pEd.StopOperation("アークの反転")           'エディット終了
                Catch
                    ' Any failure while reshaping aborts the operation, which rolls back the
                    ' features already stored in it. The exception is then rethrown to the outer
                    ' handler for logging.
                    pEd.AbortOperation()
                    Throw
                End Try

                '更新
                pDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pDoc.ActiveView.Extent)
            End Using
        Catch ex As Exception
            ' The user sees no message here; the error is only written to the log when gLogDMChk
            ' is on.
            If gLogDMChk = True Then subMyLogWrite("fncArcRev(アークの反転) Error: " & ex.Message, "システムエラー.txt", True)
            fncArcRev = True
            GoTo fncArcRev_ERROR
        End Try
        Exit Function
fncArcRev_ERROR:
    End Function

    '---------------------------------------------------------------------------------------------------------------------------
    'fncAtrChk = 無属性図形チェック
    '
    '---------------------------------------------------------------------------------------------------------------------------
    Private Function fncAtrChk(ByVal psFeatureName As String) As Boolean
        ' Selects the features of the layer whose editable attribute fields are all blank,
        ' replacing the current selection, and redraws the view. Returns True when there are no
        ' such fields, no such features or an exception occurs.
        Dim plpCnt As Long

        Try
            fncAtrChk = False

            Dim pDoc As IMxDocument = My.ArcMap.Document
            Dim pLayer As IFeatureLayer = fncGetLayerObjct(psFeatureName)
            Dim pFSel As IFeatureSelection = pLayer
            Dim pQFilter As IQueryFilter
            Dim pSelSet As ISelectionSet
            Dim sWhere As String = ""

            ' One condition per editable non-geometry field is joined with "and", so a feature
            ' matches only when every such field is blank. Strings count as blank when empty or
            ' null, a field named id (any case) when 0 or null, and other types only when null.
            ' Example: NAME (string) and CODE (integer) give (NAME = '' or NAME IS NULL) and CODE
            ' IS NULL.
            For plpCnt = 0 To pLayer.FeatureClass.Fields.FieldCount - 1     '全フィールド分処理
                If pLayer.FeatureClass.Fields.Field(plpCnt).Type <> esriFieldType.esriFieldTypeGeometry And pLayer.FeatureClass.Fields.Field(plpCnt).Editable = True Then
                    If sWhere.Length > 0 Then sWhere += " and "
                    If pLayer.FeatureClass.Fields.Field(plpCnt).VarType = VariantType.String Then    'フィールドタイプ=String つまり文字列の場合
                        sWhere += "(" & pLayer.FeatureClass.Fields.Field(plpCnt).Name & " = '' or " & pLayer.FeatureClass.Fields.Field(plpCnt).Name & " IS NULL)"
                    ElseIf pLayer.FeatureClass.Fields.Field(plpCnt).Name.ToLower = "id" Then
                        sWhere += "(" & pLayer.FeatureClass.Fields.Field(plpCnt).Name & " = 0 or " & pLayer.FeatureClass.Fields.Field(plpCnt).Name & " IS NULL)"
                    Else
                        sWhere += pLayer.FeatureClass.Fields.Field(plpCnt).Name & " IS NULL"
                    End If
                End If
            Next plpCnt
            ' With no editable attribute field there is nothing to test, so True is returned
            ' before the selection is touched.
            If sWhere.Length = 0 Then                       'フィールドなし
                fncAtrChk = True
                Exit Function
            End If

            pQFilter = New QueryFilter                      'クエリフィルタ作成
            pQFilter.WhereClause = sWhere

            ' The result replaces the layer's selection, so an earlier selection is dropped even
            ' when nothing matches.
            pFSel.SelectFeatures(pQFilter, esriSelectionResultEnum.esriSelectionResultNew, False)    '属性条件に一致する図形選択
            pFSel.SelectionChanged()                        'エレメントの選択セットは変わりました

            pSelSet = pFSel.SelectionSet                    '選択セットの集合を取得しカウントをチェック
            ' An empty result means no feature has all its editable fields blank; the user is told
            ' and True is returned.
            If pSelSet.Count < 1 Then                       '何も無いなら終わり
                MsgBox(pLayer.Name & "は、無属性データがありません。", MsgBoxStyle.Information, "コマンド")
                fncAtrChk = True
                Exit Function
            End If

            ' The map's selection event is raised so listeners see the new selection, and then the
            ' whole view is redrawn.
            CType(pDoc.FocusMap, ISelectionEvents).SelectionChanged()   'エレメントの選択はされました
            pDoc.ActiveView.Refresh()                       '表示更新
        Catch ex As Exception
            If gLogDMChk = True Then subMyLogWrite("fncAtrChk(無属性図形チェック) Error: " & ex.Message, "システムエラー.txt", True)
            fncAtrChk = True
            GoTo fncAtrChk_ERROR
        End Try
        Exit Function

fncAtrChk_ERROR:
    End Function
#End Region

#Region "編集前のデータを選択"

    '----------------------------------------------------------------------------------------------------------------------------
    ' fncGetSelPrg = 構造体にポリゴンを格納する
    '
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function fncGetSelPrg(ByVal sFeatureName As String, ByVal pSFlg As Integer) As Boolean
        Dim pUID As New ESRI.ArcGIS.esriSystem.UID
        Try
            Using pCom As New ComReleaser
                Dim lRec As Long
                Dim lCnt As Long
                Dim lCnt2 As Long
                Dim pFCursor As IFeatureCursor
                Dim pIF As IFeature
                Dim pPnt As IPointCollection
                Dim pFSel As IFeatureSelection
                Dim pSelSet As ISelectionSet

                fncGetSelPrg = False                            '選択しているフィーチャの選択

                ' The layer object is used directly as its feature selection; exactly one selected
                ' feature is required.
                pFSel = fncGetLayerObjct(sFeatureName)
                pSelSet = pFSel.SelectionSet
                ' With one selected feature, the header array below is sized 1, which gives the
                ' UBound of 1 that fncChgPrg checks for.
                If pSelSet.Count <> 1 Then                      '複数ポリゴンを選択する、もしくはポリゴンの選択に失敗した場合
                    MsgBox("複数ポリゴンを選択したか、ポリゴンの選択に失敗しました", MsgBoxStyle.Exclamation, "コマンド")
                    fncGetSelPrg = True
                    Exit Function
                End If

                pFCursor = Nothing
                pSelSet.Search(Nothing, False, pFCursor)        '選択セット上のフィーチャカーソルを処理
                pCom.ManageLifetime(pFCursor)

                pIF = pFCursor.NextFeature()                    '最初のフィーチャが得られる
                ' pSFlg picks the snapshot: 0 fills ptHeadPgnOrg and ptPointPgnOrg, 1 fills
                ' ptHeadPgn and ptPointPgn, and any other value returns True with nothing filled.
                If pSFlg = 0 Then
                    ReDim ptHeadPgnOrg(pSelSet.Count)
                    ReDim ptPointPgnOrg(0)
                ElseIf pSFlg = 1 Then
                    ReDim ptHeadPgn(pSelSet.Count)
                    ReDim ptPointPgn(0)
                Else
                    fncGetSelPrg = True
                    Exit Function
                End If
                lCnt = 0
                lRec = 0
                ' The first pass sizes the point array, giving each polygon its vertex count plus
                ' one spare slot. Example: one polygon of 5 vertices gives lRec 6, and ReDim to
                ' lRec + 1 makes indexes 0 to 7.
                Do Until pIF Is Nothing                         'ポリゴンの数を得る
                    If pIF.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pPnt = pIF.Shape
                        lRec = lRec + pPnt.PointCount + 1
                    End If
                    pIF = pFCursor.NextFeature()
                Loop
                If pSFlg = 0 Then
                    ReDim ptPointPgnOrg(lRec + 1)
                ElseIf pSFlg = 1 Then
                    ReDim ptPointPgn(lRec + 1)
                End If

                ' A second search opens a fresh cursor, because the first one was read to its end.
                pSelSet.Search(Nothing, False, pFCursor)        '選択セット上のフィーチャカーソルを処理
                pCom.ManageLifetime(pFCursor)
                pIF = pFCursor.NextFeature()                    '最初のフィーチャが得られる
                lCnt = 0
                lRec = 0
                Do Until pIF Is Nothing
                    If pIF.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pPnt = pIF.Shape
                        If pSFlg = 0 Then
                            ' sOrgNum takes the value of the feature's first field; fncChgPrg
                            ' matches the two snapshots on it and uses it as the OBJECTID in a
                            ' query.
                            ptHeadPgnOrg(lCnt).sOrgNum = pIF.Value(0)
                            ptHeadPgnOrg(lCnt).lRecCnt = pPnt.PointCount
                            ' lPosition is the index where this polygon's vertices start in the
                            ' point array; the lRec step that follows leaves one unused slot after
                            ' each polygon.
                            ptHeadPgnOrg(lCnt).lPosition = lRec
                        ElseIf pSFlg = 1 Then
                            ptHeadPgn(lCnt).sOrgNum = pIF.Value(0)
                            ptHeadPgn(lCnt).lRecCnt = pPnt.PointCount
                            ptHeadPgn(lCnt).lPosition = lRec
                        End If
                        lRec = lRec + pPnt.PointCount + 1
                        If pSFlg = 0 Then
                            For lCnt2 = 0 To pPnt.PointCount - 1
                                ptPointPgnOrg(ptHeadPgnOrg(lCnt).lPosition + lCnt2).dX = pPnt.Point(lCnt2).X       'フィーチャの座標を取得
                                ptPointPgnOrg(ptHeadPgnOrg(lCnt).lPosition + lCnt2).dY = pPnt.Point(lCnt2).Y
                            Next lCnt2
                        ElseIf pSFlg = 1 Then
                            For lCnt2 = 0 To pPnt.PointCount - 1
                                ptPointPgn(ptHeadPgn(lCnt).lPosition + lCnt2).dX = pPnt.Point(lCnt2).X              'フィーチャの座標を取得
                                ptPointPgn(ptHeadPgn(lCnt).lPosition + lCnt2).dY = pPnt.Point(lCnt2).Y
                            Next lCnt2
                        End If
                    End If
                    pIF = pFCursor.NextFeature()
                    ' lCnt advances for every feature, polygon or not, so a non-polygon feature
                    ' leaves its header slot at default values.
                    lCnt = lCnt + 1
                Loop
            End Using
        Catch ex As Exception
            ' Any exception in this function gives the same user message and returns True; nothing
            ' is logged.
            MsgBox("構成されているアークがありません。", MsgBoxStyle.Exclamation, "コマンド")
            fncGetSelPrg = True
            GoTo fncGetSelPrg_ERROR
        End Try
        Exit Function

fncGetSelPrg_ERROR:
    End Function
#End Region

#Region "編集後のデータを修正"
    ''' <summary>
    ''' Compares the before-edit and after-edit snapshots of one polygon taken by fncGetSelPrg. When
    ''' a vertex moved, it hands the after-edit coordinates to fncChgPrgToArc and rewrites the
    ''' polygon's shape from them. Vertices are compared by exact X and Y equality, with no
    ''' tolerance.
    ''' </summary>
    Public Function fncChgPrg(ByVal sFeatureName As String) As Boolean
        Dim plpCnt1 As Long                                 '修正前ポリゴンのカウンタ
        Dim plpCnt2 As Long                                 '修正後ポリゴンのカウンタ
        Dim plpCnt3 As Long
        Dim lPntCnt2 As Long
        Dim pPgnWK As tHeadRec
        Dim pPntWK0 As IPoint                               '座標
        Dim pPntWK1 As IPoint                               '座標
        Dim pPntWK2 As IPoint
        Dim pGon As IPointCollection
        Dim pRings As IGeometryCollection                   '編集後の図形（リングの点数）
        Dim pRing As IPointCollection
        Dim lRing As Long
        Dim pFSel As IFeatureSelection
        Dim pFCursor As IFeatureCursor
        Dim pIF As IFeature
        Dim pSelSet As ISelectionSet
        Dim pDoc As IMxDocument
        Dim pQFilter As IQueryFilter
        Dim bFlg As Boolean
        Dim pPntWkTBL() As tPoint

        Try
            fncChgPrg = False
            ' UBound 1 means fncGetSelPrg sized the header array for exactly one selected feature;
            ' each snapshot must meet this.
            If UBound(ptHeadPgnOrg) <> 1 Then               '選択オブジェクトが複数の場合
                MsgBox("複数ポリゴンを選択したか、ポリゴンの選択に失敗しました", MsgBoxStyle.Exclamation, "コマンド")
                fncChgPrg = True
                Exit Function
            End If
            If UBound(ptHeadPgn) <> 1 Then                  '選択オブジェクトが複数の場合
                MsgBox("複数ポリゴンを選択したか、ポリゴンの選択に失敗しました", MsgBoxStyle.Exclamation, "コマンド")
                fncChgPrg = True
                Exit Function
            End If
            ' Moved vertices are handled, but added or removed ones are refused, because vertices
            ' are paired by position in both snapshots.
            If ptHeadPgnOrg(0).lRecCnt <> ptHeadPgn(0).lRecCnt Then    '頂点数の増減がある場合
                MsgBox("頂点の数を増減させる場合は、ポリゴンを削除し、アークからポリゴンを再定義してください", MsgBoxStyle.Exclamation, "コマンド")
                fncChgPrg = True
                Exit Function
            End If

            pPntWK1 = New ESRI.ArcGIS.Geometry.Point
            pPntWK2 = New ESRI.ArcGIS.Geometry.Point

            ' With one header in each array these loops run once each, and the pair is processed
            ' only when both headers carry the same sOrgNum.
            For plpCnt1 = 0 To UBound(ptHeadPgnOrg) - 1         '編集前のポリゴンをループ
                For plpCnt2 = 0 To UBound(ptHeadPgn) - 1        '編集後(逆アーク化を含む)のポリゴンをループ
                    Using pCom As New ComReleaser
                        If ptHeadPgnOrg(plpCnt1).sOrgNum = ptHeadPgn(plpCnt2).sOrgNum Then    '原典番号が同じ(=同一ポリゴンの比較)場合
                            bFlg = False
                            ' bFlg becomes True at the first vertex whose X or Y differs; an
                            ' unchanged polygon leaves it False, and nothing is written.
                            If ptHeadPgnOrg(plpCnt1).lRecCnt = ptHeadPgn(plpCnt2).lRecCnt Then  'レコードカウントが同じならば
                                For plpCnt3 = 0 To ptHeadPgnOrg(plpCnt1).lRecCnt - 1
                                    If ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3).dX _
                                        = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + plpCnt3).dX And _
                                        ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3).dY _
                                        = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + plpCnt3).dY Then

                                    Else
                                        bFlg = True
                                        Exit For
                                    End If
                                Next plpCnt3

                                'レコードを作りなおす
                                pPgnWK.lID = ptHeadPgn(plpCnt2).lID
                                ' The working record starts at 0 because pPntWkTBL holds only this
                                ' polygon's vertices, copied from the after-edit array at its own
                                ' offset.
                                pPgnWK.lPosition = 0
                                pPgnWK.lRecCnt = ptHeadPgn(plpCnt2).lRecCnt
                                pPgnWK.sBunruiCd = ptHeadPgn(plpCnt2).sBunruiCd
                                pPgnWK.sOrgNum = ptHeadPgn(plpCnt2).sOrgNum
                                ReDim pPntWkTBL(pPgnWK.lRecCnt)
                                lPntCnt2 = 0
                                For plpCnt3 = 0 To ptHeadPgn(plpCnt2).lRecCnt - 1
                                    pPntWkTBL(plpCnt3).dX = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + plpCnt3).dX
                                    pPntWkTBL(plpCnt3).dY = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + plpCnt3).dY
                                Next plpCnt3
                            Else
                                pPgnWK.lID = ptHeadPgn(plpCnt2).lID
                                pPgnWK.lPosition = 0
                                pPgnWK.lRecCnt = ptHeadPgnOrg(plpCnt1).lRecCnt
                                pPgnWK.sBunruiCd = ptHeadPgn(plpCnt2).sBunruiCd
                                pPgnWK.sOrgNum = ptHeadPgn(plpCnt2).sOrgNum
                                ReDim pPntWkTBL(pPgnWK.lRecCnt)
                                lPntCnt2 = 0
                                ' Each after-edit point goes to slot plpCnt3. When fncPointEqChk
                                ' finds the before-edit points at plpCnt3 and plpCnt3 + 1 unequal,
                                ' the point is written again to the next slot, and the loop moves
                                ' past that slot. The last slot then takes the next after-edit
                                ' point, and bFlg is set.
                                For plpCnt3 = 0 To ptHeadPgnOrg(plpCnt1).lRecCnt - 2
                                    pPntWK1.X = ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3).dX
                                    pPntWK1.Y = ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3).dY
                                    pPntWK2.X = ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3 + 1).dX
                                    pPntWK2.Y = ptPointPgnOrg(ptHeadPgnOrg(plpCnt1).lPosition + plpCnt3 + 1).dY
                                    pPntWkTBL(plpCnt3).dX = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dX
                                    pPntWkTBL(plpCnt3).dY = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dY
                                    If fncPointEqChk(pPntWK1, pPntWK2) = False Then 'ノード削除時は置き換えない
                                        plpCnt3 = plpCnt3 + 1
                                        pPntWkTBL(plpCnt3).dX = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dX
                                        pPntWkTBL(plpCnt3).dY = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dY
                                    End If
                                    lPntCnt2 = lPntCnt2 + 1
                                Next plpCnt3
                                pPntWkTBL(ptHeadPgnOrg(plpCnt1).lRecCnt - 1).dX = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dX
                                pPntWkTBL(ptHeadPgnOrg(plpCnt1).lRecCnt - 1).dY = ptPointPgn(ptHeadPgn(plpCnt2).lPosition + lPntCnt2).dY
                                bFlg = True
                            End If

                            If bFlg = True Then
                                ' Arcs are corrected by fncChgPrgToArc, which receives the
                                ' before-edit index, the rebuilt record and its point table,
                                ' before the polygon itself is rewritten below.
                                bFlg = fncChgPrgToArc(sFeatureName, plpCnt1, pPgnWK, pPntWkTBL) 'ポリゴン内全てのアーク修正
                                pFSel = fncGetLayerObjct(sFeatureName)
                                pQFilter = New QueryFilter                  'クエリフィルタ作成
                                ' The polygon is looked up again by treating sOrgNum as its
                                ' OBJECTID, and exactly one match is required.
                                pQFilter.WhereClause = "OBJECTID = " & pPgnWK.sOrgNum
                                pFSel.SelectFeatures(pQFilter, esriSelectionResultEnum.esriSelectionResultNew, False)    '条件に一致する図形を選択

                                pFSel.SelectionChanged()                    '選択セットは変わりました
                                pSelSet = pFSel.SelectionSet                '選択セットの集合を取得しカウントをチェック
                                If pSelSet.Count <> 1 Then                  '検索結果と異なっている場合
                                    MsgBox(EditLayerName + " 検索が不正です。", MsgBoxStyle.Exclamation, "コマンド")
                                    fncChgPrg = True
                                    Exit Function
                                End If
                                ' The layer selection is cleared and the change announced, and the
                                ' cursor is then opened on pSelSet, the set taken before the
                                ' clear.
                                pFSel.Clear()
                                pFSel.SelectionChanged()
                                pFCursor = Nothing
                                pSelSet.Search(Nothing, False, pFCursor)    '選択セット上のフィーチャカーソルを処理
                                pCom.ManageLifetime(pFCursor)
                                pIF = pFCursor.NextFeature()                '最初のフィーチャが得られる
                                pPntWK0 = New ESRI.ArcGIS.Geometry.Point
                                Do Until pIF Is Nothing
                                    If pIF.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                                        pGon = New Polygon
                                        ' The polygon is rebuilt from X and Y only, in after-edit
                                        ' order, ring by ring with the stored shape's ring sizes.
                                        ' Any other vertex data on the stored shape is not
                                        ' carried over.
                                        pRings = pIF.Shape
                                        pRing = New Ring
                                        lRing = 0
                                        For plpCnt3 = 0 To pPgnWK.lRecCnt - 1
                                            pPntWK0.X = pPntWkTBL(plpCnt3).dX
                                            pPntWK0.Y = pPntWkTBL(plpCnt3).dY
                                            pRing.AddPoint(pPntWK0)
                                            ' A ring is closed when it reaches the size of the
                                            ' matching ring of the stored shape. Example: stored
                                            ' rings of 5 and 4 points with 9 table points give one
                                            ' ring of points 0 to 4 and one of 5 to 8.
                                            If pRing.PointCount = CType(pRings.Geometry(lRing), IPointCollection).PointCount Then
                                                CType(pGon, IGeometryCollection).AddGeometry(pRing)
                                                pRing = New Ring
                                                lRing = lRing + 1
                                            End If
                                        Next plpCnt3
                                        pIF.Shape = pGon

                                        pIF.Store()
                                    End If
                                    pIF = pFCursor.NextFeature()
                                Loop
                            End If
                        End If
                    End Using
                Next plpCnt2
            Next plpCnt1
            ' Reaching here returns False. The map selection event is raised, and the geography
            ' phase of the whole view is redrawn, because PartialRefresh with no envelope covers
            ' the full extent.
            fncChgPrg = False
            pDoc = My.ArcMap.Document
            CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()   'エレメントの選択はされました
            pDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
        Catch ex As Exception
            ' Exceptions are logged only when gLogDMChk is on and return True, with no message to
            ' the user.
            If gLogDMChk = True Then subMyLogWrite("fncChgprg(指定ポリゴンの修正前・修正後を比較し、異なるデータの対照アークを修正後のポイントにあわせる) Error: " & ex.Message, "システムエラー.txt", True)
            fncChgPrg = True
        End Try
    End Function

#End Region
End Module
