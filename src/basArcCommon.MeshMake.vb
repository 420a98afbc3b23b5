' Builds grid-cell polygons in editable layers of the focus map, and provides helpers that delete,
' select or zoom to features. Mesh2_Make turns codes typed into frmMeshmake into MESH2 cells.
' Mesh3_Make splits each selected MESH2 cell into a 10 by 10 grid in MESH3. HanranMesh_Make
' divides the bounding box of the polygon held in ptHeadPgn/ptPointPgn into a chosen number of
' rows and columns. The three builders need an active edit session and put all their inserts in
' one editor operation, which is aborted on any exception. Every method logs exceptions to
' システムエラー.txt only when gLogDMChk is True.
Option Compare Text
#Region "Imports"
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

#End Region

Partial Module basArcCommon
#Region "モジュール変数"

#End Region

    ''' <summary>
    ''' Returns True when the MESH2 layer is missing or an exception occurs, and False once every
    ''' code is stored. It also returns False, by default, when nothing is entered or no edit
    ''' session is active, so a caller cannot tell a cancel from success.
    ''' </summary>
    Public Function Mesh2_Make() As Boolean
#Region "2次メッシュ作成"
        Dim iMesh As Long
        Dim lMeshIdFld As Long
        Dim pFeaLay As IFeatureLayer
        Dim pFeaClass As IFeatureClass
        Dim pFea As IFeature
        Dim pPnt As IPoint
        Dim pNewPointColl As IPointCollection
        Dim dMinX As Double
        Dim dMinY As Double
        Dim pMxDoc As IMxDocument
        Dim mcsForm As New frmMeshmake
        Dim sMeshCds() As String = Nothing
        Dim east As Double
        Dim nor As Double
        Try
            pFeaLay = fncGetLayerObjct("MESH2")
            If pFeaLay Is Nothing Then
                MsgBox("２次メッシュレイヤーが存在しません。", MsgBoxStyle.Critical, "エラー")
                Return True
            End If
            pFeaClass = pFeaLay.FeatureClass
            ' FindField gives -1 when the field is absent; cells are still drawn, but the guard
            ' below then skips writing their ID.
            lMeshIdFld = pFeaClass.Fields.FindField("Mesh2_ID")
            mcsForm.ShowDialog()
            ' MeshMakeNumber is read after the dialog closes; empty text ends the method before
            ' the editor is touched.
            If MeshMakeNumber = "" Then
                Exit Function
            End If
            ' fncChkMeshCmStr fills sMeshCds from the entered text; one feature is built per element.
            Call fncChkMeshCmStr(MeshMakeNumber, sMeshCds)
            Dim pEditor As ESRI.ArcGIS.Editor.IEditor
            Dim pEditorUID As ESRI.ArcGIS.esriSystem.IUID
            pEditorUID = New ESRI.ArcGIS.esriSystem.UID
            pEditorUID.Value = "esriEditor.Editor"
            ' The editor extension is looked up by its ProgID, and the method silently does
            ' nothing unless an edit session is already running.
            pEditor = gApp.FindExtensionByCLSID(pEditorUID)
            If pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                Exit Function
            End If
            ' All inserts form one undoable step; the inner Catch aborts it, so a failure partway
            ' leaves none of this run's cells.
            pEditor.StartOperation()
            Try

#Region "２分の１地域メッシュの作成"
                For iMesh = 0 To UBound(sMeshCds)
                    ' Each code is split by position into two 2-digit and two 1-digit parts, for
                    ' example "533946" gives dMinY=53, dMinX=39, nor=4, east=6. The strings are
                    ' converted to Double implicitly, so a non-digit character throws
                    ' InvalidCastException, which aborts the operation and makes the method return
                    ' True.
                    dMinY = Left(sMeshCds(iMesh), 2)
                    dMinX = Mid(sMeshCds(iMesh), 3, 2)
                    nor = Mid(sMeshCds(iMesh), 5, 1)
                    east = Right(sMeshCds(iMesh), 1)

                    pPnt = New Point
                    pFea = pFeaClass.CreateFeature
                    pNewPointColl = New Polygon
                    ' The ring runs top-left, top-right, bottom-right, bottom-left, then back to
                    ' top-left to close it. For "533946", X spans 139+6*0.125=139.75 to 139.875,
                    ' and Y spans (53+4*0.125)*2/3≈35.6667 to (53+5*0.125)*2/3=35.75.
                    pPnt.X = 100 + dMinX + east * 0.125
                    pPnt.Y = (dMinY + (nor + 1) * 0.125) * 2 / 3
                    pNewPointColl.AddPoint(pPnt)
                    pPnt.X = 100 + dMinX + (east + 1) * 0.125
                    pPnt.Y = (dMinY + (nor + 1) * 0.125) * 2 / 3
                    pNewPointColl.AddPoint(pPnt)
                    pPnt.X = 100 + dMinX + (east + 1) * 0.125
                    pPnt.Y = (dMinY + (nor) * 0.125) * 2 / 3
                    pNewPointColl.AddPoint(pPnt)
                    pPnt.X = 100 + dMinX + (east) * 0.125
                    pPnt.Y = (dMinY + (nor) * 0.125) * 2 / 3
                    pNewPointColl.AddPoint(pPnt)
                    pPnt.X = 100 + dMinX + (east) * 0.125
                    pPnt.Y = (dMinY + (nor + 1) * 0.125) * 2 / 3
                    pNewPointColl.AddPoint(pPnt)
                    pFea.Shape = pNewPointColl
                    If lMeshIdFld >= 0 Then pFea.Value(lMeshIdFld) = sMeshCds(iMesh)
                    ' Called before Store, so whatever it sets on the feature is saved with it.
                    Call subSetFeatureID(pFea, 0)
                    pFea.Store()
                Next
                ' Set only after the loop finishes, so an exception in any iteration skips it and
                ' the outer Catch returns True.
                Mesh2_Make = False
#End Region

                pEditor.StopOperation("２次メッシュ作成")
            Catch
                pEditor.AbortOperation()
                Throw
            End Try

            ' The redraw happens after the operation is closed, so the new cells are drawn from
            ' committed data.
            pMxDoc = My.ArcMap.Document
            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
        Catch ex As Exception
            Mesh2_Make = True
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("Mesh2_Make(２次メッシュの作成): " & ex.Message, "システムエラー.txt", True)
        End Try
#End Region
    End Function

    ''' <summary>
    ''' Returns True when a layer or the MESH2 selection is missing, or when an exception occurs. It
    ''' returns False after every selected cell has produced its 100 children, and also returns
    ''' False when it leaves because no edit session is active.
    ''' </summary>
    Public Function Mesh3_Make() As Boolean
