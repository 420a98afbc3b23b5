' Editing routines for line and polygon feature layers in the map: joining selected polylines into
' one, running fncArrowSet over a layer's selected features, pushing a sketched polygon back into
' its selected feature, and checking each polygon of a layer against its arc layer. Each routine
' looks up its layer by name through fncGetLayerObjct and reads or changes that layer's selection.
' Where a routine opens an editor operation, it stops the operation on success and aborts it on
' failure. Every function returns True for failure or refusal and False for success, and logs
' caught exceptions only when gLogDMChk is set. Each one disposes its ComReleaser in Finally, so
' selection cursors are released on every exit path.
Imports OBVOZO.ArcGIS.RiverCensus.basVBCommon
Imports OBVOZO.ArcGIS.RiverCensus.basDBIO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms

Imports stdole

Partial Module basArcCommon


    ''' <summary>
    ''' Joins the selected polylines of the named layer into the first feature returned by the
    ''' selection cursor and deletes the rest, all inside one editor operation. With exactly two
    ''' lines it orders the vertices itself by the nearest pair of endpoints; with more, it takes
    ''' the merged vertex order from fncPointAdd. Returns True when the join is refused, aborted or
    ''' fails.
    ''' </summary>
    Private Function fncArcAdd(psFeatureName As String) As Boolean
        Dim pFeatureLayer As ILayer
        Dim pSelLayer As IFeatureSelection
        Dim pCursor As IFeatureCursor
        Dim pMxDoc As IMxDocument

        Dim pFromFea As IFeature
        Dim pToFea As IFeature
        Dim pNewPoint As IPoint             '追加する点情報のクラス
        Dim pFromStart As IPoint             '接続元ポイント情報
        Dim pFromEnd As IPoint             '接続元ポイント情報
        Dim pToStart As IPoint             '接続先ポイント情報
        Dim pToEnd As IPoint             '接続先ポイント情報

        Dim pNewPC As IPointCollection       '編集中のオブジェクトで使用
        Dim pFromPC As IPointCollection       '編集中のオブジェクトで使用
        Dim pToPC As IPointCollection       '編集中のオブジェクトで使用
        Dim pTempSelection As ISelectionSet
        Dim tmpPoint() As tPoint
        Dim pEditor As IEditor
        Dim pUID As New UID
        Dim pComReleaser As ComReleaser
        Dim l As Long
        Dim ALen As Double
        Dim BLen As Double
        Dim CLen As Double
        Dim DLen As Double
        Dim bFlg As Boolean

        Try
            'COMオブジェクトの廃棄を管理するComReleaserオブジェクトを生成
            pComReleaser = New ComReleaser
            ' bFlg starts False and is set True on every refusal or failure path, so the caller
            ' reads True as nothing joined.
            bFlg = False

            pFeatureLayer = fncGetLayerObjct(psFeatureName)
            If pFeatureLayer Is Nothing Then
                ' This return comes before the editor operation starts, so there is nothing to
                ' abort.
                MsgBox(EditLayerName & "レイヤーがありません。", vbCritical, "エラー")
                bFlg = True
                Return bFlg
            End If

            pUID.Value = "esriEditor.Editor"
            pEditor = gApp.FindExtensionByCLSID(pUID)
            ' The operation starts before the selection is checked, so each refusal below must
            ' call AbortOperation before returning to avoid leaving an open operation behind.
            pEditor.StartOperation()
            Try
                pSelLayer = pFeatureLayer
                pTempSelection = pSelLayer.SelectionSet

                If pTempSelection.Count < 2 Then
                    MsgBox(EditLayerName & "を２ライン以上選択してください。", vbExclamation, "コマンド")
                    bFlg = True
                    pEditor.AbortOperation()
                    Return bFlg
                Else
                    If pTempSelection.Count = 2 Then
                        pCursor = Nothing
                        ' Search with recycling False gives distinct feature objects, so the first
                        ' feature is still valid after the second NextFeature call.
                        pTempSelection.Search(Nothing, False, pCursor)
                        pComReleaser.ManageLifetime(pCursor)

                        ' Cursor order decides which feature survives: the first keeps its
                        ' attributes and receives the joined shape, and the second is deleted.
                        pFromFea = pCursor.NextFeature
                        pToFea = pCursor.NextFeature

                        pNewPoint = New PointClass
                        pFromStart = New PointClass
                        pFromEnd = New PointClass
                        pToStart = New PointClass
                        pToEnd = New PointClass
                        If pFromFea.Shape.GeometryType = esriGeometryType.esriGeometryPolyline _
                        And pToFea.Shape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                            pFromPC = pFromFea.Shape
                            pToPC = pToFea.Shape
                            pNewPC = New PolylineClass
                            pFromStart.X = pFromPC.Point(0).X
                            pFromStart.Y = pFromPC.Point(0).Y
                            pFromEnd.X = pFromPC.Point(pFromPC.PointCount - 1).X
                            pFromEnd.Y = pFromPC.Point(pFromPC.PointCount - 1).Y
                            pToStart.X = pToPC.Point(0).X
                            pToStart.Y = pToPC.Point(0).Y
                            pToEnd.X = pToPC.Point(pToPC.PointCount - 1).X
                            pToEnd.Y = pToPC.Point(pToPC.PointCount - 1).Y
                            ' The four endpoint distances decide how the lines meet; the smallest
                            ' wins, and ties go to the earlier test. Example: From runs
                            ' (0,0)-(10,0) and To runs (12,0)-(20,0); CLen = 2 is the smallest, so
                            ' From is copied forward and then To forward, giving
                            ' (0,0),(10,0),(12,0),(20,0).
                            ALen = fncPointLen(pFromStart, pToStart)
                            BLen = fncPointLen(pFromStart, pToEnd)
                            CLen = fncPointLen(pFromEnd, pToStart)
                            DLen = fncPointLen(pFromEnd, pToEnd)
                            If ALen <= BLen And ALen <= CLen And ALen <= DLen Then
                                ' Starts touch: From is copied backwards, with l from 1 to
                                ' PointCount reading indices PointCount-1 down to 0, then To
                                ' forwards, so the line runs From end, From start, To start, To
                                ' end.
                                For l = 1 To pFromPC.PointCount
                                    pNewPoint.X = pFromPC.Point(pFromPC.PointCount - l).X
                                    pNewPoint.Y = pFromPC.Point(pFromPC.PointCount - l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                                For l = 0 To pToPC.PointCount - 1
                                    pNewPoint.X = pToPC.Point(l).X
                                    pNewPoint.Y = pToPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                            ElseIf BLen <= ALen And BLen <= CLen And BLen <= DLen Then
                                ' From start meets To end: To goes first so that its end lies next
                                ' to From's start, and both lines keep their direction.
                                For l = 0 To pToPC.PointCount - 1
                                    pNewPoint.X = pToPC.Point(l).X
                                    pNewPoint.Y = pToPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                                For l = 0 To pFromPC.PointCount - 1
                                    pNewPoint.X = pFromPC.Point(l).X
                                    pNewPoint.Y = pFromPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                            ElseIf CLen <= ALen And CLen <= BLen And CLen <= DLen Then
                                For l = 0 To pFromPC.PointCount - 1
                                    pNewPoint.X = pFromPC.Point(l).X
                                    pNewPoint.Y = pFromPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                                For l = 0 To pToPC.PointCount - 1
                                    pNewPoint.X = pToPC.Point(l).X
                                    pNewPoint.Y = pToPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                            ElseIf DLen <= ALen And DLen <= BLen And DLen <= CLen Then
                                ' Ends touch: From is copied forwards and then To backwards, so
                                ' From's end is followed directly by To's end.
                                For l = 0 To pFromPC.PointCount - 1
                                    pNewPoint.X = pFromPC.Point(l).X
                                    pNewPoint.Y = pFromPC.Point(l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l

                                For l = 1 To pToPC.PointCount
                                    pNewPoint.X = pToPC.Point(pToPC.PointCount - l).X
                                    pNewPoint.Y = pToPC.Point(pToPC.PointCount - l).Y
                                    pNewPC.AddPoint(pNewPoint)
                                Next l
                            End If
                            NormalizePCol(pNewPC)
                            pFromFea.Shape = pNewPC
                            ' fncArrowSet runs after the new shape is assigned and before Store,
                            ' so it sees the joined geometry and its changes are saved with it.
                            fncArrowSet(pFromFea)
                            pFromFea.Store()
                            ' The delete happens inside the same open operation as the store, so
                            ' both edits are kept or undone together.
                            pToFea.Delete()
                        Else
                            ' If either feature is not a polyline, the whole join is refused, and
                            ' the operation is aborted so nothing is stored.
                            MsgBox("ライン以外が選択されました。", vbCritical, "エラー")
                            bFlg = True
                            pEditor.AbortOperation()
                            Return bFlg
                        End If
                        pNewPC = Nothing
                        pFromPC = Nothing
                    Else
                        ' More than two lines: tmpPoint is sized from ptPointArc and filled by
                        ' fncPointAdd, which returns True on failure; the join is then aborted
                        ' before any feature changes.
                        ReDim tmpPoint(UBound(ptPointArc))
                        If fncPointAdd(tmpPoint) = True Then
                            MsgBox("アークの結合に失敗しました。", vbCritical, "エラー")

                            bFlg = True
                            pEditor.AbortOperation()
                            Return bFlg
                        End If
                        pCursor = Nothing
                        ' A fresh cursor over the same selection; its first feature receives the
                        ' merged shape.
                        pTempSelection.Search(Nothing, False, pCursor)
                        pComReleaser.ManageLifetime(pCursor)
                        pFromFea = pCursor.NextFeature
                        If Not pFromFea Is Nothing Then
                            pNewPoint = New PointClass
                            pNewPC = New PolylineClass
                            ' Copies tmpPoint elements 0 to UBound-1; the element at the upper
                            ' bound is not added.
                            For l = 0 To UBound(tmpPoint) - 1
                                pNewPoint.X = tmpPoint(l).dX
                                pNewPoint.Y = tmpPoint(l).dY
                                pNewPC.AddPoint(pNewPoint)
                            Next l
                            NormalizePCol(pNewPC)
                            pFromFea.Shape = pNewPC
                            fncArrowSet(pFromFea)
                            pFromFea.Store()
                            pFromFea = pCursor.NextFeature
                        End If
                        ' Each remaining selected feature is deleted only if it is a polyline;
                        ' features with any other geometry stay in place.
                        Do Until pFromFea Is Nothing
                            If pFromFea.Shape.GeometryType = esriGeometryType.esriGeometryPolyline _
                            Then
                                pFromFea.Delete()
                            End If
                            pFromFea = pCursor.NextFeature
                        Loop
                    End If

                    ' Reached only on success. Every early return above leaves the operation
                    ' aborted instead.
                    pEditor.StopOperation("アーク結合")
                End If
            Catch
                ' After an exception the operation is still open, and aborting it discards the
                ' partial edits, so a failed join leaves the data unchanged.
                pEditor.AbortOperation()
                ' Rethrows to the outer handler, which logs the error and returns True after the
                ' abort.
                Throw
            End Try
            'Execute the selection changed event to refresh the FeatureLayer toolbar
            pMxDoc = My.ArcMap.Document
            CType(pMxDoc.FocusMap, ISelectionEvents).SelectionChanged()
            'Refresh the new feature in the ArcMap display
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pMxDoc.ActiveView.Extent)
        Catch ex As Exception
            ' Errors here are not shown to the user; they are written to the log only when
            ' gLogDMChk is True, and the caller just sees True.
            If gLogDMChk = True Then
                subMyLogWrite("fncArcAdd(アークの結合) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            bFlg = True
        Finally
            ' Dispose releases every cursor registered with ManageLifetime, on success and on each
            ' early return.
            If pComReleaser IsNot Nothing Then pComReleaser.Dispose()
        End Try
        Return bFlg
    End Function

    ''' <summary>
    ''' Runs fncArrowSet on the features selected in the named layer, stores each one in a single
    ''' editor operation, and then clears the selection. Returns True on a missing Arrow_Id field or
    ''' an exception, and False otherwise, including when nothing is selected.
    ''' </summary>
    Private Function fncArcArrowAll(pFeatureName As String) As Boolean
        '----------------------------------------------------------------
        '機能        :  アークの矢印の上下設定コマンドから処理
        '----------------------------------------------------------------

        Dim pTempSelection As ISelectionSet
        Dim pQueryFilter As IQueryFilter
        Dim pEditor As IEditor
        Dim pCursor As IFeatureCursor
        Dim pComReleaser As ComReleaser
        Dim pUID As New UID
        Dim pFeature As IFeature
        Dim pFSel As IFeatureSelection
        Dim pGLayer As IGeoFeatureLayer
        Dim lIndex As Long

        Try
            'COMオブジェクトの廃棄を管理するComReleaserオブジェクトを生成
            pComReleaser = New ComReleaser

            pGLayer = fncGetLayerObjct(pFeatureName)

            ' FindField returns -1 when the field is absent; the check comes before any edit
            ' starts, so no operation needs aborting.
            lIndex = pGLayer.FeatureClass.Fields.FindField("Arrow_Id")
            If lIndex = -1 Then
                MsgBox("方向属性のないアークが選択されています。", vbCritical, "エラー")
                fncArcArrowAll = True
                Exit Function
            End If

            pFSel = pGLayer
            pQueryFilter = New QueryFilter
            pQueryFilter.WhereClause = "Arrow_Id IS NULL"
            ' esriSelectionResultNew replaces the existing selection, and SelectionChanged is
            ' raised before the selection set is read.
            pFSel.SelectFeatures(Nothing, esriSelectionResultEnum.esriSelectionResultNew, False)
            pFSel.SelectionChanged()
            pTempSelection = pFSel.SelectionSet

            ' An empty selection is not treated as an error: False is returned without starting an
            ' operation.
            If pTempSelection.Count < 1 Then
                fncArcArrowAll = False
                Exit Function
            End If

            'UID オブジェクトのインスタンスを生成する
            pUID.Value = "esriEditor.Editor"

            'IEditor インターフェイスの参照を設定する
            pEditor = gApp.FindExtensionByCLSID(pUID)

            'Edit Operationのスタート
            pEditor.StartOperation()
            Try
                'Get a selection cursor
                pCursor = Nothing
                pTempSelection.Search(Nothing, False, pCursor)

                pComReleaser.ManageLifetime(pCursor)

                pFeature = pCursor.NextFeature

                Do Until pFeature Is Nothing
                    fncArrowSet(pFeature)
                    ' Each feature is stored right after fncArrowSet, so all writes belong to the
                    ' open operation and are discarded together by AbortOperation if any step
                    ' throws.
                    pFeature.Store()
                    pFeature = pCursor.NextFeature
                Loop
                pEditor.StopOperation("アーク矢印設定")
                ' Clearing happens only after StopOperation succeeds, so a failed run keeps the
                ' current selection.
                pFSel.Clear()
                pFSel.SelectionChanged()
                fncArcArrowAll = False
            Catch
                pEditor.AbortOperation()
                Throw
            End Try
            'Execute the selection changed event to refresh the FeatureLayer toolbar
            CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()
        Catch ex As Exception
            fncArcArrowAll = True
            If gLogDMChk = True Then
                subMyLogWrite("fncArcArrowAll(アーク矢印設定): " & ex.Message, "システムエラー.txt", True)
            End If
        Finally
            If pComReleaser IsNot Nothing Then pComReleaser.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Pushes the edit sketch geometry back into the first selected feature of the named layer, but
    ''' only when the sketch is a polygon with the same vertex count as the stored shape. A
    ''' different count shows a message and resets the sketch to the stored shape, so vertices can
    ''' be moved here but not added or removed. Returns False only after Store, or when that point
    ''' is reached.
    ''' </summary>
    Public Function fncSketchToPolygon(sFeatureName As String, pEd As IEditSketch) As Boolean
        '----------------------------------------------------------------
        '機能        :  IEditEvents_Event_OnSketchModified(
        '機能説明    : アークの編集中にフィーチャが選択されたかをチェックする
        '            ： されている場合、ポリゴンをチェックする
        '対象レイヤー： この関数が呼ばれる前にチェック
        '----------------------------------------------------------------

        Dim pPgnLayer As IFeatureLayer
        Dim pPgnSelection As IFeatureSelection
        Dim pPgnSelSet As ISelectionSet
        Dim pCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pPointCol As IPointCollection
        Dim pNewPC As IPointCollection       '編集中のオブジェクトで使用
        Dim pComReleaser As ComReleaser

        Try
            'COMオブジェクトの廃棄を管理するComReleaserオブジェクトを生成
            pComReleaser = New ComReleaser

            fncSketchToPolygon = False

            pPgnLayer = fncGetLayerObjct(sFeatureName)
            pPgnSelection = pPgnLayer
            pPgnSelSet = pPgnSelection.SelectionSet
            ' With nothing selected there is no target feature; the user is told, and True is
            ' returned.
            If pPgnSelSet.Count < 1 Then
                'アーク編集中に選択レイヤーでフィーチャ選択時のエラー
                MsgBox(EditLayerName & "の選択に失敗しました。", vbExclamation, "ポリゴン編集")
                fncSketchToPolygon = True
                Exit Function
            End If

            pCursor = Nothing
            pPgnSelSet.Search(Nothing, False, pCursor)
            pComReleaser.ManageLifetime(pCursor)
            pFeature = pCursor.NextFeature
            ' A positive selection count can still yield no feature from the cursor; that case
            ' also returns True, without a message.
            If pFeature Is Nothing Then
                fncSketchToPolygon = True
                Exit Function
            End If

            '編集中のフィーチャーのタイプがポリゴンでない
            If pEd.GeometryType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                fncSketchToPolygon = True
                Exit Function
            Else
                pPointCol = pFeature.Shape
                pNewPC = pEd.Geometry
                ' Example: a stored square has 5 points because the ring closes on its first
                ' point. A sketch that drags a corner still has 5 points and is saved; one that
                ' inserts a vertex has 6 and is rejected.
                If pPointCol.PointCount = pNewPC.PointCount Then
                    pFeature.Shape = (pEd.Geometry())
                    pFeature.Store()
                Else
                    MsgBox("頂点の数を増減させる場合は、ポリゴンを削除し、アークからポリゴンを再定義してください", vbExclamation, "コマンド")
                    fncSketchToPolygon = True
                    ' Resetting the sketch geometry discards the change, so the sketch again
                    ' matches the stored feature.
                    pEd.Geometry = pFeature.Shape
                    Exit Function
                End If
            End If

            fncSketchToPolygon = False
        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("fncSketchToPolygon(ポリゴン定義): " & ex.Message, "システムエラー.txt", True)
            End If
            fncSketchToPolygon = True
            Exit Function
        Finally
            If pComReleaser IsNot Nothing Then pComReleaser.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Walks every feature of the named polygon layer, copies its vertices into ptPointPgn, and
    ''' runs a ring check tied to the arc layer found in the ZUYOU table of MASTERMDB. Features
    ''' whose check returns Nothing are added to the layer selection. Shows a progress bar while
    ''' looping, and a message when no feature ends up selected.
    ''' </summary>
    Public Function fncPrgArcChk(sFeatureName As String) As Boolean
        '----------------------------------------------------------------
        '機能        : 指定されたポリゴンレイヤーの各オブジェクトの外周アークに対してチェックをし
        '対象レイヤー：ポリゴンレイヤー
        '対象タスク  : ポリゴン編集
        '----------------------------------------------------------------

        Dim pFeature As IFeature
        Dim pCursor As IFeatureCursor
        Dim pFSel As IFeatureSelection
        Dim pGC As IGeometryCollection
        Dim pFeatureLayer As IFeatureLayer
        Dim pMxDoc As IMxDocument
        Dim pPC As IPointCollection
        Dim pTempSelection As ISelectionSet
        Dim pSFilter As ISpatialFilter
        Dim i As Long
        Dim j As Long
        Dim lTotal As Long
        Dim lErrCount As Long
        Dim lParts() As Long
        Dim lPartsOut As Long
        Dim lNum As Long
        Dim lRecCount As Long
        Dim bErr As Boolean
        Dim oArcList As Object
        Dim sFieldName() As String
        Dim sWhere As String
        Dim sResult(,) As String
        Dim sArcTable As String = ""
        Dim pComReleaser As ComReleaser
        Dim pStepProgressor As IStepProgressor

        Try
            'COMオブジェクトの廃棄を管理するComReleaserオブジェクトを生成
            pComReleaser = New ComReleaser

            pMxDoc = My.ArcMap.Document
            fncPrgArcChk = False

            pSFilter = New SpatialFilter

            pFeatureLayer = fncGetLayerObjct(sFeatureName)
            If pFeatureLayer Is Nothing Then
                fncPrgArcChk = True
                Exit Function
            End If
            ' An empty feature class returns True before the selection is touched.
            If pFeatureLayer.FeatureClass.FeatureCount(Nothing) = 0 Then
                '編集オブジェクトには数字があるはずです。
                fncPrgArcChk = True
                Exit Function
            End If

            pFSel = fncGetLayerObjct(sFeatureName)
            ' The selection is cleared first, so afterwards it holds only features added by this
            ' check.
            pFSel.Clear()

            sFieldName = New String() {"アークレイヤー名"}
            sResult = Nothing
            ' Single quotes in the layer name are doubled so the name stays one SQL string
            ' literal.
            sWhere = " From ZUYOU Where レイヤー名='" & Replace(sFeatureName, "'", "''") & "'"

            ' The returned count is the number of matching rows; the arc table name is taken from
            ' the first row's first field.
            lRecCount = GetMdb2ListInfo(MASTERMDB, sFieldName, sWhere, sResult, "")
            If lRecCount > 0 Then
                sArcTable = sResult(0, 0)
            End If

            ' bErr stays True unless exactly one row matched and fncGetAllFeature on that arc
            ' table returns False; while it is True, the loop below only advances the progress bar
            ' and selects nothing.
            bErr = True
            If lRecCount = 1 Then
                'レイヤーテーブル
                bErr = fncGetAllFeature(sArcTable, False)
            End If

            lTotal = pFeatureLayer.FeatureClass.FeatureCount(Nothing)
            gApp.StatusBar.Panes = 7
            gApp.StatusBar.PlayProgressAnimation(True)
            pStepProgressor = gApp.StatusBar.ProgressBar
            With pStepProgressor
                .MinRange = 0
                .Message = "ポリゴンをチェックしています..."
                ' MaxRange is lTotal-1 because Position is set to i before i is incremented, so
                ' the position runs from 0 to lTotal-1.
                .MaxRange = lTotal - 1
                .Show()
            End With
            ' Only the local reference is dropped; the bar is reached again through
            ' gApp.StatusBar.ProgressBar inside the loop.
            pStepProgressor = Nothing

            i = 0
            ' Recycling True works here because each feature is only read within its own
            ' iteration.
            pCursor = pFeatureLayer.Search(Nothing, True)
            pComReleaser.ManageLifetime(pCursor)
            pFeature = pCursor.NextFeature
            lPartsOut = 0
            lErrCount = 0
            Do Until pFeature Is Nothing
                gApp.StatusBar.ProgressBar.Position = i
                i += 1
                If bErr = False Then
                    pGC = pFeature.Shape
                    ' More than one geometry in the polygon means several rings, so ring start
                    ' offsets are passed to the multi-ring variant.
                    If pGC.GeometryCount > 1 Then     'インナーがある場合
                        pPC = pFeature.Shape
                        ReDim ptPointPgn(pPC.PointCount - 1)
                        For j = 0 To pPC.PointCount - 1
                            ptPointPgn(j).dX = pPC.Point(j).X
                            ptPointPgn(j).dY = pPC.Point(j).Y
                        Next j
                        ' lParts gets GeometryCount+1 entries: the start index of each ring in
                        ' ptPointPgn, followed by the total point count. Example: rings of 5 and 4
                        ' points give lParts = {0, 5, 9}.
                        ReDim lParts(pGC.GeometryCount)
                        lNum = 0
                        For j = 0 To UBound(lParts)
                            lParts(j) = lNum
                            If j < UBound(lParts) Then
                                pPC = pGC.Geometry(j)
                                lNum = lNum + pPC.PointCount
                            End If
                        Next j
                        oArcList = fncArcOrgNDegGet_Multi(lParts)
                    Else
                        pPC = pFeature.Shape
                        ReDim ptPointPgn(pPC.PointCount - 1)
                        For j = 0 To pPC.PointCount - 1
                            ptPointPgn(j).dX = pPC.Point(j).X
                            ptPointPgn(j).dY = pPC.Point(j).Y
                            ' Debug.Print writes only in debug builds and does not affect the
                            ' check.
                            Debug.Print(ptPointPgn(j).dX & "," & ptPointPgn(j).dY)
                        Next j
                        oArcList = fncArcOrgNDegGet()
                    End If
                    ' A non-Nothing result counts the feature in lErrCount and lPartsOut; a
                    ' Nothing result adds the feature to the selection.
                    If oArcList Is Nothing = False Then
                        lErrCount = lErrCount + 1
                        lPartsOut = lPartsOut + 1
                    Else
                        pFSel.Add(pFeature)
                    End If
                End If
                pFeature = pCursor.NextFeature
            Loop
            '終了
            gApp.StatusBar.ProgressBar.Hide()
            gApp.StatusBar.PlayProgressAnimation(False)
            ' SelectionChanged is raised once after the loop, rather than per added feature.
            pFSel.SelectionChanged()
            pTempSelection = pFSel.SelectionSet
            ' No selected feature after the loop means the whole layer passed; this is reported
            ' with a message, and False is returned.
            If pTempSelection.Count < 1 Then
                MsgBox(EditLayerName & " は、すべて正常です。", vbExclamation, "コマンド")
                fncPrgArcChk = False
                Exit Function
            Else
                ' Raising SelectionChanged on the focus map and refreshing the view shows the
                ' selected features to the user; the function then returns the False set at the
                ' start.
                CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()
                pMxDoc.ActiveView.Refresh()
            End If

        Catch ex As Exception
            If gLogDMChk = True Then
                ' The log line is written only when gLogDMChk is True; the caller receives True in
                ' either case.
                subMyLogWrite("fncPrgArcChk(指定ポリゴンデータの対照アークをチェックしポリゴン化していないアークを検出) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncPrgArcChk = True
            Exit Function
        Finally
            If pComReleaser IsNot Nothing Then pComReleaser.Dispose()
        End Try
    End Function


End Module
