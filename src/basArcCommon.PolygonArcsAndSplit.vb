' Matches the vertex ring of one polygon against arcs held in shared arrays (ptPointPgn,
' ptHeadArc, ptPointArc) to find which arcs, in which direction, make up its boundary, and drives
' an arc split on the single selected feature of a named layer. The matching function moves a
' circular cursor over the polygon vertices and tries each arc forward, then reversed. It keeps a
' progress code per vertex so that a failed attempt can be undone and a successful one committed.
' It returns the arc IDs in ring order, or Nothing when any vertex stays uncovered. The split
' function clears Arrow_Id on the selected feature, then executes an ArcMap command item found by
' UID.
Option Compare Text
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase

Partial Module basArcCommon

#Region "構造体"

#End Region

#Region "グローバル変数"

    '編集対象レイヤー

#End Region

    'ポリゴンデータとアークデータを比較し、ポリゴンファイルのアーク指定レコードを取得（緯度経度用）
    Private Function fncArcOrgNDegGet() As Object

        ' The result is a String array with one arc ID per arc that lies along the polygon ring,
        ' prefixed with "-" when the arc matched only in reverse. Nothing is returned when no arc
        ' matched, when some vertex is left uncovered, or on any runtime error, such as
        ' Collection.Add meeting a duplicate start key. As a side effect, ptHeadArc(i).errFlag
        ' ends False for each placed arc and True for the other arcs checked.
        On Error GoTo ErrHandler

        Dim NextRec As Long
        Dim ArrowFlag As Boolean
        Dim ArcFlag As Boolean
        Dim EqFlag As Boolean
        Dim RecCnt As Long

        Dim i As Long, j As Long, k As Long, l As Long, n As Long, o As Long
        ' One code per polygon vertex: 0 untouched, 1 tentatively hit as an arc end, 2 tentatively
        ' hit as an end twice, 3 committed as the end of one placed arc, 4 committed end
        ' tentatively hit by a second arc, 5 tentatively hit as an interior or loop point, 6 fully
        ' covered. A failed attempt rolls codes back (1 and 5 to 0, 2 to 1, 4 to 3); a success
        ' commits them (1 to 3, and 2, 4 and 5 to 6).
        Dim intArrowChk() As Integer
        Dim ArcLoopChk() As Boolean
        Dim EqStartRec As Long

        Dim strSortedKeys() As String
        Dim strArcOrgN() As String
        ' Collects, in placement order, the polygon index where each placed arc starts; "-999"
        ' marks unused slots so they are skipped when the keys are gathered for sorting.
        Dim strStartKeyTemp() As String

        If True Then
            '変数初期化
            fncArcOrgNDegGet = Nothing
            ReDim intArrowChk(UBound(ptPointPgn))
            For i = 0 To UBound(ptPointPgn)
                intArrowChk(i) = 0
            Next i

            ' j is the vertex cursor shared by all arcs. It cycles over 0 to UBound-1 only,
            ' because the last element is kept as the closing copy of vertex 0. It carries over
            ' from one arc to the next, so each search resumes after the previous match.
            j = 0
            RecCnt = 0

            'オールマイティコレクションのコレクションを宣言
            Dim oColArrayReachOrg As New Collection

            ReDim strStartKeyTemp(UBound(ptPointPgn))
            For i = 0 To UBound(ptPointPgn)
                strStartKeyTemp(i) = "-999"
            Next i

            '始端と終端が等しいかをチェック
            ReDim ArcLoopChk(UBound(ptHeadArc))
            ' An arc whose first and last coordinates are exactly equal is flagged as a loop; its
            ' last point is later left out of matching (NextRec = 1) because it repeats the first.
            For i = 0 To UBound(ptHeadArc) - 1
                ptHeadArc(i).errFlag = True
                If ptPointArc(ptHeadArc(i).lPosition).dX = ptPointArc(ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt - 1).dX And ptPointArc(ptHeadArc(i).lPosition).dY = ptPointArc(ptHeadArc(i).lPosition + ptHeadArc(i).lRecCnt - 1).dY Then
                    ArcLoopChk(i) = True
                End If
            Next i

            'アークとポリゴンの等価点を検索し、ポリゴンの始終端の属性に
            'アーク属性と同じ内水面等級型IDをセット
            'アークIDリストを作成
            ArrowFlag = False
            For i = 0 To UBound(ptHeadArc) - 1
                If ptHeadArc(i).errFlag = False Then
                    GoTo ArcNextCtrl
                End If
                ' Saves the cursor so that a failed forward or reverse attempt can restart from
                ' the same vertex.
                k = j
                ArcFlag = True
                EqFlag = False
                If ArcLoopChk(i) = True Then
                    NextRec = 1
                Else
                    NextRec = 0
                End If
                ' Arc point 0 may match any vertex found by scanning the ring from j, but after a
                ' match each following arc point must match the very next vertex. The first
                ' mismatch after a match, or no match at all for point 0, ends the pass with
                ' ArcFlag True, meaning failure. ArcFlag turns False only after two consecutive
                ' matches and stays False if the run reaches the arc's end.
                For n = 0 To ptHeadArc(i).lRecCnt - 1 - NextRec
                    For o = 0 To UBound(ptPointPgn) - 1
                        If fncDegPtEqChk(ptPointArc(n + ptHeadArc(i).lPosition).dX, ptPointPgn(j).dX, ptPointArc(n + ptHeadArc(i).lPosition).dY, ptPointPgn(j).dY) = True Then
                            '等価点があるとき
                            If EqFlag = True Then
                                ArcFlag = False
                            Else
                                EqFlag = True
                                ' Marks the vertex where the matched run begins; it becomes the
                                ' collection key that later orders the arcs around the ring.
                                EqStartRec = j
                            End If
                            If ArcLoopChk(i) = True Then
                                'ループしていて始終端と等しい場合
                                If intArrowChk(j) = 0 Then
                                    intArrowChk(j) = 5
                                End If
                            Else
                                'ループしていない
                                If n = 0 Or n = ptHeadArc(i).lRecCnt - 1 Then
                                    'アークの始終端にあたっている場合
                                    If intArrowChk(j) = 0 Then
                                        intArrowChk(j) = 1
                                    ElseIf intArrowChk(j) = 1 Then
                                        intArrowChk(j) = 2
                                    ElseIf intArrowChk(j) = 3 Then
                                        intArrowChk(j) = 4
                                    End If
                                Else
                                    'アークの中間にあたっている場合
                                    If intArrowChk(j) = 0 Then
                                        intArrowChk(j) = 5
                                    End If
                                End If
                            End If
                            ' Keeps the closing element in step with vertex 0, because the all-6
                            ' checks scan up to UBound(ptPointPgn) inclusive.
                            If j = 0 Then intArrowChk(UBound(ptPointPgn)) = intArrowChk(0)
                            If j = UBound(ptPointPgn) - 1 Then
                                j = 0
                            Else
                                j = j + 1
                            End If
                            GoTo NextN2
                        ElseIf EqFlag = True Then
                            EqFlag = False
                            ArcFlag = True
                            GoTo NextN2
                        Else
                            If j = UBound(ptPointPgn) - 1 Then
                                j = 0
                            Else
                                j = j + 1
                            End If
                        End If
                    Next o
