' Builds polygons from arcs held in the module arrays ptHeadArc (per arc: lID, lPosition, lRecCnt)
' and ptPointArc (vertex coordinates). DoByBunch and fncSortArcMakePlg walk depth-first from a
' start point, chaining arcs whose ends meet within the arc layer's tolerance, until the walk
' returns to the start. A closed path is passed to fncArcToPlg, which chains the vertices into a
' ring and simplifies it. It then checks the ring against the arc layer with fncContainsArc and
' against the editor's current layer with fncPrgChk2, in that order. Results are reported through
' shared state: the IsError and IsWarning flags and the ErrorMsg and WarningMsg lists, with
' MakeAllPolygon deciding whether a dialog is shown at once, and createOIDs recording each feature
' created so later duplicate checks can recognise it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Partial Module basArcCommon

	' 2013/05/31 ポリゴン作成用


	Private Function DoByBunch(ByVal pSt As tPoint, ByVal pNode As tPoint, ByVal pLayer As IFeatureLayer, _
	 ByVal pArc As Long, ByVal ArcCol As Collection, ByVal WayCol As Collection) As Boolean
		'++++++++++++++++++++++++++++++++++++++++++++++++++++++++
		'Purpose: 与えられたアークに接続するアークを検出し、アークが閉じたらポリゴンを作成
		'Inputs:    pst                   始点
		'           pNode                検査対象点
		'           arcLayer            アークレイヤー
		'           pArc                 検査対象点に繋がるアーク
		'           ArcCol               与えられたアークからポリゴンを作る
		'           WayCol               ポリゴン作成のために取り得る経路全ての記録

		'Outputs:   True  作成移動した
		'           False    作成は出来ない
		'++++++++++++++++++++++++++++++++++++++++++++++++++++++++

		Try
			DoByBunch = False

			Dim fncRtn As Boolean
			Dim lLoop As Long
			Dim lCol As Long
			Dim lWayCol As Long
			Dim lFlwCol As Collection
			Dim strKey As String
			Dim tmpPoint As tPoint

			fncRtn = False

			' ArcCol holds the indices of the current path in walking order, which fncArcToPlg
			' relies on when joining them. WayCol holds the same arcs as string keys so that
			' visits can be tested by key.
			ArcCol.Add(pArc)	'コレクションに追加
			strKey = pArc
			' An arc with lID 6 may be walked twice on one path. Its second visit is keyed with an
			' "r" suffix, so a third visit is refused because both keys already exist.
			If ptHeadArc(pArc).lID = 6 Then
				If fncIsValidColKey(WayCol, CStr(pArc)) Then
					strKey &= "r"
				End If
			End If
			' Collection.Add raises on a duplicate key, which the Catch turns into False. The
			' recursive calls below test the key before calling.
			WayCol.Add(strKey, strKey)

			'アークの反対端の座標を取得
			If isXYEqualTolerance(pLayer, pNode.dX, ptPointArc(ptHeadArc(pArc).lPosition).dX, pNode.dY, ptPointArc(ptHeadArc(pArc).lPosition).dY) = True Then      'アークの方向が合っている場合
				' pNode is the end the walk arrived at. If it matches the first vertex, the far
				' end is vertex lPosition + lRecCnt - 1; otherwise the arc is taken reversed and
				' the far end is its first vertex. For example, with lPosition 40 and lRecCnt 5,
				' the ends are vertices 40 and 44.
				tmpPoint.dX = ptPointArc(ptHeadArc(pArc).lPosition + ptHeadArc(pArc).lRecCnt - 1).dX
				tmpPoint.dY = ptPointArc(ptHeadArc(pArc).lPosition + ptHeadArc(pArc).lRecCnt - 1).dY
			Else        'アークの方向が逆になっている場合
				tmpPoint.dX = ptPointArc(ptHeadArc(pArc).lPosition).dX
				tmpPoint.dY = ptPointArc(ptHeadArc(pArc).lPosition).dY
			End If

			'始点と一致
			If isXYEqualTolerance(pLayer, tmpPoint.dX, pSt.dX, tmpPoint.dY, pSt.dY) = True Then      '一致
				' Reaching the start closes the path, and the polygon result becomes the return
				' value. A ring that fails validation therefore returns False, and the caller goes
				' on to its next candidate.
				fncRtn = fncArcToPlg(ArcCol, pLayer)
				ArcCol = Nothing
				WayCol = Nothing
			Else

				'一致しない場合
				lFlwCol = New Collection
				'Node点に繋がるアークを検出
				For lLoop = 0 To UBound(ptHeadArc) - 1
					'既に通過したアークを除外
					If lLoop <> pArc Then
						'アークの方向が合っている場合
						If isXYEqualTolerance(pLayer, tmpPoint.dX, ptPointArc(ptHeadArc(lLoop).lPosition).dX, tmpPoint.dY, ptPointArc(ptHeadArc(lLoop).lPosition).dY) = True Then      'アークの方向が合っている場合
							' An end of lLoop touching tmpPoint makes it a candidate, in either
							' direction. Only pArc itself is skipped here; earlier arcs of the
							' path are filtered through WayCol below.
							lFlwCol.Add(lLoop)
							'アークの方向が逆になっている場合
						Else
							If isXYEqualTolerance(pLayer, tmpPoint.dX, ptPointArc(ptHeadArc(lLoop).lPosition + ptHeadArc(lLoop).lRecCnt - 1).dX, tmpPoint.dY, ptPointArc(ptHeadArc(lLoop).lPosition + ptHeadArc(lLoop).lRecCnt - 1).dY) = True Then
								lFlwCol.Add(lLoop)
							End If
						End If
					End If
				Next lLoop

				'再帰設定
				Dim lTotal As Long = lFlwCol.Count()
				For lLoop = 1 To lTotal
					strKey = lFlwCol.Item(lLoop)
					' Same key rule as above, so the membership test below agrees with the key the
					' recursive call will add.
					If ptHeadArc(lFlwCol.Item(lLoop)).lID = 6 Then
						If fncIsValidColKey(WayCol, strKey) Then
							strKey &= "r"
						End If
					End If

					'Wayコレクションに無ければ追加
					If Not (fncIsValidColKey(WayCol, strKey)) Then

						' With several candidates, each branch gets its own copies of ArcCol and
						' WayCol, so arcs added by a failed branch do not remain on the path tried
						' by its sibling. A single candidate extends the passed collections in
						' place, since the loop ends after it.
						If lTotal > 1 Then     '分岐ルートが複数の場合、新たにコレクションを作成する。

							Dim ArcCol1 As Collection
							ArcCol1 = New Collection()
							For lCol = 1 To ArcCol.Count
								ArcCol1.Add(ArcCol.Item(lCol))
							Next

							Dim WayCol1 As Collection
							WayCol1 = New Collection()
							For lWayCol = 1 To WayCol.Count
								WayCol1.Add(WayCol.Item(lWayCol), WayCol.Item(lWayCol))
							Next

							' The first branch that returns True ends the search; a False result
							' lets the loop try the next candidate.
							fncRtn = DoByBunch(pSt, tmpPoint, pLayer, lFlwCol.Item(lLoop), ArcCol1, WayCol1)
							If fncRtn = True Then
								Exit For
							End If
						Else            '単一ルートの場合、新規コレクション作成せず、渡されたコレクション利用
							'新ルートのアークでコレクションを更新、再帰検出実施 
							fncRtn = DoByBunch(pSt, tmpPoint, pLayer, lFlwCol.Item(lLoop), ArcCol, WayCol)
							'再帰検出の結果、始点を見つけた＝閉じている場合、終了状況を返して検索を終了 
							If fncRtn = True Then
								Exit For
							End If
						End If
					End If: Next
				lFlwCol = Nothing
			End If
			' Stays False at a dead end (no unvisited candidate) or when every branch failed.
			DoByBunch = fncRtn

		Catch ex As Exception
			DoByBunch = False
			If gLogDMChk Then Call subMyLogWrite("DoByBunch(与えられたアークに接続するアークを検出し、アークが閉じたらポリゴンを作成): " & ex.Message, "システムエラー.txt", True)
		End Try

	End Function

	''' <summary>
	''' Returns True whenever the ring passes the overlap check (fncContainsArc returns 0), even if
	''' the duplicate check then prevents creation. Returns False on empty input, a ring count other
	''' than one, an overlap result of 1 or 2, or an exception.
	''' </summary>
	Public Function fncArcToPlg(ByVal pArcCol As Collection, ByVal pArcLayer As IFeatureLayer) As Boolean
		Dim lCnt As Long
		Dim lCnt1 As Long
		Dim lSeq As Long
		Dim pDataset As IDataset
		Dim pEditor As ESRI.ArcGIS.Editor.IEditor
		Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
		Dim pFeature As IFeature
		Dim pFeatureClass As IFeatureClass
		Dim pGeoDataset As IGeoDataset
		Dim pLayer As IGeoFeatureLayer
		Dim pLayerName As String
		Dim pPoint As IPoint
		Dim pPointColl As IPointCollection
		Dim pPolygon As IPolygon
		Dim pSR As ISpatialReference
		Dim pTopo As ITopologicalOperator
		Dim pUID As UID

		pUID = New UID
		Try
			fncArcToPlg = False

			' コレクションが空の場合は、処理を行わない
			If pArcCol.Count = 0 Then
				Exit Function
			End If

			pUID.Value = "esriEditor.Editor"
			' The new feature goes to the editor's current layer. pArcLayer is used only for the
			' tolerance comparison and the overlap check.
			pEditor = gApp.FindExtensionByCLSID(pUID)
			pEditLayers = pEditor
			pLayer = pEditLayers.CurrentLayer
			pFeatureClass = pLayer.FeatureClass
			pGeoDataset = pFeatureClass
			' The target class's spatial reference is assigned to the polygon before Simplify, so
			' the geometry matches the class it is stored in.
			pSR = pGeoDataset.SpatialReference
			pDataset = pLayer
			pLayerName = pDataset.BrowseName
			' SetがSpatialReference情報を保持していないため、連結するハンドルに型情報を与える

			pPointColl = New PolygonClass()
			pPoint = New PointClass()

			' Arcs join in ArcCol order. The first arc keeps its stored direction. Each later arc
			' is appended forward when its first vertex meets the last point so far within the
			' arc layer's tolerance, as in the search, otherwise reversed.
			For lCnt = 1 To pArcCol.Count
				' Items of pArcCol are indices into ptHeadArc, added by the path search.
				lCnt1 = pArcCol(lCnt)
				If pPointColl.PointCount = 0 Then
					For lSeq = 0 To ptHeadArc(lCnt1).lRecCnt - 1
						pPoint.X = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dX
						pPoint.Y = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dY
						pPointColl.AddPoint(pPoint)
					Next lSeq
				Else
					If isXYEqualTolerance(pArcLayer, pPointColl.Point(pPointColl.PointCount - 1).X, ptPointArc(ptHeadArc(lCnt1).lPosition).dX, _
					 pPointColl.Point(pPointColl.PointCount - 1).Y, ptPointArc(ptHeadArc(lCnt1).lPosition).dY) Then
						For lSeq = 0 To ptHeadArc(lCnt1).lRecCnt - 1
							pPoint.X = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dX
							pPoint.Y = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dY
							pPointColl.AddPoint(pPoint)
						Next lSeq
					Else
						For lSeq = ptHeadArc(lCnt1).lRecCnt - 1 To 0 Step -1
							pPoint.X = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dX
							pPoint.Y = ptPointArc(ptHeadArc(lCnt1).lPosition + lSeq).dY
							pPointColl.AddPoint(pPoint)
						Next lSeq
					End If
				End If
			Next lCnt

			pPolygon = pPointColl
			pPolygon.SpatialReference = pSR
			' Simplify resolves self-intersections into separate rings, so a path that crosses
			' itself does not give exactly one exterior ring and falls to the crossing-segment
			' error below.
			pTopo = pPolygon
			' シンプル
			pTopo.Simplify()

			'自己交差チェック
			If pPolygon.ExteriorRingCount = 1 Then
				Select Case fncContainsArc(pPolygon, pArcLayer)
					Case 0

						fncArcToPlg = True
						' Case 2 (the match was created earlier in this run, or the check raised)
						' has no branch. Nothing is created and no message is added, yet the
						' function still returns True.
						Select Case fncPrgChk2(pPolygon, pLayer)
							Case 0
								pFeature = pFeatureClass.CreateFeature
								pFeature.Shape = pPolygon
								' ID=0を設定する
								Call subSetFeatureID(pFeature, 0)
								pFeature.Store()
								' 2013/05/31 ポリゴンの同一平面作成時のエラー対応
								createOIDs.Add(pFeature.OID)
							Case 1
								' Each message is collected once per run. When MakeAllPolygon is
								' False the user is also told immediately with a dialog.
								If Not WarningMsg.Contains("既に存在するポリゴンは作成されません。") Then
									IsWarning = True
									WarningMsg.Add("既に存在するポリゴンは作成されません。")
								End If
								If Not MakeAllPolygon Then
									IsError = True
									MessageBox.Show("既に同一ポリゴンが存在するためポリゴンの作成は出来ません。", "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
								End If
								If gLogDMChk Then
									IsError = True
									subMyLogWrite("既に同一ポリゴンが存在するためポリゴンの作成は出来ません。", "システムエラー.txt", True)
								End If
								' Ensures the duplicate case always leaves IsWarning or IsError
								' set.
								If Not IsWarning And Not IsError Then
									IsError = True
								End If
						End Select
					Case 1
						IsError = True
						If Not ErrorMsg.Contains("領域が重なるポリゴンが存在するためポリゴンの作成は出来ません。") Then
							ErrorMsg.Add("領域が重なるポリゴンが存在するためポリゴンの作成は出来ません。")
						End If
						If Not MakeAllPolygon Then
							MessageBox.Show("領域が重なるポリゴンが存在するためポリゴンの作成は出来ません。", "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						End If
						If gLogDMChk Then
							subMyLogWrite("領域が重なるポリゴンが存在するためポリゴンの作成は出来ません。", "システムエラー.txt", True)
						End If
				End Select
			Else

				' ポリゴンに交差するアークが存在するためポリゴンが作成出来ない 
				IsError = True
				' Reached when the simplified ring count is not one, for example a figure-eight
				' path split into two rings.
				If Not ErrorMsg.Contains("交差する線分が存在するためポリゴンの作成は出来ません。") Then
					ErrorMsg.Add("交差する線分が存在するためポリゴンの作成は出来ません。")
				End If
				If Not MakeAllPolygon Then
					MessageBox.Show("交差する線分が存在するためポリゴンの作成は出来ません。", "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End If
				If gLogDMChk Then
					subMyLogWrite("交差する線分が存在するためポリゴンの作成は出来ません。", "システムエラー.txt", True)
				End If
			End If

			pFeature = Nothing
			pPointColl = Nothing

		Catch ex As Exception
			fncArcToPlg = False
			If gLogDMChk Then Call subMyLogWrite("fncArcToPlg(アークを基にポリゴンを作成する): " & ex.Message, "システムエラー.txt", True)
		End Try
	End Function
	Private Function fncPrgChk2(ByVal pPoly As IPolygon, ByVal pLayer As IFeatureLayer) As Integer
		' 機能      : 同一レイヤーに同一オブジェクトが存在するかどうかをチェックする
		' 返り値    : 0  同一オブジェクトが存在しない
		'             1  同一オブジェクトが存在する 
		'             2  システムエラー 

		Dim pFtrCrsr As IFeatureCursor
		Dim pFeature As IFeature
		Dim pSpaFilter As ISpatialFilter

		' The DE-9IM pattern TFFFTFFF* requires interiors and boundaries to meet, with no part of
		' either shape outside the other. Only features spatially equal to pPoly match.
		Try

			' レイヤー内の点をすべて検査する
			pSpaFilter = New SpatialFilter
			' 与えられた地物のフィルター設定
			pSpaFilter.Geometry = pPoly
			' 関係: 空間属性（内部、交差）
			pSpaFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelRelation
			' 論理積
			pSpaFilter.SpatialRelDescription = "TFFFTFFF*"

			' ヒットを持つフィーチャー数を取得
			If pLayer.FeatureClass.FeatureCount(pSpaFilter) > 0 Then
				' OIDで同一地物か判定
				Using mgr As ComReleaser = New ComReleaser
					' 空間フィルタを適応
					pFtrCrsr = pLayer.Search(pSpaFilter, False)
					' ComReleaser releases the cursor and the feature when the Using block ends,
					' so no COM references stay open on the layer.
					mgr.ManageLifetime(pFtrCrsr)

					' 最初の一点を取得
					pFeature = pFtrCrsr.NextFeature
					' Only the first equal feature is examined. Its OID being in createOIDs gives
					' 2; otherwise 1.
					mgr.ManageLifetime(pFeature)

					' 2013/05/31 ポリゴンの同一平面作成時のエラー対応
					If createOIDs.Contains(pFeature.OID) Then
						fncPrgChk2 = 2
					Else
						fncPrgChk2 = 1
					End If
				End Using
			Else
				fncPrgChk2 = 0
			End If

		Catch ex As Exception
			fncPrgChk2 = 2
			If gLogDMChk Then Call subMyLogWrite("fncPrgChk2(同一レイヤー要素の存在チェック): " & ex.Message, "システムエラー.txt", True)
		End Try
	End Function
	''' <summary>
	''' "T********" matches any arc whose interior meets the polygon interior, i.e. a line running
	''' through the area. Returns 0 when there is none, 1 when a non-6 arc does, and 2 when a
	''' single-part polygon is also crossed by an Id 6 arc, or on an error. The caller creates
	''' nothing on 1 or 2.
	''' The filter needs an Id field on the arc layer.
	''' </summary>
	Private Function fncContainsArc(ByVal pPoly As IPolygon, ByVal pLayer As IFeatureLayer) As Integer
		' pPolyの領域と重複するアークがあるかどうかを返す
		Dim pSpatialFilter As ISpatialFilter		'フィルター 
		Try
			' 戻り値：　0 - 重複するアークなし
			' 　　　　　1 - 任意のアークと重複する
			' 　　　　　2 - システムエラー
			fncContainsArc = 2

			' The filter is released when the Using block ends. The two FeatureCount calls below
			' reuse it, changing only WhereClause.
			Using mgr As ComReleaser = New ComReleaser
				' フィータカーソルを取得するためのフィルタ 
				pSpatialFilter = New SpatialFilter
				mgr.ManageLifetime(pSpatialFilter)

				With pSpatialFilter		'ポリゴンのジオメトリーを渡す
					.Geometry = pPoly
					.GeometryField = pLayer.FeatureClass.ShapeFieldName		' Generic
					.SpatialRel = esriSpatialRelEnum.esriSpatialRelRelation
					' 論理積
					.SpatialRelDescription = "T********"
					' ポリゴン要素なし
					.WhereClause = "Id <> 6 or Id is null"
				End With

				If pLayer.FeatureClass.FeatureCount(pSpatialFilter) > 0 Then
					If CType(pPoly, IGeometryCollection).GeometryCount = 1 Then
						pSpatialFilter.WhereClause = "Id = 6"
						If pLayer.FeatureClass.FeatureCount(pSpatialFilter) > 0 Then
							fncContainsArc = 2
						Else
							fncContainsArc = 1
						End If
					Else
						fncContainsArc = 1
					End If
				Else
					fncContainsArc = 0
				End If

			End Using

		Catch ex As Exception
			' An exception reports 2 (system error), so the caller creates nothing.
			fncContainsArc = 2
			If gLogDMChk Then Call subMyLogWrite("fncContainsArc(与えられたポリゴンの領域と重複するアークがあるかどうかを返す): " & ex.Message, "システムエラー.txt", True)
		End Try
	End Function
	''' <summary>
	''' Collection.Contains tests keys, not values, so WayCol entries must be added with their key.
	''' A null vKey raises in ToString and is logged and reported as False.
	''' </summary>
	Public Function fncIsValidColKey(ByVal col As Collection, ByVal vKey As Object) As Boolean
		Try
			If Not col.Contains(vKey.ToString) Then
				Return False
			Else
				Return True
			End If
		Catch ex As Exception
			If gLogDMChk Then Call subMyLogWrite("fncIsValidColKey(キーに対応するコレクションの要素があるかチェック) Error: " & ex.Message, "システムエラー.txt", True)
			Return False
		End Try
	End Function
	''' <summary>
	''' Same walk as DoByBunch, with one difference: a closed path is turned into a polygon only
	''' when it uses exactly lATotal arcs. A shorter loop returns False, so the search continues
	''' with other branches.
	''' </summary>
	Private Function fncSortArcMakePlg(ByVal pSt As tPoint, ByVal pNode As tPoint, ByVal pLayer As IFeatureLayer,
	ByVal pArc As Long, ByVal ArcCol As Collection, ByVal WayCol As Collection, ByVal lATotal As Long) As Boolean
		'++++++++++++++++++++++++++++++++++++++++++++++++++++++++
		'Purpose: 与えられたアークに接続するアークを検出し、アークが閉じたらポリゴンを作成
		'Inputs:    pst                   始点
		'           pNode                検査対象点
		'           arcLayer            アークレイヤー
		'           pArc                 検査対象点に繋がるアーク
		'           ArcCol               与えられたアークからポリゴンを作る
		'           WayCol               ポリゴン作成のために取り得る経路全ての記録
		'           lATotal              アークの総数

		'Outputs:   True  作成移動した
		'           False    作成は出来ない
		'++++++++++++++++++++++++++++++++++++++++++++++++++++++++

		Try
			fncSortArcMakePlg = False

			Dim fncRtn As Boolean
			Dim lLoop As Long
			Dim lCol As Long
			Dim lWayCol As Long
			Dim lFlwCol As Collection
			Dim strKey As String
			Dim tmpPoint As tPoint

			fncRtn = False

			ArcCol.Add(pArc)	'コレクションに追加
			strKey = pArc
			If ptHeadArc(pArc).lID = 6 Then
				If fncIsValidColKey(WayCol, CStr(pArc)) Then
					strKey &= "r"
				End If
			End If
			WayCol.Add(strKey, strKey)

			'アークの反対端の座標を取得
			If isXYEqualTolerance(pLayer, pNode.dX, ptPointArc(ptHeadArc(pArc).lPosition).dX, pNode.dY, ptPointArc(ptHeadArc(pArc).lPosition).dY) = True Then       'アークの方向が合っている場合
				tmpPoint.dX = ptPointArc(ptHeadArc(pArc).lPosition + ptHeadArc(pArc).lRecCnt - 1).dX
				tmpPoint.dY = ptPointArc(ptHeadArc(pArc).lPosition + ptHeadArc(pArc).lRecCnt - 1).dY
			Else        'アークの方向が逆になっている場合
				tmpPoint.dX = ptPointArc(ptHeadArc(pArc).lPosition).dX
				tmpPoint.dY = ptPointArc(ptHeadArc(pArc).lPosition).dY
			End If

			'始点と一致
			If isXYEqualTolerance(pLayer, tmpPoint.dX, pSt.dX, tmpPoint.dY, pSt.dY) = True Then      '一致
				' 全ての線分を含む時のみポリゴンを作成するように修正
				If ArcCol.Count = lATotal Then
					' ポリゴン作成を試みる
					CheckPolygonFlg = True
					If Not fncArcToPlg(ArcCol, pLayer) Then
						' なるべく早い段階で中断
						fncSortArcMakePlg = False
						' Returning False ends only this level. The caller treats it like any
						' failed branch and tries its next candidate.
						Exit Function
					Else
						fncRtn = True
					End If

				End If

				ArcCol = Nothing
				WayCol = Nothing
			Else
				'一致しない場合
				lFlwCol = New Collection
				'Node点に繋がるアークを検出
				For lLoop = 0 To UBound(ptHeadArc) - 1
					If lLoop <> pArc Then       '既に通過したアークを除外
						If isXYEqualTolerance(pLayer, tmpPoint.dX, ptPointArc(ptHeadArc(lLoop).lPosition).dX, tmpPoint.dY, ptPointArc(ptHeadArc(lLoop).lPosition).dY) = True Then     'アークの方向が合っている場合
							lFlwCol.Add(lLoop)
						Else        'アークの方向が逆になっている場合
							If isXYEqualTolerance(pLayer, tmpPoint.dX, ptPointArc(ptHeadArc(lLoop).lPosition + ptHeadArc(lLoop).lRecCnt - 1).dX, tmpPoint.dY, ptPointArc(ptHeadArc(lLoop).lPosition + ptHeadArc(lLoop).lRecCnt - 1).dY) = True Then
								lFlwCol.Add(lLoop)
							Else
							End If
						End If
					End If
				Next lLoop

				'再帰設定
				Dim lTotal As Long = lFlwCol.Count()
				For lLoop = 1 To lTotal
					strKey = lFlwCol.Item(lLoop)
					If ptHeadArc(lFlwCol.Item(lLoop)).lID = 6 Then
						If fncIsValidColKey(WayCol, strKey) Then
							strKey &= "r"
						End If
					End If

					'Wayコレクションに無ければ追加
					If Not (fncIsValidColKey(WayCol, strKey)) Then
						' Copies keep sibling branches independent, as in DoByBunch; a single
						' candidate extends the passed collections in place.
						If lTotal > 1 Then     '分岐ルートが複数の場合、新たにコレクションを作成する。

							Dim ArcCol1 As Collection
							ArcCol1 = New Collection()
							For lCol = 1 To ArcCol.Count
								ArcCol1.Add(ArcCol.Item(lCol))
							Next

							Dim WayCol1 As Collection
							WayCol1 = New Collection()
							For lWayCol = 1 To WayCol.Count
								WayCol1.Add(WayCol.Item(lWayCol), WayCol.Item(lWayCol))
							Next

							fncRtn = fncSortArcMakePlg(pSt, tmpPoint, pLayer, lFlwCol.Item(lLoop), ArcCol1, WayCol1, lATotal)
							If fncRtn = True Then
								Exit For
							End If
						Else            '単一ルートの場合、新規コレクション作成せず、渡されたコレクション利用
							'新ルートのアークでコレクションを更新、再帰検出実施 
							fncRtn = fncSortArcMakePlg(pSt, tmpPoint, pLayer, lFlwCol.Item(lLoop), ArcCol, WayCol, lATotal)
							'再帰検出の結果、始点を見つけた＝閉じている場合、終了状況を返して検索を終了 
							If fncRtn = True Then
								Exit For
							End If
						End If
					End If: Next
				lFlwCol = Nothing
			End If
			fncSortArcMakePlg = fncRtn

		Catch ex As Exception
			fncSortArcMakePlg = False
			If gLogDMChk Then Call subMyLogWrite("fncSortArcMakePlg(与えられたアークに接続するアークを検出し、アークが閉じたらポリゴンを作成): " & ex.Message, "システムエラー.txt", True)
		End Try

	End Function
	''' <summary>
	''' Removes consecutive duplicate vertices by exact equality, with no tolerance. It scans from
	''' the end, so removals never shift the indices still to be visited. For example, A,A,B,B
	''' becomes A,B. It needs at least one point, since Point(PointCount - 1) is read first.
	''' </summary>
	Private Sub NormalizePCol(ByVal pCol As IPointCollection)
		Dim lCnt As Long
		Dim dX As Double
		Dim dY As Double

		With pCol
			dX = .Point(.PointCount - 1).X
			dY = .Point(.PointCount - 1).Y
			For lCnt = .PointCount - 2 To 0 Step -1
				' dX and dY always hold the nearest kept vertex above lCnt, so runs of any length
				' collapse to one point.
				If dX = .Point(lCnt).X And dY = .Point(lCnt).Y Then
					pCol.RemovePoints(lCnt, 1)
				Else
					dX = .Point(lCnt).X
					dY = .Point(lCnt).Y
				End If
			Next lCnt

		End With
	End Sub
	''' <summary>
	''' Sorts strKeys(l..r) in place by numeric value using a Hoare-style quicksort, with the middle
	''' element as pivot. For example, {"10","2","7"} over 0..2 becomes {"2","7","10"}, where string
	''' order would put "10" first.
	''' </summary>
	Private Sub SortStrKeys(ByRef strKeys As String(), ByVal l As Long, ByVal r As Long)
		Dim key As Long
		Dim i As Long, j As Long
		key = strKeys((l + r) \ 2)
		i = l
		j = r
		Do
			' Every element in the range must convert with CLng, so keys carrying the "r" suffix
			' raise here.
			Do While (CLng(strKeys(i)) < key)
				i = i + 1
			Loop
			Do While (key < CLng(strKeys(j)))
				j = j - 1
			Loop
			' When the indices meet, elements l..i-1 are no greater than key and elements j+1..r
			' are no less.
			If (i >= j) Then
				Exit Do
			End If
			Dim temp = strKeys(i)
			strKeys(i) = strKeys(j)
			strKeys(j) = temp
			i = i + 1
			j = j - 1
		Loop
		' A side is sorted further only when it holds at least two elements.
		If (l < i - 1) Then
			SortStrKeys(strKeys, l, i - 1)
		End If
		If (r > j + 1) Then
			SortStrKeys(strKeys, j + 1, r)
		End If
	End Sub

End Module
