' Builds the ordered list of signed arc numbers that traces a multipart polygon given in longitude
' and latitude, by matching arc vertices against ring vertices within a distance tolerance. Ring
' points come from the module array ptPointPgn, split into rings by the start-index array passed
' in; arcs come from ptHeadArc and ptPointArc. fncArcOrgNDegGet_Multi first assigns whole arcs to
' each ring in ring order, then looks for bridging arcs whose two ends sit on different rings, and
' finally splices each later ring's arcs into the first ring's sequence. fncDegPtEqChk decides
' every vertex equality the matching uses. Option Compare Text makes the string key comparisons
' case-insensitive.
Option Compare Text

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto

Partial Module basArcCommon

#Region "□自動割振り"
    '        fncArcOrgNDegGet_Multi
    '        概要        :   マルチパートのポリゴンデータとアークデータを比較し、
    '                        ポリゴンファイルのアーク指定レコードを取得（緯度経度用）
    '        パラメータ  :   I-long[]        ：   開始終了レコード配列
    '        戻り値      :   I-string()   ：　　　検索ＯＫの場合String型配列
    '                        　　　　         検索ＮＧの場合null
    '        備考        :
    Private Function fncArcOrgNDegGet_Multi(ByVal lOrikaesi() As Long) As Object

        ' Returns the signed arc numbers in outline order, or Nothing when a ring has no arc,
        ' when a ring point is not covered by its arcs, when too few bridges are found, or when
        ' an exception occurs.
        Dim strArcOrgN() As String
        ' lOrikaesi(k) is the first point index of ring k and lOrikaesi(k + 1) - 1 its last, so
        ' the array holds one more entry than there are rings; for example {0, 5, 9} gives rings
        ' 0..4 and 5..8. The last point of each ring is treated as a copy of its first.
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim lArcLp As Long
        Dim lfrom As Long
        Dim lTo As Long
        Dim lpfrom As Long
        Dim lpto As Long
        Dim lfromDmp As Long
        Dim lfromHit As Long
        Dim lpfrom2 As Long
        Dim lKeyHit As Long
        Dim lfirst As Long
        Dim lSoutoLp As Long
        Dim lOutIdx As Long
        Dim lMatchCnt As Long
        Dim sKeyHit As String
        Dim bDirSetNG As Boolean
        Dim bArcfrom As Boolean
        Dim bMultiV As Boolean
        Dim bArcTo As Boolean
        Dim bMatching As Boolean
        Dim bMatchArc As Boolean
        Dim bRevDirSetNG As Boolean
        ' Per-point marks for ptPointPgn: 0 untouched, 1 hit once as an end vertex during the
        ' current arc's pass, 2 hit twice so, 3 end vertex of a committed arc, 4 committed end hit
        ' again, 5 hit by an inner or closed-arc vertex, 6 covered by a committed arc.
        Dim lMulti() As Integer
        ' True for arcs whose first and last vertices are identical.
        Dim bArcLoop() As Boolean
        Dim clsArcMatch As clsArcMatch
        ' clsArcMSo gathers the matches of the first ring; clsArcMSB gathers those of the current
        ' later ring and is emptied at the start of each ring.
        Dim clsArcMSo As clsArcMatchS
        Dim clsArcMSB As clsArcMatchS
        ' Holds one list per later ring, in ring order, for the splicing step at the end.
        Dim colArcMat As Collection
        Dim clsArcMatchW As clsArcMatch
        ' clsArcMatchW and clsArcMSW hold the bridging arcs, each entered in both directions.
        Dim clsArcMSW As clsArcMatchS

        Try

            ' The result stays Nothing on every path that does not reach the final assignment.
            fncArcOrgNDegGet_Multi = Nothing

            ' One mark per ring point, all rings together.
            ReDim lMulti(UBound(ptPointPgn))

            For i = 0 To UBound(ptPointPgn)

                lMulti(i) = 0

            Next

            '初期化
            '開始Ｉｄ
            lfrom = 0

            'マッチングカウント
            lMatchCnt = 0

            ' The array has UBound + 1 slots, but this loop and the later arc loops run only to
            ' UBound - 1, so the last arc header is never examined.
            ReDim bArcLoop(UBound(ptHeadArc))

            For i = 0 To UBound(ptHeadArc) - 1

                ' errFlag True means the arc is not yet taken; clearing it on a match keeps an arc
                ' from being assigned to a second ring.
                ptHeadArc(i).errFlag = True

                'アークの始点と終点が同一の場合
                If ((ptPointArc(ptHeadArc(i).lPosition).dX = ptPointArc(ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt - 1).dX) And (ptPointArc(ptHeadArc(i).lPosition).dY = ptPointArc(ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt - 1).dY)) Then

                    ' Example: an arc whose vertices start and end at the same coordinates counts
                    ' as closed; its repeated last vertex is skipped during matching.
                    bArcLoop(i) = True

                End If

            Next

            clsArcMatch = New clsArcMatch
            clsArcMSo = New clsArcMatchS
            clsArcMSB = New clsArcMatchS
            colArcMat = New Collection

            ' One pass per ring; the upper bound leaves out the closing entry of lOrikaesi.
            For k = 0 To UBound(lOrikaesi) - 1

                clsArcMSB.Free()

                ' lpto is the ring's closing point, so scans stop at lpto - 1 and the mark on lpto
                ' mirrors the mark on lpfrom.
                lpfrom = lOrikaesi(k)
                lpto = lOrikaesi(k + 1) - 1

                ' lfrom is the ring cursor; after a successful match it is left just past the
                ' matched run, so the next arc is searched from there and arcs are found in ring
                ' order.
                lfrom = lpfrom

                ' Stays False if no arc matched this ring, which ends the whole function with
                ' Nothing.
                bMatchArc = False

                ' Tries every untaken arc against the current ring.
                For i = 0 To UBound(ptHeadArc) - 1

                    '取込み済みの場合
                    If (ptHeadArc(i).errFlag = False) Then

                        '次の処理へ
                        GoTo skipExCheckLoopF

                    End If

                    'アーク先頭頂点を設定
                    lfromDmp = lfrom

                    ' Stays True until at least two consecutive arc vertices have matched
                    ' consecutive ring points.
                    bDirSetNG = True

                    bMatching = False

                    ' A closed arc reads one vertex fewer, since its last vertex repeats its
                    ' first.
                    If (bArcLoop(i) = True) Then

                        lpfrom2 = 1

                    Else

                        lpfrom2 = 0

                    End If

                    '頂点数分ループ（主に道路、川の処理で行われる）
                    For j = 0 To ptHeadArc(i).lRecCnt - 1 - lpfrom2

                        ' lSoutoLp only limits the scan to one full turn of the ring; the position
                        ' compared is lfrom, which wraps from lpto - 1 back to lpfrom.
                        For lSoutoLp = lpfrom To lpto - 1

                            'アークの頂点と対象ポリゴンのポイントが等しい場合
                            If (fncDegPtEqChk(ptPointArc(j + ptHeadArc(i).lPosition).dX, ptPointPgn(lfrom).dX, ptPointArc(j + ptHeadArc(i).lPosition).dY, ptPointPgn(lfrom).dY) = True) Then

                                'マッチングが続いている場合
                                If (bMatching = True) Then

                                    ' A second consecutive hit shows the arc runs along the ring
                                    ' in this direction.
                                    bDirSetNG = False

                                Else

                                    'マッチングフラグオン
                                    bMatching = True

                                    'マッチング開始点の設定
                                    lfromHit = lfrom

                                End If

                                ' lTo follows the last matched ring point; lfromHit keeps the
                                ' first.
                                lTo = lfrom

                                'アークが１点の場合
                                If (bArcLoop(i) = True) Then

                                    'ポリゴン指定レコードのポイント数が０の場合
                                    If (lMulti(lfrom) = 0) Then

                                        '複数のマーク
                                        lMulti(lfrom) = 5

                                    End If

                                Else

                                    '2番目（Ａｒｃ開始ポイントまたは終了ポイント）かつ、
                                    '０番またはレコード数-1番目のＡｒｃである場合
                                    '（対象アークのポイント数-1番目のＡｒｃがポリゴンポイントに接している場合）
                                    If (j = 0) Or (j = ptHeadArc(i).lRecCnt - 1) Then

                                        'ポリゴン指定レコードのポイント数が０の場合
                                        If (lMulti(lfrom) = 0) Then

                                            '開始終了のマーク
                                            lMulti(lfrom) = 1

                                        Else
                                            '開始終了がある場合
                                            If (lMulti(lfrom) = 1) Then

                                                '開始終了２のマーク
                                                lMulti(lfrom) = 2

                                            Else
                                                '複数経由接点がある場合
                                                If (lMulti(lfrom) = 3) Then

                                                    '複数経由接点２
                                                    lMulti(lfrom) = 4

                                                End If

                                            End If

                                        End If

                                    Else
                                        'ポリゴン指定レコードのポイント数が０の場合
                                        If (lMulti(lfrom) = 0) Then

                                            '複数のマーク
                                            lMulti(lfrom) = 5

                                        End If

                                    End If

                                End If

                                'アーク折り返し先頭の場合
                                If (lfrom = lpfrom) Then

                                    'アーク多角形の延長設定
                                    lMulti(lpto) = lMulti(lpfrom)

                                End If

                                'アークヘッドの終点のポイントの場合
                                If (lfrom = lpto - 1) Then

                                    '開始点に設定
                                    lfrom = lpfrom

                                Else

                                    ' Example: in a ring 0..5 an arc matching points 3, 4 and 0
                                    ' advances lfrom 3 to 4, then wraps to 0, then 1.
                                    lfrom = lfrom + 1

                                End If

                                ' Moves to the next arc vertex, which must match the very next
                                ' ring point or the run breaks.
                                Exit For

                            End If

                            '２点が同一ポイントでない場合
                            'マッチングが行われている場合
                            If (bMatching = True) Then

                                'マッチングフラグをオフにする
                                bMatching = False
                                ' A break after a run fails the whole pass, even after two or more
                                ' hits, and lfrom is not advanced.
                                bDirSetNG = True

                                'ループを抜ける
                                Exit For

                            End If

                            ' No run has started yet, so the search keeps walking round the ring.
                            If (lfrom = lpto - 1) Then

                                '開始点に設定
                                lfrom = lpfrom

                            Else

                                lfrom = lfrom + 1

                            End If

                        Next

                        ' Ends the vertex loop when the first vertex was not found in a full turn
                        ' or a run broke; the pass succeeds only if every vertex read matched
                        ' consecutive ring points.
                        If ((bMatching = False) And (bDirSetNG = True)) Then

                            Exit For

                        End If

                    Next

                    '順方向でマッチングが完結しない場合
                    If (bDirSetNG = True) Then

                        'マークを元に戻す
                        For j = lpfrom To lpto

                            ' Rolls back the marks of the failed pass while keeping committed
                            ' ones: 5 and 1 return to 0, 2 to 1, 4 to 3, and 3 and 6 stay.
                            If (lMulti(j) = 5) Or (lMulti(j) = 1) Then

                                lMulti(j) = 0

                            Else

                                If (lMulti(j) = 2) Then

                                    lMulti(j) = 1

                                Else

                                    If (lMulti(j) = 4) Then

                                        lMulti(j) = 3

                                    End If

                                End If

                            End If

                        Next

                        'アーク先頭頂点を設定
                        lfrom = lfromDmp

                        ' bRevDirSetNG plays the role of bDirSetNG for the reverse pass.
                        bRevDirSetNG = True

                        ' The reverse pass reads the arc from its last vertex back to its first,
                        ' starting again from the saved cursor.
                        bMatching = False

                        '逆方向に頂点数分ループ
                        For j = ptHeadArc(i).lRecCnt - 1 - lpfrom2 To 0 Step -1

                            ' Same scan as the forward pass; only the order in which arc vertices
                            ' are read differs.
                            For lSoutoLp = lpfrom To lpto - 1

                                'アークの頂点と対象ポリゴンのポイントが等しい場合
                                If (fncDegPtEqChk(ptPointArc(j + ptHeadArc(i).lPosition).dX, ptPointPgn(lfrom).dX, ptPointArc(j + ptHeadArc(i).lPosition).dY, ptPointPgn(lfrom).dY) = True) Then

                                    'マッチングが続いている場合
                                    If (bMatching = True) Then

                                        ' Two consecutive hits while reading backwards confirm the
                                        ' reversed direction.
                                        bRevDirSetNG = False

                                    Else

                                        'マッチングフラグオン
                                        bMatching = True

                                        'マッチング開始点の設定
                                        lfromHit = lfrom

                                    End If

                                    '終端頂点を設定
                                    lTo = lfrom

                                    'アークが１点の場合
                                    If (bArcLoop(i) = True) Then

                                        'ポリゴン指定レコードのポイント数が０の場合
                                        If (lMulti(lfrom) = 0) Then

                                            '複数のマーク
                                            lMulti(lfrom) = 5

                                        End If

                                    Else

                                        '2番目（Ａｒｃ開始ポイントまたは終了ポイント）かつ、
                                        '０番またはレコード数-1番目のＡｒｃである場合
                                        '（対象アークのポイント数-1番目のＡｒｃがポリゴンポイントに接している場合）
                                        If (j = 0) Or (j = ptHeadArc(i).lRecCnt - 1) Then

                                            'ポリゴン指定レコードのポイント数が０の場合
                                            If (lMulti(lfrom) = 0) Then

                                                '開始終了のマーク
                                                lMulti(lfrom) = 1

                                            Else
                                                '開始終了がある場合
                                                If (lMulti(lfrom) = 1) Then

                                                    '開始終了２のマーク
                                                    lMulti(lfrom) = 2

                                                Else
                                                    '複数経由接点がある場合
                                                    If (lMulti(lfrom) = 3) Then

                                                        '複数経由接点２
                                                        lMulti(lfrom) = 4

                                                    End If

                                                End If

                                            End If

                                        Else
                                            'ポリゴン指定レコードのポイント数が０の場合
                                            If (lMulti(lfrom) = 0) Then

                                                '複数のマーク
                                                lMulti(lfrom) = 5

                                            End If

                                        End If

                                    End If

                                    'アーク折り返し先頭の場合
                                    If (lfrom = lpfrom) Then

                                        'アーク多角形の延長設定
                                        lMulti(lpto) = lMulti(lpfrom)

                                    End If

                                    'アークヘッドの終点のポイントの場合
                                    If (lfrom = lpto - 1) Then

                                        '開始点に設定
                                        lfrom = lpfrom

                                    Else

                                        lfrom = lfrom + 1

                                    End If

                                    ' The next arc vertex, the previous one in arc order, must
                                    ' match the next ring point.
                                    Exit For

                                End If

                                '２点が同一ポイントでない場合
                                'マッチングが行われている場合
                                If (bMatching = True) Then

                                    'マッチングフラグをオフにする
                                    bMatching = False
                                    ' A break after a run fails the reverse pass too.
                                    bRevDirSetNG = True

                                    'ループを抜ける
                                    Exit For

                                End If

                                'アークヘッドの終点のポイントの場合
                                If (lfrom = lpto - 1) Then

                                    '開始点に設定
                                    lfrom = lpfrom

                                Else

                                    ' No run yet; keep walking round the ring.
                                    lfrom = lfrom + 1

                                End If

                            Next

                            ' Same stop rule as the forward pass.
                            If ((bMatching = False) And (bRevDirSetNG = True)) Then

                                Exit For

                            End If

                        Next

                        '逆方向でもマッチングが完結しない場合
                        If (bRevDirSetNG = True) Then

                            'マークを元に戻す
                            For j = lpfrom To lpto

                                ' Both directions failed, so the tentative marks are undone and
                                ' the cursor restored before the next arc is tried.
                                If (lMulti(j) = 5) Or (lMulti(j) = 1) Then

                                    lMulti(j) = 0

                                Else

                                    If (lMulti(j) = 2) Then

                                        lMulti(j) = 1

                                    Else

                                        If (lMulti(j) = 4) Then

                                            lMulti(j) = 3

                                        End If

                                    End If

                                End If

                            Next

                            'アーク先頭頂点を設定
                            lfrom = lfromDmp

                        Else

                            '逆方向の記録を格納する
                            If (k = 0) Then

                                ' For the first ring a reversed arc gets a "-" prefix; for later
                                ' rings the signs are swapped, so the same traversal direction
                                ' gives opposite signs on the first ring and on the others.
                                clsArcMatch.kNo = "-" & ptHeadArc(i).sOrgNum

                                'マッチング開始点
                                If (bArcLoop(i) = True) Then

                                    ' For a closed arc lSt and lEd are both the last matched
                                    ' point.
                                    clsArcMatch.lSt = lTo

                                Else

                                    clsArcMatch.lSt = lfromHit

                                End If

                                ' The end point is what the output step uses to find a bridge
                                ' leaving from here.
                                clsArcMatch.lEd = lTo
                                clsArcMSo.Add(clsArcMatch.Copy(Nothing), "", 0, 0)

                            Else

                                ' Later ring, reversed direction: no prefix.
                                clsArcMatch.kNo = ptHeadArc(i).sOrgNum

                                'マッチング開始点
                                If (bArcLoop(i) = True) Then

                                    clsArcMatch.lSt = lTo

                                Else

                                    clsArcMatch.lSt = lfromHit

                                End If

                                clsArcMatch.lEd = lTo
                                clsArcMSB.Add(clsArcMatch.Copy(Nothing), "", 0, 0)

                            End If

                            '取込み済みフラグをオン
                            ptHeadArc(i).errFlag = False

                            '出力レコードが有る場合
                            lMatchCnt = lMatchCnt + 1

                            'マッチングあり
                            bMatchArc = True

                            ' Commits the marks: 2, 4 and 5 become 6 (covered), 1 becomes 3.
                            ' Example: a point shared by two consecutive arcs goes 1 then 3 with
                            ' the first arc, then 4 then 6 with the second.
                            For j = lpfrom To lpto

                                '開始２の場合
                                If (lMulti(j) = 2) Or (lMulti(j) = 4) Or (lMulti(j) = 5) Then

                                    '終了２にセット
                                    lMulti(j) = 6

                                Else

                                    If (lMulti(j) = 1) Then

                                        '開始終了２にセット
                                        lMulti(j) = 3

                                    End If

                                End If

                            Next

                        End If

                    Else

                        '順方向の記録を格納する
                        If (k = 0) Then

                            ' First ring, forward direction: no prefix.
                            clsArcMatch.kNo = ptHeadArc(i).sOrgNum

                            'マッチング開始点をセット
                            clsArcMatch.lSt = lfromHit

                            '終点をセット
                            If (bArcLoop(i) = True) Then

                                ' A closed arc starts and ends at its first matched point.
                                clsArcMatch.lEd = lfromHit

                            Else

                                clsArcMatch.lEd = lTo

                            End If

                            clsArcMSo.Add(clsArcMatch.Copy(Nothing), "", 0, 0)

                        Else

                            ' Later ring, forward direction: "-" prefix.
                            clsArcMatch.kNo = "-" & ptHeadArc(i).sOrgNum

                            'マッチング開始点をセット
                            clsArcMatch.lSt = lfromHit

                            '終点をセット
                            If (bArcLoop(i) = True) Then

                                clsArcMatch.lEd = lfromHit

                            Else

                                clsArcMatch.lEd = lTo

                            End If

                            clsArcMSB.Add(clsArcMatch.Copy(Nothing), "", 0, 0)

                        End If

                        '取込み済みフラグをオン
                        ptHeadArc(i).errFlag = False

                        '出力レコードが有る場合
                        lMatchCnt = lMatchCnt + 1

                        'マッチングあり
                        bMatchArc = True

                        ' Same commit of marks as after a reverse match.
                        For j = lpfrom To lpto

                            '開始２の場合
                            If (lMulti(j) = 2) Or (lMulti(j) = 4) Or (lMulti(j) = 5) Then

                                '終了２にセット
                                lMulti(j) = 6

                            Else

                                If (lMulti(j) = 1) Then

                                    '開始終了２にセット
                                    lMulti(j) = 3

                                End If

                            End If

                        Next

                    End If

                    ' The ring is finished when every point from lpfrom through lpto carries mark
                    ' 6.
                    bDirSetNG = False

                    For j = lpfrom To lpto

                        If (lMulti(j) <> 6) Then

                            bDirSetNG = True

                            Exit For

                        End If

                    Next

                    '未処理の頂点がない場合
                    If (bDirSetNG = False) Then

                        ' No point left uncovered, so the remaining arcs are not tried against
                        ' this ring.
                        Exit For

                    End If