#Region "原図データの元となるメッシュを作成する"
        '■２次メッシュに注意
        '２次メッシュに面糸を重複してはいけません。
        '注意してください。
#End Region

#Region "処理内容"

#Region "3次メッシュの作成"

#Region "2次メッシュの検索"
        '2次メッシュを検索し、
        '1塊のSHPについて
        'MESH2に値が入っていないなら、エラー出す
#End Region

#Region "3次メッシュの作成"
        '基本の動作
        '１．MESH2をカットする
        'MESH3に挿入する
        '３．MESH3の属性にMESh2と同様の内容を設定する。
#End Region

#End Region

#End Region

#Region "3次メッシュの作成"
        Dim eX As Double
        Dim eY As Double
        Dim iCnt As Long
        Dim iCnt2 As Long
        Dim lMesh3IdFld As Long
        Dim lMesh2IdFld As Long
        Dim lMesh3ParentFld As Long
        Dim pFeaClass_2 As IFeatureClass
        Dim pFeaClass_3 As IFeatureClass
        Dim pFea_2 As IFeature
        Dim pFea_3 As IFeature
        Dim pPnt As IPoint
        Dim pNewPointColl As IPointCollection
        Dim sMesh2_ID As String
        Dim lMesh3Cd As Long
        Dim nor As Double
        Dim east As Double
        Dim dMX As Double
        Dim dMY As Double
        Dim NX As Double
        Dim NY As Double
        Dim pFeaSel As IFeatureSelection
        Dim pFeaCur As IFeatureCursor
        Dim pFeaLay_2 As IFeatureLayer
        Dim pFeaLay_3 As IFeatureLayer
        Dim pSelSet As ISelectionSet
        Dim pMxDoc As IMxDocument


        Try
            ' ComReleaser frees the cursor registered below when the Using block ends, including
            ' on the early Returns and on exceptions.
            Using rc As New ComReleaser
                pMxDoc = My.ArcMap.Document
                pFeaLay_2 = fncGetLayerObjct("MESH2")
                If pFeaLay_2 Is Nothing Then
                    MsgBox("２次メッシュレイヤーがありません。", MsgBoxStyle.Critical, "エラー")
                    Return True
                End If
                pFeaLay_3 = fncGetLayerObjct("MESH3")
                If pFeaLay_3 Is Nothing Then
                    MsgBox("３次メッシュレイヤーがありません。", MsgBoxStyle.Critical, "エラー")
                    Return True
                End If
                pFeaClass_2 = pFeaLay_2.FeatureClass
                lMesh2IdFld = pFeaClass_2.Fields.FindField("Mesh2_ID")
                pFeaClass_3 = pFeaLay_3.FeatureClass
                ' lMesh3ParentFld indexes the Mesh2_ID field in MESH3, so every cell keeps its parent's
                ' code; the cell's own code goes in lMesh3IdFld.
                lMesh3ParentFld = pFeaClass_3.Fields.FindField("Mesh2_ID")
                lMesh3IdFld = pFeaClass_3.Fields.FindField("Mesh3_ID")

                '画面上で２次メッシュを選択して、チェックを入れてください。
                pFeaSel = CType(pFeaLay_2, ESRI.ArcGIS.Carto.IFeatureSelection)
                ' Only the cells selected on the MESH2 layer are processed; an empty selection
                ' stops the method before any edit starts.
                pSelSet = pFeaSel.SelectionSet
                If pSelSet.Count < 1 Then
                    MsgBox("２次メッシュが選択されていません。", MsgBoxStyle.Critical, "エラー")
                    Return True
                End If

                Dim pEditor As ESRI.ArcGIS.Editor.IEditor
                Dim pEditorUID As ESRI.ArcGIS.esriSystem.IUID
                pEditorUID = New ESRI.ArcGIS.esriSystem.UID
                pEditorUID.Value = "esriEditor.Editor"
                pEditor = gApp.FindExtensionByCLSID(pEditorUID)
                If pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                    Exit Function
                End If
                pEditor.StartOperation()
                Try

                    pFeaCur = Nothing
                    ' With no filter, the search returns every selected feature. Passing False for
                    ' recycling gives a separate feature object on each NextFeature call.
                    pSelSet.Search(Nothing, False, pFeaCur)

                    rc.ManageLifetime(pFeaCur)

                    pFea_2 = pFeaCur.NextFeature
                    pPnt = New Point

                    Do Until pFea_2 Is Nothing
                        ' The parent code is read as text. Its digits feed both the geometry and
                        ' the child codes, so it must have the same 6-character layout Mesh2_Make
                        ' writes.
                        sMesh2_ID = pFea_2.Value(lMesh2IdFld)

