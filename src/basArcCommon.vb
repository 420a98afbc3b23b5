' An ArcMap add-in module that holds program-wide state and supplies map and geodatabase helpers.
' Most helpers walk the layers of the focus map to find a layer, its workspace path or a list of
' names or objects, matching by dataset name, browse name or display name. Other helpers copy a
' feature class between personal (.mdb) and file (.gdb) geodatabases, add a stored feature class
' as layers inside a named group layer, and read the settings table from GDBNAME. Every helper
' catches its own exceptions. It writes to the system error log only while gLogDMChk is True, and
' then returns Nothing, an empty string or False.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Partial Module basArcCommon

    Public ERRLOGPath As String      'エラーログパス
    Public ERRLOGFlg As Boolean         'エラーログ保存フラグ（True:保存　False:不保存）
    Public ERRLOGFileName As String    'エラーログファイル名

    ''' <summary>
    ''' GDBNAME is the geodatabase path that GetSettingData opens, so it must be set before that
    ''' call.
    ''' </summary>
    Public MASTERMDB As String, MASTERGDB As String, BasePath As String, BasePath2 As String, GDBNAME As String, gDir As String, NewOld As String
    Public KUBUN As String, SOKUCHIKEI As Integer, VER As String
    Public CHOSAKANRIBANGOU As String, KASENCODE As String, CHOSANENDO As String, CHOSACHIKUBANGOU As String
    ''' <summary>
    ''' Evaluated once when the module is first used, so it holds the application object current at
    ''' that moment.
    ''' </summary>
    Public gApp As ESRI.ArcGIS.Framework.IApplication = My.ArcMap.ThisApplication
    Private MakeAllPolygon As Boolean
    Private IsError As Boolean
    Private IsWarning As Boolean
    Private ErrorMsg As New List(Of String)
    Private WarningMsg As New List(Of String)
    Public gZFNameHaveDName As Boolean
    Public gCutShpByMesh As Boolean
    ''' <summary>
    ''' Gates every subMyLogWrite call in this module; with it False, failures here are silent and
    ''' show only as Nothing, "" or False results.
    ''' </summary>
    Public gLogDMChk As Boolean                                     '動作設定でログ出力
    Public gEditTipText As Boolean

    Public gTolerance As Double

    Public EditLayerName As String
    Public EditFeatureClassName As String
    Public EditCommand As String

    Public ptHeadArc() As tHeadRec
    Public ptPointArc() As tPoint
    Public ptHeadArcOrg() As tHeadRec
    Public ptPointArcOrg() As tPoint

    Public ptHeadPgn() As tHeadRec
    Public ptDictionaryOfPolygonAndArcNo As Dictionary(Of String, List(Of String))
    Public ptPointPgn() As tPoint
    Public ptHeadPgnOrg() As tHeadRec
    Public ptPointPgnOrg() As tPoint

    Public ptHeadPnt() As tHeadRec
    Public ptPointPnt() As tPoint
    Public ptHeadPntOrg() As tHeadRec
    Public ptPointPntOrg() As tPoint
    Private ptHeadMesh() As tHeadMeshRec
    Private ptPointMesh() As tPoint

    Public ptHeadAtr() As tHeadRec
    Public ptHeadAtrIndex As Dictionary(Of String, Integer)
    Public ptAtrMen() As String

    Public gvlArrowHyoujiSize As Long
    Public gvlDMOutputScale As Long, gcArrowSize As Long, gcDMOutputFormat As String

    Public gMember0() As Boolean
    Public gMember1() As String
    Public gMember2() As String
    Public gMember3() As String
    Public gMember4() As String
    Public gMember5() As String
    Public gMember6() As String
    Public gMember7() As String
    Public gMember8() As String
    Public gMember9() As String
    Public gMember10() As String

    Public MeshMakeNumber As String
    Public gCombinationFlg As Boolean
    Public CheckPolygonFlg As Boolean
    Private createOIDs As List(Of Integer)

    ''' <summary>
    ''' Returns the first focus-map layer whose dataset Name equals psFCLayerN, ignoring case
    ''' because both sides are upper-cased, or Nothing when no layer matches or an exception occurs.
    ''' </summary>
    Public Function fncGetLayerObjct_FC(ByVal psFCLayerN As String) As ILayer
        'レイヤの取得（フィーチャクラス名）
        Dim m_map As IMap
        Dim bDef As Boolean
        Dim pDocument As IMxDocument
        Dim pEnumLayer As IEnumLayer
        Dim lyr As ILayer
        Dim m_uid As UID
        Dim m_Dataset As IDataset

        m_uid = New UID
        Try
            ' The UID filters the enumeration to layers exposing one interface, and the True
            ' passed to Layers makes the walk recurse into group layers.
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next

            Do Until lyr Is Nothing
                ' Each layer is treated as an IDataset; if one cannot be, the exception goes to
                ' the Catch and the whole search returns Nothing rather than skipping that layer.
                m_Dataset = lyr
                bDef = UCase$(psFCLayerN) = UCase$(m_Dataset.Name)
                If bDef = True Then
                    Exit Do
                End If
                lyr = pEnumLayer.Next
            Loop
            ' When the loop runs out, lyr is Nothing, so a miss returns Nothing without a separate
            ' check.
            fncGetLayerObjct_FC = lyr
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetLayerObjct(レイヤー取得（フィーチャクラス名）) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncGetLayerObjct_FC = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same walk as fncGetLayerObjct_FC, but it matches on the dataset BrowseName rather than Name,
    ''' again upper-casing both sides.
    ''' </summary>
    Public Function fncGetLayerObjct(ByVal psLayerN As String) As ILayer
        'レイヤの取得（レイヤー名）
        Dim m_map As IMap
        Dim bDef As Boolean
        Dim pDocument As IMxDocument
        Dim pEnumLayer As IEnumLayer
        Dim lyr As ILayer
        Dim m_uid As UID
        Dim m_Dataset As IDataset

        m_uid = New UID
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            ' Preset so that a full loop with no match yields Nothing.
            fncGetLayerObjct = Nothing
            Do Until lyr Is Nothing
                m_Dataset = lyr
                bDef = psLayerN.ToUpper = m_Dataset.BrowseName.ToUpper
                If bDef = True Then
                    fncGetLayerObjct = lyr
                    Exit Do
                End If
                lyr = pEnumLayer.Next
            Loop

        Catch ex As Exception
            If gLogDMChk = True Then
                ' This logs with False as the last argument, while the FC-name lookup passes True.
                Call subMyLogWrite("fncGetLayerObjct(レイヤーの取得（レイヤー名）) Error: " & ex.Message, "システムエラー.txt", False)
            End If
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Collects every filtered layer in map order, including those inside group layers, into a new
    ''' list; on error it returns Nothing rather than a partial list.
    ''' </summary>
    Public Function fncGetLayerObjctAll() As List(Of ILayer)
        'レイヤの一覧を取得
        Dim m_map As IMap
        Dim pDocument As IMxDocument
        Dim pEnumLayer As IEnumLayer
        Dim lyr As ILayer
        Dim m_uid As UID
        Dim m_Dataset As IDataset

        m_uid = New UID
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            Dim res As New List(Of ILayer)
            Do Until lyr Is Nothing
                ' The result is unused, but the cast still runs, so a layer that is not an
                ' IDataset aborts the listing into the Catch.
                m_Dataset = lyr
                res.Add(lyr)
                lyr = pEnumLayer.Next
            Loop
            Return res
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetLayerObjct(レイヤーの取得（レイヤー名）) Error: " & ex.Message, "システムエラー.txt", False)
            End If
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the layer whose BrowseName matches psLayerN, ignoring case, and returns the PathName
    ''' of its dataset's workspace; a miss or an error gives "".
    ''' </summary>
    Public Function fncGetLayerGDBPath(ByVal psLayerN As String) As String
        'レイヤ名からレイヤーのGDBパスを取得
        Dim m_map As IMap
        Dim bDef As Boolean
        Dim pDocument As IMxDocument
        Dim pEnumLayer As IEnumLayer
        Dim lyr As ILayer
        Dim m_uid As UID
        Dim m_Dataset As IDataset
        Dim pWorkspace As IWorkspace

        m_uid = New UID
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            fncGetLayerGDBPath = ""
            Do Until lyr Is Nothing
                m_Dataset = lyr
                bDef = psLayerN.ToUpper = m_Dataset.BrowseName.ToUpper
                If bDef = True Then
                    pWorkspace = m_Dataset.Workspace
                    fncGetLayerGDBPath = pWorkspace.PathName
                    Exit Do
                End If
                lyr = pEnumLayer.Next
            Loop

        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetLayerGDBPath(レイヤー名からレイヤーのGDBパスを取得) Error: " & ex.Message, "システムエラー.txt", False)
            End If
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Copies ClassName from the FromGDBName geodatabase into the FeatureDataSet feature dataset of
    ''' ToGDBName and returns True on success. The first Try opens the source class, validates its
    ''' fields and finds the geometry field. The second sets the spatial grid and runs the
    ''' conversion. A failure in either block is logged and returns False.
    ''' </summary>
    Public Function CopyFeatureClass(ByVal FromGDBName As String, ByVal ToGDBName As String, ByVal ClassName As String, ByVal FeatureDataSet As String) As Boolean
        Dim pWorkspaceName As IWorkspaceName
        Dim pFieldChecker As IFieldChecker = Nothing
        Dim pDataConverter As IFeatureDataConverter = Nothing
        Dim pFields As IFields = Nothing
        Dim pNewFields As IFields = Nothing
        Dim OldFeatureClassName As IFeatureClassName = Nothing
        Dim OldDatasetName As IDatasetName = Nothing
        Dim SpRefField As IField = Nothing
        Dim NewDatasetName As IDatasetName = Nothing
        Dim NewFeatureClassName As IFeatureClassName = Nothing
        Dim pGeometryDef As IGeometryDef = Nothing
        Dim pGeometryDefEdit As IGeometryDefEdit = Nothing
        Dim NewWorkSpaceName As IWorkspaceName = Nothing
        Dim NewFeatureDataSetName As IFeatureDatasetName = Nothing
        Dim fc As IFeatureClass = Nothing
        Dim pName As IName
        Dim i As Integer
        Dim errors As IEnumFieldError

        Try
            'NewWorkspaceName(出力先GDBの参照)
            NewWorkSpaceName = New WorkspaceName
            ' The workspace type comes from the last three characters of the path, upper-cased:
            ' "x.mdb" gives "MDB" and the Access factory, "x.gdb" gives "GDB" and the file
            ' geodatabase factory. Any other ending leaves the factory ProgID unset.
            If VB.Right(ToGDBName, 3).ToUpper = "MDB" Then
                'MDBを格納する場合
                NewWorkSpaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory"
            ElseIf VB.Right(ToGDBName, 3).ToUpper = "GDB" Then
                'GDBを格納する場合
                NewWorkSpaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
            End If
            NewWorkSpaceName.PathName = ToGDBName

            ' The output feature dataset is named inside the target workspace; the new class is
            ' created inside it because this name is passed to ConvertFeatureClass.
            NewFeatureDataSetName = New FeatureDatasetName
            NewDatasetName = NewFeatureDataSetName
            NewDatasetName.WorkspaceName = NewWorkSpaceName
            NewDatasetName.Name = FeatureDataSet

            pWorkspaceName = New WorkspaceName
            If VB.Right(FromGDBName, 3).ToUpper = "MDB" Then
                'MDBを格納する場合
                pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory"
            ElseIf VB.Right(FromGDBName, 3).ToUpper = "GDB" Then
                'GDBを格納する場合
                pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
            End If
            pWorkspaceName.PathName = FromGDBName

            OldFeatureClassName = New FeatureClassName
            OldDatasetName = OldFeatureClassName
            OldDatasetName.WorkspaceName = pWorkspaceName
            ' Only the class name is set on the output class name; its location comes from the
            ' feature dataset name given to the converter.
            NewFeatureClassName = New FeatureClassName
            NewDatasetName = NewFeatureClassName
            NewDatasetName.Name = ClassName

            OldDatasetName.WorkspaceName = pWorkspaceName
            OldDatasetName.Name = ClassName

            OldDatasetName = OldFeatureClassName
            pName = OldFeatureClassName
            ' Opening through IName is the first point where a wrong path or class name fails; it
            ' lands in the first Catch and returns False.
            fc = pName.Open
            pFields = fc.Fields
            pFieldChecker = New FieldChecker
            ' FieldChecker fills pNewFields with a field set adjusted for the target workspace.
            ' The conversion uses pNewFields rather than the source fields; the errors enumeration
            ' is not examined.
            pFieldChecker.Validate(pFields, errors, pNewFields)
            'エラーのため SpatialReference を書き換える
            For i = 0 To pNewFields.FieldCount
                If pNewFields.Field(i).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then
                    SpRefField = pNewFields.Field(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("新規作成したGDBへレイヤー作成" & " Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try

        Try
            '見つかった時の処理。
            'GeometryDefEditインタフェースを設定する。
            pGeometryDef = SpRefField.GeometryDef
            ' GeometryDef is cast to its edit interface so the grid settings can be changed on the
            ' same object that is later passed to ConvertFeatureClass.
            pGeometryDefEdit = pGeometryDef
            ' One spatial index grid of size 0.01 is written into the geometry definition the
            ' output class will use.
            pGeometryDefEdit.GridCount = 1
            pGeometryDefEdit.GridSize(0) = 0.01
            pDataConverter = New FeatureDataConverter

            ' No query filter is passed, so all features are copied. The empty string is the
            ' configuration keyword, 1000 is how many features are written between flushes, and 0
            ' is the parent window handle.
            pDataConverter.ConvertFeatureClass(OldFeatureClassName, Nothing, _
                NewFeatureDataSetName, NewFeatureClassName, pGeometryDef, _
                pNewFields, "", 1000, 0)
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("新規作成したGDBへフィーチャクラスを転送 Error: (" & ClassName & "を転送中)  " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the display names (ILayer.Name) of the filtered layers in map order, which may
    ''' differ from the dataset names that fncGetFCNames returns; on error it returns Nothing.
    ''' </summary>
    Public Function fncGetLayerNames() As ArrayList
        'レイヤ名一覧を取得（ArrayListを返す）
        Dim m_map As ESRI.ArcGIS.Carto.IMap
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
        Dim lyr As ESRI.ArcGIS.Carto.ILayer
        Dim m_uid As ESRI.ArcGIS.esriSystem.IUID
        m_uid = New ESRI.ArcGIS.esriSystem.UID
        Dim rtnArrayList As New ArrayList
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            Do Until lyr Is Nothing
                rtnArrayList.Add(lyr.Name)
                lyr = pEnumLayer.Next
            Loop

            Return rtnArrayList
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetLayerNames(フィーチャレイヤー一覧を取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like fncGetLayerNames, but it adds each layer's dataset BrowseName, the value the BrowseName
    ''' lookups above compare against.
    ''' </summary>
    Public Function fncGetFCNames() As ArrayList
        'FC名一覧を取得（ArrayListを返す）
        Dim m_map As ESRI.ArcGIS.Carto.IMap
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
        Dim lyr As ESRI.ArcGIS.Carto.ILayer
        Dim m_uid As ESRI.ArcGIS.esriSystem.IUID
        m_uid = New ESRI.ArcGIS.esriSystem.UID
        Dim rtnArrayList As New ArrayList
        Dim m_Dataset As ESRI.ArcGIS.Geodatabase.IDataset
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            Do Until lyr Is Nothing
                m_Dataset = lyr
                rtnArrayList.Add(m_Dataset.BrowseName)
                lyr = pEnumLayer.Next
            Loop

            Return rtnArrayList
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetFCNames Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the filtered layers as feature layers in map order, or Nothing on error.
    ''' </summary>
    Public Function fncGetFCObjects() As List(Of IFeatureLayer)
        'FC一覧を取得（ilistを返す）
        Dim m_map As ESRI.ArcGIS.Carto.IMap
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
        Dim lyr As ESRI.ArcGIS.Carto.ILayer
        Dim m_uid As ESRI.ArcGIS.esriSystem.IUID
        m_uid = New ESRI.ArcGIS.esriSystem.UID
        Dim rtnList As New List(Of IFeatureLayer)
        Dim m_Dataset As ESRI.ArcGIS.Geodatabase.IDataset
        Try
            m_uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"

            pDocument = My.ArcMap.Document
            m_map = pDocument.FocusMap
            pEnumLayer = m_map.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            Do Until lyr Is Nothing
                m_Dataset = lyr
                ' With Option Strict Off, the IDataset reference is converted to IFeatureLayer at
                ' run time; a failed conversion ends up in the Catch.
                rtnList.Add(m_Dataset)
                lyr = pEnumLayer.Next
            Loop

            Return rtnList
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("fncGetFCObjects Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a feature-class name in the geodatabase at GDBPath, lets the layer factory make
    ''' layers from it and inserts each one into the group layer named GroupLayerName. Errors are
    ''' only logged, and as a Sub it gives the caller no sign of failure.
    ''' </summary>
    Public Sub CreateLayerFromGeodatabaseName(ByVal GDBPath As String, ByVal FCName As String, ByVal FCAliasName As String, ByVal GroupLayerName As String)
        'FeatureClass名から「ArcMapにレイヤーを追加」

        Dim FeatureClassName As ESRI.ArcGIS.Geodatabase.IFeatureClassName
        Dim DataSetName As ESRI.ArcGIS.Geodatabase.IDatasetName
        Dim LayerEnumerator As ESRI.ArcGIS.Carto.IEnumLayer
        Dim FeatureDataConverter As ESRI.ArcGIS.Geodatabase.IFeatureDataConverter
        Dim pGroupLayer As IGroupLayer
        Dim pLayer As ILayer
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pNameFC As ESRI.ArcGIS.esriSystem.IName
        Dim mapLayers As IMapLayers

        FeatureClassName = Nothing
        DataSetName = Nothing
        FeatureDataConverter = Nothing

        Dim LayerFactory As ESRI.ArcGIS.Carto.ILayerFactoryHelper
        LayerFactory = New ESRI.ArcGIS.Carto.LayerFactoryHelperClass

        Try
            pDocument = My.ArcMap.Document
            pMap = pDocument.FocusMap

            Dim pWorkspaceName As IWorkspaceName
            pWorkspaceName = New ESRI.ArcGIS.Geodatabase.WorkspaceName
            ' Picks the workspace factory from the path ending in the same way as
            ' CopyFeatureClass.
            If VB.Right(GDBPath, 3).ToUpper = "MDB" Then
                'MDBを格納する場合
                pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory"
            ElseIf VB.Right(GDBPath, 3).ToUpper = "GDB" Then
                'GDBを格納する場合
                pWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
            End If
            pWorkspaceName.PathName = GDBPath

            FeatureClassName = New ESRI.ArcGIS.Geodatabase.FeatureClassName

            DataSetName = FeatureClassName
            DataSetName.WorkspaceName = pWorkspaceName
            DataSetName.Name = FCName
            pNameFC = FeatureClassName
            ' The factory may return more than one layer for the name, which is why the loop below
            ' walks the whole enumeration.
            LayerEnumerator = LayerFactory.CreateLayersFromName(pNameFC)
            LayerEnumerator.Reset()
            pLayer = LayerEnumerator.Next
            ' Only the first layer from the factory receives FCAliasName; any further layers keep
            ' their own names.
            pLayer.Name = FCAliasName
            mapLayers = pMap
            ' The group is found by its display name among the group layers of the map.
            pGroupLayer = GetLayerObjct_Grp(pMap, GroupLayerName)
            Do Until pLayer Is Nothing
                ' Each layer is inserted at position 0 of the group, so with several layers the
                ' last one inserted ends up on top.
                mapLayers.InsertLayerInGroup(pGroupLayer, pLayer, False, 0)
                pLayer = LayerEnumerator.Next
            Loop

        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("CreateLayerFromGeodatabaseName(GDBの格納されているフィーチャクラスをArcMapに追加) Error: " & ex.Message, "システムエラー.txt", True)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Returns the first group layer in pMap, searched recursively, whose display name equals
    ''' psLayerN, or Nothing when none matches or on error. The match ignores case only because of
    ''' Option Compare Text.
    ''' </summary>
    Public Function GetLayerObjct_Grp(ByVal pMap As ESRI.ArcGIS.Carto.IMap, ByVal psLayerN As String) As ILayer
        Dim bDef As Boolean
        Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
        Dim lyr As ESRI.ArcGIS.Carto.ILayer
        Dim m_uid As ESRI.ArcGIS.esriSystem.IUID
        m_uid = New ESRI.ArcGIS.esriSystem.UID

        Try
            m_uid.Value = "{EDAD6644-1810-11D1-86AE-0000F8751720}"

            pEnumLayer = pMap.Layers(m_uid, True)
            pEnumLayer.Reset()
            lyr = pEnumLayer.Next
            Do Until lyr Is Nothing
                bDef = psLayerN = lyr.Name

                If bDef = True Then
                    Exit Do
                End If
                lyr = pEnumLayer.Next
            Loop
            GetLayerObjct_Grp = lyr
        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("GetLayerObjct_Grp(レイヤーの取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens the GDBNAME geodatabase through clsGeoDB and opens the DefSetting table with an empty
    ''' where clause. It then assigns to GetData the result of one getRecNext call on the cursor, so
    ''' only one record is read. It returns False when the cursor is Nothing or any step throws.
    ''' </summary>
    Public Function GetSettingData(ByRef GetData() As String) As Boolean
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim cnt As Long
        Dim clsGeo As clsGeoDB = Nothing


        Try
            clsGeo = New clsGeoDB
            clsGeo.GDBOpen(GDBNAME)
            '設定した情報をSetting.GDBのDefSettingテーブルから取得

            Using comRel As New ComReleaser()
                pCursor = clsGeo.OpenTable("DefSetting", "", cnt)
                ' The ComReleaser releases the cursor when the Using block ends, and this also
                ' happens on the Return statements inside it.
                comRel.ManageLifetime(pCursor)
                If pCursor Is Nothing Then
                    Return False
                End If
                ' GetData is assigned only on this path, so after a False result the caller's
                ' array is left as it was passed in.
                GetData = clsGeo.getRecNext(pCursor)
                Return True
                'comRelは Disposeされる
            End Using

        Catch ex As Exception
            If gLogDMChk = True Then
                Call subMyLogWrite("GetSettingData(GDBテーブルから情報を取得) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try
    End Function


End Module
