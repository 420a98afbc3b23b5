' Stand-in for the ArcObjects library ESRI.ArcGIS.Carto: the map (layers, selection events, active view),
' feature and group layers with their selection, layer creation from names, and the labelling objects.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
    End Enum

    Public Enum esriViewDrawPhase
        esriViewGeography = 2
        esriViewGeoSelection = 4
    End Enum

    ''' <summary>Duplicate label options; the add-in sets one label per shape.</summary>
    Public Enum esriBasicNumLabelsOption
        esriOneLabelPerShape = 2
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
        ReadOnly Property AreaOfInterest As IEnvelope
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        ReadOnly Property AnnotationProperties As IAnnotateLayerPropertiesCollection
        Property DisplayAnnotation As Boolean
        ReadOnly Property Renderer As IFeatureRenderer
    End Interface

    Public Interface IFeatureSelection
        Sub Add(feature As IFeature)
        Sub Clear()
        Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean)
        Sub SelectionChanged()
        ReadOnly Property SelectionSet As ISelectionSet
    End Interface

    Public Interface IGroupLayer
        Inherits ILayer
    End Interface

    Public Interface ICompositeLayer
        ReadOnly Property Count As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    Public Interface IMap
        Sub AddLayer(layer As ILayer)
        ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer
        Property MapUnits As esriUnits
        Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IMapLayers
        Inherits IMap
        Sub InsertLayer(layer As ILayer, autoArrange As Boolean, arrangePosition As Integer)
        Sub InsertLayerInGroup(group As IGroupLayer, layer As ILayer, autoArrange As Boolean, arrangePosition As Integer)
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
        Sub Refresh()
    End Interface

    Public Interface ISelectionEvents
        Sub SelectionChanged()
    End Interface

    Public Interface IFeatureRenderer
        Sub PrepareFilter(featureClass As IFeatureClass, queryFilter As IQueryFilter)
        Function SymbolByFeature(feature As IFeature) As ISymbol
    End Interface

    Public Interface IAnnotateLayerProperties
        Property FeatureLayer As IFeatureLayer
    End Interface

    Public Interface IAnnotateLayerPropertiesCollection
        Sub Add(item As IAnnotateLayerProperties)
        Sub Clear()
    End Interface

    Public Interface IBasicOverposterLayerProperties
        Property BufferRatio As Double
        Property LineLabelPlacementPriorities As ILineLabelPlacementPriorities
        Property LineLabelPosition As ILineLabelPosition
        Property NumLabelsOption As esriBasicNumLabelsOption
    End Interface

    Public Interface ILabelEngineLayerProperties
        ReadOnly Property BasicOverposterLayerProperties As IBasicOverposterLayerProperties
        Property Expression As String
        Property IsExpressionSimple As Boolean
        Property Symbol As ITextSymbol
    End Interface

    Public Interface ILineLabelPosition
        Property Above As Boolean
        Property AtEnd As Boolean
        Property AtStart As Boolean
        Property Below As Boolean
        Property Horizontal As Boolean
        Property InLine As Boolean
        Property Left As Boolean
        Property Offset As Double
        Property OnTop As Boolean
        Property Parallel As Boolean
        Property Perpendicular As Boolean
        Property ProduceCurvedLabels As Boolean
        Property Right As Boolean
    End Interface

    Public Interface ILineLabelPlacementPriorities
        Property AboveAfter As Integer
        Property AboveAlong As Integer
        Property AboveBefore As Integer
        Property AboveEnd As Integer
        Property AboveStart As Integer
        Property BelowAfter As Integer
        Property BelowAlong As Integer
        Property BelowBefore As Integer
        Property BelowEnd As Integer
        Property BelowStart As Integer
        Property CenterAfter As Integer
        Property CenterAlong As Integer
        Property CenterBefore As Integer
        Property CenterEnd As Integer
        Property CenterStart As Integer
    End Interface

    Public Interface ILayerFactoryHelper
        Function CreateLayersFromName(name As IName) As IEnumLayer
    End Interface

    ''' <summary>The map: an ordered list of top-level layers (index 0 on top); it is also its own active view.</summary>
    Public Class Map
        Implements IMapLayers, IActiveView, ISelectionEvents

        Public Event ContentsChanged As EventHandler
        Public Event SelectionChangedEvent As EventHandler

        Private ReadOnly m_layers As New List(Of ILayer)
        Private m_extent As IEnvelope

        Friend Sub OnContentsChanged()
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnSelectionChanged()
            RaiseEvent SelectionChangedEvent(Me, EventArgs.Empty)
        End Sub

        Public Property MapUnits As esriUnits Implements IMap.MapUnits
        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference

        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            InsertLayer(layer, True, 0)
        End Sub

        ''' <summary>
        ''' The autoArrange argument is ignored here, and the layer always goes at arrangePosition
        ''' clamped to the list (a position of 9 in a map of 3 layers appends it), whereas ArcMap
        ''' uses autoArrange to place the layer among the others by its type.
        ''' </summary>
        Public Sub InsertLayer(layer As ILayer, autoArrange As Boolean, arrangePosition As Integer) Implements IMapLayers.InsertLayer
            Insert(m_layers, layer, arrangePosition)
        End Sub

        Public Sub InsertLayerInGroup(group As IGroupLayer, layer As ILayer, autoArrange As Boolean, arrangePosition As Integer) Implements IMapLayers.InsertLayerInGroup
            Insert(DirectCast(group, GroupLayer).Items, layer, arrangePosition)
        End Sub

        Private Sub Insert(list As List(Of ILayer), layer As ILayer, pos As Integer)
            If layer Is Nothing Then Throw New ArgumentNullException(NameOf(layer))
            list.Insert(Math.Max(0, Math.Min(pos, list.Count)), layer)
            Adopt(layer, Me)
            OnContentsChanged()
        End Sub

        ''' <summary>Ties a layer (and a group's layers) to the map whose events it raises.</summary>
        Friend Shared Sub Adopt(layer As ILayer, owner As Map)
            If TypeOf layer Is FeatureLayer Then DirectCast(layer, FeatureLayer).Owner = owner
            If TypeOf layer Is GroupLayer Then
                DirectCast(layer, GroupLayer).Owner = owner
                For Each child In DirectCast(layer, GroupLayer).Items : Adopt(child, owner) : Next
            End If
        End Sub

        ''' <summary>Top-level layers, for the host's table of contents.</summary>
        Public ReadOnly Property LayerCount As Integer
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer
            Get
                Return m_layers(index)
            End Get
        End Property

        ''' <summary>Layers of the kind the UID names (Nothing: all), top to bottom, descending into groups when recursive.</summary>
        Public ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            Get
                Dim kind As Func(Of ILayer, Boolean) = Function(l) True
                If uid IsNot Nothing Then
                    ' Only two layer UIDs are recognised here, and any other throws
                    ' ArgumentException, whereas ArcMap's IMap.Layers accepts the UID of any layer
                    ' interface and returns the layers that implement it.
                    Select Case CStr(uid.Value).Trim().ToUpperInvariant()
                        Case "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" : kind = Function(l) TypeOf l Is IGeoFeatureLayer
                        Case "{EDAD6644-1810-11D1-86AE-0000F8751720}" : kind = Function(l) TypeOf l Is IGroupLayer
                        Case Else : Throw New ArgumentException("Unsupported layer UID: " & CStr(uid.Value))
                    End Select
                End If
                Dim found As New List(Of ILayer)
                Collect(m_layers, kind, recursive, found)
                Return New EnumLayer(found)
            End Get
        End Property

        Private Shared Sub Collect(list As List(Of ILayer), kind As Func(Of ILayer, Boolean), recursive As Boolean, found As List(Of ILayer))
            For Each l In list
                If kind(l) Then found.Add(l)
                If recursive AndAlso TypeOf l Is GroupLayer Then Collect(DirectCast(l, GroupLayer).Items, kind, True, found)
            Next
        End Sub

        Public Sub SelectionChanged() Implements ISelectionEvents.SelectionChanged
            OnSelectionChanged()
        End Sub

        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return If(m_extent, FullExtent)
            End Get
            Set(value As IEnvelope)
                m_extent = value
            End Set
        End Property

        ''' <summary>The bounds of all layers' features (the extent until one is set).</summary>
        Private ReadOnly Property FullExtent As IEnvelope
            Get
                Dim e As New NtsEnvelope()
                For Each l In m_layers : e.ExpandToInclude(CartoUtil.Bounds(l)) : Next
                Return CartoUtil.ToEnvelope(e, SpatialReference)
            End Get
        End Property

        ' Nothing is drawn by the stand-in, so there is nothing to redraw.
        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
        End Sub

        ''' <summary>
        ''' Does nothing here, unlike ArcMap, where Refresh redraws the whole view.
        ''' </summary>
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub
    End Class

    Friend Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_items As List(Of ILayer)
        Private m_pos As Integer

        Public Sub New(items As List(Of ILayer))
            m_items = items
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumLayer.Reset
            m_pos = 0
        End Sub
    End Class

    Friend Module CartoUtil
        ''' <summary>The bounds of a layer's features (a group: of its layers); a null envelope when it has none.</summary>
        Function Bounds(layer As ILayer) As NtsEnvelope
            Dim e As New NtsEnvelope()
            If TypeOf layer Is GroupLayer Then
                For Each l In DirectCast(layer, GroupLayer).Items : e.ExpandToInclude(Bounds(l)) : Next
            ElseIf TypeOf layer Is IFeatureLayer AndAlso DirectCast(layer, IFeatureLayer).FeatureClass IsNot Nothing Then
                Dim c = DirectCast(layer, IFeatureLayer).FeatureClass.Search(Nothing, False)
                Dim f = c.NextFeature()
                Do Until f Is Nothing
                    If f.Shape IsNot Nothing Then e.ExpandToInclude(GeometryBridge.ToNts(f.Shape).EnvelopeInternal)
                    f = c.NextFeature()
                Loop
            End If
            Return e
        End Function

        Function ToEnvelope(e As NtsEnvelope, sr As ISpatialReference) As IEnvelope
            Dim r As IEnvelope = New Envelope
            If Not e.IsNull Then
                r.XMin = e.MinX : r.YMin = e.MinY : r.XMax = e.MaxX : r.YMax = e.MaxY
            End If
            If sr IsNot Nothing Then r.SpatialReference = sr
            Return r
        End Function
    End Module

    ''' <summary>A layer showing one feature class, with its own selection (a list of object ids).</summary>
    Public Class FeatureLayer
        Implements IGeoFeatureLayer, IFeatureSelection, IDataset

        Friend Owner As Map
        Private m_name As String = ""
        Private m_fc As IFeatureClass
        Private m_oids As New List(Of Integer)
        Private m_renderer As IFeatureRenderer
        Private ReadOnly m_annotation As New AnnotateLayerPropertiesCollection
        ''' <summary>The feature class name a layer file gave, kept while no feature class is set.</summary>
        Friend DataSourceName As String = ""

        Public Property Name As String Implements ILayer.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
                If Owner IsNot Nothing Then Owner.OnContentsChanged()
            End Set
        End Property

        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable
        Public Property DisplayAnnotation As Boolean Implements IGeoFeatureLayer.DisplayAnnotation

        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return CartoUtil.ToEnvelope(CartoUtil.Bounds(Me), If(m_fc Is Nothing, Nothing, CType(m_fc, IGeoDataset).SpatialReference))
            End Get
        End Property

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_fc
            End Get
            Set(value As IFeatureClass)
                m_fc = value
                m_oids = New List(Of Integer)
                m_renderer = Nothing
                If Owner IsNot Nothing Then Owner.OnContentsChanged()
            End Set
        End Property

        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            ' Searches the feature class directly, so the filter alone decides what comes back;
            ' ArcMap's feature layer also applies its definition query to a search, and this stub
            ' has none.
            Return m_fc.Search(filter, recycling)
        End Function

        Public ReadOnly Property AnnotationProperties As IAnnotateLayerPropertiesCollection Implements IGeoFeatureLayer.AnnotationProperties
            Get
                Return m_annotation
            End Get
        End Property

        ''' <summary>A single-symbol renderer, made for the feature class's geometry type on first use.</summary>
        Public ReadOnly Property Renderer As IFeatureRenderer Implements IGeoFeatureLayer.Renderer
            Get
                If m_renderer Is Nothing AndAlso m_fc IsNot Nothing Then m_renderer = New SimpleRenderer(m_fc.ShapeType)
                Return m_renderer
            End Get
        End Property

        ' ---- selection ----
        ''' <summary>A new selection (the only method the add-in uses): the features the filter admits.</summary>
        Public Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            ' The method argument is ignored, so every call replaces the selection, whereas ArcMap
            ' can also add to, subtract from or combine with the current selection by that value.
            ' This stub also raises the map's selection event itself, where ArcObjects leaves that
            ' to an explicit SelectionChanged call.
            Dim found As New List(Of Integer)
            Dim c = m_fc.Search(filter, False)
            Dim f = c.NextFeature()
            Do Until f Is Nothing
                found.Add(f.OID)
                If justOne Then Exit Do
                f = c.NextFeature()
            Loop
            m_oids = found
            SelectionChanged()
        End Sub

        Public Sub Add(feature As IFeature) Implements IFeatureSelection.Add
            ' Raises the map's selection event on every call, even when the id was already
            ' selected; in ArcObjects the caller raises it with SelectionChanged.
            If Not m_oids.Contains(feature.OID) Then m_oids.Add(feature.OID)
            SelectionChanged()
        End Sub

        Public Sub Clear() Implements IFeatureSelection.Clear
            m_oids = New List(Of Integer)
            SelectionChanged()
        End Sub

        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
            If Owner IsNot Nothing Then Owner.OnSelectionChanged()
        End Sub

        ''' <summary>A snapshot of the selection: later changes to the layer's selection do not alter it.</summary>
        Public ReadOnly Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_fc Is Nothing Then Return Nothing
                Dim s As New Global.ESRI.ArcGIS.Geodatabase.SelectionSet(CType(m_fc, ITable))
                For Each oid In m_oids : s.Add(oid) : Next
                Return s
            End Get
        End Property

        ' ---- IDataset: that of the feature class ----
        Private ReadOnly Property Data As IDataset
            Get
                Return CType(m_fc, IDataset)
            End Get
        End Property

        Public ReadOnly Property DatasetName As String Implements IDataset.Name
            Get
                Return If(m_fc Is Nothing, DataSourceName, Data.Name)
            End Get
        End Property

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return If(m_fc Is Nothing, DataSourceName, Data.BrowseName)
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return If(m_fc Is Nothing, Nothing, Data.Workspace)
            End Get
        End Property

        Public ReadOnly Property DatasetType As esriDatasetType Implements IDataset.Type
            Get
                Return If(m_fc Is Nothing, Nothing, Data.Type)
            End Get
        End Property

        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return If(m_fc Is Nothing, Nothing, Data.Subsets)
            End Get
        End Property
    End Class

    ''' <summary>A layer holding other layers (index 0 on top).</summary>
    Public Class GroupLayer
        Implements IGroupLayer, ICompositeLayer

        Friend Owner As Map
        Friend ReadOnly Items As New List(Of ILayer)
        Private m_name As String = ""

        Public Property Name As String Implements ILayer.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
                If Owner IsNot Nothing Then Owner.OnContentsChanged()
            End Set
        End Property

        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return CartoUtil.ToEnvelope(CartoUtil.Bounds(Me), If(Owner Is Nothing, Nothing, Owner.SpatialReference))
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICompositeLayer.Count
            Get
                Return Items.Count
            End Get
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements ICompositeLayer.Layer
            Get
                Return Items(index)
            End Get
        End Property
    End Class

    ''' <summary>Makes layers for a name: a feature layer for a feature class name.</summary>
    Public Class LayerFactoryHelperClass
        Implements ILayerFactoryHelper

        Public Function CreateLayersFromName(name As IName) As IEnumLayer Implements ILayerFactoryHelper.CreateLayersFromName
            Dim found As New List(Of ILayer)
            Dim o As Object = name.Open()
            ' A name that opens to anything but a feature class gives an empty enumeration here,
            ' while ArcMap's layer factory also builds layers for rasters and other kinds of data.
            If TypeOf o Is IFeatureClass Then
                Dim fl As New FeatureLayer With {.FeatureClass = CType(o, IFeatureClass)}
                fl.Name = CType(o, IDataset).Name
                found.Add(fl)
            End If
            Return New EnumLayer(found)
        End Function
    End Class

    ''' <summary>One symbol for every feature; lines get a line symbol in a colour of their own.</summary>
    Friend Class SimpleRenderer
        Implements IFeatureRenderer
        Private Shared s_count As Integer
        Private ReadOnly m_symbol As ISymbol

        Public Sub New(shapeType As esriGeometryType)
            Dim palette = {&H0000C0, &HC00000, &H00A000, &HA000A0, &H00A0A0, &H806000}
            s_count += 1
            ' Only polylines get a symbol, so for points and polygons SymbolByFeature returns
            ' Nothing here, unlike ArcMap's simple renderer, which gives every geometry type a
            ' symbol.
            If shapeType = esriGeometryType.esriGeometryPolyline Then
                m_symbol = New SimpleLineSymbol With {.Color = New RgbColor With {.RGB = palette(s_count Mod palette.Length)}}
            End If
        End Sub

        ' A single-symbol renderer reads no attributes, so the filter needs no extra fields.
        Public Sub PrepareFilter(featureClass As IFeatureClass, queryFilter As IQueryFilter) Implements IFeatureRenderer.PrepareFilter
        End Sub

        Public Function SymbolByFeature(feature As IFeature) As ISymbol Implements IFeatureRenderer.SymbolByFeature
            Return m_symbol
        End Function
    End Class

    ''' <summary>A layer's label classes, in order (Items: public for the host and tests to read).</summary>
    Public Class AnnotateLayerPropertiesCollection
        Implements IAnnotateLayerPropertiesCollection
        Public ReadOnly Items As New List(Of IAnnotateLayerProperties)

        Public Sub Add(item As IAnnotateLayerProperties) Implements IAnnotateLayerPropertiesCollection.Add
            Items.Add(item)
        End Sub

        Public Sub Clear() Implements IAnnotateLayerPropertiesCollection.Clear
            Items.Clear()
        End Sub
    End Class

    Public Class LabelEngineLayerProperties
        Implements ILabelEngineLayerProperties, IAnnotateLayerProperties
        Public ReadOnly Property BasicOverposterLayerProperties As IBasicOverposterLayerProperties = New BasicOverposterLayerProperties Implements ILabelEngineLayerProperties.BasicOverposterLayerProperties
        Public Property Expression As String = "" Implements ILabelEngineLayerProperties.Expression
        Public Property IsExpressionSimple As Boolean = True Implements ILabelEngineLayerProperties.IsExpressionSimple
        Public Property Symbol As ITextSymbol = New TextSymbol Implements ILabelEngineLayerProperties.Symbol
        Public Property FeatureLayer As IFeatureLayer Implements IAnnotateLayerProperties.FeatureLayer
    End Class

    Friend Class BasicOverposterLayerProperties
        Implements IBasicOverposterLayerProperties
        Public Property BufferRatio As Double Implements IBasicOverposterLayerProperties.BufferRatio
        Public Property LineLabelPlacementPriorities As ILineLabelPlacementPriorities = New LineLabelPlacementPriorities Implements IBasicOverposterLayerProperties.LineLabelPlacementPriorities
        Public Property LineLabelPosition As ILineLabelPosition = New LineLabelPosition Implements IBasicOverposterLayerProperties.LineLabelPosition
        Public Property NumLabelsOption As esriBasicNumLabelsOption Implements IBasicOverposterLayerProperties.NumLabelsOption
    End Class

    Public Class LineLabelPosition
        Implements ILineLabelPosition
        Public Property Above As Boolean Implements ILineLabelPosition.Above
        Public Property AtEnd As Boolean Implements ILineLabelPosition.AtEnd
        Public Property AtStart As Boolean Implements ILineLabelPosition.AtStart
        Public Property Below As Boolean Implements ILineLabelPosition.Below
        Public Property Horizontal As Boolean Implements ILineLabelPosition.Horizontal
        Public Property InLine As Boolean Implements ILineLabelPosition.InLine
        Public Property Left As Boolean Implements ILineLabelPosition.Left
        Public Property Offset As Double Implements ILineLabelPosition.Offset
        Public Property OnTop As Boolean Implements ILineLabelPosition.OnTop
        Public Property Parallel As Boolean Implements ILineLabelPosition.Parallel
        Public Property Perpendicular As Boolean Implements ILineLabelPosition.Perpendicular
        Public Property ProduceCurvedLabels As Boolean Implements ILineLabelPosition.ProduceCurvedLabels
        Public Property Right As Boolean Implements ILineLabelPosition.Right
    End Class

    Public Class LineLabelPlacementPriorities
        Implements ILineLabelPlacementPriorities
        Public Property AboveAfter As Integer Implements ILineLabelPlacementPriorities.AboveAfter
        Public Property AboveAlong As Integer Implements ILineLabelPlacementPriorities.AboveAlong
        Public Property AboveBefore As Integer Implements ILineLabelPlacementPriorities.AboveBefore
        Public Property AboveEnd As Integer Implements ILineLabelPlacementPriorities.AboveEnd
        Public Property AboveStart As Integer Implements ILineLabelPlacementPriorities.AboveStart
        Public Property BelowAfter As Integer Implements ILineLabelPlacementPriorities.BelowAfter
        Public Property BelowAlong As Integer Implements ILineLabelPlacementPriorities.BelowAlong
        Public Property BelowBefore As Integer Implements ILineLabelPlacementPriorities.BelowBefore
        Public Property BelowEnd As Integer Implements ILineLabelPlacementPriorities.BelowEnd
        Public Property BelowStart As Integer Implements ILineLabelPlacementPriorities.BelowStart
        Public Property CenterAfter As Integer Implements ILineLabelPlacementPriorities.CenterAfter
        Public Property CenterAlong As Integer Implements ILineLabelPlacementPriorities.CenterAlong
        Public Property CenterBefore As Integer Implements ILineLabelPlacementPriorities.CenterBefore
        Public Property CenterEnd As Integer Implements ILineLabelPlacementPriorities.CenterEnd
        Public Property CenterStart As Integer Implements ILineLabelPlacementPriorities.CenterStart
    End Class

End Namespace