NextN2:
                    If EqFlag = False And ArcFlag = True Then
                        Exit For
                    End If

                Next n
                'アーク付け替えか選択アーク最終レコードが隣接ポイントと
                '重なっている時の処理
                If ArcFlag = True Then
                    ' The forward pass failed, so its tentative codes are undone and the cursor is
                    ' restored before the arc is tried reversed.
                    For n = 0 To UBound(ptPointPgn)
                        If intArrowChk(n) = 5 Or intArrowChk(n) = 1 Then
                            intArrowChk(n) = 0
                        ElseIf intArrowChk(n) = 2 Then
                            intArrowChk(n) = 1
                        ElseIf intArrowChk(n) = 4 Then
                            intArrowChk(n) = 3
                        End If
                    Next n
                    j = k

                    EqFlag = False
                    ' Follows the same rules as the forward pass, but walks arc points from the
                    ' last (or second-to-last for a loop) down to 0.
                    For n = (ptHeadArc(i).lRecCnt - 1 - NextRec) To 0 Step -1
                        For o = 0 To UBound(ptPointPgn) - 1
                            If fncDegPtEqChk(ptPointArc(n + ptHeadArc(i).lPosition).dX, ptPointPgn(j).dX, ptPointArc(n + ptHeadArc(i).lPosition).dY, ptPointPgn(j).dY) = True Then
                                '等価点があるとき
                                If EqFlag = True Then
                                    ArcFlag = False
                                Else
                                    EqFlag = True
                                    EqStartRec = j
                                End If
                                If ArcLoopChk(i) = True Then
                                    'ループしていて始終端と等しい場合
                                    If intArrowChk(j) = 0 Then
                                        intArrowChk(j) = 5
                                    End If
                                Else
                                    'ループしていない
                                    If n = 0 Or n = ptHeadArc(i).lRecCnt - 1 Then
                                        'アークの始終端にあたっている場合
                                        If intArrowChk(j) = 0 Then
                                            intArrowChk(j) = 1
                                        ElseIf intArrowChk(j) = 1 Then
                                            intArrowChk(j) = 2
                                        ElseIf intArrowChk(j) = 3 Then
                                            intArrowChk(j) = 4
                                        End If
                                    Else
                                        'アークの中間にあたっている場合
                                        If intArrowChk(j) = 0 Then
                                            intArrowChk(j) = 5
                                        End If
                                    End If
                                End If
                                If j = 0 Then intArrowChk(UBound(ptPointPgn)) = intArrowChk(0)
                                If j = UBound(ptPointPgn) - 1 Then
                                    j = 0
                                Else
                                    j = j + 1
                                End If
                                GoTo NextN1
                            ElseIf EqFlag = True Then
                                EqFlag = False
                                ArcFlag = True
                                GoTo NextN1
                            Else
                                If j = UBound(ptPointPgn) - 1 Then
                                    j = 0
                                Else
                                    j = j + 1
                                End If
                            End If
                        Next o
