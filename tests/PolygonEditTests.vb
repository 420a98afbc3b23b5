Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>ポリゴン定義・一括ポリゴン定義・ポリゴン編集・ポリゴンチェック, run by MapPointEdit.</summary>
Public Class PolygonEditTests
    Inherits HostTest

    Private Const Arcs As String = "水域界(KL1002)", Polygons As String = "水域(KA1003)"

    ''' <summary>The four sides of the square x0..x1 × 35..35.01, as line coordinates.</summary>
    Private Shared Function Square(x0 As String, x1 As String) As String()
        Dim c = {x0 & " 35", x0 & " 35.01", x1 & " 35.01", x1 & " 35"}
        Return Enumerable.Range(0, 4).Select(Function(i) c(i) & ", " & c((i + 1) Mod 4)).ToArray()
    End Function

    ''' <summary>
    ''' A river geodatabase whose arc layer 水域界 holds the lines (Id 1, or 6 for a "6:" line) and whose polygon layer
    ''' 水域 is empty, both in the map; the edit session is started. Returns the two layers.
    ''' </summary>
    Private Shared Function Install(ParamArray lines() As String) As IFeatureLayer()
        TestEnv.CreateThroughForm(TestEnv.NewInstall(), 0, 1, 1)
        Dim layers = {TestEnv.AddMasterLayer("K_SUIIKI_ARC", "河川図", Arcs), TestEnv.AddMasterLayer("K_SUIIKI_PGN", "河川図", Polygons)}
        For Each line In lines
            Dim f = layers(0).FeatureClass.CreateFeature()
            f.Shape = GeometryBridge.FromWkt("LINESTRING (" & line.Replace("6:", "") & ")", esriGeometryType.esriGeometryPolyline, Nothing)
            f.Value(f.Fields.FindField("Id")) = If(line.StartsWith("6:"), 6, 1)
            f.Store()
        Next
        TestEnv.Host.Click("EditStart")
        Return layers
    End Function

    ''' <summary>Chooses the layer in the edit-layer window (which clears its selection), then selects where.</summary>
    Private Shared Sub Pick(layer As IFeatureLayer, where As String)
        TestEnv.Panel().lstLayer.SelectedItem = layer.Name
        CType(layer, IFeatureSelection).SelectFeatures(New QueryFilter With {.WhereClause = where}, esriSelectionResultEnum.esriSelectionResultNew, False)
    End Sub

    ''' <summary>Runs the command by MapPointEdit; each message shown is noted and answered by the next button.</summary>
    Private Shared Function Run(command As String, ParamArray buttons() As String) As List(Of String)
        Dim msgs As New List(Of String)
        TestEnv.Panel().lstCommand.SelectedIndex = -1
        TestEnv.RunModal(Sub() TestEnv.RunEditCommand(command),
                         buttons.Select(Function(b) CType(Sub(m As Form)
                                                              msgs.Add(TestEnv.MessageText(m))
                                                              TestEnv.Click(m, b)
                                                          End Sub, Action(Of Form))).ToArray())
        Return msgs
    End Function

    ''' <summary>The layer's features as "Id|WKT", in OID order.</summary>
    Private Shared Function Shapes(layer As IFeatureLayer) As List(Of String)
        Return TestEnv.Features(layer).Select(Function(f) TestEnv.Value(f, "Id") & "|" & GeometryBridge.ToWkt(f.Shape)).ToList()
    End Function

    <Fact>
    Public Sub DefineAndEditAPolygonOfFourArcsWithALeadIn()
        Dim l = Install(Square("139", "139.01").Concat({"6:138.99 34.99, 139 35"}).ToArray())

        ' ポリゴン定義 of the four sides: the square with Id 0; a second time it is refused
        Pick(l(0), "Id = 1")
        Assert.Empty(Run("ポリゴン定義"))
        Assert.Equal({"0|POLYGON ((139 35, 139 35.01, 139.01 35.01, 139.01 35, 139 35))"}, Shapes(l(1)))
        Pick(l(0), "Id = 1")
        Assert.Equal({"既に同一ポリゴンが存在するためポリゴンの作成は出来ません。"}, Run("ポリゴン定義", "OK"))
        Assert.Single(Shapes(l(1)))

        ' ポリゴン編集: polygon and arcs in the map topology, the topology tool current; a dragged corner moves both arcs there
        Pick(l(1), "")
        Assert.Empty(Run("ポリゴン編集"))
        Assert.Equal("esriCore.TopologyEditTool", CType(TestEnv.Host.Application.CurrentTool, HostCommand).Id)
        Dim topo As New UID With {.Value = "esriEditorExt.TopologyExtension"}
        Assert.Equal(l, CType(TestEnv.Host.Application.FindExtensionByCLSID(topo), ESRI.ArcGIS.EditorExt.TopologyExtension).Layers)
        Dim ed = TestEnv.Host.Application.Editor
        ed.Geometry = GeometryBridge.CopyGeometry(l(1).FeatureClass.Search(Nothing, False).NextFeature().Shape)
        ed.MoveSketchVertex(2, 139.012, 35.013)
        ed.FinishSketch()
        Assert.Equal({"0|POLYGON ((139 35, 139 35.01, 139.012 35.013, 139.01 35, 139 35))"}, Shapes(l(1)))
        Assert.Equal({"1|LINESTRING (139 35, 139 35.01)", "1|LINESTRING (139 35.01, 139.012 35.013)", "1|LINESTRING (139.012 35.013, 139.01 35)",
                      "1|LINESTRING (139.01 35, 139 35)", "6|LINESTRING (138.99 34.99, 139 35)"}, Shapes(l(0)))
    End Sub

    <Fact>
    Public Sub DefinitionJoinsArcsWhoseEndsMeetWithinTheTolerance()
        Dim l = Install("139 35, 139 35.01", "139.000000005 35.01, 139.01 35.01", "139.01 35.01, 139.01 35", "139.01 35, 139 35")
        Pick(l(0), "")
        Assert.Empty(Run("ポリゴン定義"))
        Assert.Equal({"0|POLYGON ((139 35, 139 35.01, 139.000000005 35.01, 139.01 35.01, 139.01 35, 139 35))"}, Shapes(l(1)))
    End Sub

    <Fact>
    Public Sub CheckOnArcsDrawnWithoutAnIdSelectsThePolygonWhoseArcWasDeleted()
        Dim l = Install()
        TestEnv.DrawArcs(l(0), Square("139", "139.01").Concat(Square("139.02", "139.03")).Select(Function(side) "LINESTRING (" & side & ")").ToArray())
        Pick(l(0), "OBJECTID <= 4")
        Run("ポリゴン定義")
        Pick(l(0), "OBJECTID > 4")
        Run("ポリゴン定義")
        Assert.Equal(2, Shapes(l(1)).Count)

        ' ポリゴンチェック: all normal; then, with an arc of the second square deleted by the window's 削除, that polygon is selected
        Pick(l(1), "")
        Assert.Equal({Polygons & " は、すべて正常です。"}, Run("ポリゴンチェック", "OK"))
        Pick(l(0), "OBJECTID = 8")
        TestEnv.Panel().btnDelete.PerformClick()
        Pick(l(1), "")
        Assert.Empty(Run("ポリゴンチェック"))
        Assert.Equal({2}, CType(CType(l(1), IFeatureSelection).SelectionSet, SelectionSet).Oids)
    End Sub

    <Fact>
    Public Sub EditKeepsAPolygonsHoleAndTheCheckSelectsItWhenAHoleArcIsMissing()
        Dim hole = {"139.01 35.002, 139.01 35.008", "139.01 35.008, 139.02 35.008", "139.02 35.008, 139.02 35.002", "139.02 35.002, 139.01 35.002"}
        Dim l = Install(Square("139", "139.03").Concat(hole).Concat({"6:139 35, 139.01 35.002"}).ToArray())
        Dim f = l(1).FeatureClass.CreateFeature()
        f.Shape = GeometryBridge.FromWkt("POLYGON ((139 35, 139 35.01, 139.03 35.01, 139.03 35, 139 35), (139.01 35.002, 139.02 35.002, 139.02 35.008, 139.01 35.008, 139.01 35.002))", esriGeometryType.esriGeometryPolygon, Nothing)
        f.Store()

        ' ポリゴン編集 of an outer corner keeps the hole
        Pick(l(1), "")
        Assert.Empty(Run("ポリゴン編集"))
        Dim ed = TestEnv.Host.Application.Editor
        ed.Geometry = GeometryBridge.CopyGeometry(f.Shape)
        ed.MoveSketchVertex(2, 139.032, 35.012)
        ed.FinishSketch()
        Assert.Equal("|POLYGON ((139 35, 139 35.01, 139.032 35.012, 139.03 35, 139 35), (139.01 35.002, 139.02 35.002, 139.02 35.008, 139.01 35.008, 139.01 35.002))", Shapes(l(1)).Single())

        Pick(l(1), "")
        Assert.Equal({Polygons & " は、すべて正常です。"}, Run("ポリゴンチェック", "OK"))

        Pick(l(0), "OBJECTID = 6")
        TestEnv.Panel().btnDelete.PerformClick()
        Pick(l(1), "")
        Assert.Empty(Run("ポリゴンチェック"))
        Assert.Equal({1}, CType(CType(l(1), IFeatureSelection).SelectionSet, SelectionSet).Oids)
    End Sub

    <Fact>
    Public Sub BulkDefinitionAsksFirstThenMakesAPolygonOfEachClosedRing()
        Dim l = Install(Square("139", "139.01").Concat(Square("139.02", "139.03")).ToArray())
        Pick(l(0), "")

        Assert.Equal({"この処理には時間がかかります" & vbCrLf & "続行してよろしいですか？"}, Run("一括ポリゴン定義", "No"))
        Assert.Empty(Shapes(l(1)))
        Run("一括ポリゴン定義", "Yes")
        Assert.Equal({"0|POLYGON ((139 35, 139 35.01, 139.01 35.01, 139.01 35, 139 35))",
                      "0|POLYGON ((139.02 35, 139.02 35.01, 139.03 35.01, 139.03 35, 139.02 35))"}, Shapes(l(1)))
    End Sub
End Class