' Target for arcs already taken.
skipExCheckLoopF:
                Next

                'マッチングがない場合
                If (bMatchArc = False) Then

                    ' A ring that no arc fits makes the whole result Nothing.
                    fncArcOrgNDegGet_Multi = Nothing
                    GoTo DoExit

                End If

                ' For the first ring clsArcMSB stays empty, so colArcMat ends with one list per
                ' later ring.
                If (clsArcMSB.Count() > 0) Then

                    colArcMat.Add(clsArcMSB.Copy(Nothing))

                End If

            Next 'アーク開始点判定ループの終わり

            'レコードが存在しない場合は処理をしない
            If (clsArcMSo.Count() > 0) Then

                'ソートを行う
                clsArcMSo.ASort(1, clsArcMSo.Count())

            End If

            ' Later rings' lists are sorted with DSort, the first ring's list with ASort, each
            ' over positions 1 to Count.
            For i = 1 To colArcMat.Count

                colArcMat(i).DSort(1, colArcMat(i).Count)

            Next

            bDirSetNG = False

            ' Every point of ptPointPgn, not only those inside the passed rings, must carry mark
            ' 6.
            For j = 0 To UBound(ptPointPgn)

                If (lMulti(j) <> 6) Then

                    '欠損があるフラグをオン
                    bDirSetNG = True

                    Exit For

                End If

            Next

            ' A ring point left uncovered means an arc is missing: the result stays Nothing.
            If (bDirSetNG = True) Then GoTo DoExit

            clsArcMatchW = New clsArcMatch
            clsArcMSW = New clsArcMatchS

            'アーク始終点がポリゴン上にない場合
            bDirSetNG = True

            ' Counts bridging arcs found; one is needed for each later ring.
            lKeyHit = 0

            ' Only arcs still untaken with lID 6 are tried as bridges.
            For lArcLp = 0 To UBound(ptHeadArc) - 1

                'ポリゴン外郭と一致する対象アークの場合
                '未取込みの場合
                If (ptHeadArc(lArcLp).errFlag = True) And (ptHeadArc(lArcLp).lID = 6) Then

                    bArcfrom = False

                    bArcTo = False

                    ' Scans the rings for the arc's first vertex and then its last vertex.
                    For k = 0 To UBound(lOrikaesi) - 1

                        lpfrom = lOrikaesi(k)

                        lpto = lOrikaesi(k + 1) - 1

                        ' bMultiV records that the start was found in this ring, so the end is not
                        ' searched in the same ring and a bridge must join two different rings.
                        bMultiV = False

                        '開始点がマッチングしていない場合
                        If (bArcfrom = False) Then

                            'アークの先頭頂点
                            j = 0

                            'ポリゴンの頂点数分ループ
                            For lSoutoLp = lpfrom To lpto - 1

                                'アークの頂点と対象ポリゴンのポイントが等しい場合
                                If (fncDegPtEqChk(ptPointArc(j + ptHeadArc(lArcLp).lPosition).dX, ptPointPgn(lSoutoLp).dX, ptPointArc(j + ptHeadArc(lArcLp).lPosition).dY, ptPointPgn(lSoutoLp).dY) = True) Then

                                    ' The loop does not stop here, so lfromHit ends as the last
                                    ' matching point of that ring.
                                    bArcfrom = True

                                    'マッチング点を設定
                                    lfromHit = lSoutoLp

                                    bMultiV = True

                                End If

                            Next

                        End If

                        'スタート側がマッチングしていない場合
                        If ((bMultiV = False) And (bArcTo = False)) Then

                            'アークの終端頂点
                            j = ptHeadArc(lArcLp).lRecCnt - 1

                            ' The last vertex is searched only in rings where the start was not
                            ' found in this pass.
                            For lSoutoLp = lpfrom To lpto - 1

                                'アークの頂点と対象ポリゴンのポイントが等しい場合
                                If (fncDegPtEqChk(ptPointArc(j + ptHeadArc(lArcLp).lPosition).dX, ptPointPgn(lSoutoLp).dX, ptPointArc(j + ptHeadArc(lArcLp).lPosition).dY, ptPointPgn(lSoutoLp).dY) = True) Then

                                    bArcTo = True

                                    'マッチング点を設定
                                    lTo = lSoutoLp

                                End If

                            Next

                        End If

                        'スタート側、終端点がともにマッチングしている場合
                        If (bArcfrom = True) And (bArcTo = True) Then

                            ' Both ends are placed; the remaining rings are skipped.
                            Exit For

                        End If

                    Next 'アーク開始点判定ループ

                    'スタート側、終端点がともにマッチングしている場合
                    If (bArcfrom = True) And (bArcTo = True) Then

                        'ポリゴン指定の順路に準じたアークリストを作成
                        clsArcMatchW.lSt = lfromHit
                        ' Both directions are stored, so the output step can find an entry from
                        ' either end point and continue to the other end.
                        clsArcMatchW.lEd = lTo
                        clsArcMatchW.kNo = ptHeadArc(lArcLp).sOrgNum

                        'ダブルの挿入
                        clsArcMSW.Add(clsArcMatchW.Copy(Nothing), "", 0, 0)

                        'マッチング済みにセット
                        ptHeadArc(lArcLp).errFlag = False

                        ' lMatchCnt rises by two per bridge, since both directions are written to
                        ' the output.
                        lKeyHit = lKeyHit + 1

                        '出力レコードが有る場合
                        lMatchCnt = lMatchCnt + 1

                        'ポリゴン指定の順路に準じたアークリストを作成
                        clsArcMatchW.lSt = lTo
                        clsArcMatchW.lEd = lfromHit
                        clsArcMatchW.kNo = "-" & ptHeadArc(lArcLp).sOrgNum

                        'ダブルの挿入
                        clsArcMSW.Add(clsArcMatchW.Copy(Nothing), "", 0, 0)

                        '出力レコードが有る場合
                        lMatchCnt = lMatchCnt + 1

                    End If

                    'すべてのアークがマッチングした場合
                    If (lKeyHit = UBound(lOrikaesi) - 1) Then

                        ' Enough bridges: one per later ring, UBound(lOrikaesi) - 1. Example: {0,
                        ' 5, 9, 14} gives three rings and needs two bridges.
                        bDirSetNG = False

                        Exit For

                    End If

                End If

            Next

            If (bDirSetNG = True) Then

                ' Too few bridges, so the result is Nothing.
                fncArcOrgNDegGet_Multi = Nothing

            Else
                'アーク欠損チェック/格納作業===== =======================================================-START

                ReDim strArcOrgN((lMatchCnt - 1))

                ' The output array has one slot per recorded match, bridge directions included;
                ' lOutIdx is the last filled slot.
                lOutIdx = -1

                ' Walks the first ring's arcs in their sorted order, splicing in a later ring
                ' wherever a bridge starts at an arc's end point.
                For i = 1 To clsArcMSo.Count()

                    lOutIdx = lOutIdx + 1

                    strArcOrgN(lOutIdx) = clsArcMSo.Item(i).kNo

                    'クラスの最終レコードが存在する場合
                    If (clsArcMSW.Item(CStr(clsArcMSo.Item(i).lEd)) Is Nothing = False) Then

                        ' The bridge found from this end point is written right after the arc it
                        ' leaves from.
                        lOutIdx = lOutIdx + 1

                        'アークオーダ番号の設定
                        strArcOrgN(lOutIdx) = clsArcMSW.Item(CStr(clsArcMSo.Item(i).lEd)).kNo

                        ' sKeyHit is the bridge's far end point, on a later ring.
                        sKeyHit = CStr(clsArcMSW.Item(CStr(clsArcMSo.Item(i).lEd)).lEd)

                        For j = 1 To colArcMat.Count

                            ' Finds the later ring whose list holds an entry keyed by that point.
                            If (colArcMat(j).Item(sKeyHit) Is Nothing = False) Then

                                For lSoutoLp = 1 To colArcMat(j).Count

                                    ' Under Option Compare Text this key comparison ignores case.
                                    If (colArcMat(j).Item(lSoutoLp).key = sKeyHit) Then

                                        lfirst = lSoutoLp

                                        Exit For

                                    End If

                                Next

                                ' Writes the ring rotated to start at the bridge point; example:
                                ' with three entries and lfirst = 2 the order is 2, 3, 1.
                                For lSoutoLp = lfirst To colArcMat(j).Count

                                    lOutIdx = lOutIdx + 1

                                    'アークオーダ番号の設定
                                    strArcOrgN(lOutIdx) = colArcMat(j).Item(lSoutoLp).kNo

                                Next

                                ' Wraps to the entries before the bridge point.
                                For lSoutoLp = 1 To lfirst - 1

                                    lOutIdx = lOutIdx + 1

                                    'アークオーダ番号の設定
                                    strArcOrgN(lOutIdx) = colArcMat(j).Item(lSoutoLp).kNo

                                Next

                                Exit For

                            End If

                        Next

                        ' The bridge entry found from the far end point is written last, leading
                        ' back to the first ring.
                        lOutIdx = lOutIdx + 1

                        strArcOrgN(lOutIdx) = clsArcMSW.Item(sKeyHit).kNo

                    End If

                Next

                ' The String array is returned through the Object result.
                fncArcOrgNDegGet_Multi = strArcOrgN

            End If
            'アーク欠損チェック/格納作業処理 =======================================================-END

            clsArcMatch = Nothing
            ' Cleanup runs only on paths that reach this point; the GoTo exits skip it.
            clsArcMSB = Nothing
            colArcMat = Nothing
            clsArcMSo = Nothing
            clsArcMatchW = Nothing
            clsArcMSW = Nothing

        Catch ex As Exception

            ' Any exception ends with Nothing; the message is logged only when gLogDMChk is True.
            fncArcOrgNDegGet_Multi = Nothing
            If gLogDMChk = True Then
                subMyLogWrite("fncArcOrgNDegGet_Multi(マルチパートのポリゴンデータとアークデータを比較し、ポリゴンファイルのアーク指定レコードを取得（緯度経度用）): " & ex.Message, "システムエラー.txt", True)

            End If

        End Try