NextN1:
                        If EqFlag = False And ArcFlag = True Then
                            Exit For
                        End If

                    Next n
                    If ArcFlag = True Then
                        For n = 0 To UBound(ptPointPgn)
                            If intArrowChk(n) = 5 Or intArrowChk(n) = 1 Then
                                intArrowChk(n) = 0
                            ElseIf intArrowChk(n) = 2 Then
                                intArrowChk(n) = 1
                            ElseIf intArrowChk(n) = 4 Then
                                intArrowChk(n) = 3
                            End If
                        Next n
                        j = k
                    Else
                        '選択アークIDをコレクションに追加
                        oColArrayReachOrg.Add("-" & ptHeadArc(i).sOrgNum, CStr(EqStartRec), Nothing, Nothing)
                        strStartKeyTemp(RecCnt) = CStr(EqStartRec)
                        ptHeadArc(i).errFlag = False
                        RecCnt = RecCnt + 1
                        ArrowFlag = True
                        For n = 0 To UBound(ptPointPgn)
                            If intArrowChk(n) = 2 Or intArrowChk(n) = 4 Or intArrowChk(n) = 5 Then
                                intArrowChk(n) = 6
                            ElseIf intArrowChk(n) = 1 Then
                                intArrowChk(n) = 3
                            End If
                        Next n
                    End If
                Else
                    'アークIDをコレクションに追加
                    oColArrayReachOrg.Add(ptHeadArc(i).sOrgNum, CStr(EqStartRec), Nothing, Nothing)
                    strStartKeyTemp(RecCnt) = CStr(EqStartRec)
                    ptHeadArc(i).errFlag = False
                    RecCnt = RecCnt + 1
                    ArrowFlag = True
                    For n = 0 To UBound(ptPointPgn)
                        If intArrowChk(n) = 2 Or intArrowChk(n) = 4 Or intArrowChk(n) = 5 Then
                            intArrowChk(n) = 6
                        ElseIf intArrowChk(n) = 1 Then
                            intArrowChk(n) = 3
                        End If
                    Next n
                End If
                ' After each arc, the search stops early once every vertex is 6. Example: vertices
                ' 0 to 3 plus closing element 4; arc A on 0,1,2 leaves codes 3,6,3,0,3 with key
                ' "0" and j=3. Arc B on 2,3,0 is found after scanning j=3,0,1,2; it turns 2 and 0
                ' into 4 and 3 into 5, and all are committed to 6. Keys "0","2" then yield A, B.
                ArcFlag = False
                For n = 0 To UBound(ptPointPgn)
                    If intArrowChk(n) <> 6 Then
                        ArcFlag = True
                        Exit For
                    End If
                Next n
                If ArcFlag = False Then Exit For
ArcNextCtrl:

            Next i
            ' Nothing is returned both when no arc matched and when at least one vertex is not
            ' fully covered.
            If ArrowFlag = False Then
                fncArcOrgNDegGet = Nothing
            Else
                ArcFlag = False
                For n = 0 To UBound(ptPointPgn)
                    If intArrowChk(n) <> 6 Then
                        ArcFlag = True
                        Exit For
                    End If
                Next n
                If ArcFlag = True Then
                    fncArcOrgNDegGet = Nothing
                Else
                    ' The start keys are gathered, sorted with SortStrKeys and looked up in the
                    ' collection, so the returned IDs follow the sorted start keys rather than the
                    ' order of ptHeadArc.
                    ReDim strSortedKeys(oColArrayReachOrg.Count - 1)
                    l = 0
                    For i = 0 To UBound(ptPointPgn)
                        If strStartKeyTemp(i) <> "-999" Then
                            strSortedKeys(l) = strStartKeyTemp(i)
                            l = l + 1
                        End If
                    Next i
                    'ソート（小さい順に並び替え）
                    SortStrKeys(strSortedKeys, 0, UBound(strSortedKeys))
                    ReDim strArcOrgN(oColArrayReachOrg.Count - 1)
                    For i = 0 To UBound(strSortedKeys)
                        strArcOrgN(i) = oColArrayReachOrg(strSortedKeys(i))
                    Next i

                    fncArcOrgNDegGet = strArcOrgN
                End If
            End If
            oColArrayReachOrg = Nothing
        End If

        Exit Function

