Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>J13 メッシュ作成 (issue 11): MapPointEdit on ２次メッシュ (frmMeshmake), ３次メッシュ and R_SOHAN_MSH (frmSplitInput).</summary>
Public Class MeshMakeTests
    Inherits HostTest

    Private Shared Function Panel() As dcwEditLayer
        Return CType(CType(EditLayerExt.GetSelectionCountWindow(), ESRI.ArcGIS.ArcMapUI.DockWindow).Control, dcwEditLayer)
    End Function

    ''' <summary>In the edit session: the layer chosen in the edit-layer window, and メッシュ作成 as command.</summary>
    Private Shared Sub Choose(layerName As String)
        Panel().lstLayer.SelectedItem = layerName
        Panel().lstCommand.SelectedIndex = -1 ' (EditCommand was reset by NewInstall)
        Panel().lstCommand.SelectedItem = "メッシュ作成"
    End Sub

    Private Shared Function Features(fcName As String) As List(Of IFeature)
        Dim c = CType(fncGetLayerObjct(fcName), IFeatureLayer).FeatureClass.Search(Nothing, False)
        Dim r As New List(Of IFeature), f = c.NextFeature()
        Do Until f Is Nothing
            r.Add(f) : f = c.NextFeature()
        Loop
        Return r
    End Function

    Private Shared Function Value(f As IFeature, field As String) As String
        Return CStr(f.Value(f.Fields.FindField(field)))
    End Function

    Private Shared Function Box(f As IFeature) As String
        Dim e = GeometryBridge.EnvelopeOf(f.Shape)
        Return String.Join(" ", {e.XMin, e.YMin, e.XMax, e.YMax}.Select(Function(d) Math.Round(d, 4)))
    End Function

    <Fact>
    Public Sub Mesh2MakesOnePolygonPerCodeAndMesh3TenByTenCellsOfTheSelectedOne()
        CreateGDBTests.CreateThroughForm(TestEnv.NewInstall(), 0, 1, 1)
        TestEnv.Host.Click("EditStart")
        Choose("２次メッシュ")

        ' a code of 5 digits is refused; Cancel clears the codes of an earlier run: nothing is made
        MeshMakeNumber = "533945"
        Dim msgs As New List(Of String)
        TestEnv.RunModal(Sub() TestEnv.Host.Click("MapPointEdit"),
                         Sub(f)
                             CType(f, frmMeshmake).txtMeshCd.Text = "53394"
                             f.BeginInvoke(Sub() TestEnv.Click(f, "btnOK"))
                         End Sub,
                         CreateGDBTests.Ok(msgs),
                         Sub(f) TestEnv.Click(f, "btnCancel"))
        Assert.Equal({"２次メッシュコードは６桁の数字をカンマ区切りで入力してください。"}, msgs)
        Assert.Empty(Features("Mesh2"))

        TestEnv.RunModal(Sub() TestEnv.Host.Click("MapPointEdit"),
                         Sub(f)
                             CType(f, frmMeshmake).txtMeshCd.Text = "533945, 533946"
                             TestEnv.Click(f, "btnOK")
                         End Sub)
        Dim m2 = Features("Mesh2")
        Assert.Equal({"533945", "533946"}, m2.Select(Function(f) Value(f, "Mesh2_ID")))
        Assert.Equal("139.625 35.6667 139.75 35.75", Box(m2(0)))
        Assert.Equal("139.75 35.6667 139.875 35.75", Box(m2(1)))

        Choose("３次メッシュ")
        CType(fncGetLayerObjct("Mesh2"), IFeatureSelection).Add(m2(0))
        TestEnv.Host.Click("MapPointEdit")
        Dim m3 = Features("Mesh3")
        Assert.Equal(100, m3.Count)
        Assert.All(m3, Sub(f) Assert.Equal("533945", Value(f, "Mesh2_ID")))
        Assert.Equal(Enumerable.Range(0, 100).Select(Function(i) CStr(53394500 + i)), m3.Select(Function(f) Value(f, "Mesh3_ID")))
        Assert.Equal("139.625 35.6667 139.6375 35.675", Box(m3(0)))
        Assert.Equal("139.7375 35.7417 139.75 35.75", Box(m3(99)))
    End Sub

    <Fact>
    Public Sub FloodAreaPolygonSplitThreeByTwoGivesSixNumberedCells()
        CreateGDBTests.CreateThroughForm(TestEnv.NewInstall(), 0, 1, 1)
        Assert.True(CreateFeature(MASTERGDB, GDBNAME, "R_SOHAN_MSH", "流域図"))
        Dim ws = CType(New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory().OpenFromFile(GDBNAME, 0), IFeatureWorkspace)
        Dim layer As IFeatureLayer = New FeatureLayer With {.FeatureClass = ws.OpenFeatureClass("R_SOHAN_MSH"), .Name = "想定氾濫区域メッシュ(RA2002)"}
        CreateGDBTests.Map.AddLayer(layer)
        Dim area = layer.FeatureClass.CreateFeature()
        area.Shape = GeometryBridge.FromWkt("POLYGON ((139.6 35.6, 139.9 35.6, 139.9 35.8, 139.6 35.8, 139.6 35.6))", esriGeometryType.esriGeometryPolygon, Nothing)
        area.Store()
        TestEnv.Host.Click("EditStart")
        Choose("想定氾濫区域メッシュ(RA2002)")
        Panel().btnSelectAll.PerformClick()

        TestEnv.RunModal(Sub() TestEnv.Host.Click("MapPointEdit"), Sub(f) TestEnv.Click(f, "btnCancel"))
        Assert.Single(Features("R_SOHAN_MSH"))

        TestEnv.RunModal(Sub() TestEnv.Host.Click("MapPointEdit"),
                         Sub(f)
                             Dim frm = CType(f, frmSplitInput)
                             frm.nudSplitX.Value = 3 : frm.nudSplitY.Value = 2
                             TestEnv.Click(f, "btnOK")
                         End Sub)
        Dim cells = Features("R_SOHAN_MSH").Skip(1).ToList()
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, cells.Select(Function(f) Value(f, "メッシュ番号")))
        Assert.Equal("139.6 35.6 139.7 35.7", Box(cells(0)))
        Assert.Equal("139.8 35.7 139.9 35.8", Box(cells(5)))
    End Sub
End Class
