' Turns arc and polygon records held in module arrays into polygon features, converts second-mesh
' local coordinates to longitude and latitude, and reads master, layer-management and map-sheet
' tables into string grids. fncPgnWrite walks ptHeadPgn and gathers each polygon's arcs through
' ptDictionaryOfPolygonAndArcNo, ptHeadArc and ptPointArc. It converts every vertex with
' fnc2MeshToGps and writes all polygons through one insert cursor. The table readers go through
' GetGDB2ListInfo, which returns a row count and fills a two-dimensional string array; the readers
' then copy the first matching row into fixed-width grids. Option Compare Text makes plain =
' comparisons case-insensitive, so arc IDs match without regard to case. Errors are logged through
' subMyLogWrite only when gLogDMChk is set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Partial Module basArcCommon

	'DataAccesMODULE
	'あらかじめMDB名は決定されている

    Private Function fncPgnWrite(ByVal psMeshCd As String, ByVal psShpName As String, ByVal psAtrFileN As String) As Integer
        ' Builds one polygon per visited entry of ptHeadPgn and inserts it into the layer named
        ' psShpName. Returns 0 when the loop finishes, 2 when no layer has that name and 3 when
        ' the layer is not polygon-typed. Every runtime error jumps to L1, which uses the flags
        ' below to choose between a retry without attributes and skipping the polygon.
        On Error GoTo L1
        Dim lPgnNo As Long
        ' bInsertChk marks that the attributed insert is running, bInsertBack requests the
        ' shape-only retry, and bInsertChk2 marks the current polygon as failed. All three are
        ' reset at the top of each polygon.
        Dim bInsertChk, bInsertErr, bInsertBack, bInsertChk2 As Boolean
        Dim dStaX, dStaY As Double
        Dim pFeatureBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
        Dim pShapeOnlyBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer

        Dim pFeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatLayer As ESRI.ArcGIS.Carto.IGeoFeatureLayer
        Dim pFeatCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor

        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset

        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim pSpRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim lRemovedPointCount As Long

        Dim ptPolygon As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pTopOP As ESRI.ArcGIS.Geometry.ITopologicalOperator
        Dim pPolygon As ESRI.ArcGIS.Geometry.IPolygon

        Dim pComReleaser As New ComReleaser

        Dim StartToEnd As Boolean

        Dim lPointCntBefore, lPointCntAfter As Long

        Using pComReleaser
            fncPgnWrite = 0

            pFeatLayer = fncGetLayerObjct(psShpName)
            If pFeatLayer Is Nothing = True Then
                If gLogDMChk Then Call subMyLogWrite(psShpName & "レイヤーがありません。", "インポートエラー.txt", True)
                Return 2
            End If

            If pFeatLayer.FeatureClass.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                If gLogDMChk = True Then Call subMyLogWrite(psShpName & "レイヤーはポリゴンではありません。", "インポートエラー.txt", True)
                Return 3
            End If

            pFeatClass = pFeatLayer.FeatureClass

            pPoint = New ESRI.ArcGIS.Geometry.Point
            pComReleaser.ManageLifetime(pPoint)

            ' Both feature buffers are reused for every polygon through this one cursor, so a
            ' value set on a buffer stays on that object until a later polygon overwrites it.
            pFeatCursor = pFeatClass.Insert(True) 'レコードセット取得

            pComReleaser.ManageLifetime(pFeatCursor)

            pFeatureBuffer = pFeatClass.CreateFeatureBuffer
            pComReleaser.ManageLifetime(pFeatureBuffer)
            pShapeOnlyBuffer = pFeatClass.CreateFeatureBuffer
            pComReleaser.ManageLifetime(pShapeOnlyBuffer)

            pGeoDataset = pFeatClass
            ' Assigned to each assembled polygon before Simplify, which works at the tolerance of
            ' the spatial reference it finds on the geometry.
            pSpRef = pGeoDataset.SpatialReference

            ' Indexes run from 0 to UBound(ptHeadPgn) - 1, so the last element of ptHeadPgn is not
            ' visited.
            For lPgnNo = 0 To UBound(ptHeadPgn) - 1

                bInsertChk = False
                bInsertBack = False
                bInsertChk2 = False

                dStaX = -999
                dStaY = -999

                ' A fresh polygon for each pass; ptPolygon is the same object seen as a point
                ' collection, so the points added below form one ring in arc-list order.
                pPolygon = New ESRI.ArcGIS.Geometry.Polygon
                ptPolygon = pPolygon

                'ptHeadPgn(n)のポリゴン番号(sOrgNum)のポリゴンを構成する線(ptDictionaryOfPolygonAndArcNo(ptHeadPgn(n).sOrgNum))を取得
                If ptDictionaryOfPolygonAndArcNo.ContainsKey(ptHeadPgn(lPgnNo).sOrgNum) Then
                    ' An arc ID prefixed with "-" is walked end to start. For example, "-12" adds
                    ' the points of arc 12 from its last vertex back to its first.
                    For Each OneOfPolygon In ptDictionaryOfPolygonAndArcNo(ptHeadPgn(lPgnNo).sOrgNum)
                        StartToEnd = True
                        If StrComp(Left(OneOfPolygon, 1), "-", CompareMethod.Text) = 0 Then
                            OneOfPolygon = Mid(OneOfPolygon, 2)
                            StartToEnd = False
                        End If

                        ' PolygonID はアークコレクションの中に存在する
                        ' データがある方向にあわせて、点を取得
                        Dim isArcFound As Boolean
                        isArcFound = False
                        ' An arc's vertices occupy ptPointArc(lPosition) through
                        ' ptPointArc(lPosition + lRecCnt - 1); lPosition 40 with lRecCnt 5 covers
                        ' indexes 40–44. The scan does not stop at a match, so an ID that appears
                        ' twice in ptHeadArc adds its points twice.
                        For i As Long = 0 To UBound(ptHeadArc) - 1
                            If StrComp(ptHeadArc(i).sOrgNum, OneOfPolygon, CompareMethod.Text) = 0 Then
                                isArcFound = True
                                If StartToEnd = False Then
                                    '終点から始点の順に追加する
                                    For j As Long = ptHeadArc(i).lRecCnt - 1 To 0 Step -1
                                        pPoint = fnc2MeshToGps(psMeshCd, ptPointArc(j + ptHeadArc(i).lPosition).dX, ptPointArc(j + ptHeadArc(i).lPosition).dY)
                                        ptPolygon.AddPoint(pPoint)
                                    Next
                                Else
                                    '取得された点の順序を保ったまま、リングに追加する
                                    For j As Long = 0 To ptHeadArc(i).lRecCnt - 1
                                        pPoint = fnc2MeshToGps(psMeshCd, ptPointArc(j + ptHeadArc(i).lPosition).dX, ptPointArc(j + ptHeadArc(i).lPosition).dY)
                                        ptPolygon.AddPoint(pPoint)
                                    Next
                                End If
                            End If
                        Next
                        ' A missing arc does not stop the gathering. The ring is still built from
                        ' the arcs that were found, but bInsertChk2 keeps it from being inserted.
                        If isArcFound = False Then
                            bInsertChk2 = True
                            ptHeadPgn(lPgnNo).errFlag = True
                            If gLogDMChk Then Call subMyLogWrite("ポリゴンを構成するアーク[" & OneOfPolygon & "]がみつかりません。", "インポートエラー.txt", True)
                        End If
                    Next

                    ' An empty ring skips simplification, insertion and the later failure log; the
                    ' next pass replaces ptPolygon with a new polygon.
                    If ptPolygon.PointCount = 0 Then
                        If gLogDMChk = True Then Call subMyLogWrite(psMeshCd & " : " & psShpName & " ポリゴン " & ptHeadPgn(lPgnNo).sOrgNum & " を読込めませんでした", "インポートエラー.txt", True)
                        Continue For
                    End If

                    ' When the ring does not close on its first point, one extra arc from the same
                    ' list is appended. It is the first non-closed arc whose start or end lies on
                    ' the current last point, and it is walked so that it continues from that
                    ' point.
                    If isSamePosition(ptPolygon.Point(ptPolygon.PointCount - 1), ptPolygon.Point(0)) = False Then
                        Dim nStartPointNo As Integer
                        Dim nEndPointNo As Integer
                        Dim pArcStartPoint As ESRI.ArcGIS.Geometry.IPoint
                        Dim pArcEndPoint As ESRI.ArcGIS.Geometry.IPoint
                        Dim EndToStartPartB As Boolean
                        Dim ArcNo As String
                        For Each OneOfPolygon In ptDictionaryOfPolygonAndArcNo(ptHeadPgn(lPgnNo).sOrgNum)
                            ArcNo = OneOfPolygon
                            If Left(ArcNo, 1) = "-" Then ArcNo = Mid(ArcNo, 2)
                            nStartPointNo = -1
                            nEndPointNo = -1
                            ' If ArcNo is not in ptHeadArc, ptArcEnds stays empty and the indexing
                            ' below raises an error. L1 turns that error into bInsertChk2 for this
                            ' polygon.
                            Dim ptArcEnds As New List(Of tPoint)
                            For i As Long = 0 To ptHeadArc.Length - 1
                                If ptHeadArc(i).sOrgNum = ArcNo Then
                                    nStartPointNo = ptHeadArc(i).lPosition
                                    ' getEndIndex(i) supplies the ptPointArc index of the arc's
                                    ' last vertex; lPosition is its first.
                                    nEndPointNo = getEndIndex(i)
                                    ptArcEnds.Add(ptPointArc(nStartPointNo))
                                    ptArcEnds.Add(ptPointArc(nEndPointNo))
                                    Exit For
                                End If
                            Next
                            pArcStartPoint = fnc2MeshToGps(psMeshCd, ptArcEnds(0).dX, ptArcEnds(0).dY)
                            pArcEndPoint = fnc2MeshToGps(psMeshCd, ptArcEnds(1).dX, ptArcEnds(1).dY)
                            ' Closed arcs are passed over, since their start and end coincide and
                            ' would match the same point either way.
                            If isSamePosition(pArcStartPoint, pArcEndPoint) = False Then
                                Dim hit As Boolean
                                hit = False
                                EndToStartPartB = False
                                If isSamePosition(pArcStartPoint, ptPolygon.Point(ptPolygon.PointCount - 1)) Then
                                    hit = True
                                Else
                                    If isSamePosition(pArcEndPoint, ptPolygon.Point(ptPolygon.PointCount - 1)) Then
                                        hit = True
                                        EndToStartPartB = True
                                    End If
                                End If
                                If hit Then
                                    Dim nStartCount As Integer
                                    Dim nEndCount As Integer
                                    Dim nStep As Integer
                                    ' With lPosition 40 and end index 44, a hit on the arc's start
                                    ' walks 40 up to 44 with step 1, and a hit on its end walks 44
                                    ' down to 40 with step -1. The shared vertex is added once
                                    ' more at the joint.
                                    nStartCount = CInt(IIf(EndToStartPartB, nEndPointNo, nStartPointNo))
                                    nEndCount = CInt(IIf(EndToStartPartB, nStartPointNo, nEndPointNo))
                                    nStep = CInt(IIf(EndToStartPartB, -1, 1))
                                    For j As Long = nStartCount To nEndCount Step nStep
                                        pPoint = fnc2MeshToGps(psMeshCd, ptPointArc(j).dX, ptPointArc(j).dY)
                                        ptPolygon.AddPoint(pPoint)
                                    Next
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Simplify can close the ring and drop duplicate or degenerate vertices, so
                    ' the point count is taken on both sides of it.
                    If bInsertChk2 = False Then
                        lPointCntBefore = ptPolygon.PointCount
                        pPolygon = ptPolygon
                        pPolygon.SpatialReference = pSpRef
                        pTopOP = pPolygon
                        pTopOP.Simplify()

                        'ポリゴン抽出前後のポイントの数を比較
                        ptPolygon = pTopOP
                        lPointCntAfter = ptPolygon.PointCount

                        ' lRemovedPointCount only picks the log message for a rejected polygon.
                        ' The size test that follows uses the count before Simplify: a closed
                        ' triangle carries 4 points because its first point is repeated, so it
                        ' passes, while 3 points are rejected.
                        lRemovedPointCount = lPointCntBefore - lPointCntAfter

                        '抽出前ポイント数が3より大きい場合レコード処理を行う
                        If lPointCntBefore > 3 Then 'ポリゴン抽出前ポイント数

                            ' Note that insert buffers may or may not set the default values for a feature
                            ' or object. If the schema is such that the attributes have default domain, it is
                            ' wise to set the default value

                            pFeatureBuffer.Shape = pTopOP
                            ' pShapeOnlyBuffer gets the same simplified shape but no ID, attributes or
                            ' mesh code. It is the fallback row when the first insert fails.
                            pShapeOnlyBuffer.Shape = pTopOP

                            'アークが持っているID属性をポリゴンにセット
                            subSetFeatureID(pFeatureBuffer, ptHeadPgn(lPgnNo).lID)

                            ' Both results land in bInsertErr and neither is tested. Only a raised
                            ' error reaches L1.
                            bInsertErr = fncAtrWrite(pFeatureBuffer, ptHeadPgn(lPgnNo).sOrgNum)
                            bInsertErr = fncMeshCdSet(pFeatureBuffer, psMeshCd)

                            ' Set just before InsertFeature so that L1 can tell a failure inside
                            ' it from any other error. After the failure, Resume Next lands on the
                            ' bInsertBack test and the shape-only row is inserted.
                            bInsertChk = True
                            pFeatCursor.InsertFeature(pFeatureBuffer)
                            If bInsertBack = True Then
                                pFeatCursor.InsertFeature(pShapeOnlyBuffer)
                            End If
                        Else
                            ' Reached only when the ring had 3 or fewer points before Simplify.
                            If gLogDMChk Then
                                If lRemovedPointCount <> 0 Then
                                    Call subMyLogWrite(psMeshCd & " : " & psShpName & " ポリゴン " & ptHeadPgn(lPgnNo).sOrgNum & " を" & "読込めませんでした(simplify後のポイントが不足しています)", "インポートエラー.txt", True)
                                Else
                                    Call subMyLogWrite(psMeshCd & " : " & psShpName & " ポリゴン " & ptHeadPgn(lPgnNo).sOrgNum & " を" & "読込めませんでした(ポイントが不足しています)", "インポートエラー.txt", True)
                                End If
                            End If
                        End If

                    End If

                    'ポリゴンが読み込めなかった場合
                    If bInsertChk2 Then
                        ' Covers an arc that was not found and any error raised while building or
                        ' inserting, including a failed shape-only retry.
                        If gLogDMChk Then Call subMyLogWrite(psMeshCd & " : " & psShpName & " ポリゴン " & ptHeadPgn(lPgnNo).sOrgNum & " を" & "読込めませんでした", "インポートエラー.txt", True)
                    End If

                    'ポイント配列クリア
                    ptPolygon = Nothing


                End If
            Next

        End Using

        ' The normal exit; Exit Function keeps control from falling into L1.
        On Error GoTo 0
        Exit Function