' Reached by GoTo when a ring has no match or a ring point is uncovered. The function returns
' Nothing and the cleanup assignments are skipped.
DoExit:

    End Function

    '        fncDegPtEqChk
    '        概要        :   ２点が同一ポイントかをチェック（緯度経度用）
    '        パラメータ  :   I-x1    :   座標１(x)
    '                        I-x2    :   座標２(x)
    '                        I-y1    :   座標１(y)
    '                        I-y2    :   座標２(y)
    '        戻り値      :   Ｂｏｏｌｅｅａｎ　：　同一の場合、ＴＲＵＥ／ＦＡＬＳＥ
    '        備考        :
    Private Function fncDegPtEqChk(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Boolean

        ' Compares the straight-line distance in the raw coordinate units against gTolerance, with
        ' no correction for longitude spacing.
        Dim dSQ As Double
        Dim dX As Double
        Dim dY As Double

        Try

            '座標の差
            dX = x1 - x2
            ' Both differences keep their sign; squaring below removes it.
            dY = y1 - y2

            '２点間距離
            dSQ = Math.Sqrt((dX * dX) + (dY * dY))

            ' Exact equality is accepted even when gTolerance is zero or negative.
            If dSQ = 0 Then
                fncDegPtEqChk = True

            ElseIf dSQ < gTolerance Then
                ' The test is strictly less than; example: differences 0.3 and 0.4 give a distance
                ' of 0.5, which is False when gTolerance is 0.5.
                fncDegPtEqChk = True

            Else
                fncDegPtEqChk = False

            End If

        Catch ex As Exception

            ' An exception counts as not equal, so the calling match simply fails at that vertex.
            fncDegPtEqChk = False
            If gLogDMChk = True Then
                subMyLogWrite("fncDegPtEqChk(２点が同一ポイントかをチェック（緯度経度用）): " & ex.Message, "システムエラー.txt", True)

            End If

        End Try

    End Function

#End Region

End Module
