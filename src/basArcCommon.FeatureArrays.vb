' Reads every feature of a named layer into flat module-level arrays, joins the polyline pieces
' held in those arrays end to end into one run of points, measures the distance between two
' points, and turns arrow labels on or off for a line layer. fncGetAllFeature fills a header array
' with one entry per feature, holding an offset and a point count, plus a point array holding all
' vertices back to back. It fills either the working arrays or the copies with the Org suffix.
' fncPointAdd reads only ptHeadArc and ptPointArc, so it needs a prior fncGetAllFeature call with
' bSyoriFlg False on a polyline layer. The Functions with a Boolean result return True on failure
' and False on success, and they log errors when gLogDMChk is set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display

Partial Module basArcCommon

    '有料ライセンス取得時に内部ポイント作成用の構造体（点）
    '作成前のポイント座標を格納（アークの方向をチェックする為）

    '有料ライセンス取得時に内部ポイント作成用の構造体(面)
    '作成前のポイント座標を格納

#Region "ジオメトリデータの取得"
    '********************************************************************************
    'Program Name: 指定フィーチャの全件データを取得します
    'Comments    :
    'Parameter   : sFeatureName：取得するフィーチャレイヤ
    '            : bSyoriFlg   ： asle:Samplereaderで取得、true:フィーチャから取得
    '            :
    'Return      : True:失敗 False：成功
    '********************************************************************************
    Public Function fncGetAllFeature(ByVal sFeatureName As String, ByVal bSyoriFlg As Boolean) As Boolean

        ' Works in two passes over the same selection: the first counts features and vertices so
        ' the arrays can be sized once, and the second copies the values in. Option Strict Off
        ' lets the interface casts below compile without checks, so a layer or shape lacking the
        ' expected interface throws into the outer Catch and the function returns True.
        Dim j As Long
        Dim i As Long
        Dim iPointCnt As Long
        Dim pFeature As IFeature
        Dim pFeatureCur As IFeatureCursor
        Dim pFeatureSelection As IFeatureSelection
        Dim pGeom As esriGeometryType
        Dim pUID As New UID
        Dim pPoint As IPoint
        Dim pPointColl As IPointCollection
        Dim pQueryFilter As IQueryFilter
        Dim pSelectionSet As ISelectionSet
        ' Cursors registered with pComReleaser are released when it is disposed in the inner
        ' Finally. That still happens on the early exit for an empty layer.
        Dim pComReleaser As ComReleaser

        Try
            pComReleaser = New ComReleaser()

            Try
                fncGetAllFeature = False
                ' The layer object is taken as IFeatureSelection through an implicit cast that is
                ' checked only at run time.
                pFeatureSelection = fncGetLayerObjct(sFeatureName)

                ' An empty WhereClause matches every row, and esriSelectionResultNew replaces any
                ' earlier selection, so the selection set ends up holding the whole layer.
                pQueryFilter = New QueryFilter
                pQueryFilter.WhereClause = ""
                pFeatureSelection.SelectFeatures(pQueryFilter, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)

                pFeatureSelection.SelectionChanged()

                pSelectionSet = pFeatureSelection.SelectionSet

                ' An empty layer returns True before any ReDim, so all the arrays keep whatever
                ' they held before.
                If pSelectionSet.Count < 1 Then
                    fncGetAllFeature = True
                    Exit Function
                End If

                pFeatureCur = Nothing
                ' A Nothing filter returns every selected feature. Recycling is False, so each
                ' NextFeature yields its own feature object.
                pSelectionSet.Search(Nothing, False, pFeatureCur)
                pComReleaser.ManageLifetime(pFeatureCur)

                pFeature = pFeatureCur.NextFeature
                ' Only the first feature's type decides which pair of arrays is resized below.
                If pFeature Is Nothing Then pGeom = esriGeometryType.esriGeometryNull Else pGeom = pFeature.Shape.GeometryType

                ' レコード数、ポイント数のカウント
                i = 0
                ' This pass only counts. A point adds 1, and a polyline or polygon adds its
                ' PointCount, which covers the vertices of all its parts. A multipart shape's
                ' parts therefore later sit in the point array as one run.
                iPointCnt = 0
                Do Until pFeature Is Nothing

                    ' Both branches count in the same way. The flag matters only when the arrays
                    ' are chosen below.
                    If bSyoriFlg Then
                        Select Case pFeature.Shape.GeometryType
                            Case esriGeometryType.esriGeometryPoint
                                iPointCnt = iPointCnt + 1
                            Case esriGeometryType.esriGeometryPolyline
                                pPointColl = pFeature.Shape
                                iPointCnt = iPointCnt + pPointColl.PointCount
                            Case esriGeometryType.esriGeometryPolygon
                                pPointColl = pFeature.Shape
                                iPointCnt = iPointCnt + pPointColl.PointCount
                        End Select
                    Else
                        Select Case pFeature.Shape.GeometryType
                            Case esriGeometryType.esriGeometryPoint
                                iPointCnt = iPointCnt + 1
                            Case esriGeometryType.esriGeometryPolyline
                                pPointColl = pFeature.Shape
                                iPointCnt = iPointCnt + pPointColl.PointCount
                            Case esriGeometryType.esriGeometryPolygon
                                pPointColl = pFeature.Shape
                                iPointCnt = iPointCnt + pPointColl.PointCount
                        End Select
                    End If

                    ' 次のフィーチャを取得
                    pFeature = pFeatureCur.NextFeature
                    i = i + 1
                Loop

                '処理フラグがtrueの時
                If (bSyoriFlg) Then
                    ' True resizes the Org arrays and False resizes the working arrays that
                    ' fncPointAdd reads. ReDim without Preserve discards the earlier contents and
                    ' resets every field to its default.
                    Select Case pGeom
                        Case esriGeometryType.esriGeometryPoint
                            ' ReDim(n) creates entries 0 to n, so each array gets one spare entry
                            ' past the last feature or vertex. fncPointAdd relies on this and
                            ' treats UBound(ptHeadArc) - 1 as the last real piece.
                            ReDim ptHeadPntOrg(pSelectionSet.Count)         ' 元のヘッダ配列再設定
                            ReDim ptPointPntOrg(iPointCnt)                  ' 元のポイント配列再設定
                        Case esriGeometryType.esriGeometryPolyline
                            ' Example: three polylines with 2, 3 and 4 vertices give ptHeadArc(3),
                            ' with entries 0 to 3, and ptPointArc(9), with entries 0 to 9.
                            ReDim ptHeadArcOrg(pSelectionSet.Count)         ' 元のヘッダ配列再設定
                            ReDim ptPointArcOrg(iPointCnt)                  ' 元のポイント配列再設定

                        Case esriGeometryType.esriGeometryPolygon
                            ReDim ptHeadPgnOrg(pSelectionSet.Count)         ' 元のヘッダ配列再設定
                            ReDim ptPointPgnOrg(iPointCnt)                  ' 元のポイント配列再設定
                    End Select
                Else
                    Select Case pGeom
                        Case esriGeometryType.esriGeometryPoint
                            ReDim ptHeadPnt(pSelectionSet.Count)             ' 処理用ヘッダ配列再設定
                            ReDim ptPointPnt(iPointCnt)                      ' 処理用ポイント配列再設定
                        Case esriGeometryType.esriGeometryPolyline
                            ReDim ptHeadArc(pSelectionSet.Count)         ' 処理用ヘッダ配列再設定
                            ReDim ptPointArc(iPointCnt)                  ' 処理用ポイント配列再設定
                        Case esriGeometryType.esriGeometryPolygon
                            ReDim ptHeadPgn(pSelectionSet.Count)         ' 処理用ヘッダ配列再設定
                            ReDim ptPointPgn(iPointCnt)                  ' 処理用ポイント配列再設定
                    End Select
                End If

                ' Searching again starts a fresh cursor at the first feature. The new cursor is
                ' also registered, so both cursors are released in the Finally.
                pSelectionSet.Search(Nothing, False, pFeatureCur)
                pComReleaser.ManageLifetime(pFeatureCur)
                pFeature = pFeatureCur.NextFeature

                ' In this pass i is the header index, and iPointCnt is the running offset where
                ' the next feature's vertices start in the point array.
                i = 0
                iPointCnt = 0
                Do Until pFeature Is Nothing
                    If bSyoriFlg Then
                        Select Case pFeature.Shape.GeometryType
                            Case esriGeometryType.esriGeometryPoint
                                ' 開始、終了座標,真北座標の取得
                                pPoint = pFeature.Shape
                                ' sOrgNum takes the value of the feature's first field, at index
                                ' 0.
                                ptHeadPntOrg(i).sOrgNum = pFeature.Value(0)
                                ptHeadPntOrg(i).lRecCnt = 1
                                ' For every header k, the vertices occupy lPosition to lPosition +
                                ' lRecCnt - 1 in the matching point array. A point feature always
                                ' takes exactly one slot.
                                ptHeadPntOrg(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + 1
                                ptPointPntOrg(ptHeadPntOrg(i).lPosition).dX = pPoint.X
                                ptPointPntOrg(ptHeadPntOrg(i).lPosition).dY = pPoint.Y

                            Case esriGeometryType.esriGeometryPolyline
                                pPointColl = pFeature.Shape
                                ptHeadArcOrg(i).sOrgNum = pFeature.Value(0)
                                ptHeadArcOrg(i).lRecCnt = pPointColl.PointCount
                                ' Example with vertex counts 2, 3 and 4: lPosition becomes 0, 2
                                ' and 5, the third piece fills slots 5 to 8, and slot 9 stays
                                ' unused.
                                ptHeadArcOrg(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + pPointColl.PointCount

                                For j = 0 To pPointColl.PointCount - 1
                                    ptPointArcOrg(ptHeadArcOrg(i).lPosition + j).dX = pPointColl.Point(j).X
                                    ptPointArcOrg(ptHeadArcOrg(i).lPosition + j).dY = pPointColl.Point(j).Y
                                Next
                            Case esriGeometryType.esriGeometryPolygon
                                pPointColl = pFeature.Shape
                                ptHeadPgnOrg(i).sOrgNum = pFeature.Value(0)
                                ptHeadPgnOrg(i).lRecCnt = pPointColl.PointCount
                                ptHeadPgnOrg(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + pPointColl.PointCount

                                For j = 0 To pPointColl.PointCount - 1
                                    ptPointPgnOrg(ptHeadPgnOrg(i).lPosition + j).dX = pPointColl.Point(j).X
                                    ptPointPgnOrg(ptHeadPgnOrg(i).lPosition + j).dY = pPointColl.Point(j).Y
                                Next
                        End Select
                    Else
                        Select Case pFeature.Shape.GeometryType
                            Case esriGeometryType.esriGeometryPoint
                                ' 開始、終了座標,真北座標の取得
                                pPoint = pFeature.Shape
                                ptHeadPnt(i).sOrgNum = pFeature.Value(0)

                                ptHeadPnt(i).lRecCnt = 1
                                ptHeadPnt(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + 1
                                ptPointPnt(ptHeadPnt(i).lPosition).dX = pPoint.X
                                ptPointPnt(ptHeadPnt(i).lPosition).dY = pPoint.Y

                            Case esriGeometryType.esriGeometryPolyline
                                pPointColl = pFeature.Shape
                                ptHeadArc(i).sOrgNum = pFeature.Value(0)

                                '2014/07/03 追加・変更
                                'ID対応
                                Dim iIdx As Integer
                                ' Only the working polyline headers get lID. The Org headers and
                                ' the point and polygon headers never set it.
                                iIdx = pFeature.Fields.FindField("id")
                                ' FindField returns -1 for a missing field. Only a found index
                                ' holding a value is taken; otherwise lID keeps the value left by the ReDim.
                                If iIdx >= 0 AndAlso Not pFeature.Value(iIdx) Is DBNull.Value Then
                                    ptHeadArc(i).lID = pFeature.Value(iIdx)
                                End If
                                '2014/07/04 end

                                ptHeadArc(i).lRecCnt = pPointColl.PointCount
                                ' fncPointAdd finds each piece's first point at lPosition and its
                                ' last at lPosition + lRecCnt - 1, so these two values must stay
                                ' consistent with the copy loop below.
                                ptHeadArc(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + pPointColl.PointCount

                                For j = 0 To pPointColl.PointCount - 1
                                    ptPointArc(ptHeadArc(i).lPosition + j).dX = pPointColl.Point(j).X
                                    ptPointArc(ptHeadArc(i).lPosition + j).dY = pPointColl.Point(j).Y
                                Next
                            Case esriGeometryType.esriGeometryPolygon
                                pPointColl = pFeature.Shape
                                ptHeadPgn(i).sOrgNum = pFeature.Value(0)
                                ptHeadPgn(i).lRecCnt = pPointColl.PointCount
                                ptHeadPgn(i).lPosition = iPointCnt
                                iPointCnt = iPointCnt + pPointColl.PointCount

                                For j = 0 To pPointColl.PointCount - 1
                                    ptPointPgn(ptHeadPgn(i).lPosition + j).dX = pPointColl.Point(j).X
                                    ptPointPgn(ptHeadPgn(i).lPosition + j).dY = pPointColl.Point(j).Y
                                Next
                        End Select
                    End If
                    ' 次のフィーチャを取得
                    pFeature = pFeatureCur.NextFeature
                    i = i + 1
                Loop

                ' The selection made only to read the layer is cleared, so the layer is left with
                ' nothing selected.
                pFeatureSelection.Clear()
                pFeatureSelection.SelectionChanged()

            Finally
                If Not pComReleaser Is Nothing Then
                    pComReleaser.Dispose()
                End If
            End Try

            ' The map's selection-changed event is raised after the cursors are released, so
            ' listeners see the cleared selection. The early exit for an empty layer leaves the
            ' function before this line.
            Call CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()

        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("fncGetAllFeature(指定フィーチャの全件データ取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            ' Any exception, including an implicit cast that fails, ends up here as True. The
            ' arrays may then be partly filled.
            fncGetAllFeature = True
        End Try

    End Function
    ''' <summary>
    ''' Computes the straight-line distance as the square root of dx² + dy². For example, (0,0) and
    ''' (3,4) give dx = -3 and dy = -4, so the result is Sqrt(9 + 16) = 5.
    ''' </summary>
    Private Function fncPointLen(ByVal piPoint1 As IPoint, ByVal piPoint2 As IPoint) As Double
        Dim dLen As Double      '２点間の距離
        Dim dDiffX As Double    'X座標差
        Dim dDiffY As Double    'Y座標差

        Try
            dDiffX = piPoint1.X - piPoint2.X
            dDiffY = piPoint1.Y - piPoint2.Y
            dLen = System.Math.Sqrt((dDiffX * dDiffX) + (dDiffY * dDiffY))

            fncPointLen = dLen

        Catch ex As Exception
            ' A real distance is never negative, so -1 lets a caller tell a failure from a result.
            fncPointLen = -1
            If gLogDMChk Then
                Call subMyLogWrite("fncPointLen(２点間の距離を算出): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try

    End Function

#End Region

#Region "内部ポイントの作成"
    '********************************************************************************
    'Program Name: 端点を連結し配列に上書きで追加する
    'Comments    :
    'Parameter   : tOutPnt
    'Return      :
    '********************************************************************************
    Public Function fncPointAdd(ByRef tOutPnt() As tPoint) As Boolean

        ' Builds one continuous run of points in tOutPnt from the pieces in ptHeadArc and
        ' ptPointArc. It first picks a start piece with a free end, then repeatedly appends any
        ' unused piece whose first or last point equals the current last output point, reversing
        ' that piece when needed. The caller must size tOutPnt to hold the vertices of every
        ' piece. Writing past its bound raises an exception, which the Catch turns into True.
        Dim bStartShared As Boolean                     '始点が他のピースの端点と一致すればTRUE
        Dim bArcChgFlag As Boolean                  '既読フラグ（アークの向きを変更なしで連結が完了した時にTRUE]）
        Dim bEndShared As Boolean           '終点が他のピースの端点と一致すればTRUE
        Dim bRes As Boolean
        Dim lFindPos As Long                        '最小値/最大値のある位置
        Dim lOutPos As Long                    'tOutPntに最後に書いた位置
        Dim lHeadToPos As Long                      '終了位置
        Dim lHeadCnt As Long                        'ArcFromのカウンタ
        Dim lHeadCnt2 As Long                       'ArcToのカウンタ
        Dim lArcNo As Long                          'そのArcが何Arc目かを示す添字
        Dim lTarget As Long
        Dim lCnt As Long                            'カウンタ

        ' Holds one flag per header entry. A flag becomes True once that piece has been written to
        ' tOutPnt, so no piece is appended twice.
        Dim bAddPointFlag() As Boolean              'ポイント追加済みフラグ

        Dim lOutUBound As Long                      'Outポイント最大数
        Dim lChkArcFrom As Long
        Dim lChkArcFrom2 As Long
        Dim lChkArcTo As Long
        Dim lChkArcTo2 As Long

        Dim lFromTo As Long

        Dim strMsg As String

        Try
            '最小値/最大値の初期化
            lFindPos = -1

            '追加済みフラグの領域確保及び初期化
            ReDim bAddPointFlag(UBound(ptHeadArc))
            ' ReDim already sets every flag to False. This loop covers the real pieces 0 to UBound
            ' - 1 and leaves the spare last entry alone.
            For lCnt = 0 To UBound(ptHeadArc) - 1
                bAddPointFlag(lCnt) = False
            Next lCnt

            '引数の設定

            For lHeadCnt = 0 To UBound(ptHeadArc) - 2
                ' This search finds the start piece. For each piece, bStartShared records that its
                ' first point meets an end of another piece, and bEndShared that its last
                ' point does. Every other piece is compared, earlier ones too.
                bStartShared = False
                bEndShared = False

                '同一のポイントを持っているか
                For lHeadCnt2 = 0 To UBound(ptHeadArc) - 1
                    ' The piece is not compared with itself. For each other piece, the four end
                    ' tests form an If/Else chain, so only the first match counts: a piece whose
                    ' start and end both touch the same other piece gets only bStartShared from
                    ' it. Coordinates must be exactly equal to match.
                    If lHeadCnt2 = lHeadCnt Then Continue For

                    'ArcFrom と Arcfrom が同一座標か判定
                    If ptPointArc(ptHeadArc(lHeadCnt).lPosition).dX = ptPointArc(ptHeadArc(lHeadCnt2).lPosition).dX And _
                       ptPointArc(ptHeadArc(lHeadCnt).lPosition).dY = ptPointArc(ptHeadArc(lHeadCnt2).lPosition).dY Then

                        bStartShared = True

                    Else
                        'ArcFrom と Arcto が同一座標か判定
                        If ptPointArc(ptHeadArc(lHeadCnt).lPosition).dX = ptPointArc(ptHeadArc(lHeadCnt2).lPosition + ptHeadArc(lHeadCnt2).lRecCnt - 1).dX And _
                           ptPointArc(ptHeadArc(lHeadCnt).lPosition).dY = ptPointArc(ptHeadArc(lHeadCnt2).lPosition + ptHeadArc(lHeadCnt2).lRecCnt - 1).dY Then

                            bStartShared = True

                        Else

                            'ArcTo と Arcfrom が同一座標か判定
                            If ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dX = ptPointArc(ptHeadArc(lHeadCnt2).lPosition).dX And _
                               ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dY = ptPointArc(ptHeadArc(lHeadCnt2).lPosition).dY Then

                                bEndShared = True

                            Else

                                'ArcTo と Arcto が同一座標か判定
                                If ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dX = ptPointArc(ptHeadArc(lHeadCnt2).lPosition + ptHeadArc(lHeadCnt2).lRecCnt - 1).dX And _
                                   ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dY = ptPointArc(ptHeadArc(lHeadCnt2).lPosition + ptHeadArc(lHeadCnt2).lRecCnt - 1).dY Then

                                    bEndShared = True
                                End If
                            End If
                        End If
                    End If

                Next lHeadCnt2

                ' A piece with both ends shared lies inside the chain. The first piece with at
                ' most one shared end becomes the start. Example: for pieces A-B, B-C and C-D,
                ' piece 0 has A unshared and B shared, so it is chosen.
                If ((bStartShared And bEndShared) = False) Then
                    lFindPos = lHeadCnt
                    Exit For
                End If

            Next lHeadCnt


            ' lFindPos is still -1 when every tested piece has both ends shared, as in a closed
            ' ring. It is also -1 when there is only one piece, because the candidate loop runs
            ' only to UBound - 2, so the last real piece is never tested. Piece 0 is then used. In
            ' that case bStartShared still holds the result for the last piece tested, not for
            ' piece 0.
            If (lFindPos = -1) Then
                lFindPos = 0
            End If

            'カウンタの初期化
            lOutPos = -1

            ' When the start point touches another piece, the free end is the last point. The
            ' piece is then written backward, so the output begins at the free end and finishes at
            ' the shared point. Example: a piece stored as A, B, C whose A touches another piece
            ' is written as C, B, A.
            If (bStartShared = True) Then

                '座標の配列入れ替え
                For lHeadCnt = ptHeadArc(lFindPos).lRecCnt - 1 To 0 Step -1

                    ' lOutPos always holds the index of the last point written. It starts at
                    ' -1 so the first write lands at 0.
                    lOutPos = lOutPos + 1

                    tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lFindPos).lPosition + lHeadCnt).dX
                    tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lFindPos).lPosition + lHeadCnt).dY

                Next lHeadCnt

            Else

                ' When the start point is free, the piece is written in its stored order and
                ' finishes at its last point, where the next piece is expected to join.
                For lHeadCnt = 0 To (ptHeadArc(lFindPos).lRecCnt - 1)

                    lOutPos = lOutPos + 1

                    tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lFindPos).lPosition + lHeadCnt).dX
                    tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lFindPos).lPosition + lHeadCnt).dY

                Next lHeadCnt

            End If

            ' The start piece is marked as used, so the joining loop never appends it again.
            bAddPointFlag(lFindPos) = True

            '例外ケース対応以下---------------------Start
            bArcChgFlag = False

            ' Each pass appends every unused piece that touches the current last point. Because
            ' lOutPos moves with each append, several pieces can join in one pass, in index
            ' order.
            While (bArcChgFlag = False)

                ' This is reset at the start of every pass, so a pass that joins nothing leaves it
                ' False.
                bArcChgFlag = False
                '残りのアークの連結を調べる
                For lHeadCnt = 0 To UBound(ptHeadArc) - 1

                    ' An unused piece joins when its first point equals the last output point, in
                    ' which case it is copied forward. Otherwise it joins when its last point
                    ' does, and it is copied backward. Copying starts at the shared point, so that
                    ' point appears twice in a row. Example: output ending at B plus piece B, C
                    ' gives ..., B, B, C.
                    If (bAddPointFlag(lHeadCnt) = False) Then

                        'アークfrom = 配列Toの時
                        If (tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lHeadCnt).lPosition).dX And _
                            tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lHeadCnt).lPosition).dY) Then

                            '座標の配列入れ替え
                            For lHeadCnt2 = 0 To (ptHeadArc(lHeadCnt).lRecCnt - 1)

                                lOutPos = lOutPos + 1

                                tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lHeadCnt).lPosition + lHeadCnt2).dX
                                tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lHeadCnt).lPosition + lHeadCnt2).dY

                            Next lHeadCnt2

                            ' The flag change tells the code after the For loop that this pass
                            ' made progress.
                            bAddPointFlag(lHeadCnt) = True
                            bArcChgFlag = True

                        Else

                            'アークTo = 配列Toの時
                            If (tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dX And _
                                tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lHeadCnt).lPosition + ptHeadArc(lHeadCnt).lRecCnt - 1).dY) Then

                                '座標の配列入れ替え
                                For lHeadCnt2 = (ptHeadArc(lHeadCnt).lRecCnt - 1) To 0 Step -1

                                    lOutPos = lOutPos + 1

                                    tOutPnt(lOutPos).dX = ptPointArc(ptHeadArc(lHeadCnt).lPosition + lHeadCnt2).dX
                                    tOutPnt(lOutPos).dY = ptPointArc(ptHeadArc(lHeadCnt).lPosition + lHeadCnt2).dY

                                Next lHeadCnt2

                                bAddPointFlag(lHeadCnt) = True
                                bArcChgFlag = True

                            End If

                        End If

                    End If

                Next lHeadCnt

                ' A pass that appends nothing returns True. That happens when the remaining pieces
                ' do not touch the tail of the chain, since the chain only grows at its end. It
                ' also happens when the start piece was the only piece.
                If (bArcChgFlag = False) Then

                    fncPointAdd = True
                    Exit Function

                End If

                ' After a pass that appended something, the loop ends only if every real piece is
                ' flagged. Otherwise the flag is set back to False and another pass is run.
                bArcChgFlag = True

                For lHeadCnt = 0 To UBound(ptHeadArc) - 1

                    If (bAddPointFlag(lHeadCnt) = False) Then
                        bArcChgFlag = False
                        Exit For
                    End If

                Next lHeadCnt

            End While

            ' False is returned only when every piece has been joined into tOutPnt. lOutPos then
            ' indexes its last point.
            fncPointAdd = False

        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("fncPointAdd(ラインを同一ポイントで連結) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            ' An index past the end of tOutPnt, or past the end of the shared arrays, lands here
            ' as True. tOutPnt may then be partly written.
            fncPointAdd = True
        End Try

    End Function

#End Region

#Region "アーク矢印表示"
    '********************************************************************************
    'Program Name: アークの矢印を表示する
    'Comments    :
    'Parameter   : pFeatureName  ラインのレイヤ名称
    '              bSyoriFlg     True:表示  False:非表示
    'Return      : True：失敗 、False：成功
    '********************************************************************************
    Private Function fncArcArrow(ByVal pFeatureName As String, ByVal bSyoriFlg As Boolean) As Boolean

        ' With bSyoriFlg True, the layer's labels are replaced by one label class that prints the
        ' Arrow_Id field at the end of each line, in the line's color. With bSyoriFlg False, only
        ' label display is turned off. In both cases the map's selection event is raised and the
        ' geography is redrawn.
        Dim pCursor As IFeatureCursor            'サーチカーソルオブジェクト
        Dim pFeatureClass As IFeatureClass
        Dim pFeature As IFeature
        Dim pLabelEngineLayerProps As ILabelEngineLayerProperties
        Dim pLineLabelPosition As ILineLabelPosition
        Dim pLineLabelPlacementPriorities As ILineLabelPlacementPriorities
        Dim pGeoFeatureLayer As IGeoFeatureLayer
        Dim pMxDoc As IMxDocument
        Dim pQueryFilter As IQueryFilter        '問い合わせフィルタオブジェクト
        Dim pRenderer As IFeatureRenderer       'フィーチャレンダラーオブジェクト
        Dim pSimpleLineSymbol As ILineSymbol    'ライン記号オブジェクト
        Dim pComReleaser As ComReleaser
        Dim pAnnotateLayerProps As IAnnotateLayerProperties
        Dim pFontDisp As stdole.IFontDisp
        Dim pTextSymbol As ITextSymbol

        Try
            pComReleaser = New ComReleaser()

            Try
                pMxDoc = My.ArcMap.Document
                ' The layer is assigned to IGeoFeatureLayer through an implicit cast that is
                ' checked only at run time, so a layer of another kind throws into the outer
                ' Catch.
                pGeoFeatureLayer = fncGetLayerObjct(pFeatureName)

                If (bSyoriFlg) Then

                    '矢印タグを生成
                    If (pGeoFeatureLayer.FeatureClass.Fields.FindField("Arrow_Id") = -1) Then
                        ' A layer without an Arrow_Id field returns True with its labels
                        ' unchanged. Exit Function skips the redraw below, and the Finally still
                        ' disposes the releaser.
                        fncArcArrow = True
                        Exit Function
                    End If

                    pLabelEngineLayerProps = New LabelEngineLayerProperties
                    pLineLabelPosition = New LineLabelPosition

                    ' The label sits at the end of the line, on top of it and parallel to it.
                    ' Every other position flag is False, and Offset 0 keeps it on the line
                    ' itself.
                    pLineLabelPosition.Above = False
                    pLineLabelPosition.AtEnd = True
                    pLineLabelPosition.AtStart = False
                    pLineLabelPosition.Below = False
                    pLineLabelPosition.Horizontal = False
                    pLineLabelPosition.InLine = False
                    pLineLabelPosition.Left = False
                    pLineLabelPosition.Offset = 0
                    pLineLabelPosition.OnTop = True
                    pLineLabelPosition.Parallel = True
                    pLineLabelPosition.Perpendicular = False
                    pLineLabelPosition.ProduceCurvedLabels = False
                    pLineLabelPosition.Right = False
                    pLineLabelPosition.Offset = 0

                    ' Only CenterStart and CenterAlong get a nonzero priority. Every above, below
                    ' and other centre placement is set to 0.
                    pLineLabelPlacementPriorities = New LineLabelPlacementPriorities
                    With pLineLabelPlacementPriorities
                        .AboveAfter = 0
                        .AboveAlong = 0
                        .AboveBefore = 0
                        .AboveEnd = 0
                        .AboveStart = 0
                        .BelowAfter = 0
                        .BelowAlong = 0
                        .BelowBefore = 0
                        .BelowEnd = 0
                        .BelowStart = 0
                        .CenterAfter = 0
                        .CenterAlong = 1
                        .CenterEnd = 0
                        .CenterStart = 1
                        .CenterBefore = 0
                    End With

                    pLabelEngineLayerProps.BasicOverposterLayerProperties.BufferRatio = 5
                    pLabelEngineLayerProps.BasicOverposterLayerProperties.LineLabelPlacementPriorities = pLineLabelPlacementPriorities
                    pLabelEngineLayerProps.BasicOverposterLayerProperties.LineLabelPosition = pLineLabelPosition
                    ' The label engine places a single label per feature rather than one per part
                    ' or segment.
                    pLabelEngineLayerProps.BasicOverposterLayerProperties.NumLabelsOption = esriBasicNumLabelsOption.esriOneLabelPerShape
                    ' The label text is the Arrow_Id value. With IsExpressionSimple set True
                    ' below, the expression is read as a plain field reference.
                    pLabelEngineLayerProps.Expression = "[Arrow_Id]"
                    pTextSymbol = New TextSymbol
                    ' Set the default font
                    pFontDisp = New stdole.StdFont
                    pFontDisp.Bold = True
                    pFontDisp.Name = "ＭＳ ゴシック"
                    pTextSymbol.Font = pFontDisp
                    pTextSymbol.Size = gcArrowSize    'Text_Char(矢印)
                    pRenderer = pGeoFeatureLayer.Renderer

                    pFeatureClass = pGeoFeatureLayer.FeatureClass
                    pQueryFilter = New QueryFilter
                    ' PrepareFilter adds the fields the renderer needs to the filter, so
                    ' SymbolByFeature can pick a symbol for features read through this cursor.
                    pRenderer.PrepareFilter(pFeatureClass, pQueryFilter)
                    pCursor = pFeatureClass.Search(pQueryFilter, False)
                    pComReleaser.ManageLifetime(pCursor)

                    pFeature = pCursor.NextFeature

                    ' The color comes only from the first feature returned, so every arrow label
                    ' gets that one color. An empty layer keeps the text symbol's color.
                    If pFeature IsNot Nothing Then
                        ' The symbol is taken as ILineSymbol through an implicit cast. A renderer
                        ' symbol without that interface throws into the Catch.
                        pSimpleLineSymbol = pRenderer.SymbolByFeature(pFeature)
                        pTextSymbol.Color = pSimpleLineSymbol.Color
                    End If
                    pLabelEngineLayerProps.Symbol = pTextSymbol

                    pLabelEngineLayerProps.IsExpressionSimple = True

                    pAnnotateLayerProps = pLabelEngineLayerProps
                    pAnnotateLayerProps.FeatureLayer = pGeoFeatureLayer

                    ' Clearing first leaves this label class as the layer's only annotation class.
                    ' Any label classes set up earlier are removed.
                    pGeoFeatureLayer.AnnotationProperties.Clear()
                    pGeoFeatureLayer.AnnotationProperties.Add(pAnnotateLayerProps)
                    pGeoFeatureLayer.DisplayAnnotation = True

                Else

                    '矢印タグを非表示
                    pGeoFeatureLayer.DisplayAnnotation = False

                End If

                ' When hiding, the annotation classes stay on the layer and only their display is
                ' off. Showing again rebuilds them anyway.
                fncArcArrow = False
                Call CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()

                ' Only the geography phase of the active view is redrawn, with no envelope, so the
                ' new labels or their removal show up.
                pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            Finally
                If Not pComReleaser Is Nothing Then
                    pComReleaser.Dispose()
                End If
            End Try

        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("fncArcArrow(アーク矢印表示) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            ' A failure may leave the layer's annotation classes already replaced, because the
            ' assignments above run before any later step that throws.
            fncArcArrow = True
        End Try

    End Function

#End Region

End Module