' Reached by a runtime error. If the attributed insert has just failed (bInsertChk set), Resume
' Next lands on the check after it and inserts pShapeOnlyBuffer, which carries only the shape. Any
' other error marks the current polygon as unreadable through bInsertChk2.
L1:
        '1回目のインサートエラーの時、アトリビュートを持たないフィーチャをインサートする
        If bInsertChk = True Then
            bInsertBack = True
            bInsertChk = False

            If gLogDMChk Then Call subMyLogWrite(psMeshCd & " : " & psShpName & " ポリゴン " & ptHeadPgn(lPgnNo).sOrgNum & " 1回目インサートエラー 属性なしでリトライします", "インポートエラー.txt", True)
        Else
            ' A failure of the shape-only retry also lands here, because bInsertChk was already
            ' cleared when the first insert failed.
            bInsertChk2 = True
        End If

        ' Resume Next continues after the failing statement, so the remaining steps for the
        ' polygon still run, now with the flag set.
        Resume Next

    End Function


    ''' <summary>
    ''' Converts a point given in second-mesh local units into longitude (dRetX) and latitude
    ''' (dRetY) in degrees, returned through the ByRef arguments. Uses the same arithmetic as
    ''' fnc2MeshToGps.
    ''' </summary>
    Public Sub sub2MeshToGps(ByVal pMesh As String, ByVal px As Double, ByVal py As Double, ByRef dRetX As Double, ByRef dRetY As Double)
        Try
            Dim dMeshX As Double
            Dim dMeshY As Double
            Dim dSubY As Double
            Dim dSubX As Double

            ' Characters 1–2 give latitude times 1.5, characters 3–4 give longitude minus 100,
            ' character 5 gives the row and the last character gives the column of a cell 0.125°
            ' wide and 1/12° high.
            dMeshX = CDbl(Mid(pMesh, 3, 2))
            dMeshY = CDbl(Left(pMesh, 2))
            dSubX = CDbl(Right(pMesh, 1))
            dSubY = CDbl(Mid(pMesh, 5, 1))

            ' px and py of 10000 span one full cell. For mesh "533946" with px and py of 5000: X =
            ' 100 + 39 + 6 × 0.125 + 0.0625 = 139.8125, and Y = (53 + 4 × 0.125) × 2/3 + 0.0625 ×
            ' 2/3 ≈ 35.7083.
            dRetX = 100 + dMeshX + dSubX * 0.125 + px * 0.125 / 10000
            dRetY = (dMeshY + dSubY * 0.125) * 2 / 3 + py * 0.125 / 10000 * 2 / 3

        Catch ex As Exception
            ' On a bad mesh code the error is logged and dRetX, dRetY keep the values the caller
            ' passed in.
            If (gLogDMChk) Then
                subMyLogWrite("sub2MeshToGps(２次メッシュ座標から緯度・経度を算出) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the names of the entries matching psPathPattern, followed by one "" slot. psPathPattern is joined
    ''' directly to each name for GetAttr, so a folder pattern needs its trailing separator.
    ''' iiDirAttr 1 keeps folders only; 2 or any other value lists ordinary files.
    ''' </summary>
    Public Function fncDirChk(ByVal psPathPattern As String, ByVal iiDirAttr As Integer)
        Dim Dr As String
        Dim DirCnt As Long
        Dim sDirArray() As String
        Dim nDirAttr As Integer '検索ディレクトリの検索属性

        'select case の調査ディレクトリ属性を整数に 
        Select Case iiDirAttr
            Case 1 'ディレクトリのみ

                nDirAttr = FileAttribute.Directory '16
            Case 2 '全ファイル

                nDirAttr = FileAttribute.Normal '0
        End Select

        ' The first pass only counts qualifying names so that the array can be sized before it is
        ' filled.
        Dr = Dir(psPathPattern, nDirAttr)   ' Retrieve the first entry.

        Do While Dr <> ""   ' Start the loop.
            If StrComp(Dr, ".", CompareMethod.Text) <> 0 And _
               StrComp(Dr, "..", CompareMethod.Text) <> 0 Then    ' カレントディレクトリと親ディレクトリを除く
                ' nDirAttr is 0 when iiDirAttr is 2 or any value other than 1, so every name
                ' except "." and ".." is counted.
                If nDirAttr <> 0 Then    ' テスト属性
                    ' Dir with the Directory attribute also returns files. Only the Directory bit
                    ' is tested, so a folder that is also read-only or archive is kept.
                    If (GetAttr(psPathPattern & Dr) And nDirAttr) = nDirAttr Then    ' 属性に一致
                        DirCnt = DirCnt + 1

                    End If
                Else
                    DirCnt = DirCnt + 1
                End If
            End If
            Dr = Dir()    'Dir Function
        Loop

        ' The array gets DirCnt + 1 slots; the extra last slot ends up holding the "" that stops
        ' the second loop.
        ReDim sDirArray(CInt(DirCnt))

        ' Dir keeps its search state between calls, so the second pass restarts it with the same
        ' pattern. A rejected name is not kept: the next Dir() result overwrites it in the same
        ' slot.
        sDirArray(0) = Dir(psPathPattern, nDirAttr)
        DirCnt = 0
        Do While sDirArray(DirCnt) <> ""   ' Start the loop.
            If StrComp(sDirArray(DirCnt), ".", CompareMethod.Text) <> 0 And _
           StrComp(sDirArray(DirCnt), "..", CompareMethod.Text) <> 0 Then    ' カレントディレクトリと親ディレクトリを除く
                If nDirAttr <> 0 Then    ' テスト属性
                    If (GetAttr(psPathPattern & sDirArray(DirCnt)) And nDirAttr) = nDirAttr Then    ' 属性に一致
                        DirCnt = DirCnt + 1

                    End If
                Else
                    DirCnt = DirCnt + 1
                End If
            End If
            ' Example: with one folder d among files a and b under the folder filter, the count is
            ' 1 and the array has 2 slots. Slot 0 is overwritten until it holds d; slot 1 then
            ' takes a and b in turn and finally "".
            sDirArray(DirCnt) = Dir()    'Dir Function
        Loop


        ' The function has no declared return type, so under Option Strict Off the String array is
        ' returned as Object.
        fncDirChk = sDirArray

    End Function

    ''' <summary>
    ''' Sets the Arrow_Id field of a polyline feature from the direction of its last segment.
    ''' Returns True when the field is absent or an error occurs, and False otherwise, including for
    ''' non-polyline shapes, which are left unchanged. The value is only set on pFeature; nothing is
    ''' stored here.
    ''' </summary>
    Private Function fncArrowSet(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature) As Boolean
    'ArrowId属性があればセット
    On Error GoTo L0

    Dim lArrowField As Long
    Dim pPointColl As ESRI.ArcGIS.Geometry.IPointCollection

        lArrowField = pFeature.Fields.FindField("Arrow_Id")
        If lArrowField = -1 Then
            Return True
        End If

        Select Case pFeature.Shape.GeometryType
            Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                pPointColl = pFeature.Shape
                ' Compares the last vertex with the one before it. Last two points (10,5) then
                ' (12,5) give ">", and (12,5) then (10,5) give "<".
                If pPointColl.Point(pPointColl.PointCount - 1).X > pPointColl.Point(pPointColl.PointCount - 2).X Then
                    pFeature.Value(lArrowField) = ">"
                ElseIf pPointColl.Point(pPointColl.PointCount - 1).X < pPointColl.Point(pPointColl.PointCount - 2).X Then
                    pFeature.Value(lArrowField) = "<"
                Else
                    ' For a vertical last segment the rule flips: (3,1) then (3,4) gives "<", and
                    ' (3,4) then (3,1) gives ">".
                    If pPointColl.Point(pPointColl.PointCount - 1).Y > pPointColl.Point(pPointColl.PointCount - 2).Y Then
                        pFeature.Value(lArrowField) = "<"
                    Else
                        pFeature.Value(lArrowField) = ">"
                    End If

                End If
        End Select

        Return False
