Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' 点作成・アーク作成, アーク方向表示/非表示/反転, アーク結合/分割, 属性データ編集, 無属性図形チェック,
''' each run by MapPointEdit on 河川中心線 arcs drawn with アーク作成 and the host's line tool.
''' </summary>
Public Class EditCommandTests
    Inherits HostTest

    Private Const A As String = "LINESTRING (139.5 35.5, 139.625 35.5)"
    Private Const B As String = "LINESTRING (139.75 35.625, 139.625 35.5)"
    Private Const C As String = "LINESTRING (139.75 35.625, 139.875 35.625)"
    Private Const Up As String = "LINESTRING (139.5 35.5, 139.5 35.625)"

    ''' <summary>
    ''' A river geodatabase with the empty layer 河川中心線(KL1001) added by 新規レイヤー追加, an edit session on it
    ''' (the layer chosen and made the editor's target), and the arcs drawn: アーク作成, then one sketch finished per arc.
    ''' </summary>
    Private Shared Function Drawn(ParamArray arcs() As String) As IFeatureLayer
        TestEnv.CreateThroughForm(TestEnv.NewInstall(), 1, 1, 1)
        TestEnv.LayerAddThroughForm("河川中心線(KL1001)")
        TestEnv.Host.Click("EditStart")
        Dim layer = CType(fncGetLayerObjct("K_CHUSIN_ARC"), IFeatureLayer)
        TestEnv.DrawArcs(layer, arcs)
        Return layer
    End Function

    ''' <summary>The layer's features as "shape|Arrow_Id", in object id order.</summary>
    Private Shared Function Arcs(layer As IFeatureLayer) As List(Of String)
        Return TestEnv.Features(layer).Select(Function(f) GeometryBridge.ToWkt(f.Shape) & "|" & TestEnv.Value(f, "Arrow_Id")).ToList()
    End Function

    ''' <summary>Selects the layer's features with these object ids (what the user's clicks do).</summary>
    Private Shared Sub Pick(layer As IFeatureLayer, oids As String)
        Dim q As New QueryFilter With {.WhereClause = "OBJECTID IN (" & oids & ")"}
        CType(layer, IFeatureSelection).SelectFeatures(q, esriSelectionResultEnum.esriSelectionResultNew, False)
    End Sub

    Private Shared Function Selected(layer As IFeatureLayer) As List(Of Integer)
        Return CType(CType(layer, IFeatureSelection).SelectionSet, SelectionSet).Oids
    End Function

    <Fact>
    Public Sub PointAndArcCreationMakeTheHostFeatureToolCurrent()
        Dim layer = Drawn(A)

        Assert.Equal("esriEditor.LineFeatureTool", CType(TestEnv.Host.Application.CurrentTool, HostCommand).Id)
        Assert.Equal({A & "|"}, Arcs(layer))
        TestEnv.RunEditCommand("点作成")
        Assert.Equal("esriEditor.PointFeatureTool", CType(TestEnv.Host.Application.CurrentTool, HostCommand).Id)
    End Sub

    <Fact>
    Public Sub ArrowLabelsShowInTheLineColourAndHideAndReversalFlipsTheArrows()
        Dim layer = Drawn(A, Up)
        Dim geo = CType(layer, IGeoFeatureLayer)

        TestEnv.RunEditCommand("アーク方向表示")

        Assert.Equal({A & "|>", Up & "|<"}, Arcs(layer))
        Assert.True(geo.DisplayAnnotation)
        Dim label = CType(CType(geo.AnnotationProperties, AnnotateLayerPropertiesCollection).Items.Single(), ILabelEngineLayerProperties)
        Assert.Equal("[Arrow_Id]", label.Expression)
        Assert.Equal(3 * 2 + 8, label.Symbol.Size) ' ArrowSize=3 in RiverCensus.ini
        Assert.Equal("ＭＳ ゴシック|True", label.Symbol.Font.Name & "|" & label.Symbol.Font.Bold)
        Dim line = CType(geo.Renderer.SymbolByFeature(Nothing), ILineSymbol)
        Assert.Equal(line.Color.RGB, label.Symbol.Color.RGB)

        TestEnv.RunEditCommand("アーク方向非表示")
        Assert.False(geo.DisplayAnnotation)

        Pick(layer, "1,2")
        TestEnv.RunEditCommand("アーク方向反転")
        Assert.Equal({"LINESTRING (139.625 35.5, 139.5 35.5)|<", "LINESTRING (139.5 35.625, 139.5 35.5)|>"}, Arcs(layer))

        ' an arc of two parts keeps them apart, each walked backwards, the last first
        TestEnv.DrawArcs(layer, "MULTILINESTRING ((139.5 35.5, 139.625 35.5), (139.75 35.625, 139.875 35.625))")
        Pick(layer, "3")
        TestEnv.RunEditCommand("アーク方向反転")
        Assert.Equal("MULTILINESTRING ((139.875 35.625, 139.75 35.625), (139.625 35.5, 139.5 35.5))", GeometryBridge.ToWkt(TestEnv.Features(layer)(2).Shape))
    End Sub

    <Fact>
    Public Sub JoinMakesChainedArcsOneAndSplitClearsItsArrow()
        Dim layer = Drawn(A, B, C, Up)
        Pick(layer, "1,2,3")

        TestEnv.RunEditCommand("アーク結合")

        Dim joined = "139.5 35.5, 139.625 35.5, 139.75 35.625, 139.875 35.625"
        Assert.Equal({"LINESTRING (" & joined & ")|>", Up & "|"}, Arcs(layer))

        ' two arcs: joined at their nearest ends (here both starts, so the first is walked backwards)
        Pick(layer, "1,4")
        TestEnv.RunEditCommand("アーク結合")
        Dim back = "LINESTRING (139.875 35.625, 139.75 35.625, 139.625 35.5, 139.5 35.5, 139.5 35.625)"
        Assert.Equal({back & "|<"}, Arcs(layer))

        Pick(layer, "1")
        TestEnv.RunEditCommand("アーク分割")
        Assert.Equal({back & "|"}, Arcs(layer))
        Assert.Equal("{5609B740-112F-11D2-84A9-0000F875B9C6}", CType(TestEnv.Host.Application.CurrentTool, HostCommand).Id)

        ' three arcs stored middle first: the chain starts at the free end of an end arc
        layer = Drawn(B, C, A)
        Pick(layer, "1,2,3")
        TestEnv.RunModal(Sub() TestEnv.RunEditCommand("アーク結合"))
        Assert.Equal({"LINESTRING (139.875 35.625, 139.75 35.625, 139.625 35.5, 139.5 35.5)|<"}, Arcs(layer))
    End Sub

    <Fact>
    Public Sub AttributeWindowStoresAnEditedValueAndTheEmptyCheckSelectsTheOthers()
        Dim layer = Drawn(A, B, C)
        Pick(layer, "2")

        TestEnv.RunEditCommand("属性データ編集")

        Dim window = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Text = "属性")
        Dim grid = TestEnv.Find(Of DataGridView)(window, "")
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "河川名")
        Assert.Equal("2", CStr(row.Cells(1).Value))
        grid.CurrentCell = row.Cells(3)
        grid.BeginEdit(True)
        grid.EditingControl.Text = "多摩川"
        grid.EndEdit()
        window.Close()
        TestEnv.Host.Click("EditClip")
        Dim saved = TestEnv.ReadGdb(GDBNAME).Tables("K_CHUSIN_ARC").Rows.Cast(Of DataRow)()
        Assert.Equal({"", "多摩川", ""}, saved.Select(Function(r) If(IsDBNull(r("河川名")), "", CStr(r("河川名")))))

        TestEnv.RunEditCommand("無属性図形チェック")
        Assert.Equal({1, 3}, Selected(layer))
    End Sub
End Class
