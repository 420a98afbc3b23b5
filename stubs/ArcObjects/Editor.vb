' Stand-in for ArcObjects' Editor library (the ArcMap editor extension: edit session, operations, edit tasks,
' target layer, edit sketch and its events), EditorExt (topology extension and map topology) and Controls
' (the snapping environment).
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Editor
    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
    End Enum

    Public Interface IEditTask
        ReadOnly Property Name As String
    End Interface

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        ReadOnly Property Parent As IApplication
        Sub StartOperation()
        Sub StopOperation(menuText As String)
        Sub AbortOperation()
        ReadOnly Property TaskCount As Integer
        ReadOnly Property Task(index As Integer) As IEditTask
        Property CurrentTask As IEditTask
    End Interface

    Public Interface IEditSketch
        Property Geometry As IGeometry
        ReadOnly Property GeometryType As esriGeometryType
    End Interface

    Public Interface IEditLayers
        ReadOnly Property CurrentLayer As IFeatureLayer
        Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer)
    End Interface

    Public Interface IEditProperties4
        Property ClassicSnapping As Boolean
        Property SnapToSketch As Boolean
        Property ShowConstructionToolbars As Boolean
    End Interface

    Public Delegate Sub IEditEvents_OnSketchModifiedEventHandler()
    Public Delegate Sub IEditEvents_OnSketchFinishedEventHandler()
    Public Delegate Sub IEditEvents_OnStopOperationEventHandler()

    Public Interface IEditEvents_Event
        Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler
        Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler
        Event OnStopOperation As IEditEvents_OnStopOperationEventHandler
    End Interface

    ''' <summary>
    ''' The ArcMap editor. An edit session runs on one workspace (the geodatabase stand-in's edit session); each
    ''' operation is a workspace operation. The sketch is the geometry being drawn or reshaped.
    ''' </summary>
    Public Class Editor
        Implements IExtension, IEditor, IEditSketch, IEditLayers, IEditProperties4, IEditEvents_Event

        Private ReadOnly m_app As IApplication
        Private m_ws As Workspace
        Private m_inOperation As Boolean
        Private m_layer As IFeatureLayer
        Private ReadOnly m_tasks As New List(Of IEditTask) From {New EditTask("新規フィーチャ作成"), New EditTask("フィーチャの修正")}

        Public Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler Implements IEditEvents_Event.OnSketchModified
        Public Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler Implements IEditEvents_Event.OnSketchFinished
        Public Event OnStopOperation As IEditEvents_OnStopOperationEventHandler Implements IEditEvents_Event.OnStopOperation

        Public Sub New(app As IApplication)
            m_app = app
        End Sub

        Public ReadOnly Property Parent As IApplication Implements IEditor.Parent
            Get
                Return m_app
            End Get
        End Property

        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return If(m_ws Is Nothing, esriEditState.esriStateNotEditing, esriEditState.esriStateEditing)
            End Get
        End Property

        ''' <summary>Starts an edit session on the workspace (nothing when it is Nothing or a session runs).</summary>
        Public Sub StartEditing(ws As IWorkspace)
            If ws Is Nothing OrElse m_ws IsNot Nothing Then Return
            m_ws = CType(ws, Workspace)
            m_ws.StartEditSession()
            m_layer = EditableLayers().FirstOrDefault()
            CurrentTask = m_tasks(0)
        End Sub

        Public Sub StopEditing(saveChanges As Boolean)
            If m_ws Is Nothing Then Return
            m_ws.StopEditSession(saveChanges)
            m_ws = Nothing
            m_layer = Nothing
            m_inOperation = False
            Geometry = Nothing
            m_app.CurrentTool = Nothing     ' the editor's tools end with the session
        End Sub

        Public Sub SaveEdits()
            If m_ws IsNot Nothing Then m_ws.SaveEdits()
        End Sub

        ''' <summary>The focus map's feature layers whose data lies in the edit workspace.</summary>
        Public Function EditableLayers() As List(Of IFeatureLayer)
            Dim result As New List(Of IFeatureLayer)
            If m_ws Is Nothing Then Return result
            Dim id As New UID
            id.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim e = CType(m_app.Document, IMxDocument).FocusMap.Layers(id, True)
            e.Reset()
            Dim layer As ILayer = e.Next
            Do While layer IsNot Nothing
                If CType(layer, IDataset).Workspace Is m_ws Then result.Add(CType(layer, IFeatureLayer))
                layer = e.Next
            Loop
            Return result
        End Function

        Public Sub StartOperation() Implements IEditor.StartOperation
            m_ws.StartOperation()
            m_inOperation = True
        End Sub

        Public Sub StopOperation(menuText As String) Implements IEditor.StopOperation
            m_ws.StopOperation()
            m_inOperation = False
            RaiseEvent OnStopOperation()
        End Sub

        ''' <summary>Undoes the open operation; after StopOperation there is none, and it does nothing.</summary>
        Public Sub AbortOperation() Implements IEditor.AbortOperation
            If Not m_inOperation Then Return
            m_inOperation = False
            m_ws.AbortOperation()
        End Sub

        Public ReadOnly Property TaskCount As Integer Implements IEditor.TaskCount
            Get
                Return m_tasks.Count
            End Get
        End Property
        Public ReadOnly Property Task(index As Integer) As IEditTask Implements IEditor.Task
            Get
                Return m_tasks(index)
            End Get
        End Property
        Public Property CurrentTask As IEditTask Implements IEditor.CurrentTask

        Public ReadOnly Property CurrentLayer As IFeatureLayer Implements IEditLayers.CurrentLayer
            Get
                Return m_layer
            End Get
        End Property
        Public Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer) Implements IEditLayers.SetCurrentLayer
            m_layer = layer
        End Sub

        Public Property ClassicSnapping As Boolean = True Implements IEditProperties4.ClassicSnapping
        Public Property SnapToSketch As Boolean Implements IEditProperties4.SnapToSketch
        Public Property ShowConstructionToolbars As Boolean = True Implements IEditProperties4.ShowConstructionToolbars

        ''' <summary>The sketch geometry (set by the code or, standing in for the user's drawing, by the host).</summary>
        Public Property Geometry As IGeometry Implements IEditSketch.Geometry

        Public ReadOnly Property GeometryType As esriGeometryType Implements IEditSketch.GeometryType
            Get
                If Geometry IsNot Nothing Then Return Geometry.GeometryType
                If m_layer IsNot Nothing Then Return m_layer.FeatureClass.ShapeType
                Return esriGeometryType.esriGeometryNull
            End Get
        End Property

        ''' <summary>Tells listeners the sketch changed (what the user's vertex edits do).</summary>
        Public Sub ModifySketch()
            RaiseEvent OnSketchModified()
        End Sub

        ''' <summary>
        ''' Moves sketch vertex index (counted over all parts) to (x, y), as the user's drag of it does, then
        ''' OnSketchModified. A ring's first and closing vertex are one vertex and move together.
        ''' </summary>
        Public Sub MoveSketchVertex(index As Integer, x As Double, y As Double)
            For Each p In CType(Geometry, PointCollectionBase).Parts
                If index < p.Count Then
                    Dim last = p.Count - 1, closed = TypeOf Geometry Is IPolygon AndAlso last > 0 AndAlso p(0).Equals2D(p(last))
                    p(index) = New NetTopologySuite.Geometries.Coordinate(x, y)
                    If closed AndAlso (index = 0 OrElse index = last) Then p(last - index) = p(index).Copy()
                    Exit For
                End If
                index -= p.Count
            Next
            ModifySketch()
        End Sub

        ''' <summary>
        ''' Finishes the sketch, as a double-click does: with the create-feature task and a feature tool current,
        ''' the sketch becomes a new feature of the target layer in one operation; then OnSketchFinished.
        ''' </summary>
        Public Sub FinishSketch()
            Dim tool = TryCast(m_app.CurrentTool, HostCommand)
            If tool IsNot Nothing AndAlso tool.Id.EndsWith("FeatureTool", StringComparison.OrdinalIgnoreCase) AndAlso
               CurrentTask Is m_tasks(0) AndAlso m_layer IsNot Nothing AndAlso Geometry IsNot Nothing Then
                StartOperation()
                Try
                    Dim f = m_layer.FeatureClass.CreateFeature
                    f.Shape = Geometry
                    f.Store()
                    StopOperation("新規フィーチャ作成")
                Finally
                    AbortOperation()
                End Try
            End If
            RaiseEvent OnSketchFinished()
            Geometry = Nothing
        End Sub

        Private Class EditTask
            Implements IEditTask
            Private ReadOnly m_name As String
            Public Sub New(name As String)
                m_name = name
            End Sub
            Public ReadOnly Property Name As String Implements IEditTask.Name
                Get
                    Return m_name
                End Get
            End Property
        End Class
    End Class
End Namespace

Namespace ESRI.ArcGIS.EditorExt
    Public Interface IMapTopology
        Sub AddLayer(layer As IFeatureLayer)
        Sub ClearLayers()
    End Interface

    Public Interface IMapTopology2
        Inherits IMapTopology
    End Interface

    Public Interface ITopologyExtension
        ReadOnly Property MapTopology As IMapTopology
    End Interface

    ''' <summary>The topology extension: its map topology is the set of layers whose shared edges are edited together.</summary>
    Public Class TopologyExtension
        Implements IExtension, ITopologyExtension, IMapTopology2
        Public ReadOnly Layers As New List(Of IFeatureLayer)
        Public ReadOnly Property MapTopology As IMapTopology Implements ITopologyExtension.MapTopology
            Get
                Return Me
            End Get
        End Property
        Public Sub AddLayer(layer As IFeatureLayer) Implements IMapTopology.AddLayer
            If Not Layers.Contains(layer) Then Layers.Add(layer)
        End Sub
        Public Sub ClearLayers() Implements IMapTopology.ClearLayers
            Layers.Clear()
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Controls
    <Flags>
    Public Enum esriSnappingType
        esriSnappingTypePoint = 1
        esriSnappingTypeEndpoint = 2
        esriSnappingTypeVertex = 4
        esriSnappingTypeEdge = 8
    End Enum

    Public Interface ISnappingEnvironment
        Property Enabled As Boolean
        Property SnappingType As esriSnappingType
    End Interface

    ''' <summary>The snapping environment ("ESRI Snapping" extension).</summary>
    Public Class SnappingEnvironment
        Implements IExtension, ISnappingEnvironment
        Public Property Enabled As Boolean Implements ISnappingEnvironment.Enabled
        Public Property SnappingType As esriSnappingType Implements ISnappingEnvironment.SnappingType
    End Class
End Namespace