L0:
        ' Reached through On Error, for example on a polyline with fewer than two points, where
        ' index PointCount - 2 is out of range.
        Return True

    End Function

    ''' <summary>
    ''' Same conversion as sub2MeshToGps, but it returns a new Point with no spatial reference. A
    ''' mesh code that cannot be parsed returns Nothing. fncPgnWrite calls this for every vertex it
    ''' adds.
    ''' </summary>
    Public Function fnc2MeshToGps(ByVal pMesh As String, ByVal px As Double, py As Double) As ESRI.ArcGIS.Geometry.IPoint
        On Error GoTo L0
        Dim dMeshX As Double
        Dim dMeshY As Double
        Dim dSubY As Double
        Dim dSubX As Double

        dMeshX = CDbl(Mid(pMesh, 3, 2))
        dMeshY = CDbl(Left(pMesh, 2))
        dSubX = CDbl(Right(pMesh, 1))
        dSubY = CDbl(Mid(pMesh, 5, 1))

        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint

        pPoint = New ESRI.ArcGIS.Geometry.Point
        pPoint.X = 100 + dMeshX + dSubX * 0.125 + px * 0.125 / 10000
        pPoint.Y = (dMeshY + dSubY * 0.125) * 2 / 3 + py * 0.125 / 10000 * 2 / 3

        Return pPoint
L0:
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills GetResultList with a Name and LCode row for each feature class that fncGetFCNames
    ''' lists, looked up in レイヤマスター of MASTERMDB. Returns False only when an exception occurs,
    ''' leaving GetResultList as the caller passed it.
    ''' </summary>
    Public Function GetKasenMapLayers(ByRef GetResultList(,) As String) As Boolean
        Dim sFC As ArrayList = fncGetFCNames()
        Dim i As Integer
        Dim j As Integer
        ' TempList has sFC.Count + 1 rows, so the last row is never filled. Row i matches sFC item
        ' i.
        Dim TempList(sFC.Count, 1) As String
        Dim ptFields() As String
        Dim ptGetList(,) As String
        Dim SQLText As String

        Try
            For i = 0 To sFC.Count - 1
                ReDim ptFields(1)
                ptFields(0) = "Name"
                ptFields(1) = "LCode"
                ptGetList = Nothing
                ' Single quotes in the class name are doubled, so a name containing an apostrophe
                ' stays inside the SQL literal.
                SQLText = " From レイヤマスター" & " Where FeatureClassName =" & "'" & Replace(CStr(sFC.Item(i)), "'", "''") & "'"

                ' Only the first returned row is copied. A class with no master record leaves its
                ' row as Nothing.
                If GetMdb2ListInfo(MASTERMDB, ptFields, SQLText, ptGetList, "") <> 0 Then
                    For j = 0 To 1
                        TempList(i, j) = ptGetList(0, j)
                    Next
                End If
            Next
            ' Left Nothing when no map layer has a master record, so EditStart can say there is no target layer.
            If TempList.Cast(Of String)().Any(Function(s) s IsNot Nothing) Then GetResultList = TempList
        Catch ex As Exception
            Return False

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Row i of KanriData holds the first LAYERKANRI record whose 図式分類コード equals BunruiCode(i). A
    ''' code with no match leaves its row Nothing. The copy reads 13 columns, so a table with fewer
    ''' fields raises an error and the method returns False.
    ''' </summary>
    Public Function GetLayerKanriData(ByVal BunruiCode() As String, ByRef KanriData(,) As String) As Boolean
        Try
            Dim Ret As Integer
            Dim i As Integer
            '一旦バッファの2次配列を13列に設定
            ReDim KanriData(BunruiCode.Length - 1, 12)
            Dim sSQL As String
            '分類コード数ループ
            Dim ptGetList(,) As String
            For i = 0 To BunruiCode.Length - 1
                ptGetList = Nothing
                'sSQL変数に"  図式分類コード= '"以下の文字列を格納
                sSQL = "  図式分類コード= '" + Replace(BunruiCode(i), "'", "''") + "'"
                ' GetGDB2ListInfo returns 0 both for no match and for its own caught errors, so
                ' either case leaves row i empty.
                Ret = GetGDB2ListInfo(GDBNAME, "LAYERKANRI", sSQL, ptGetList)
                If Ret > 0 Then
                    For k As Integer = 0 To 12
                        KanriData(i, k) = ptGetList(0, k)

                    Next

                End If

            Next
            Return True
        Catch ex As Exception

            If gLogDMChk Then Call subMyLogWrite("GetLayerKanriData(レイヤーkanriファイル): " & ex.Message, "システムエラー.txt", True)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Reads every LAYERKANRI record, because the filter is empty, into a grid with one row per
    ''' record and 13 columns.
    ''' </summary>
    Public Function GetLayerKanriData(ByRef KanriData(,) As String) As Boolean
        Dim retCount As Integer
        Dim ptGetList(,) As String
        Try
            Dim LayerList As New List(Of String)


            ptGetList = Nothing

            retCount = GetGDB2ListInfo(GDBNAME, "LAYERKANRI", "", ptGetList)

            ' A count of 0 gives an upper bound of -1, a zero-row grid, and the method still
            ' returns True. A read error inside GetGDB2ListInfo looks the same.
            ReDim KanriData(retCount - 1, 12)

            For i = 0 To retCount - 1

                For j = 0 To 12
                    KanriData(i, j) = ptGetList(i, j)
                Next

            Next

            Return True
        Catch ex As Exception
            If gLogDMChk = True Then Call subMyLogWrite("GetLayerKanriData(レイヤーkanriファイル): " & ex.Message, "システムエラー.txt", True)
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Row i holds the first ZUYOU_KIJYUTSU record whose 図名 equals Mesh2Num(i), copied over 23
    ''' columns. Blank names and names with no match leave their rows Nothing.
    ''' </summary>
    Public Function GetZuyouData(ByVal Mesh2Num() As String, ByRef ZuyouData(,) As String) As Boolean
        Dim retCount As Integer = 0
        Dim i, j As Integer
        Dim sSQL As String
        Dim ptGetList(,) As String
        Try
            '一旦バッファの2次配列を23列に設定
            ReDim ZuyouData(Mesh2Num.Length - 1, 22)
            For i = 0 To Mesh2Num.Length - 1
                If Mesh2Num(i) = "" Then

                Else
                    ptGetList = Nothing
                    'sSQL変数に"  図名= '"以下の文字列を格納
                    sSQL = " 図名=" & "'" & Replace(Mesh2Num(i), "'", "''") & "'"
                    retCount = GetGDB2ListInfo(GDBNAME, "ZUYOU_KIJYUTSU", sSQL, ptGetList)
                    If retCount > 0 Then
                        For j = 0 To 22
                            ZuyouData(i, j) = ptGetList(0, j)
                        Next

                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            If gLogDMChk = True Then Call subMyLogWrite("GetZuyouData(二次メッシュ番号から図葉情報を取得) Error: " & ex.Message, "システムエラー.txt", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens GdbFile and reads mdbTable filtered by SQLText into GetList, one row per record and
    ''' one column per field, with every value converted to a string. Returns the row count, or 0
    ''' when nothing matches, the cursor is missing or an error occurs.
    ''' </summary>
    Public Function GetGDB2ListInfo(ByVal GdbFile As String, _
                                 ByVal mdbTable As String, _
                                 ByVal SQLText As String, _
                                 ByRef GetList(,) As String) As Integer

        Try
            Dim pGeoDB As clsGeoDB = Nothing
            Dim pFeatCursor As ESRI.ArcGIS.Geodatabase.ICursor
            Dim pRowObj As ESRI.ArcGIS.Geodatabase.Row
            Dim pComReleaser As ComReleaser
            Dim lngCnt As Long, i As Integer

            Dim lngRecCnt As Long
            pGeoDB = New clsGeoDB
            pGeoDB.GDBOpen(GdbFile)
            pComReleaser = New ComReleaser
            Try

                'テーブルのレコードセット取得
                pFeatCursor = pGeoDB.OpenTable(mdbTable, SQLText, lngRecCnt)
                pComReleaser.ManageLifetime(pFeatCursor)
                ' Exit Function inside this Try still runs the Finally block, so the ComReleaser
                ' is disposed on the early exits too.
                If lngRecCnt = 0 Then
                    GetGDB2ListInfo = 0
                    Exit Function
                End If
                If pFeatCursor Is Nothing Then
                    GetGDB2ListInfo = 0
                    Exit Function
                End If
                pRowObj = pFeatCursor.NextRow
                ' The column count comes from the first row. Exactly lngRecCnt rows are read; if
                ' the cursor yields fewer, the missing row is Nothing and the error path returns
                ' 0.
                ReDim GetList(lngRecCnt - 1, pRowObj.Fields.FieldCount - 1)
                For lngCnt = 0 To lngRecCnt - 1
                    For i = 0 To pRowObj.Fields.FieldCount - 1
                        ' A null field holds DBNull, whose ToString gives "", so nulls arrive as
                        ' empty strings.
                        GetList(lngCnt, i) = pRowObj.Value(i).ToString
                    Next
                    pRowObj = pFeatCursor.NextRow
                Next

                GetGDB2ListInfo = CInt(lngRecCnt)
            Finally
                If pComReleaser IsNot Nothing Then
                    pComReleaser.Dispose()
                End If
            End Try


        Catch ex As Exception
            If (gLogDMChk) Then
                subMyLogWrite("GetGDB2ListInfo(mdbファイル内から特定の条件の情報を取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            ' If the failure came after the ReDim, GetList may already hold the rows read before
            ' it, even though the result is 0.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Classifies node pNd against the box from (dXmin, dYmin) to (dXmax, dYmax) as a code from 1
    ''' to 8 or 0. It adds 10 when at most one feature of pLayer matches the spatial test.
    ''' </summary>
    Private Function fncGetTagCode(ByVal pLayer As ESRI.ArcGIS.Carto.IFeatureLayer, dXmin As Double, dYmin As Double, dXmax As Double, dYmax As Double, pNd As ESRI.ArcGIS.Geometry.IPoint) As Integer
        Dim lSum As Integer
        Dim lCode As Integer
        Dim lTopLeft, lTop, lBottom, lRight, lLeft, lTopRight, lBottomRight, lBottomLeft As Integer
        Dim pFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter
        Dim lCnt As Long

        Try
            ' The weights are top 1, bottom 2, right 4 and left 7, so each side and each corner
            ' sums to a distinct value. The corners sum to 5 (top right), 6 (bottom right), 9
            ' (bottom left) and 8 (top left).
            lTopLeft = 0
            lTop = 1
            lBottom = 2
            lRight = 4
            lLeft = 7

            lTopRight = lTop + lRight
            lBottomRight = lBottom + lRight
            lBottomLeft = lBottom + lLeft
            lTopLeft = lTop + lLeft


            lSum = 0
            ' The comparisons use <= and >=, so a node lying exactly on an edge counts as beyond
            ' that side.
            If pNd.X <= dXmin Then
                lSum = lSum + lLeft
            End If
            If pNd.Y <= dYmin Then
                lSum = lSum + lBottom
            End If
            If pNd.X >= dXmax Then
                lSum = lSum + lRight
            End If
            If pNd.Y >= dYmax Then
                lSum = lSum + lTop
            End If

            ' Codes run clockwise from 1 at top left to 8 at left. A node strictly inside the box
            ' sums to 0 and gets code 0, as does any sum that matches no case, such as left plus
            ' right (11).
            Select Case lSum
                Case lTopLeft '1
                    lCode = 1
                Case lTop '2
                    lCode = 2
                Case lTopRight
                    lCode = 3
                Case lRight
                    lCode = 4
                Case lBottomRight
                    lCode = 5
                Case lBottom
                    lCode = 6
                Case lBottomLeft
                    lCode = 7
                Case lLeft
                    lCode = 8
                Case Else
                    lCode = 0
            End Select

            ' Counts the layer's features whose relation with the node matches the DE-9IM pattern
            ' "*T*******".
            pFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            pFilter.Geometry = pNd
            pFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelRelation
            pFilter.SpatialRelDescription = "*T*******"

            lCnt = pLayer.FeatureClass.FeatureCount(pFilter)
            ' A count of 0 or 1 adds 10. A node on the top-left corner goes from code 1 to 11, and
            ' an interior node goes from 0 to 10.
            If lCnt <= 1 Then
                lCode = lCode + 10
            End If

            fncGetTagCode = lCode

        Catch ex As Exception
            ' An error returns 0, the same value as an interior node with more than one matching
            ' feature.
            fncGetTagCode = 0
            If gLogDMChk = True Then Call subMyLogWrite("fncGetTagCode(ノードの図郭・端点タグを取得): " & ex.Message, "システムエラー.txt", True)
        End Try
    End Function

End Module