#Region "２次メッシュIDの分解"
                        ' The split is the same as in Mesh2_Make, but here nor is the 2-digit row,
                        ' east the 2-digit column, and NY/NX the single digits.
                        nor = Left(sMesh2_ID, 2)
                        east = Mid(sMesh2_ID, 3, 2)
                        NY = Mid(sMesh2_ID, 5, 1)
                        NX = Right(sMesh2_ID, 1)
#End Region

#Region "２分の１地域メッシュに内挿した形で、3次メッシュを作成します。"
                        ' dMX is already a final X value, while dMY is left unscaled; the 2/3
                        ' factor is applied to the whole Y expression at each point. For "533946",
                        ' dMX=139.75 and dMY=53.5.
                        dMX = 100 + east + NX * 0.125
                        dMY = nor + NY * 0.125

                        ' iCnt is the row (Y) and iCnt2 the column (X). Each step is 0.0125, a
                        ' tenth of the parent's 0.125 span, so the 100 children tile the parent
                        ' exactly.
                        For iCnt = 0 To 9
                            For iCnt2 = 0 To 9
                                pFea_3 = pFeaClass_3.CreateFeature
                                pNewPointColl = New Polygon
                                eY = iCnt
                                eX = iCnt2

                                ' Same closed ring order as in Mesh2_Make. For example, with row 2
                                ' and column 7 under "533946", X spans 139.8375 to 139.85 and Y
                                ' spans 53.525*2/3≈35.6833 to 53.5375*2/3≈35.6917.
                                pPnt.X = dMX + eX * 0.0125
                                pPnt.Y = (dMY + (eY + 1) * 0.0125) * 2 / 3
                                pNewPointColl.AddPoint(pPnt)
                                pPnt.X = dMX + (eX + 1) * 0.0125
                                pPnt.Y = (dMY + (eY + 1) * 0.0125) * 2 / 3
                                pNewPointColl.AddPoint(pPnt)
                                pPnt.X = dMX + (eX + 1) * 0.0125
                                pPnt.Y = (dMY + (eY) * 0.0125) * 2 / 3
                                pNewPointColl.AddPoint(pPnt)
                                pPnt.X = dMX + (eX) * 0.0125
                                pPnt.Y = (dMY + (eY) * 0.0125) * 2 / 3
                                pNewPointColl.AddPoint(pPnt)
                                pPnt.X = dMX + (eX) * 0.0125
                                pPnt.Y = (dMY + (eY + 1) * 0.0125) * 2 / 3
                                pNewPointColl.AddPoint(pPnt)
                                pFea_3.Shape = pNewPointColl
                                ' The row and column digits are appended as text and then
                                ' converted to Long, so "533946" with row 2 and column 7 becomes
                                ' 53394627.
                                lMesh3Cd = sMesh2_ID & iCnt & iCnt2
                                If lMesh3ParentFld >= 0 Then pFea_3.Value(lMesh3ParentFld) = sMesh2_ID
                                If lMesh3IdFld >= 0 Then pFea_3.Value(lMesh3IdFld) = lMesh3Cd
                                Call subSetFeatureID(pFea_3, 0)
                                pFea_3.Store()
                                ' Cleared so each child gets a new feature and polygon, while pPnt
                                ' is reused for every vertex.
                                pFea_3 = Nothing
                                pNewPointColl = Nothing
                            Next
                        Next
