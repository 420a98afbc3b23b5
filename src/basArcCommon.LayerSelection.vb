' Reads the map features that a query selects into header and point arrays, converts coordinates
' from longitude/latitude into local mesh units, and supplies helpers for finding layers and
' managing selections in the focus map. fncReadFilteredPoint is the main path: fncFindLayer finds
' the layer and fncGetFNumByLayName builds a number prefix from the master database. A first
' cursor pass counts shapes and vertices so the arrays can be sized, and a second pass fills them
' through fncGpsTo2Mesh. Failures are caught inside each routine, written to the system error log
' when gLogDMChk is set, and reported through a return value rather than thrown. Under Option
' Compare Text, string "=" comparisons in this module ignore case.
Option Compare Text

Imports System
Imports System.Collections
Imports System.Windows.Forms
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem


Partial Module basArcCommon

    '-----------------------------------------------------------------------
    '名称   :   フィーチャポイントバッファ領域
    '機能   :
    '説明   :
    '
    '作成   :   2009/03/17
    '更新   :   
    '-----------------------------------------------------------------------
    '

    '-----------------------------------------------------------------------
    ' Global Variable
    '-----------------------------------------------------------------------
    '

    '-----------------------------------------------------------------------
    '名称   :   fncReadFilteredPoint
    '機能   :   選択座標の取得
    '説明   :
    '
    '作成   :   2009/03/19 IsMatchIndexに対応。
    '更新   :
    '-----------------------------------------------------------------------
    '依存関係
    '
    '改訂   :   2015/01/07
    '       　　読込み不備の修正
    '更新   :
    '-----------------------------------------------------------------------
    Public Function fncReadFilteredPoint(ByVal pFeatureName As String, ByVal pSyoriFlg As Integer, _
        ByVal pMeshCd As String, ByVal pEnv As IEnvelope, ByVal piEnumLayer As IEnumLayer) As Boolean

        ' Returns True when nothing was read: the layer is missing, no feature matches, a shape
        ' has the wrong geometry type, or an error occurs. Returns False only after both cursor
        ' passes finish. pSyoriFlg selects the target: 0 fills ptHeadPnt/ptPointPnt, 1 fills
        ' ptHeadArc/ptPointArc, and 2 fills ptHeadPgn/ptPointPgn. Each header records where its
        ' vertices start in the flat point array and how many there are.
        Dim i As Long                               'カウンタ
        Dim pUID As New ESRI.ArcGIS.esriSystem.UID  'レイヤー識別子
        Dim pFeat As IFeature                       'フィーチャー
        Dim pCursor As IFeatureCursor               'カーソル
        Dim pFLayer As IFeatureLayer
        Dim pSpatFil As ISpatialFilter
        Dim pPoint As IPoint
        Dim pPointColl As IPointCollection
        Dim lCount As Long
        Dim lSubCnt As Long
        Dim sFileNum As String
        Dim lIDf As Long            'IDフィーチャのフィールドインデックス
        Dim lPos As Long
        Dim lShpCntTtl As Long
        Dim sLay() As String        'レイヤー名からレイヤー名とコード分離
        Dim sFNum As String         '図郭番号
        Dim lFType As Long          '
        Dim sOldKey As String
        Dim sNewKey As String

        Dim sName As String         'ネーム
        Dim sFName As String        'フルネーム
        Dim bIgnoreCase As Boolean  '大文字小文字の区別なし
        Dim pQueryFilterDef As IQueryFilterDefinition

        ' Starts pessimistic, so any early Return or caught exception leaves True; the value is
        ' set to False only at the end of the second pass.
        fncReadFilteredPoint = True

        Try
            Using pComRls As New ComReleaser

                'サーバーの該当レイヤーの抽出

                pFLayer = fncFindLayer(piEnumLayer, pFeatureName, True)
                ' The layer is looked up by browse name with IgnoreCase set. A missing layer shows
                ' an error box and returns True without touching any array.
                If pFLayer Is Nothing Then
                    MsgBox(pFeatureName & "レイヤーがありません。", MsgBoxStyle.Critical, "エラー")
                    Return True
                End If

                'フィーチャー選択 
                pSpatFil = New SpatialFilter

                ' FindField gives -1 when the layer has no "Id" field; both passes then skip
                ' copying lID, and headers keep their default ID.
                lIDf = pFLayer.FeatureClass.Fields.FindField("Id")
                pSpatFil.Geometry = pEnv
                pSpatFil.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects

                '全ての要素を取得する
                pSpatFil.WhereClause = "Mesh_Cd = '" & Replace(pMeshCd, "'", "''") & "' OR Mesh_Cd is null"
                ' With the where clause above, the search keeps features that intersect pEnv and
                ' whose Mesh_Cd equals pMeshCd or is null. Single quotes in the mesh code are
                ' doubled so the literal stays valid SQL.
                pSpatFil.GeometryField = pFLayer.FeatureClass.ShapeFieldName

                ' The first cursor is a recycling cursor. That is enough for counting, because
                ' nothing is kept from one feature to the next. The ComReleaser frees the cursor
                ' when the Using block ends.
                pCursor = pFLayer.Search(pSpatFil, True)
                pComRls.ManageLifetime(pCursor)
                '要素の数を調べる（現在は図形を含めていっているだけ）

                pFeat = pCursor.NextFeature()
                ' No matching feature returns True before any ReDim, so arrays from an earlier
                ' call are left as they were.
                If pFeat Is Nothing Then
                    Return True
                End If
                '-------------------------------------------------------
                '   ヘッダー情報の作成
                '   ポイントヘッダー配列の作成
                '-------------------------------------------------------
                sFNum = fncGetFNumByLayName(pFeatureName, 1)   'レイヤー名から種別を判断
                ' Counting pass: lShpCntTtl counts features and lSubCnt counts vertices (one per
                ' point, PointCount per polyline or polygon). Both set the array sizes below.
                lShpCntTtl = 0
                lSubCnt = 0            '座標数カウント
                While Not pFeat Is Nothing
                    ' A feature whose geometry does not match pSyoriFlg stops the whole read with
                    ' a message. Geometry types outside these three cases are counted as shapes
                    ' but add no vertices.
                    Select Case pFeat.Shape.GeometryType
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                            If pSyoriFlg <> 0 Then
                                MsgBox("選択された図形はポイント図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            lSubCnt = lSubCnt + 1
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                            If pSyoriFlg <> 1 Then
                                MsgBox("選択された図形はアーク図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            pPointColl = pFeat.Shape
                            lSubCnt = lSubCnt + pPointColl.PointCount
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            If pSyoriFlg <> 2 Then
                                MsgBox("選択された図形はポリゴン図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            pPointColl = pFeat.Shape
                            lSubCnt = lSubCnt + pPointColl.PointCount
                    End Select
                    ' Counting every feature here, including unmatched geometry types, keeps
                    ' lShpCntTtl equal to the number of header slots the second pass walks
                    ' through.
                    lShpCntTtl = lShpCntTtl + 1
                    'NEXT
                    pFeat = pCursor.NextFeature()
                End While
            End Using

            ' The second pass repeats the same filter with a non-recycling cursor, because each
            ' feature's shape is read while its vertices are copied. The first cursor has already
            ' been released by the closed Using block.
            Using pComRlsFeat As New ComReleaser

                '
                pCursor = pFLayer.Search(pSpatFil, False)
                pComRlsFeat.ManageLifetime(pCursor)
                pFeat = pCursor.NextFeature()

                'ポイント数と、座標数が分ればメモリーの確保を行う。

                If pSyoriFlg = 0 Then
                    ' ReDim takes an upper bound, so each array gets one slot more than counted.
                    ' Example: two polylines with 3 and 4 vertices give ptHeadArc(2) and
                    ' ptPointArc(7). Only indexes 0–1 and 0–6 are then filled.
                    ReDim ptHeadPnt(lShpCntTtl)     'ヘッダーレコードバッファーのサイズを所得
                    ReDim ptPointPnt(lSubCnt)     'ヘッダーレコードバッファーのサイズを所得
                Else
                    If pSyoriFlg = 1 Then
                        ReDim ptHeadArc(lShpCntTtl)     'ヘッダーレコードバッファーのサイズを所得
                        ReDim ptPointArc(lSubCnt)     'ヘッダーレコードバッファーのサイズを所得
                    Else
                        If pSyoriFlg = 2 Then
                            ReDim ptHeadPgn(lShpCntTtl)     'ヘッダーレコードバッファーのサイズを所得
                            ReDim ptPointPgn(lSubCnt)     'ヘッダーレコードバッファーのサイズを所得
                        End If
                    End If
                End If
                ' Both counters are reused: lShpCntTtl becomes the header index and lSubCnt the
                ' next free index in the point array.
                lShpCntTtl = 0
                lSubCnt = 0
                While Not pFeat Is Nothing
                    '図形取得
                    Select Case pFeat.Shape.GeometryType
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                            If pSyoriFlg <> 0 Then
                                MsgBox("選択された図形はポイント図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            ' fncGpsTo2Mesh returns Nothing on failure. The following .X access
                            ' then throws, and the outer Catch returns True.
                            pPoint = pFeat.Shape
                            '変換処理を行う。
                            pPoint = fncGpsTo2Mesh(pMeshCd, pPoint.X, pPoint.Y)
                            ptHeadPnt(lShpCntTtl).lRecCnt = 1  'ポイントレコードのカウントは１
                            ptHeadPnt(lShpCntTtl).lPosition = lSubCnt
                            ' sOrgNum joins the prefix from fncGetFNumByLayName to a 1-based
                            ' five-digit ordinal. With prefix "012", the third shape gets
                            ' "01200003".
                            ptHeadPnt(lShpCntTtl).sOrgNum = sFNum & Format(lShpCntTtl + 1, "00000")
                            If lIDf <> -1 Then
                                ' A null Id value is skipped, so lID keeps whatever the freshly
                                ' allocated header holds.
                                If pFeat.Value(lIDf) IsNot System.DBNull.Value Then ptHeadPnt(lShpCntTtl).lID = pFeat.Value(lIDf)
                            End If
                            lSubCnt = lSubCnt + 1
                            ' A point occupies one slot, so lPosition and lSubCnt (before its
                            ' increment) name the same index.
                            ptPointPnt(ptHeadPnt(lShpCntTtl).lPosition).dX = pPoint.X
                            ptPointPnt(ptHeadPnt(lShpCntTtl).lPosition).dY = pPoint.Y
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                            If pSyoriFlg <> 1 Then
                                MsgBox("選択された図形はアーク図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            pPointColl = pFeat.Shape
                            ptHeadArc(lShpCntTtl).lRecCnt = pPointColl.PointCount
                            ' lPosition is the running vertex total before this shape. Example: if
                            ' the first polyline has 3 vertices, the second polyline starts at 3
                            ' and fills slots 3 onward.
                            ptHeadArc(lShpCntTtl).lPosition = lSubCnt
                            ptHeadArc(lShpCntTtl).sOrgNum = sFNum & (lShpCntTtl + 1).ToString.PadLeft(5, "0")
                            If lIDf <> -1 Then
                                If pFeat.Value(lIDf) IsNot System.DBNull.Value Then ptHeadArc(lShpCntTtl).lID = pFeat.Value(lIDf)
                            End If
                            lSubCnt = lSubCnt + pPointColl.PointCount
                            ' Each vertex is converted separately and stored at lPosition +
                            ' lCount, so a shape's vertices stay contiguous and in source order.
                            For lCount = 0 To pPointColl.PointCount - 1
                                pPoint = fncGpsTo2Mesh(pMeshCd, pPointColl.Point(lCount).X, pPointColl.Point(lCount).Y)
                                ptPointArc(ptHeadArc(lShpCntTtl).lPosition + lCount).dX = pPoint.X
                                ptPointArc(ptHeadArc(lShpCntTtl).lPosition + lCount).dY = pPoint.Y
                            Next lCount
                        'ポリゴン
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            If pSyoriFlg <> 2 Then
                                MsgBox("選択された図形はポリゴン図形ではありません。", MsgBoxStyle.Information, "図形選択")
                                Return True
                            End If
                            ' Polygons use the same layout as polylines. PointCount includes every
                            ' ring's vertices, and they are copied in order without ring
                            ' boundaries being recorded.
                            pPointColl = pFeat.Shape
                            ptHeadPgn(lShpCntTtl).lRecCnt = pPointColl.PointCount
                            ptHeadPgn(lShpCntTtl).lPosition = lSubCnt
                            ptHeadPgn(lShpCntTtl).sOrgNum = sFNum & (lShpCntTtl + 1).ToString.PadLeft(5, "0")
                            If lIDf <> -1 Then
                                If pFeat.Value(lIDf) IsNot System.DBNull.Value Then ptHeadPgn(lShpCntTtl).lID = pFeat.Value(lIDf)
                            End If
                            lSubCnt = lSubCnt + pPointColl.PointCount
                            For lCount = 0 To pPointColl.PointCount - 1
                                pPoint = fncGpsTo2Mesh(pMeshCd, pPointColl.Point(lCount).X, pPointColl.Point(lCount).Y)
                                ptPointPgn(ptHeadPgn(lShpCntTtl).lPosition + lCount).dX = pPoint.X
                                ptPointPgn(ptHeadPgn(lShpCntTtl).lPosition + lCount).dY = pPoint.Y
                            Next lCount
                    End Select
                    'NEXT
                    pFeat = pCursor.NextFeature()
                    ' The index advances after every feature, matched or not, so header slot n
                    ' always belongs to the nth feature of the cursor.
                    lShpCntTtl = lShpCntTtl + 1
                End While

                ' Reached only when the whole second pass completes without an early Return or
                ' exception.
                fncReadFilteredPoint = False

            End Using

        Catch ex As Exception
            ' Exceptions, including COM errors from the cursor or conversion failures, are logged
            ' only when gLogDMChk is set. The caller just sees True.
            If gLogDMChk = True Then
                subMyLogWrite("fncReadFilterdPoint(選択座標の取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return True
        End Try

    End Function

    '-----------------------------------------------------------------------
    '名称   :   fncLayerGet
    '機能   :   レイヤー列から指定されたレイヤーを取得する。
    '
    '　　　 :
    '
    'Argument: piEnumLayer - (in) 対象レイヤー一覧
    '　　　　: pLayerID   - (in) 取得するレイヤーのコード
    '戻り値 : レイヤーオブジェクト、失敗した場合、Nothingが返されます。
    '説明   :
    '
    '作成   :   2009/xx/xx
    '更新   :   2011.09.27 テーブル結合されたレイヤを考慮できていない不具合修正
    '-----------------------------------------------------------------------
    Public Function fncLayerGet(ByVal piEnumLayer As IEnumLayer, ByVal pLayerID As String, Optional ByVal strDataSet As String = "") As IFeatureLayer
        ' Resolves a layer code (LCode) to a FeatureClassName through the レイヤマスター table, then
        ' returns the first layer in piEnumLayer whose dataset browse name equals that name.
        ' Returns Nothing when the code is unknown, no layer matches, or an error occurs.
        Dim pFeaturelayer As IFeatureLayer
        Dim pDataset As IDataset
        Dim sLayerNm As String
        Dim sMsg As String

        Try
            sMsg = ""
            'レイヤー名を特定する
            Dim sFlds(1) As String
            sFlds(0) = "LCode"
            sFlds(1) = "FeatureClassName"
            Dim sVal(,) As String = Nothing, sWhere As String
            sWhere = " From レイヤマスター Where LCode='" & Replace(pLayerID, "'", "''") & "'"
            ' A nonzero result from GetMdb2ListInfo is taken as a hit. Column 1 of the first row
            ' is the FeatureClassName, because sFlds lists LCode first.
            If GetMdb2ListInfo(MASTERMDB, sFlds, sWhere, sVal, sMsg) <> 0 Then
                sLayerNm = sVal(0, 1)
            Else
                Return Nothing
            End If
            '要素をリセット
            piEnumLayer.Reset()
            'レイヤーを取得してレイヤー名を検索

            pFeaturelayer = piEnumLayer.Next

            ' Each layer is cast to IDataset. A layer without that interface throws, and the Catch
            ' returns Nothing.
            While pFeaturelayer IsNot Nothing
                pDataset = pFeaturelayer
                ' GoTo leaves the loop with pFeaturelayer still pointing at the match.
                If pDataset.BrowseName = sLayerNm Then GoTo LayerFound
                'レイヤー切り替え
                pFeaturelayer = piEnumLayer.Next
            End While
LayerFound:

            ' If the loop ran out, pFeaturelayer is Nothing here, which is how "not found" is
            ' reported.
            Return pFeaturelayer
        Catch ex As Exception
            If gLogDMChk Then
                subMyLogWrite("fncLayerGet(レイヤー列から指定されたレイヤーを取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return Nothing
        End Try
    End Function


    '-----------------------------------------------------------------------
    '名称   :   fncGpsTo2Mesh
    '機能   :   緯度経度から２次メッシュ座標を算出する
    '
    'Argument:  pMesh-(in) メッシュコード
    '           px   -(in) 経度X
    '           py   -(in) 緯度Y
    '戻り値 : 計算後座標オブジェクト
    '説明   :
    '
    '作成   :   2008/xx/xx
    '更新   :   2008/12/10  小数点桁数丸め処理値をパラメータ化した。
    '-----------------------------------------------------------------------
    '
    Public Function fncGpsTo2Mesh(ByVal pMesh As String, ByVal px As Double, ByVal py As Double) As IPoint
        ' The mesh code is split by position: characters 1–2 are the latitude part, 3–4 the
        ' longitude part past 100 degrees, 5 the row, and 6 the column of an eighth-degree cell.
        ' The point is returned as offsets from that cell's south-west corner, scaled so that one
        ' cell spans 10000 units in each direction.
        Dim dOffsetX As Double
        Dim dOffsetY As Double
        Dim pMeshX As Double
        Dim pMeshY As Double
        Dim py2 As Double
        Dim px2 As Double
        Dim xx As Double
        Dim yy As Double
        Dim pPoint As IPoint

        Try
            ' Mid/Left/Right return strings that are implicitly converted to Double. A code that
            ' is too short or not numeric throws, and the function returns Nothing.
            pMeshX = Mid(pMesh, 3, 2)
            pMeshY = Left(pMesh, 2)
            xx = Right(pMesh, 1)
            yy = Mid(pMesh, 5, 1)

            ' Example: mesh "533946" gives pMeshY 53, pMeshX 39, yy 4 and xx 6. The corner
            ' longitude is 100+39+6×0.125 = 139.75, and the corner latitude is (53+4×0.125)×2/3 ≈
            ' 35.6667. So px 139.75, py 35.7 give offsets 0 and about 0.0333.
            dOffsetX = px - (100 + pMeshX + xx * 0.125)    'メッシュの x要素を減算
            dOffsetY = py - (pMeshY + yy * 0.125) * 2 / 3  'メッシュの y要素を減算

            'POINT インスタンス化
            pPoint = New ESRI.ArcGIS.Geometry.Point
            ' Longitude offset × 8 × 10000 maps 0.125 degree to 10000. Latitude also multiplies by
            ' 3/2 because a cell is 0.125×2/3 degree tall. The example gives X = 0 and Y ≈
            ' 0.0333×80000×1.5 = 4000.
            pPoint.X = CDbl(String.Format(dOffsetX * 8 * 10000, "###0.00")) '経度:0.125=1/8と単位変換
            pPoint.Y = CDbl(String.Format(dOffsetY * 8 * 10000 * 3 / 2, "###0.00")) '緯度：単位変換

            fncGpsTo2Mesh = pPoint

            pPoint = Nothing

        Catch ex As Exception
            ' Callers must allow for Nothing. fncReadFilteredPoint reaches its own Catch when this
            ' happens.
            fncGpsTo2Mesh = Nothing
            If gLogDMChk Then
                subMyLogWrite("fncGpsTo2Mesh(緯度・経度から２次メッシュ座標を算出): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Function
    '-----------------------------------------------------------------------

    '-----------------------------------------------------------------------
    '名称   :   fncMinPoint
    '機能   :   座標からMINポイントを所得
    '
    'Argument: pPointColl-(in) ポイントコレクション
    '
    '戻り値 : MINポイント
    '説明   :   取得したポイントコレクションからMINポイントを所得する
    '
    '作成   :   2009/xx/xx
    '更新   :   
    '-----------------------------------------------------------------------
    '
    Public Function fncMinPoint(ByVal pPointCollection As IPointCollection) As IPoint
        ' Returns a new point built from the smallest X and the smallest Y, taken separately, so
        ' it need not be a vertex. Example: (3,1) and (1,5) give (1,1), the lower-left corner of
        ' the bounding box.
        Dim i As Long
        Dim pPoint As IPoint

        Try
            'POINT インスタンス化
            pPoint = New ESRI.ArcGIS.Geometry.Point

            'バッファに値をセットする
            pPoint.X = pPointCollection.Point(0).X      'X要素を所得
            pPoint.Y = pPointCollection.Point(0).Y      'y要素を所得
            ' The loop starts at 1 because vertex 0 seeded the result. A single-vertex collection
            ' returns that vertex's coordinates.
            For i = 1 To pPointCollection.PointCount - 1
                If pPoint.X > pPointCollection.Point(i).X Then
                    pPoint.X = pPointCollection.Point(i).X
                End If
                If pPoint.Y > pPointCollection.Point(i).Y Then
                    pPoint.Y = pPointCollection.Point(i).Y
                End If
            Next i

            fncMinPoint = pPoint

            pPoint = Nothing
        Catch ex As Exception
            ' An empty collection fails at Point(0), so Nothing is returned rather than a point.
            fncMinPoint = Nothing
            If gLogDMChk Then
                subMyLogWrite("fncMinPoint(ポイント列オブジェクトよりMINポイントを取得): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Function
    '-----------------------------------------------------------------------
    '名称   :   fncMaxPoint
    '機能   :   座標からMaxポイントを所得
    '
    'Argument: pPointColl-(in) ポイントコレクション
    '
    '戻り値 : Maxポイント
    '説明   :   取得したポイントコレクションからMAXポイントを所得する
    '
    '作成   :   2009/xx/xx
    '更新   :   
    '-----------------------------------------------------------------------
    '
    Public Function fncMaxPoint(ByVal pPointCollection As IPointCollection) As IPoint
        ' Mirror of fncMinPoint: largest X and largest Y taken separately. For (3,1) and (1,5) it
        ' returns (3,5), the upper-right corner of the bounding box.
        Dim i As Long
        Dim pPoint As IPoint

        Try
            'POINT インスタンス化
            pPoint = New ESRI.ArcGIS.Geometry.Point

            'バッファに値をセットする
            pPoint.X = pPointCollection.Point(0).X      'X要素を所得
            pPoint.Y = pPointCollection.Point(0).Y      'y要素を所得
            For i = 1 To pPointCollection.PointCount - 1
                If pPoint.X < pPointCollection.Point(i).X Then
                    pPoint.X = pPointCollection.Point(i).X
                End If
                If pPoint.Y < pPointCollection.Point(i).Y Then
                    pPoint.Y = pPointCollection.Point(i).Y
                End If
            Next i

            fncMaxPoint = pPoint

            pPoint = Nothing
        Catch ex As Exception
            fncMaxPoint = Nothing
            If gLogDMChk Then
                subMyLogWrite("fncMaxPoint(ポイント列オブジェクトよりMAXポイントを取得): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Function

    '-----------------------------------------------------------------------
    '名称   :   fncGetFNumByLayName
    '機能   :   フィーチャ名に対応するファイル番号を取得する
    '
    'Argument:  pLayName - (in) レイヤ名称
    '           iFType   - (in) ファイルタイプ
    '戻り値 : 取得したファイル番号
    '説明   : レイヤー名とファイルタイプからファイル番号を所得する。
    '更新   :   2012.12.12 意味，フォーマットが判らないコードを修正
    '-----------------------------------------------------------------------
    Private Function fncGetFNumByLayName(ByVal pLayName As String, ByVal iFType As Integer) As String
        ' Looks up pLayName in the ZUYOU table and returns its OBJECTID left-padded to three
        ' digits. This happens only when the layer name's last three characters match the
        ' extension chosen by iFType (0 txt, 1 arc, 2 pgn, 3 pnt, 4 atr, 5 nod, 6 tie). Otherwise
        ' the result is "".
        Dim sArrayFext(6) As String             '各種ファイル種別の拡張子
        Dim sLayerName As String, sObjectId As String     'レイヤー区分
        Dim sMsg As String = ""
        Dim sFlds() As String
        Dim sVals(,) As String = Nothing
        Dim sWhere As String
        Try
            fncGetFNumByLayName = ""
            sArrayFext(0) = "txt"
            sArrayFext(1) = "arc"
            sArrayFext(2) = "pgn"
            sArrayFext(3) = "pnt"
            sArrayFext(4) = "atr"
            sArrayFext(5) = "nod"
            sArrayFext(6) = "tie"

            'Zuyouから取得
            ReDim sFlds(2)
            sFlds(0) = "レイヤー名"
            sFlds(1) = "OBJECTID"
            sFlds(2) = "ファイル名"
            sWhere = " From ZUYOU Where レイヤー名 ='" & Replace(pLayName, "'", "''") & "'"
            ' The where clause matches on レイヤー名 with quotes doubled, so sVals(0, 0) is the same
            ' name read back, and only the first row is used.
            If GetMdb2ListInfo(MASTERMDB, sFlds, sWhere, sVals, sMsg) Then
                sLayerName = sVals(0, 0)
                sObjectId = sVals(0, 1)
                ' PadLeft only adds zeros: "7" becomes "007", and "1234" is left as it is.
                sObjectId = sObjectId.PadLeft(3, "0")
            Else
                ' A failed lookup returns Nothing, but a type mismatch or an error returns "".
                ' fncReadFilteredPoint then concatenates either one, so the prefix is simply
                ' empty.
                Return Nothing
            End If

            'レイヤー名、最後の拡張子を取得
            If StrComp(StrConv(Right(sLayerName, 3), VbStrConv.Lowercase), sArrayFext(iFType), CompareMethod.Text) = 0 Then
                ' The padded id has no format placeholders, so it is returned as it is. Example: a
                ' layer name ending in "arc" with iFType 1 and OBJECTID 12 returns "012".
                fncGetFNumByLayName = String.Format(sObjectId, "000")
            End If

        Catch ex As Exception
            fncGetFNumByLayName = ""
            If gLogDMChk Then
                subMyLogWrite("fncGetFNumByLayName(フィーチャ名に対応するファイル番号を取得する): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Function

    '-----------------------------------------------------------------------
    '名称   :   fncFindLayer
    '機能   :
    '
    'Argument:     pLayers - (in)  検索するレイヤーのコレクション
    '               LayerName  - (in)  検索するレイヤー名
    '戻り値 : 該当するレイヤーがなければ、Nothingが返されます。
    '説明   :
    '
    '作成   :
    '更新   :
    '-----------------------------------------------------------------------
    '
    Public Function fncFindLayer(ByVal pLayers As Carto.IEnumLayer, ByVal LayerName As String, Optional ByVal IgnoreCase As Boolean = False) As ILayer
        ' Walks the enumerator from its start and returns the first layer whose dataset browse
        ' name equals LayerName, or Nothing when none does. Reset is needed because callers may
        ' pass an enumerator another routine has already advanced.
        Dim pLayer As ILayer
        Dim pDataset As IDataset
        Dim pName As String

        Try
            pLayer = Nothing
            'Reset enumerator
            pLayers.Reset()

            'フィーチャーレイヤーを検索する
            pLayer = pLayers.Next()
            While pLayer IsNot Nothing
                pDataset = pLayer
                ' IgnoreCase upper-cases only the browse name. Under Option Compare Text, the "="
                ' below already compares without regard to case.
                If IgnoreCase = True Then
                    pName = UCase$(pDataset.BrowseName)
                Else
                    pName = pDataset.BrowseName
                End If
                ' Exit While keeps pLayer on the match. When the enumerator runs out, pLayer is
                ' Nothing, which doubles as the not-found result.
                If pName = LayerName Then Exit While
                pLayer = pLayers.Next()
            End While

            ' The cast to IDataset throws for a layer without that interface, and the result is
            ' then Nothing.
            Return pLayer

        Catch ex As Exception
            fncFindLayer = Nothing
            If gLogDMChk Then
                subMyLogWrite("fncFindLayer(レイヤーの存在チェック): " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Function
    '-----------------------------------------------------------------------
    '名称   :   SetAllSelectable
    '機能   :   デフォルトでは、別のレイヤーから要素を選択できるはずだが、
    '           あるポイントフィーチャが、全てのレイヤー中に１つも存在しない
    '           場合は、
    '           Documentの設定が全てのレイヤーから選択された状態になっているかぎり
    '           要素を選択できないことがわかる。
    '
    'Argument: bHFlg - (in)  選択解除の有無、False:選択解除、True:選択解除せず
    '戻り値 : なし
    '説明   :   この状態で、レイヤーのセレクタブルプロパティをTrueにしておけば、
    '           別のレイヤーを選択状態にしたときに、要素を選択できる。
    '作成   :   
    '更新   :   
    '-----------------------------------------------------------------------
    '
    Public Sub SetAllSelectable(Optional ByVal bHFlg As Boolean = False)
        ' Makes each feature layer in the focus map selectable, searching group layers too because
        ' Layers is called with recursion. Unless bHFlg is True, it also clears each layer's
        ' selection. It finishes with one map-level SelectionChanged so listeners refresh once.
        Dim pUID As New UID
        Dim pFLayer As IFeatureLayer
        Dim pDataSet As IDataset
        Dim pFSelection As IFeatureSelection        'フィーチャー選択中
        Dim pLayer As ILayer                    '要素
        Dim pEnumLayer As IEnumLayer
        Dim pMxDocument As IMxDocument
        Dim pMap As IMap
        Dim sLayName As String
        Dim pSelEvent As ISelectionEvents           'セレクションチェンジドイベント

        'FS 1-B 追加　20150604
        Try
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"      '特定のフィーチャクラスのためのUID(オブジェクトクラス：フィーチャレイヤー)

            pMxDocument = My.ArcMap.Document()     '保持しているMXドキュメントを代入
            pMap = pMxDocument.FocusMap         'フォーカスマップを返す

            'すべてのレイヤーを取得
            pEnumLayer = pMap.Layers(pUID, True)
            ' Layers returns only layers matching pUID, so the later casts to IFeatureLayer and
            ' IFeatureSelection rely on that filter.
            pLayer = Nothing

            pEnumLayer.Reset()
            'フィーチャーレイヤーを検索する
            pLayer = pEnumLayer.Next()
            Do While Not pLayer Is Nothing
                pDataSet = pLayer
                sLayName = UCase$(pDataSet.BrowseName)
                pFLayer = pLayer
                ' Selectable is set before the optional clear, so layers keep their previous
                ' selection when bHFlg is True but still become selectable.
                pFLayer.Selectable = True

                If bHFlg = False Then
                    'レイヤーに対するセレクション数を調べる
                    pFSelection = pFLayer
                    '　選択解除
                    pFSelection.Clear()
                    ' The layer-level SelectionChanged tells listeners on this layer that its
                    ' selection set was emptied.
                    pFSelection.SelectionChanged()
                End If
                '次のレイヤーを取得
                pLayer = pEnumLayer.Next()
            Loop

            'セレクションチェンジドイベントのインターフェースを返す
            pSelEvent = pMap
            'ドキュメントへ変更があったことを認識
            pSelEvent.SelectionChanged()

        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("SetAllSelectable(全レイヤー選択可能) Error: " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Sub

    '-----------------------------------------------------------------------
    '名称   :   GetKasenOKLayer
    '機能   :   利用可能なレイヤーファイルをテキストで取得する
    '
    'Argument: ResultOKList - (Out) 結果配列
    '戻り値 : True-DB取得成功、False-DB取得数0またはDB取得失敗
    '説明   :    DBのレイヤーマスタから利用可能なレイヤー名をテキストで取得し、
    '           マップのレイヤー名と一致するものをリスト化し返す。
    '更新   :   2011.07.05 継承したデータフレームからの投入 High-001
    'FS 1-B 追加　20150510
    '-----------------------------------------------------------------------
    '
    Public Function GetKasenOKLayer(ByRef ResultOKList As String(,)) As Boolean

        'ArrayList
        Dim layerNameList As System.Collections.ArrayList
        ' Lists the master-table layers that are present in the current map. Each hit adds a row
        ' to ResultOKList: column 0 is the display name, column 1 Type2, and column 2
        ' FeatureClassName. Returns False when the query yields no rows or fails. It returns True
        ' even when no map layer matches, leaving a zero-row array.
        Dim sFieldList As String
        Dim cnt As Integer
        cnt = 0
        Try
            Dim fields() As String
            ReDim fields(3)
            fields(0) = "Name"
            fields(1) = "LCode"
            fields(2) = "FeatureClassName"
            fields(3) = "Type2"

            Dim aryData(,) As String = Nothing
            Dim strSQL As String
            Dim i, k As Integer

            sFieldList = ""
            ' The field list becomes "Name,LCode ,FeatureClassName ,Type2 ". It is used both as
            ' the SELECT list and as the GROUP BY list, so duplicate master rows collapse to one.
            For i = 0 To fields.Length - 1
                If i = 0 Then
                    sFieldList = fields(i)
                Else
                    sFieldList = sFieldList & "," & fields(i) & " "
                End If
            Next i

            'レイヤーマスタから属性情報を取得
            strSQL = " FROM (SELECT " & sFieldList & " FROM レイヤマスター GROUP BY " & sFieldList & ")"
            Dim sMsg As String = ""
            Dim iRowCount As Integer
            ' The return value is used as the row count for the loops below. Zero ends the
            ' function with False.
            iRowCount = GetMdb2ListInfo(MASTERMDB, fields, strSQL, aryData, sMsg)
            '2014.10.28 追加

            If iRowCount = 0 Then
                Return False
            End If

            'TOCからフィーチャレイヤ出力
            layerNameList = fncGetLayerNames()
            cnt = 0
            Dim j As Integer
            ' Counting pass: a map layer matches when its name equals "Name(LCode)" ignoring case
            ' (for example "河川(A01)" matches "河川(a01)"), or when it equals Name exactly and is one
            ' of the two mesh layers. A master row matching several map layers counts once per
            ' layer.
            For i = 0 To (iRowCount - 1)
                For j = 0 To (layerNameList.Count - 1)
                    If UCase(layerNameList(j).ToString) = UCase(aryData(i, 0) & "(" & aryData(i, 1) & ")") Then
                        cnt = cnt + 1
                    ElseIf layerNameList(j).ToString = aryData(i, 0) Then
                        If layerNameList(j).ToString = "２次メッシュ" Or layerNameList(j).ToString = "３次メッシュ" Then
                            cnt = cnt + 1
                        End If
                    End If
                Next j
            Next i

            ' With no match cnt is 0, and the bound -1 produces an array with zero rows and three
            ' columns.
            ReDim ResultOKList(cnt - 1, 2)
            cnt = 0
            ' The fill pass must test exactly the same conditions as the counting pass. Otherwise
            ' cnt would run past the array size set above.
            For i = 0 To (iRowCount - 1)
                For j = 0 To (layerNameList.Count - 1)
                    If UCase(layerNameList(j).ToString) = UCase(aryData(i, 0) & "(" & aryData(i, 1) & ")") Then
                        ResultOKList(cnt, 0) = aryData(i, 0) & "(" & aryData(i, 1) & ")"
                        ' Type2 goes to column 1 and FeatureClassName to column 2, which is the
                        ' reverse of their order in the query field list.
                        ResultOKList(cnt, 1) = aryData(i, 3)
                        ResultOKList(cnt, 2) = aryData(i, 2)
                        cnt = cnt + 1
                    ElseIf layerNameList(j).ToString = aryData(i, 0) Then
                        If layerNameList(j).ToString = "２次メッシュ" Or layerNameList(j).ToString = "３次メッシュ" Then
                            ResultOKList(cnt, 0) = aryData(i, 0)
                            ResultOKList(cnt, 1) = aryData(i, 3)
                            ResultOKList(cnt, 2) = aryData(i, 2)
                            cnt = cnt + 1
                        End If
                    End If
                Next j
            Next i

            ' Reaching here means the query and both passes succeeded. An exception, including an
            ' index overrun, returns False instead.
            Return True

        Catch ex As Exception
            If gLogDMChk = True Then
                subMyLogWrite("GetKasenOKLayer DB取得Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try
    End Function


    '-----------------------------------------------------------------------
    '名称   :   ClearSelectionRedraw
    '機能   :   ドキュメントのセレクションクリアを実行する
    '
    'Argument: EditLayerName     - (in) レイヤー名
    '戻り値 : なし
    '説明   :
    '更新   :   2009/xx/xx,元の関数名ClearSelection
    '-----------------------------------------------------------------------
    '
    Public Sub ClearSelectionRedraw(ByVal EditLayerName As String)
        ' Clears the selection of every feature layer in the focus map whose TOC name equals
        ' EditLayerName, and makes those layers selectable. It then raises the map's
        ' SelectionChanged and redraws only the selection phase of the current extent.
        Dim pUID As New UID
        Dim pFLayer As IFeatureLayer
        Dim pFSelection As IFeatureSelection        'フィーチャー選択中
        Dim pSelEvent As ISelectionEvents           'セレクションチェンジドイベント
        Dim pLayer As ILayer                    '要素
        Dim pEnumLayer As IEnumLayer
        Dim pMxDocument As IMxDocument
        Dim pMap As IMap

        Try
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"      '特定のフィーチャクラスのためのUID(オブジェクトクラス：フィーチャレイヤー)

            pMxDocument = My.ArcMap.Document()     '保持しているMXドキュメントを代入
            pMap = pMxDocument.FocusMap         'フォーカスマップを返す

            'すべてのレイヤーを取得
            pEnumLayer = pMap.Layers(pUID, True)
            pLayer = Nothing

            pEnumLayer.Reset()
            'フィーチャーレイヤーを検索する
            pLayer = pEnumLayer.Next()
            Do While Not pLayer Is Nothing
                ' This compares the layer's display name, not the dataset browse name that
                ' fncFindLayer uses. Under Option Compare Text it ignores case, and several layers
                ' sharing the name are all cleared.
                If pLayer.Name = EditLayerName Then
                    pFLayer = pLayer
                    pFLayer.Selectable = True

                    'レイヤーに対するセレクション数を調べる
                    pFSelection = pFLayer
                    '　選択解除
                    pFSelection.Clear()
                    ' The layer-level notification comes first. The map-level event after the loop
                    ' is raised even when no layer matched.
                    pFSelection.SelectionChanged()
                End If
                '次のレイヤーを取得
                pLayer = pEnumLayer.Next()
            Loop

            'セレクションチェンジドイベントのインターフェースを返す
            pSelEvent = pMap
            'ドキュメントへ変更があったことを認識
            pSelEvent.SelectionChanged()

            '再描画
            pMxDocument.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, pMxDocument.ActiveView.Extent)
        Catch ex As Exception
            ' A failure partway leaves earlier layers cleared and skips the redraw. It is only
            ' logged, and only when gLogDMChk is set.
            If gLogDMChk Then
                subMyLogWrite("ClearSelectionRedraw(セレクションをクリアして再描画) Error: " & ex.Message, "システムエラー.txt", True)
            End If
        End Try
    End Sub


End Module