ErrHandler:
        ' The error is written to the log only when gLogDMChk is set; the caller just sees
        ' Nothing.
        If gLogDMChk = True Then Call subMyLogWrite("fncArcOrgNDegGet(ポリゴンデータとアークデータを比較し、ポリゴンファイルのアーク指定レコードを取得（緯度経度用）) Error: " & Err.Description, "システムエラー.txt", True)
        fncArcOrgNDegGet = Nothing
        Exit Function
    End Function

    '機能　 : アークの分割をする
    '返り値 : 中断またはエラーのとき True
    '機能説明 : アークの分割をする
    '引数　 : psFeatureName   レイヤファイル名
    Public Function fncArcSplit(ByVal psFeatureName As String) As Boolean
        ' Returns False only when the command item was found and executed. Every early exit (layer
        ' not found, zero or several features selected, command not found) and any exception give
        ' True.
        Dim bRetBln As Boolean
        Dim pSplitCmdItem As ICommandItem
        Dim pDoc As IDocument
        Dim pUID As UID = New UID
        Dim pFeature As IFeature
        Dim pCursor As IFeatureCursor
        Dim pFtrSelect As IFeatureSelection
        Dim pFtrLayer As ILayer
        Dim pMxDoc As IMxDocument
        Dim pSelectionSet As ISelectionSet

        Dim Index As Long

        Try
            Using com As New ComReleaser()
                '初期化
                bRetBln = False
                pMxDoc = My.ArcMap.Document

                pFtrLayer = fncGetLayerObjct(psFeatureName)
                If pFtrLayer Is Nothing Then
                    MsgBox(EditLayerName & "レイヤーがありません。", vbCritical + vbOKOnly, "エラー")
                    bRetBln = True
                    GoTo VariableEnd
                End If

                ' The implicit cast from ILayer to IFeatureSelection relies on Option Strict Off.
                ' The checks below require exactly one selected feature.
                pFtrSelect = pFtrLayer
                pSelectionSet = pFtrSelect.SelectionSet

                If pSelectionSet.Count < 1 Then
                    MsgBox(EditLayerName & "のアークが選択されていません。", vbExclamation + vbOKOnly, "アーク分割")
                    bRetBln = True
                    GoTo VariableEnd
                End If

                If pSelectionSet.Count <> 1 Then
                    MsgBox(EditLayerName & "のアークが複数選択されています。", vbExclamation + vbOKOnly, "アーク分割")
                    bRetBln = True
                    GoTo VariableEnd
                End If

                pCursor = Nothing
                pSelectionSet.Search(Nothing, False, pCursor)
                ' The cursor is registered with the ComReleaser, so it is released when the Using
                ' block ends, including on the GoTo exits, because leaving a Using block runs its
                ' disposal.
                com.ManageLifetime(pCursor)

                pFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing

                    ' When the feature class has no Arrow_Id field, FindField gives -1 and nothing
                    ' is cleared, but Store is still called.
                    Index = pFeature.Fields.FindField("Arrow_Id")
                    If Index <> -1 Then
                        pFeature.Value(Index) = Nothing
                    End If
                    pFeature.Store()

                    pFeature = pCursor.NextFeature
                Loop

                pDoc = My.ArcMap.Document

                ' The command item executed below is looked up by this UID among the document's
                ' command bars.
                pUID.Value = "{5609B740-112F-11D2-84A9-0000F875B9C6}"

                pSplitCmdItem = pDoc.CommandBars.Find(pUID, False, False)

                ' If the command is not found, the function returns True without splitting,
                ' although Arrow_Id has already been cleared.
                If pSplitCmdItem Is Nothing Then
                    bRetBln = True
                    GoTo VariableEnd
                End If

                pSplitCmdItem.Execute()

                ' Redraws only the geography phase of the active view so the command's result
                ' appears.
                pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            End Using
        Catch ex As Exception
            If gLogDMChk = True Then Call subMyLogWrite("fncArcSplit(アークの分割) Error: " & ex.Message, "システムエラー.txt", True)
            bRetBln = True
        End Try

VariableEnd:
        ' Normal completion, every GoTo exit and the exception path all reach this assignment.
        fncArcSplit = bRetBln
    End Function

End Module