#End Region

                        pFea_2 = pFeaCur.NextFeature()
                    Loop
                    Mesh3_Make = False
                    pEditor.StopOperation("３次メッシュ作成")
                Catch
                    pEditor.AbortOperation()
                    Throw
                End Try

                pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            End Using
        Catch exc As Exception
            Mesh3_Make = True
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("Mesh3_Make(３次メッシュの作成): " & exc.Message, "システムエラー.txt", True)
        End Try
#End Region

    End Function

#Region "フィーチャの削除"
    ''' <summary>
    ''' Deletes every selected feature of the named layer, searching all feature layers, including
    ''' those inside group layers. Returns True when the layer is missing, nothing is selected, or
    ''' an exception occurs, and False after deletion.
    ''' </summary>
    Public Function fncDelFeature(pFeatureName As String) As Boolean
        '編集レイヤの選択選択をすべて削除する。
        Dim pFeaCur As IFeatureCursor
        Dim pFea As IFeature
        Dim pFeaSel As IFeatureSelection
        Dim pSelSet As ISelectionSet
        Dim pUid As New UID
        Dim pLayEnum As IEnumLayer
        Dim pLay As ILayer
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument
        Try
            Using rc As New ComReleaser
                fncDelFeature = False
                ' Passing True with the feature-layer UID makes the enumeration descend into group
                ' layers.
                pUid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'IFeatureLayer
                pMxDoc = My.ArcMap.Document
                pMap = pMxDoc.FocusMap
                pLayEnum = pMap.Layers(pUid, True)
                pLay = fncFindLayer(pLayEnum, pFeatureName, True)
                If pLay Is Nothing Then
                    MsgBox(EditLayerName & " レイヤーがありません。", MsgBoxStyle.Critical, "エラー")
                    Return True
                End If
                pFeaSel = CType(pLay, ESRI.ArcGIS.Carto.IFeatureSelection)
                pSelSet = pFeaSel.SelectionSet
                If pSelSet.Count < 1 Then
                    MsgBox(EditLayerName & " が選択されていません。", MsgBoxStyle.Exclamation, "コマンド")
                    Return True
                End If

                pFeaCur = Nothing
                pSelSet.Search(Nothing, False, pFeaCur)
                rc.ManageLifetime(pFeaCur)
                ' Each feature is deleted as the cursor reaches it, and the whole view is redrawn
                ' once after the loop.
                pFea = pFeaCur.NextFeature()
                Do Until pFea Is Nothing
                    pFea.Delete()
                    pFea = pFeaCur.NextFeature
                Loop
                pMxDoc.ActiveView.Refresh()
            End Using

        Catch ex As Exception
            fncDelFeature = True
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("fncDelFeature(フィーチャの削除): " & ex.Message, "システムエラー.txt", True)
            Exit Function
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Returns True when ptHeadPgn does not have exactly the expected bound, the layer is missing,
    ''' or an exception occurs. It returns False after all pSplitX*pSplitY cells are stored, or when
    ''' it leaves because no edit session is active.
    ''' </summary>
    Public Function HanranMesh_Make(pSplitX As Long, pSplitY As Long) As Boolean
