' Rebuilds arc and polygon geometry in an ArcMap edit session from the module's shared point
' arrays. fncMakeSinglePlg and fncMakePluralPlg each look up the polygon layer paired with an arc
' layer in the Zuyou master table. They make that layer the editor's target under the
' feature-creation task, then walk the ptHeadArc records that are not lead-in lines (lID 6),
' handing each arc's first point to fncSortArcMakePlg or DoByBunch. fncChgPrgToArc moves the
' vertices of each polyline in an arc layer from old polygon coordinates in ptPointPgnOrg to new
' ones, matching points through fncPointEqChk. In the three Boolean functions, True is returned
' from the exception handler, and in fncChgPrgToArc also when the arc layer has no features.
Option Compare Text

Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Collections.Generic

Partial Module basArcCommon

    ''' <summary>
    ''' 指定ポイントの位置に対照アークの始点・終点を修正する
    ''' </summary>
    ''' <param name="pOrgCnt">変更前座標（対照アーク）のポリゴン配列インデックス nth</param>
    Public Function fncChgPrgToArc(ByVal sFeatureName As String, ByVal pOrgCnt As Long, _
                                   ByVal pHeadW As tHeadRec, ByVal pPointW() As tPoint) As Boolean

        ' Works on the arc layer paired with the zone layer sFeatureName. pOrgCnt picks the
        ' polygon in ptHeadPgnOrg whose old points start at lPosition and number lRecCnt. pPointW
        ' must hold that polygon's new points at the same offsets 0 to lRecCnt-1, because a match
        ' against old point i takes pPointW(i).
        Dim pFeature As IFeature
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureSelection As IFeatureSelection
        Dim pPointTY As IPoint
        Dim pPointCol As IPointCollection
        Dim pPointColTmp As IPointCollection
        Dim pQf As IQueryFilter
        Dim pSelSet As ISelectionSet
        Dim pPoint1 As IPoint
        Dim pPoint2 As IPoint
        Dim i As Long
        Dim SQL As String
        Dim strTmp(0) As String
        Dim strTable(,) As String
        Dim sArcLayerName As String = ""
        '延長線の処理フラグ（全てチェック済なら終了）
        Dim bFlg As Boolean
        '処理済フラグ（i番目の座標値を修正済なら真に設定）
        Dim bFlgArc() As Boolean
        Dim bFlgPgn() As Boolean
        Dim bFlgAry2() As Boolean
        Dim wShape As esriGeometryType
        Dim j As Long

        Try
            Using toUseComReleaser As New ComReleaser

                '通常処理
                'ゾーンレイヤーからアークレイヤー名を取得
                strTmp(0) = "アークレイヤー名"
                SQL = " From ZUYOU Where レイヤー名='" & sFeatureName & "'"
                '
                If GetMdb2ListInfo(MASTERMDB, strTmp, SQL, strTable, "") <> 0 Then
                    ' Only the first column of the first returned row is used.
                    sArcLayerName = strTable(0, 0)
                End If

                ' If the Zuyou lookup returns no row, sArcLayerName stays empty.
                pFeatureSelection = fncGetLayerObjct(sArcLayerName)
                pQf = New QueryFilter
                ' An empty where clause selects every feature in the arc layer, so every polyline
                ' of the layer is examined, not just what the user had selected.
                pQf.WhereClause = ""

                pFeatureSelection.SelectFeatures(pQf, esriSelectionResultEnum.esriSelectionResultNew, False)
                pFeatureSelection.SelectionChanged()

                pSelSet = pFeatureSelection.SelectionSet
                ' This path returns True, the same value the exception handler returns.
                If pSelSet.Count < 1 Then
                    MsgBox(EditLayerName & "が選択されていません。", MsgBoxStyle.Exclamation, "コマンド")
                    Return True
                End If

                pFeatureSelection.Clear()
                pFeatureSelection.SelectionChanged()

                pFeatureCursor = Nothing
                pSelSet.Search(Nothing, False, pFeatureCursor)
                ' The releaser frees the cursor when the Using block ends, including when an
                ' exception leaves it.
                toUseComReleaser.ManageLifetime(pFeatureCursor)

                pFeature = pFeatureCursor.NextFeature

                pPointTY = New Point
                pPoint1 = New Point
                pPoint2 = New Point
                ' ReDim takes an upper bound, so each array has lRecCnt+1 slots while the loops
                ' use indices 0 to lRecCnt-1.
                ReDim bFlgArc(ptHeadPgnOrg(pOrgCnt).lRecCnt)
                ReDim bFlgPgn(pHeadW.lRecCnt)
                '全てfalse初期化
                For i = 0 To ptHeadPgnOrg(pOrgCnt).lRecCnt - 1
                    bFlgArc(i) = False
                Next i
                For i = 0 To pHeadW.lRecCnt - 1
                    bFlgPgn(i) = False
                Next i
                Do Until pFeature Is Nothing
                    'ポリラインの場合は次の処理へ
                    wShape = pFeature.Shape.GeometryType
                    ' Features of any other geometry type are skipped and keep their shape.
                    If wShape = esriGeometryType.esriGeometryPolyline Then
                        ReDim bFlgArc(ptHeadPgnOrg(pOrgCnt).lRecCnt) ' each arc may take the points it shares with the arcs before it
                        pPointCol = pFeature.Shape
                        ReDim bFlgAry2(0 To pPointCol.PointCount)
                        '全てfalse初期化
                        For j = 0 To pPointCol.PointCount - 1
                            bFlgAry2(j) = False
                        Next

                        bFlg = False
                        pPointColTmp = New Polyline
                        ' Vertices are matched in order. For vertex j the first unused old point i
                        ' within tolerance is taken and pPointW(i) is appended, so the new
                        ' polyline keeps the arc's vertex order. For example, an arc whose
                        ' vertices lie on old points 3, 4 and 5 becomes pPointW(3), pPointW(4),
                        ' pPointW(5).
                        For j = 0 To pPointCol.PointCount - 1
                            '全てポイントをチェックする
                            bFlg = True
                            For i = 0 To ptHeadPgnOrg(pOrgCnt).lRecCnt - 1
                                '全てチェック済ならループを抜ける
                                If bFlgArc(i) = False Then
                                    bFlg = False
                                    Exit For
                                End If
                            Next i

                            ' Once every old point of the polygon is used up, matching stops; any
                            ' vertex still unmatched then makes the check below reject the arc.
                            If bFlg = True Then Exit For

                            For i = 0 To ptHeadPgnOrg(pOrgCnt).lRecCnt - 1
                                If bFlgArc(i) = False Then
                                    pPoint1.X = ptPointPgnOrg(ptHeadPgnOrg(pOrgCnt).lPosition + i).dX
                                    pPoint1.Y = ptPointPgnOrg(ptHeadPgnOrg(pOrgCnt).lPosition + i).dY
                                    pPoint2.X = pPointCol.Point(j).X
                                    pPoint2.Y = pPointCol.Point(j).Y

                                    ' A used old point cannot match a later vertex of the same
                                    ' arc, so two vertices at one spot need two old points there.
                                    If fncPointEqChk(pPoint1, pPoint2) Then
                                        bFlgAry2(j) = True
                                        bFlgArc(i) = True
                                        pPointTY.X = pPointW(i).dX
                                        pPointTY.Y = pPointW(i).dY
                                        pPointColTmp.AddPoint(pPointTY)
                                        Exit For
                                    End If
                                End If
                            Next i
                            'ポイントがセットされていなければ抜ける
                            If Not bFlgAry2(j) Then Exit For
                        Next j

                        ' The arc is rewritten only when every one of its vertices found a
                        ' partner; a partly matched arc keeps its old shape.
                        bFlg = True
                        For j = 0 To pPointCol.PointCount - 1
                            If Not bFlgAry2(j) Then
                                '未設定のポイントがある場合
                                bFlg = False
                                Exit For
                            End If
                        Next j

                        '全ポイントが設定されている場合
                        If bFlg = True Then
                            ' The cursor was opened with recycling off, so each fetched feature is
                            ' a separate object whose new shape can be stored directly.
                            pFeature.Shape = pPointColTmp
                            pFeature.Store()
                        End If
                        pPointColTmp = Nothing
                    End If
                    pFeature = pFeatureCursor.NextFeature
                Loop

                fncChgPrgToArc = False
            End Using

            ' After the cursor is released, the map-level selection event is raised as well as the
            ' layer-level one above.
            CType(My.ArcMap.Document.FocusMap, ISelectionEvents).SelectionChanged()
        Catch ex As Exception
            'エラーログ記録
            If gLogDMChk Then
                subMyLogWrite("fncChgPrgToArc(指定ポリゴンの対照アークを修正後のポイントにあわせる) " & _
                              "Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncChgPrgToArc = True
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' 2点目が最初の1点と同一であればTrue
    ''' </summary>
    ''' <remarks></remarks>
    Private Function fncPointEqChk(ByVal piPoint1 As IPoint, ByVal piPoint2 As IPoint) As Boolean

        ' The points are equal when their straight-line distance is below the global gTolerance;
        ' for example, (0,0) and (0.003,0.004) are 0.005 apart and match when gTolerance is 0.01.
        Dim dRet As Double
        Dim dX As Double
        Dim dY As Double

        Try
            dX = piPoint1.X - piPoint2.X
            dY = piPoint1.Y - piPoint2.Y
            dRet = Math.Sqrt((dX * dX) + (dY * dY))
            ' The comparison is strict, e.g. with gTolerance 0.01 the points (0,0) and
            ' (0.006,0.008) are 0.01 apart and count as different; a gTolerance of zero or less
            ' never matches.
            If dRet < gTolerance Then
                fncPointEqChk = True
            Else
                fncPointEqChk = False
            End If
        Catch ex As Exception
            'エラーログ記録
            fncPointEqChk = True
            If gLogDMChk Then subMyLogWrite("fncPointEqChk(２点が同一ポイントのチェック): " & _
                                            ex.Message, "システムエラー.txt", True)
            Exit Function
        End Try
    End Function

    ''' <summary>複数のポリゴンを定義する</summary>
    ''' <param name="pFeatureName">操作するレイヤー名</param>
    ''' <remarks></remarks>
    Private Function fncMakePluralPlg(ByVal pFeatureName As String) As Boolean

        ' Runs the batch build: every non-lead-in arc is handed to DoByBunch in turn. The shared
        ' IsError/IsWarning flags and ErrorMsg/WarningMsg lists are reset before the loop and
        ' reported once after it.
        Dim pPoint As tPoint
        Dim pArcCol As Collection
        Dim i As Long
        Dim lngLeadInCnt As Long
        Dim pFeatLayer As IFeatureLayer
        Dim pEditor As IEditor
        Dim pEditLayer As IEditLayers
        Dim pID As New UID
        Dim pLayer As ILayer
        Dim pWayCol As Collection
        Dim pMxDoc As IMxDocument
        Dim strLayers(1) As String
        Dim strTmp(0) As String
        Dim strTable(,) As String
        Dim SQL As String
        Dim strErrMsg As String
        Dim pStepPro As IStepProgressor

        Try
            '指定レイヤーの取得
            pFeatLayer = fncGetLayerObjct(pFeatureName)
            '活性化されている編集タスクの取得
            pID.Value = "esriEditor.Editor"
            ' The editor extension is located by its ProgID.
            pEditor = gApp.FindExtensionByCLSID(pID)
            For i = 0 To pEditor.TaskCount - 1
                ' Under Option Compare Text the = comparison ignores case. If no task has this
                ' name, the editor's current task is left as it was.
                If UCase(pEditor.Task(i).Name) = "新規フィーチャ作成" Then
                    'ターゲットレイヤ取得
                    pEditor.CurrentTask = pEditor.Task(i)
                    Exit For
                End If
            Next i

            strTmp(0) = "レイヤー名"
            ' This is the reverse lookup: the zone (polygon) layer whose arc layer is
            ' pFeatureName.
            SQL = " From Zuyou Where アークレイヤー名='" & pFeatureName & "'"
            '
            If GetMdb2ListInfo(MASTERMDB, strTmp, SQL, strTable, "") <> 0 Then
                strLayers(0) = strTable(0, 0)
            End If

            '目的レイヤーセット
            pEditLayer = pEditor
            pLayer = fncGetLayerObjct(strLayers(0))
            ' Subtype 0 is set with the layer, so features created by the task go to the polygon
            ' layer.
            pEditLayer.SetCurrentLayer(pLayer, 0)

            'プログレスバーの設定
            gApp.StatusBar.Panes = 7
            gApp.StatusBar.PlayProgressAnimation(True)
            pStepPro = gApp.StatusBar.ProgressBar
            pStepPro.MinRange = 0
            pStepPro.Message = "ポリゴンの境界線を検出しています..."
            ' The maximum equals the last index of the build loop below, so the bar is full on the
            ' last record.
            pStepPro.MaxRange = UBound(ptHeadArc) - 1
            pStepPro.Show()
            pStepPro = Nothing
            createOIDs = New List(Of Integer)

            '複数ポリゴン数取得
            For i = 0 To UBound(ptHeadArc) - 1
                ' Records 0 to UBound-1 are scanned here and in the loops below; the top slot of
                ' ptHeadArc is not read.
                If ptHeadArc(i).lID = 6 Then
                    lngLeadInCnt = lngLeadInCnt + 1
                End If
            Next i
            If lngLeadInCnt > 0 Then
                strErrMsg = "多重ポリゴンが含まれています。一括ポリゴン定義をしますか？"
                If MessageBox.Show(strErrMsg, "一括ポリゴン定義", MessageBoxButtons.OKCancel, _
                                   MessageBoxIcon.Warning) = DialogResult.Cancel Then
                    ' A cancel returns False, the same value as a completed run.
                    gApp.StatusBar.ProgressBar.Hide()
                    gApp.StatusBar.PlayProgressAnimation(False)
                    fncMakePluralPlg = False
                    Exit Function
                End If
            End If
            ' MakeAllPolygon is True only while the batch runs; both exits after this point set it
            ' back to False.
            MakeAllPolygon = True
            IsError = False
            IsWarning = False
            ErrorMsg = New List(Of String)
            WarningMsg = New List(Of String)
            For i = 0 To UBound(ptHeadArc) - 1
                gApp.StatusBar.ProgressBar.Position = i

                If ptHeadArc(i).lID <> 6 Then

                    ' The arc's first vertex is passed in both point arguments, together with the
                    ' record index i and new empty collections, so nothing carries over from the
                    ' previous arc.
                    pPoint.dX = ptPointArc(ptHeadArc(i).lPosition).dX
                    pPoint.dY = ptPointArc(ptHeadArc(i).lPosition).dY
                    pArcCol = New Collection
                    pWayCol = New Collection

                    DoByBunch(pPoint, pPoint, pFeatLayer, i, pArcCol, pWayCol)

                    pArcCol = Nothing
                    pWayCol = Nothing
                End If
            Next i
            ' Errors take precedence: when any error was recorded, the warnings are not shown.
            If IsError Then
                MessageBox.Show("エラーが一つ以上発生しました。" + vbCrLf + _
                    String.Join(vbCrLf, ErrorMsg.ToArray), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf IsWarning Then
                MessageBox.Show(String.Join(vbCrLf, WarningMsg.ToArray), "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            gApp.StatusBar.ProgressBar.Hide()
            gApp.StatusBar.PlayProgressAnimation(False)
            pMxDoc = My.ArcMap.Document
            ' The geography phase of the whole view is redrawn, since no envelope is given.
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)

            fncMakePluralPlg = False
            MakeAllPolygon = False
            Exit Function
        Catch ex As System.Exception
            If gLogDMChk Then
                subMyLogWrite("fncMakePluralPlg(一括ポリゴン定義メイン処理) " & _
                                "Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncMakePluralPlg = True
            MakeAllPolygon = False
            Exit Function
        End Try
    End Function

    Private Function fncMakeSinglePlg(ByVal pFeatureName As String) As Boolean

        ' Builds one polygon. It first checks that every lead-in line (lID 6) starts on the start
        ' or end point of some boundary arc. It then tries each boundary arc, in ptHeadArc order,
        ' as the starting arc for fncSortArcMakePlg, stopping at the first one that succeeds.
        Dim pArcCol As Collection
        Dim pPoint As tPoint
        Dim pFeatLayer As IFeatureLayer
        Dim i As Long
        Dim lngLeadInCnt As Long
        Dim pEditLayer As IEditLayers
        Dim pID As New UID
        Dim pLayer As ILayer
        Dim pWayCol As Collection
        Dim pMxDoc As IMxDocument
        Dim strLayers(1) As String
        Dim strTmp(0) As String
        Dim strTable(,) As String
        Dim SQL As String
        Dim j As Integer
        Dim lngArcCnt As Integer
        Dim lngLeadInIdx As Integer
        Dim bFlg As Boolean
        Dim bMakeFlg As Boolean
        Dim pEditor As IEditor

        Try
            '指定レイヤーの取得
            pFeatLayer = fncGetLayerObjct(pFeatureName)
            pMxDoc = My.ArcMap.Document
            For i = 0 To UBound(ptHeadArc) - 1
                If ptHeadArc(i).lID = 6 Then
                    lngLeadInCnt = lngLeadInCnt + 1
                End If
            Next i
            '活性化されている編集タスクの取得
            pID.Value = "esriEditor.Editor"
            pEditor = gApp.FindExtensionByCLSID(pID)
            For i = 0 To pEditor.TaskCount - 1
                If UCase(pEditor.Task(i).Name) = "新規フィーチャ作成" Then
                    'ターゲットレイヤ取得
                    pEditor.CurrentTask = pEditor.Task(i)
                    Exit For
                End If
            Next i

            strTmp(0) = "レイヤー名"
            SQL = " From Zuyou Where アークレイヤー名='" & pFeatureName & "'"
            '
            If GetMdb2ListInfo(MASTERMDB, strTmp, SQL, strTable, "") <> 0 Then
                strLayers(0) = strTable(0, 0)
            End If

            '目的レイヤーセット
            pEditLayer = pEditor
            pLayer = fncGetLayerObjct(strLayers(0))
            ' With no polygon layer the function stops here after a message and log entry,
            ' returning False rather than True.
            If pLayer Is Nothing Then
                MessageBox.Show("生成するポリゴン レイヤーがありません。[" & strLayers(0) & "]", _
                                "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If gLogDMChk Then subMyLogWrite("生成するポリゴン レイヤーがありません。[" & _
                    strLayers(0) & "]", "システムエラー.txt", True)
                fncMakeSinglePlg = False
                Exit Function
            End If
            pEditLayer.SetCurrentLayer(pLayer, 0)

            'ポリゴンの始点終点座標を取得
            Dim arcSPnt(ptHeadArc.Length) As tPoint    '総ポリゴンの始点座標(外部管理用)
            Dim arcEPnt(ptHeadArc.Length) As tPoint    '総ポリゴンの終点座標(外部管理用)
            Dim leadInSPnt(ptHeadArc.Length) As tPoint '外部用ライン始点座標
            lngArcCnt = 0
            lngLeadInIdx = 0
            For i = 0 To UBound(ptHeadArc) - 1
                ' Records with lID 6 go into leadInSPnt and are never used as polygon boundaries or
                ' as starting arcs.
                If ptHeadArc(i).lID <> 6 Then
                    arcSPnt(lngArcCnt).dX = ptPointArc(ptHeadArc(i).lPosition).dX
                    arcSPnt(lngArcCnt).dY = ptPointArc(ptHeadArc(i).lPosition).dY
                    ' The end point is the arc's last point, lPosition+lRecCnt-1; for example,
                    ' lPosition 10 with lRecCnt 4 covers points 10 to 13, so the end is point 13.
                    arcEPnt(lngArcCnt).dX = ptPointArc((ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt) - 1).dX
                    arcEPnt(lngArcCnt).dY = ptPointArc((ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt) - 1).dY
                    lngArcCnt = lngArcCnt + 1
                Else
                    leadInSPnt(lngLeadInIdx).dX = ptPointArc(ptHeadArc(i).lPosition).dX
                    leadInSPnt(lngLeadInIdx).dY = ptPointArc(ptHeadArc(i).lPosition).dY
                    lngLeadInIdx = lngLeadInIdx + 1
                End If
            Next i
            ' A lead-in whose start touches neither end of any boundary arc aborts the whole build
            ' before any polygon is attempted.
            For i = 0 To lngLeadInIdx
                bFlg = False
                For j = 0 To lngArcCnt
                    '引き込み線終端が始点or終点と接続している
                    If isXYEqualTolerance(pLayer, leadInSPnt(i).dX, arcSPnt(j).dX, _
                                                leadInSPnt(i).dY, arcSPnt(j).dY) Then
                        bFlg = True
                        Exit For
                    ElseIf isXYEqualTolerance(pLayer, leadInSPnt(i).dX, arcEPnt(j).dX, _
                                                    leadInSPnt(i).dY, arcEPnt(j).dY) Then
                        bFlg = True
                        Exit For
                    End If
                Next j
                If Not bFlg Then
                    MessageBox.Show("引き込み線の接続位置が始点または終点と接続されていません。", _
                        "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    If gLogDMChk Then subMyLogWrite( _
                       "引き込み線の接続位置が始点または終点と接続されていません。", "システムエラー.txt", True)
                    fncMakeSinglePlg = False

                    Exit Function
                End If
            Next i
            createOIDs = New List(Of Integer)
            For i = 0 To UBound(ptHeadArc) - 1
                If ptHeadArc(i).lID <> 6 Then

                    pPoint.dX = ptPointArc(ptHeadArc(i).lPosition).dX
                    pPoint.dY = ptPointArc(ptHeadArc(i).lPosition).dY
                    pArcCol = New Collection
                    pWayCol = New Collection
                    ' The last argument is the upper bound of ptHeadArc plus the number of lead-in
                    ' records.
                    bMakeFlg = fncSortArcMakePlg(pPoint, pPoint, pFeatLayer, i, pArcCol, pWayCol, UBound(ptHeadArc) + lngLeadInCnt)
                    ' The first arc that yields a polygon ends the search; after a failure the
                    ' collections are dropped and the next arc is tried with new ones.
                    If bMakeFlg Then
                        Exit For
                    Else
                        pArcCol = Nothing
                        pWayCol = Nothing
                    End If
                End If
            Next i
            If bMakeFlg Then
                '複数の閉じたポリゴンがあれば一度に生成するとリバークセンサスのエラー処理がうまくいかない
                pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            Else
                ' CheckPolygonFlg chooses between the connection message and the general failure
                ' message.
                If Not CheckPolygonFlg Then
                    MessageBox.Show("選択されたアークの始点終点が接続されていないか、引き込み線が設定されていません。", _
                        "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    If gLogDMChk Then subMyLogWrite( _
                       "選択されたアークの始点終点が接続されていないか、引き込み線が設定されていません。", "システムエラー.txt", True)
                Else
                    MessageBox.Show("ポリゴンの作成ができませんでした。", _
                        "ポリゴン作成", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

            ' False is returned whether or not a polygon was made, so the messages above are the
            ' only sign of failure.
            fncMakeSinglePlg = False
        Catch ex As System.Exception
            If gLogDMChk Then
                subMyLogWrite("fncMakeSinglePlg(ポリゴン定義メイン処理) " & _
                              "Error: " + ex.Message, "システムエラー.txt", True)
            End If
            fncMakeSinglePlg = True
            Exit Function
        End Try
    End Function
End Module
