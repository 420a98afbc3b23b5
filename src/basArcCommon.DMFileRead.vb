Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Partial Module basArcCommon

    'DataAccesMODULE（DMファイルの読込とGDBへの書込）
    'DMファイル: Shift_JIS、カンマ区切り。1行目 FH,メッシュコード,ファイル名,行数(この行を含む),ファイル番号
    '  arc/pnt : 分類コード,番号,点数,ID の行に続けて 点数 行の X,Y（メッシュ内座標 0～10000）
    '  pgn     : 分類コード,番号,アーク数,ID の行に続けて アーク数 行のアーク番号（逆向きは先頭に -）
    '  atr     : 分類コード,番号,値の数,値1,値2,…（ExportDMFiles.fncAtrGet の形式）
    '  msh     : ExportDMFiles.fncMeshOut の形式（MH 行と メッシュ毎の 分類コード,番号,値×4）

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : DMファイルの行を読み、ヘッダー(1行目)を確認する
    '戻り値    : ヘッダーを除く行（ヘッダーの行数まで）。ヘッダー不正は例外
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function fncDMLines(ByVal psFileName As String, ByVal psTag As String, ByRef pHead() As String) As String()
        ' The whole file is read at once as Shift_JIS. An empty file, or a header with fewer than
        ' four fields, throws here before the check below. This function has no Try, so each
        ' caller catches it.
        Dim sLines() As String = System.IO.File.ReadAllLines(psFileName, System.Text.Encoding.GetEncoding("shift_jis"))
        pHead = Split(sLines(0), ",")
        ' Field 3 counts the header line itself, so the body is lCnt - 1 lines. A non-numeric
        ' count throws from CInt.
        Dim lCnt As Integer = CInt(pHead(3))
        ' Or does not short-circuit, so all three tests run. A count larger than the file means
        ' the file ends before its declared length.
        If pHead(0) <> psTag Or lCnt < 1 Or lCnt > sLines.Length Then
            Throw New System.IO.InvalidDataException("ヘッダーが不正です。")
        End If
        Return sLines.Skip(1).Take(lCnt - 1).ToArray()
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : arc/pnt/pgn のレコード（分類コード,番号,件数,ID と件数分の行）を読む
    '引数      : pSub - (OUTPUT)件数分の行をカンマで分けたもの（lPosition はここでの位置）
    '戻り値    : ヘッダー配列（末尾に予備1件、その lPosition は行の総数）
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function fncDMRecRead(ByVal psFileName As String, ByRef pSub As List(Of String())) As tHeadRec()
        ' The header fields aren't needed here, so Nothing is passed for the ByRef array and only
        ' the tag and line count are checked.
        Dim sLines() As String = fncDMLines(psFileName, "FH", Nothing)
        Dim pHeads As New List(Of tHeadRec)
        Dim i As Integer = 0
        pSub = New List(Of String())
        Do While i < sLines.Length
            Dim sRec() As String = Split(sLines(i), ",")
            ' lPosition is the number of sub-rows taken so far, so it indexes this record's first
            ' row in pSub and, after fncDMPoints, its first vertex.
            Dim tRec As New tHeadRec With {.sBunruiCd = sRec(0), .sOrgNum = sRec(1).Trim, .lRecCnt = CLng(sRec(2)),
                                           .lID = CLng(sRec(3)), .lPosition = pSub.Count}
            ' The record needs lRecCnt lines after its own: at i = 10 with lRecCnt 3 the rows are
            ' 11 to 13, so the body must have at least 14 lines. Adding 2 gives the 1-based file
            ' line, counting the header.
            If tRec.sOrgNum = "" Or tRec.lRecCnt < 1 Or i + tRec.lRecCnt >= sLines.Length Then
                Throw New System.IO.InvalidDataException((i + 2) & "行目のレコードが不正です。")
            End If
            For k As Integer = 1 To tRec.lRecCnt
                pSub.Add(Split(sLines(i + k), ","))
            Next
            pHeads.Add(tRec)
            ' Steps over the record line and its rows to the next record line.
            i += tRec.lRecCnt + 1
        Loop
        ' A spare header closes the array, with lPosition at the total row count. Readers stop at
        ' UBound - 1, so it is never taken as a record, yet record i's rows always end just before
        ' pHead(i + 1).lPosition.
        pHeads.Add(New tHeadRec With {.lPosition = pSub.Count})
        Return pHeads.ToArray()
    End Function

    '座標の行（X,Y）を点の配列にする（末尾に予備1件）
    Private Function fncDMPoints(ByVal pSub As List(Of String())) As tPoint()
        ' The upper bound is pSub.Count, so one zero point stays spare after the last row,
        ' matching the spare header.
        Dim pPoints(pSub.Count) As tPoint
        For i As Integer = 0 To pSub.Count - 1
            ' Each row needs at least two numeric fields. A short or non-numeric row throws, and
            ' the whole read fails.
            pPoints(i).dX = CDbl(pSub(i)(0))
            pPoints(i).dY = CDbl(pSub(i)(1))
        Next
        Return pPoints
    End Function

    'DMファイルの読込エラーをログに出す（戻り値 True:エラー）
    Private Function fncDMReadErr(ByVal psFunc As String, ByVal psFileName As String, ByVal ex As Exception) As Boolean
        If gLogDMChk Then Call subMyLogWrite(psFunc & " " & psFileName & " を読込めませんでした: " & ex.Message, "インポートエラー.txt", True)
        ' Always True, so each read function returns it as its error result. With gLogDMChk off
        ' the failure is not logged.
        Return True
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : アークファイルを ptHeadArc / ptPointArc に読み込む
    '戻り値    : False:正常 True:エラー（以下の読込関数も同じ）
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function fncArcFileRead(ByVal psFileName As String) As Boolean
        Try
            Dim pSub As List(Of String()) = Nothing
            ' Both arrays are built before either global is assigned, so a read that throws leaves
            ' the previous ptHeadArc and ptPointArc unchanged and still paired.
            Dim pHead() As tHeadRec = fncDMRecRead(psFileName, pSub)
            ptPointArc = fncDMPoints(pSub)
            ptHeadArc = pHead
            ' False means success here.
            Return False
        Catch ex As Exception
            Return fncDMReadErr("fncArcFileRead", psFileName, ex)
        End Try
    End Function

    'ポイントファイルを ptHeadPnt / ptPointPnt に読み込む
    Public Function fncPntFileRead(ByVal psFileName As String) As Boolean
        Try
            Dim pSub As List(Of String()) = Nothing
            ' As with arcs, the globals change only when the whole file parsed.
            Dim pHead() As tHeadRec = fncDMRecRead(psFileName, pSub)
            ptPointPnt = fncDMPoints(pSub)
            ptHeadPnt = pHead
            Return False
        Catch ex As Exception
            Return fncDMReadErr("fncPntFileRead", psFileName, ex)
        End Try
    End Function

    'ポリゴンファイルを ptHeadPgn と ptDictionaryOfPolygonAndArcNo（ポリゴン番号→アーク番号）に読み込む
    Public Function fncPgnFileRead(ByVal psFileName As String) As Boolean
        Try
            Dim pSub As List(Of String()) = Nothing
            Dim pHead() As tHeadRec = fncDMRecRead(psFileName, pSub)
            Dim pDic As New Dictionary(Of String, List(Of String))
            ' UBound - 1 skips the spare header.
            For i As Integer = 0 To UBound(pHead) - 1
                Dim pArcs As New List(Of String)
                For k As Integer = 0 To pHead(i).lRecCnt - 1
                    ' Only the first field of each row is used. A reversed arc keeps its leading
                    ' minus as text, e.g. -15.
                    pArcs.Add(pSub(pHead(i).lPosition + k)(0).Trim)
                    ' A blank field or a lone minus sign has no arc number and fails the whole
                    ' file.
                    If pArcs(k) = "" Or pArcs(k) = "-" Then Throw New System.IO.InvalidDataException("アーク番号がありません。")
                Next
                ' Dictionary.Add throws on a repeated polygon number, so a duplicate fails the
                ' file instead of overwriting.
                pDic.Add(pHead(i).sOrgNum, pArcs)
            Next
            ptHeadPgn = pHead
            ptDictionaryOfPolygonAndArcNo = pDic
            Return False
        Catch ex As Exception
            Return fncDMReadErr("fncPgnFileRead", psFileName, ex)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : 属性ファイルを ptHeadAtr / ptAtrMen / ptHeadAtrIndex に読み込む
    '備考      : ptHeadAtrIndex(番号)→ptHeadAtr(i)、i の値は ptAtrMen(lPosition)から lRecCnt 個
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function fncAtrFileRead(ByVal psFileName As String) As Boolean
        Try
            Dim sLines() As String = fncDMLines(psFileName, "FH", Nothing)
            ' One header per body line, plus a spare at index sLines.Length.
            Dim pHead(sLines.Length) As tHeadRec
            Dim pMen As New List(Of String)
            Dim pIndex As New Dictionary(Of String, Integer)
            For i As Integer = 0 To sLines.Length - 1
                Dim sRec() As String = Split(sLines(i), ",")
                pHead(i).sBunruiCd = sRec(0)
                pHead(i).sOrgNum = sRec(1).Trim
                pHead(i).lRecCnt = CLng(sRec(2))
                pHead(i).lPosition = pMen.Count
                ' The field count must equal 3 plus the value count: "A,12,2,x,y" has 5 fields, so
                ' it passes. A count of 0 is allowed and adds no values.
                If pHead(i).sOrgNum = "" Or pHead(i).lRecCnt < 0 Or sRec.Length <> 3 + pHead(i).lRecCnt Then
                    Throw New System.IO.InvalidDataException((i + 2) & "行目のレコードが不正です。")
                End If
                pMen.AddRange(sRec.Skip(3))
                ' For a repeated number the index keeps the first record. Later ones stay in
                ' ptHeadAtr but can't be reached by number.
                If Not pIndex.ContainsKey(pHead(i).sOrgNum) Then pIndex.Add(pHead(i).sOrgNum, i)
            Next
            ' The spare header points past the last value, and the added empty string keeps that
            ' position a valid index into ptAtrMen.
            pHead(sLines.Length).lPosition = pMen.Count
            pMen.Add("")
            ptHeadAtr = pHead
            ptAtrMen = pMen.ToArray()
            ptHeadAtrIndex = pIndex
            Return False
        Catch ex As Exception
            Return fncDMReadErr("fncAtrFileRead", psFileName, ex)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : メッシュファイル（fncMeshOut の出力）を ptHeadMesh / ptPointMesh に読み込む
    '備考      : MH,メッシュ,ファイル名,行数,区分,左下X,Y,左上X,Y,右上X,Y,右下X,Y,列数,行数,…
    '          : 区分0はメッシュ内座標、1はレイヤー座標（psMeshCd でメッシュ内座標にする）。
    '          : メッシュは左下から行ごとに並ぶ。各メッシュの値4つは属性（フィールド3～）として
    '          : ptHeadAtr / ptAtrMen / ptHeadAtrIndex（キーはメッシュ番号）に入れる
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function fncMeshFileRead(ByVal psFileName As String, ByVal psMeshCd As String) As Boolean
        Try
            Dim sHead() As String = Nothing
            Dim sLines() As String = fncDMLines(psFileName, "MH", sHead)
            ' Fields 5 and 6 are the lower-left corner and fields 9 and 10 the upper-right. The
            ' other two corners in the header are not read.
            Dim pMin As tPoint = New tPoint With {.dX = CDbl(sHead(5)), .dY = CDbl(sHead(6))}
            Dim pMax As tPoint = New tPoint With {.dX = CDbl(sHead(9)), .dY = CDbl(sHead(10))}
            ' Type 1 corners go through fncGpsTo2Mesh with psMeshCd, so both types end up in mesh
            ' coordinates.
            If sHead(4) = "1" Then
                Dim pPnt As IPoint = fncGpsTo2Mesh(psMeshCd, pMin.dX, pMin.dY)
                pMin.dX = pPnt.X : pMin.dY = pPnt.Y
                pPnt = fncGpsTo2Mesh(psMeshCd, pMax.dX, pMax.dY)
                pMax.dX = pPnt.X : pMax.dY = pPnt.Y
            End If
            Dim lCnt As Integer = sLines.Length
            Dim lRows As Integer = CInt(sHead(14))
            ' With one row, the column count is the record count. IIf evaluates both branches, so
            ' field 13 must parse as a number even then.
            Dim lCols As Integer = IIf(lRows > 1, CInt(sHead(13)), lCnt)
            ' The grid must hold every record. With a single row and no records the column count
            ' is 0, which also fails here.
            If lCols < 1 Or lRows < 1 Or lCols * lRows < lCnt Then Throw New System.IO.InvalidDataException("メッシュの行数・列数が不正です。")
            ' Cell size: a 1000 by 500 extent in 4 columns and 2 rows gives cells 250 wide and 250
            ' high.
            Dim dW As Double = (pMax.dX - pMin.dX) / lCols
            Dim dH As Double = (pMax.dY - pMin.dY) / lRows
            Dim pHead(lCnt) As tHeadMeshRec
            Dim pPoint(lCnt * 5) As tPoint
            Dim pAtr(lCnt) As tHeadRec
            Dim pMen As New List(Of String)
            Dim pIndex As New Dictionary(Of String, Integer)
            For i As Integer = 0 To lCnt - 1
                Dim sRec() As String = Split(sLines(i), ",")
                ' Exactly six fields: class code, mesh number and four values.
                If sRec.Length <> 6 Then Throw New System.IO.InvalidDataException((i + 2) & "行目のレコードが不正です。")
                pHead(i).sBunruiCd = sRec(0)
                pHead(i).sMeshNum = sRec(1)
                ' Each cell is a closed five-point ring, so record i owns points i * 5 to i * 5 +
                ' 4.
                pHead(i).lRecCnt = 5
                pHead(i).lPosition = i * 5
                ' Records fill rows from the lower left: with 3 columns, i = 4 is column 1, row 1,
                ' so the cell starts one width right of and one height above the lower-left
                ' corner.
                Dim dX0 As Double = pMin.dX + dW * (i Mod lCols), dY0 As Double = pMin.dY + dH * (i \ lCols)
                Dim dXs() As Double = {dX0, dX0 + dW, dX0 + dW, dX0, dX0}
                ' The order is upper-left, upper-right, lower-right, lower-left, then upper-left
                ' again to close the ring. That is clockwise when Y grows upward.
                Dim dYs() As Double = {dY0 + dH, dY0 + dH, dY0, dY0, dY0 + dH}
                For k As Integer = 0 To 4
                    pPoint(i * 5 + k).dX = dXs(k)
                    pPoint(i * 5 + k).dY = dYs(k)
                Next
                ' The four values become attribute record i, keyed by the mesh number as read,
                ' without trimming.
                pAtr(i) = New tHeadRec With {.sBunruiCd = sRec(0), .sOrgNum = sRec(1), .lRecCnt = 4, .lPosition = pMen.Count}
                pMen.AddRange(sRec.Skip(2))
                If Not pIndex.ContainsKey(sRec(1)) Then pIndex.Add(sRec(1), i)
            Next
            ' The spare mesh header points past the last point.
            pHead(lCnt).lPosition = lCnt * 5
            ptHeadMesh = pHead
            ptPointMesh = pPoint
            ptHeadAtr = pAtr
            ptAtrMen = pMen.ToArray()
            ptHeadAtrIndex = pIndex
            Return False
        Catch ex As Exception
            Return fncDMReadErr("fncMeshFileRead", psFileName, ex)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '機能      : 読み込んだ図形をレイヤー（BrowseName が psShpName）に書き込む
    '戻り値    : 0:正常 1:エラー 2:レイヤーなし 3:図形の種類違い（fncPgnWrite と同じ）
    '備考      : 座標は fnc2MeshToGps で変換し、ID、属性（fncAtrWrite）、Mesh_Cd を付ける。
    '          : 属性付きで書けなければ図形だけで書く
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function fncDMFeatureWrite(ByVal psMeshCd As String, ByVal psShpName As String, ByVal pType As esriGeometryType,
                                       ByVal pHead() As tHeadRec, ByVal pPoint() As tPoint) As Integer
        ' A missing layer or a wrong shape type returns before the Try, so nothing is written for
        ' codes 2 and 3.
        Dim pFeatLayer As IFeatureLayer = fncGetLayerObjct(psShpName)
        If pFeatLayer Is Nothing Then
            If gLogDMChk Then Call subMyLogWrite(psShpName & "レイヤーがありません。", "インポートエラー.txt", True)
            Return 2
        End If
        If pFeatLayer.FeatureClass.ShapeType <> pType Then
            If gLogDMChk Then Call subMyLogWrite(psShpName & "レイヤーの図形の種類が違います。", "インポートエラー.txt", True)
            Return 3
        End If
        Try
            Using pComReleaser As New ComReleaser
                Dim pFeatClass As IFeatureClass = pFeatLayer.FeatureClass
                Dim pSpRef As ISpatialReference = CType(pFeatClass, IGeoDataset).SpatialReference
                ' Insert(True) gives a buffered insert cursor, which the ComReleaser releases when
                ' the Using block ends.
                Dim pFeatCursor As IFeatureCursor = pFeatClass.Insert(True)
                pComReleaser.ManageLifetime(pFeatCursor)
                ' UBound - 1 skips the spare header.
                For i As Long = 0 To UBound(pHead) - 1
                    Dim pGeom As IGeometry
                    If pType = esriGeometryType.esriGeometryPoint Then
                        ' A point record uses only its first vertex; lRecCnt is not read here.
                        pGeom = fnc2MeshToGps(psMeshCd, pPoint(pHead(i).lPosition).dX, pPoint(pHead(i).lPosition).dY)
                    Else
                        Dim pColl As IPointCollection
                        ' Lines and polygons take all lRecCnt vertices of the record, each
                        ' converted from mesh coordinates.
                        If pType = esriGeometryType.esriGeometryPolyline Then pColl = New Polyline Else pColl = New Polygon
                        For j As Long = pHead(i).lPosition To pHead(i).lPosition + pHead(i).lRecCnt - 1
                            pColl.AddPoint(fnc2MeshToGps(psMeshCd, pPoint(j).dX, pPoint(j).dY))
                        Next
                        pGeom = pColl
                    End If
                    pGeom.SpatialReference = pSpRef
                    ' Simplify runs after the spatial reference is set, so it works with the
                    ' feature class's settings.
                    If pType = esriGeometryType.esriGeometryPolygon Then CType(pGeom, ITopologicalOperator).Simplify()
                    Dim pBuf As IFeatureBuffer = pFeatClass.CreateFeatureBuffer
                    Try
                        pBuf.Shape = pGeom
                        ' Mesh records carry ID 0 here, since fncMeshFileRead never sets their
                        ' lID.
                        subSetFeatureID(pBuf, pHead(i).lID)
                        fncAtrWrite(pBuf, pHead(i).sOrgNum)
                        fncMeshCdSet(pBuf, psMeshCd)
                        If pType = esriGeometryType.esriGeometryPolyline Then fncArrowSet(pBuf)
                        pFeatCursor.InsertFeature(pBuf)
                    Catch ex As Exception
                        ' Any failure while filling or inserting retries once with a new buffer
                        ' that holds only the shape. If the retry also throws, the outer Catch
                        ' returns 1 and the remaining records are not written.
                        If gLogDMChk Then Call subMyLogWrite(psMeshCd & " : " & psShpName & " " & pHead(i).sOrgNum & " インサートエラー 属性なしでリトライします: " & ex.Message, "インポートエラー.txt", True)
                        pBuf = pFeatClass.CreateFeatureBuffer
                        pBuf.Shape = pGeom
                        pFeatCursor.InsertFeature(pBuf)
                    End Try
                Next
            End Using
            Return 0
        Catch ex As Exception
            If gLogDMChk Then Call subMyLogWrite(psMeshCd & " : " & psShpName & " を書き込めませんでした: " & ex.Message, "インポートエラー.txt", True)
            Return 1
        End Try
    End Function

    'アーク（ptHeadArc / ptPointArc）をラインレイヤーに書き込む。Arrow_Id もセットする
    Private Function fncArcWrite(ByVal psMeshCd As String, ByVal psShpName As String, ByVal psAtrFileN As String) As Integer
        ' The arc globals filled by fncArcFileRead are written as polylines.
        Return fncDMFeatureWrite(psMeshCd, psShpName, esriGeometryType.esriGeometryPolyline, ptHeadArc, ptPointArc)
    End Function

    'ポイント（ptHeadPnt / ptPointPnt）をポイントレイヤーに書き込む
    Private Function fncPntWrite(ByVal psMeshCd As String, ByVal psShpName As String, ByVal psAtrFileN As String) As Integer
        ' Each point record is written from its first vertex.
        Return fncDMFeatureWrite(psMeshCd, psShpName, esriGeometryType.esriGeometryPoint, ptHeadPnt, ptPointPnt)
    End Function

    'メッシュ（ptHeadMesh / ptPointMesh）をポリゴンレイヤーに書き込む。属性はメッシュ番号で引く
    Private Function fncMeshWrite(ByVal psMeshCd As String, ByVal psShpName As String) As Integer
        ' Mesh headers, including the spare at UBound, are copied into tHeadRec with the mesh
        ' number as sOrgNum. That number is what fncDMFeatureWrite hands to fncAtrWrite, matching
        ' the keys fncMeshFileRead put in ptHeadAtrIndex.
        Dim pHead(UBound(ptHeadMesh)) As tHeadRec
        For i As Integer = 0 To UBound(ptHeadMesh)
            pHead(i) = New tHeadRec With {.sBunruiCd = ptHeadMesh(i).sBunruiCd, .sOrgNum = ptHeadMesh(i).sMeshNum,
                                          .lRecCnt = ptHeadMesh(i).lRecCnt, .lPosition = ptHeadMesh(i).lPosition, .lID = ptHeadMesh(i).lID}
        Next
        Return fncDMFeatureWrite(psMeshCd, psShpName, esriGeometryType.esriGeometryPolygon, pHead, ptPointMesh)
    End Function

End Module