#Region "想定氾濫区域の作成"

        Dim iCnt As Long
        Dim iCnt2 As Long
        Dim lIdx As Long
        Dim pFeaLay As IFeatureLayer
        Dim pFeaClass As IFeatureClass
        Dim pFea As IFeature
        Dim pPnt As IPoint
        Dim pNewPointColl As IPointCollection
        Dim pMxDoc As IMxDocument
        Dim pMinPnt As IPoint
        Dim pMaxPnt As IPoint
        Dim dHaba As Double
        Dim dTakasa As Double
        Dim lBangou As Long
        Try
            pMxDoc = My.ArcMap.Document
            ' Only element 0 of ptHeadPgn is read. Its lRecCnt gives how many leading ptPointPgn
            ' entries make up the outline, so the array must have an upper bound of exactly 1.
            If UBound(ptHeadPgn) <> 1 Then
                MsgBox("想定氾濫区域メッシュの範囲が複数選択されています。", MsgBoxStyle.Critical, "エラー")
                Return True
            End If

            pFeaLay = fncGetLayerObjct("R_SOHAN_MSH")
            If pFeaLay Is Nothing Then
                MsgBox("想定氾濫区域メッシュレイヤーが存在しません。", MsgBoxStyle.Critical, "エラー")
                Return True
            End If

            Dim pEditor As ESRI.ArcGIS.Editor.IEditor
            Dim pEditorUID As ESRI.ArcGIS.esriSystem.IUID
            pEditorUID = New ESRI.ArcGIS.esriSystem.UID
            pEditorUID.Value = "esriEditor.Editor"
            pEditor = gApp.FindExtensionByCLSID(pEditorUID)
            If pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then
                Exit Function
            End If
            pEditor.StartOperation()
            Try

                pFeaClass = pFeaLay.FeatureClass
                lIdx = pFeaClass.Fields.FindField("メッシュ番号")
                ' This polygon only supplies the corner points; it is never stored.
                pNewPointColl = New Polygon
                pPnt = New Point
                For iCnt = 0 To ptHeadPgn(0).lRecCnt - 1
                    pPnt.X = ptPointPgn(iCnt).dX
                    pPnt.Y = ptPointPgn(iCnt).dY
                    pNewPointColl.AddPoint(pPnt)
                Next
                pMinPnt = fncMinPoint(pNewPointColl)
                pMaxPnt = fncMaxPoint(pNewPointColl)

                ' For example, a box from (0,0) to (100,50) with pSplitX=4 and pSplitY=2 gives
                ' cells 25 wide and 25 high. With a split of 0 the division yields no exception,
                ' but the loops below then run zero times, so no cells are made and the method
                ' still returns False.
                dHaba = (pMaxPnt.X - pMinPnt.X) / pSplitX
                dTakasa = (pMaxPnt.Y - pMinPnt.Y) / pSplitY
                lBangou = 0
                ' Rows start at the bottom (minimum Y) and columns run left to right, so numbering
                ' is row-major from the lower-left cell.
                For iCnt = 0 To pSplitY - 1
                    For iCnt2 = 0 To pSplitX - 1
                        pFea = pFeaClass.CreateFeature
                        pNewPointColl = New Polygon
                        pPnt.X = pMinPnt.X + dHaba * iCnt2
                        pPnt.Y = pMinPnt.Y + dTakasa * iCnt + dTakasa
                        pNewPointColl.AddPoint(pPnt)
                        pPnt.X = pMinPnt.X + dHaba * iCnt2 + dHaba
                        pPnt.Y = pMinPnt.Y + dTakasa * iCnt + dTakasa
                        pNewPointColl.AddPoint(pPnt)
                        pPnt.X = pMinPnt.X + dHaba * iCnt2 + dHaba
                        pPnt.Y = pMinPnt.Y + dTakasa * iCnt
                        pNewPointColl.AddPoint(pPnt)
                        pPnt.X = pMinPnt.X + dHaba * iCnt2
                        pPnt.Y = pMinPnt.Y + dTakasa * iCnt
                        pNewPointColl.AddPoint(pPnt)
                        pPnt.X = pMinPnt.X + dHaba * iCnt2
                        pPnt.Y = pMinPnt.Y + dTakasa * iCnt + dTakasa
                        pNewPointColl.AddPoint(pPnt)

                        pFea.Shape = pNewPointColl
                        ' Numbers run 1 to pSplitX*pSplitY and advance only when the field exists.
                        ' In the example above, row 1 and column 2 spans X 50–75 and Y 25–50 and
                        ' gets number 1*4+2+1=7.
                        If lIdx >= 0 Then
                            lBangou += 1
                            pFea.Value(lIdx) = lBangou
                        End If
                        Call subSetFeatureID(pFea, 0)
                        pFea.Store()
                    Next
                Next
                HanranMesh_Make = False
                pEditor.StopOperation("氾濫メッシュ作成")
            Catch
                pEditor.AbortOperation()
                Throw
            End Try

            pMxDoc.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
        Catch ex As Exception
            HanranMesh_Make = True
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("HanranMesh_Make(氾濫メッシュ作成): " & ex.Message, "システムエラー.txt", True)
        End Try
#End Region
    End Function

    ''' <summary>
    ''' Zooms the focus map to the combined extent of every feature layer that holds at least one
    ''' feature.
    ''' </summary>
    Public Sub MapRescale()
        Dim pAvi As IActiveView
        Dim pLayEnum As IEnumLayer
        Dim pEnv As IEnvelope
        Dim pFeaClass As IFeatureClass
        Dim pUID As New UID
        Dim pLay As ILayer
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument
        Dim pGeoFeaLay As IGeoFeatureLayer
        Dim iFlg As Integer
        Try
            pMxDoc = My.ArcMap.Document
            pMap = pMxDoc.FocusMap
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" 'IFeatureLayer
            pLayEnum = pMap.Layers(pUID, True)
            pLayEnum.Reset()
            pLay = pLayEnum.Next
            pEnv = New Envelope
            iFlg = 0
            Do Until pLay Is Nothing
                pGeoFeaLay = pLay
                pFeaClass = pGeoFeaLay.FeatureClass
                ' Empty layers are skipped so their area of interest cannot widen the result.
                If pFeaClass.FeatureCount(Nothing) <= 0 Then
                Else
                    ' The first non-empty layer seeds the envelope, and each later layer can only
                    ' push its edges outward, giving the union of all extents.
                    If iFlg = 0 Then
                        pEnv.XMax = pLay.AreaOfInterest.XMax
                        pEnv.YMax = pLay.AreaOfInterest.YMax
                        pEnv.XMin = pLay.AreaOfInterest.XMin
                        pEnv.YMin = pLay.AreaOfInterest.YMin
                        iFlg = iFlg + 1
                    Else
                        If pEnv.XMax < pLay.AreaOfInterest.XMax Then pEnv.XMax = pLay.AreaOfInterest.XMax
                        If pEnv.YMax < pLay.AreaOfInterest.YMax Then pEnv.YMax = pLay.AreaOfInterest.YMax
                        If pEnv.XMin > pLay.AreaOfInterest.XMin Then pEnv.XMin = pLay.AreaOfInterest.XMin
                        If pEnv.YMin > pLay.AreaOfInterest.YMin Then pEnv.YMin = pLay.AreaOfInterest.YMin
                        iFlg = iFlg + 1
                    End If
                End If
                pLay = pLayEnum.Next
            Loop
            pAvi = pMap
            ' When no layer has features, the current extent is left unchanged.
            If iFlg = 0 Then Exit Sub
            pAvi.Extent = pEnv
            pAvi.Refresh()
        Catch ex As Exception
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("MapRescale(レイヤーの全体表示) Error: " & ex.Message, "システムエラー.txt", True)
            Exit Sub
        End Try
    End Sub

#Region "全件選択"
    ''' <summary>
    ''' Replaces the named layer's selection with all of its features and redraws the view.
    ''' </summary>
    Public Sub SelFeatures(sFeatureName As String)
        Dim pFeaSel As IFeatureSelection
        Dim pMxDoc As IMxDocument

        ' エラー時の処理
        Try
            ' 処理
            pMxDoc = My.ArcMap.Document
            ' When fncGetLayerObjct returns Nothing, pFeaSel is Nothing and the call below throws,
            ' and the exception is only logged.
            pFeaSel = CType(fncGetLayerObjct(sFeatureName), ESRI.ArcGIS.Carto.IFeatureSelection)

            'すべて選択
            Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
            pQueryFilter.WhereClause = ""

            ' esriSelectionResultNew discards any earlier selection instead of adding to it, and
            ' False means all matching features are selected, not just one.
            pFeaSel.SelectFeatures(pQueryFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
            ' SelectionChanged notifies listeners of the layer so selection-dependent displays
            ' update before the redraw.
            pFeaSel.SelectionChanged()
            pMxDoc.ActiveView.Refresh()
            Exit Sub
        Catch ex As Exception
            If gLogDMChk = True Then Call basVBCommon.subMyLogWrite("SelFeatures(指定レイヤーの全件選択): " & ex.Message, "システムエラー.txt", True)
            Exit Sub
        End Try

    End Sub
#End Region

End Module
