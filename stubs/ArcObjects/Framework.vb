' Stand-in for ArcObjects' Framework and ArcMapUI libraries: the ArcMap application (MxApplication), its document
' (MxDocument), status bar, dockable windows and the host commands the add-in finds in the command bars by UID.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As IDocument
        Property CurrentTool As ICommandItem
        ReadOnly Property StatusBar As IStatusBar
        Function FindExtensionByCLSID(extensionCLSID As IUID) As IExtension
        Function FindExtensionByName(extensionName As String) As IExtension
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface ICommandBars
        Function Find(identifier As IUID, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface ICommandItem
        ReadOnly Property Command As ICommand
        Sub Execute()
    End Interface

    Public Interface IDockableWindow
        Function IsVisible() As Boolean
        Sub Show(show As Boolean)
    End Interface

    Public Interface IDockableWindowManager
        Function GetDockableWindow(dockWindowCLSID As IUID) As IDockableWindow
    End Interface

    Public Interface IObjectFactory
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
        ReadOnly Property ActivatedView As IActiveView
        Sub AddLayer(layer As ILayer)
        Sub UpdateContents()
    End Interface

    Public Interface IDocumentEvents_Event
    End Interface

    ''' <summary>The ArcMap application: the add-in's hook.</summary>
    Public Class MxApplication
        Implements Framework.IApplication, IMxApplication, Framework.IDockableWindowManager,
            CatalogUI.IGxApplication, Framework.IObjectFactory

        Private ReadOnly m_doc As MxDocument
        Private ReadOnly m_status As New StatusBar
        Private ReadOnly m_byClsid As New Dictionary(Of String, IExtension)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_byName As New Dictionary(Of String, IExtension)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Dockable windows by id (the host adds the add-in's windows).</summary>
        Public ReadOnly DockableWindows As New Dictionary(Of String, DockWindow)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Editor As Global.ESRI.ArcGIS.Editor.Editor

        Public Sub New()
            Editor = New Global.ESRI.ArcGIS.Editor.Editor(Me)
            ' Extensions are registered under one key each, a ProgID here and a name below, so a
            ' UID holding the editor's GUID finds nothing, whereas ArcMap resolves a UID given
            ' either as GUID or as ProgID.
            m_byClsid("esriEditor.Editor") = Editor
            m_byClsid("esriEditorExt.TopologyExtension") = New EditorExt.TopologyExtension
            m_byName("ESRI Snapping") = New Controls.SnappingEnvironment
            DockableWindows(CreateFeaturesWindowId) = New DockWindow("フィーチャ作成", New ListBox)
            m_doc = New MxDocument(Me)
        End Sub

        Public Const CreateFeaturesWindowId As String = "{EA61CE18-4B4F-4767-BA31-A11EC1C63DBB}"

        Public ReadOnly Property Document As Framework.IDocument Implements Framework.IApplication.Document
            Get
                Return m_doc
            End Get
        End Property
        Public Property CurrentTool As Framework.ICommandItem Implements Framework.IApplication.CurrentTool
        Public ReadOnly Property StatusBar As IStatusBar Implements Framework.IApplication.StatusBar
            Get
                Return m_status
            End Get
        End Property
        Public Function FindExtensionByCLSID(extensionCLSID As IUID) As IExtension Implements Framework.IApplication.FindExtensionByCLSID
            Dim ext As IExtension = Nothing
            m_byClsid.TryGetValue(CStr(extensionCLSID.Value), ext)
            Return ext
        End Function
        Public Function FindExtensionByName(extensionName As String) As IExtension Implements Framework.IApplication.FindExtensionByName
            Dim ext As IExtension = Nothing
            m_byName.TryGetValue(extensionName, ext)
            Return ext
        End Function
        Public Function GetDockableWindow(dockWindowCLSID As IUID) As Framework.IDockableWindow Implements Framework.IDockableWindowManager.GetDockableWindow
            Dim w As DockWindow = Nothing
            DockableWindows.TryGetValue(CStr(dockWindowCLSID.Value), w)
            Return w
        End Function
    End Class

    ''' <summary>The ArcMap document: the focus map and the command bars.</summary>
    Public Class MxDocument
        Implements Framework.IDocument, IMxDocument, IDocumentEvents_Event

        Private m_map As Map
        Private ReadOnly m_app As MxApplication
        Private ReadOnly m_bars As CommandBars
        ''' <summary>Raised when the focus map is replaced (NewMap) and by UpdateContents, for the host's window.</summary>
        Public Event FocusMapChanged As EventHandler
        Public Event ContentsUpdated As EventHandler

        Friend Sub New(app As MxApplication)
            m_app = app
            m_bars = New CommandBars(app)
            m_map = New Map
        End Sub

        ''' <summary>Replaces the focus map by an empty one; an edit session on the old map ends unsaved.</summary>
        Public Sub NewMap()
            m_app.Editor.StopEditing(False)
            m_map = New Map
            RaiseEvent FocusMapChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property CommandBars As Framework.ICommandBars Implements Framework.IDocument.CommandBars
            Get
                Return m_bars
            End Get
        End Property
        Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property
        ''' <summary>
        ''' Both properties give the focus map, so there is no layout view; in ArcMap ActiveView is
        ''' the page layout while layout view is shown, and differs from the focus map.
        ''' </summary>
        Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView, IMxDocument.ActivatedView
            Get
                Return m_map
            End Get
        End Property
        Public Sub AddLayer(layer As ILayer) Implements IMxDocument.AddLayer
            m_map.AddLayer(layer)
        End Sub
        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
            RaiseEvent ContentsUpdated(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The application's status bar with its progress bar; the host's window shows them.</summary>
    Public Class StatusBar
        Implements IStatusBar, IStepProgressor
        Public Property Panes As Integer Implements IStatusBar.Panes
        Public Property Visible As Boolean
        Public Property Message As String Implements IProgressor.Message
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer Implements IStepProgressor.MaxRange
        Public Property Position As Integer Implements IStepProgressor.Position
        ''' <summary>The host's status line has no animation to play.</summary>
        Public Sub PlayProgressAnimation(play As Boolean) Implements IStatusBar.PlayProgressAnimation
        End Sub
        Public ReadOnly Property ProgressBar As IStepProgressor Implements IStatusBar.ProgressBar
            Get
                Return Me
            End Get
        End Property
        Public Sub Show() Implements IProgressor.Show
            Visible = True
        End Sub
        Public Sub Hide() Implements IProgressor.Hide
            Visible = False
        End Sub
    End Class

    ''' <summary>A dockable window: a caption, its control, and whether it is shown.</summary>
    Public Class DockWindow
        Implements Framework.IDockableWindow
        Public ReadOnly Caption As String
        Public ReadOnly Control As Control
        Private m_visible As Boolean
        Public Event VisibleChanged As EventHandler
        Public Sub New(caption As String, control As Control)
            Me.Caption = caption
            Me.Control = control
        End Sub
        Public Function IsVisible() As Boolean Implements Framework.IDockableWindow.IsVisible
            Return m_visible
        End Function
        Public Sub Show(show As Boolean) Implements Framework.IDockableWindow.Show
            m_visible = show
            RaiseEvent VisibleChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The host's commands by UID (GUID or ProgID, any case).</summary>
    Public Class CommandBars
        Implements Framework.ICommandBars
        Private ReadOnly m_items As New Dictionary(Of String, HostCommand)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(app As MxApplication)
            Dim ed = app.Editor
            Add(New HostCommand(app, "{59D2AFD0-9EA2-11D1-9165-0080C718DF97}", "編集の開始",
                Sub()
                    ' ArcMap asks which workspace to edit when the map's layers come from several;
                    ' here the first feature layer that has a workspace decides, with no prompt.
                    ed.StartEditing(FirstFeatureLayerWorkspace(app))
                    If ed.EditState = Global.ESRI.ArcGIS.Editor.esriEditState.esriStateNotEditing Then Return
                    ' ArcMap opens its create-features window, listing the layers that can be edited.
                    Dim w = app.DockableWindows(MxApplication.CreateFeaturesWindowId)
                    Dim list = CType(w.Control, ListBox)
                    list.Items.Clear()
                    For Each l In ed.EditableLayers() : list.Items.Add(l.Name) : Next
                    w.Show(True)
                End Sub))
            Add(New HostCommand(app, "{59D2AFD2-9EA2-11D1-9165-0080C718DF97}", "編集内容の保存", Sub() ed.SaveEdits()))
            Add(New HostCommand(app, "{59D2AFD1-9EA2-11D1-9165-0080C718DF97}", "編集の終了",
                Sub()
                    ' This always saves; ArcMap asks whether to save when there are unsaved edits.
                    ed.StopEditing(True)
                    CType(app.DockableWindows(MxApplication.CreateFeaturesWindowId).Control, ListBox).Items.Clear()
                End Sub))
            Add(New HostCommand(app, "esriArcMapUI.EditingToolbarCommand", "エディタ ツールバー", Nothing) With {.IsToggle = True, .Checked = True})
            Add(New HostCommand(app, "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}", "編集ツール", Nothing) With {.IsTool = True})
            Add(New HostCommand(app, "esriEditor.PointFeatureTool", "ポイント", Nothing) With {.IsTool = True})
            Add(New HostCommand(app, "esriEditor.LineFeatureTool", "直線", Nothing) With {.IsTool = True})
            Add(New HostCommand(app, "{5609B740-112F-11D2-84A9-0000F875B9C6}", "分割ツール", Nothing) With {.IsTool = True})
            Add(New HostCommand(app, "esriCore.TopologyEditTool", "トポロジ編集ツール", Nothing) With {.IsTool = True})
            Add(New HostCommand(app, "{44276914-98C1-11D1-8464-0000F875B9C6}", "属性", Sub() AttributesForm.ShowFor(app)))
        End Sub

        Private Sub Add(c As HostCommand)
            m_items(c.Id) = c
        End Sub

        ''' <summary>The workspace of the focus map's first feature layer with data (where "start editing" starts).</summary>
        Private Shared Function FirstFeatureLayerWorkspace(app As MxApplication) As IWorkspace
            Dim id As New UID
            id.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim e = CType(app.Document, IMxDocument).FocusMap.Layers(id, True)
            e.Reset()
            Dim layer = e.Next
            Do While layer IsNot Nothing
                If CType(layer, IDataset).Workspace IsNot Nothing Then Return CType(layer, IDataset).Workspace
                layer = e.Next
            Loop
            Return Nothing
        End Function

        ''' <summary>
        ''' noRecurse and noCreate are ignored: an identifier that is not in the table gives
        ''' Nothing, and each command is found only under the one form, GUID or ProgID, it was added
        ''' with, whereas ArcMap can create a missing item when noCreate is False.
        ''' </summary>
        Public Function Find(identifier As IUID, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As Framework.ICommandItem Implements Framework.ICommandBars.Find
            Dim c As HostCommand = Nothing
            m_items.TryGetValue(CStr(identifier.Value), c)
            Return c
        End Function
    End Class

    ''' <summary>A host command: an action, a tool that becomes the current tool, or a checked toggle.</summary>
    Public Class HostCommand
        Implements Framework.ICommandItem, ICommand
        Private ReadOnly m_app As MxApplication
        Private ReadOnly m_action As Action
        Public ReadOnly Id As String
        Public ReadOnly Caption As String
        Public IsTool As Boolean
        Public IsToggle As Boolean
        Public Property Checked As Boolean Implements ICommand.Checked

        Public Sub New(app As MxApplication, id As String, caption As String, action As Action)
            m_app = app
            Me.Id = id
            Me.Caption = caption
            m_action = action
        End Sub

        Public ReadOnly Property Command As ICommand Implements Framework.ICommandItem.Command
            Get
                Return Me
            End Get
        End Property

        Public Sub Execute() Implements Framework.ICommandItem.Execute
            If IsTool Then m_app.CurrentTool = Me
            If IsToggle Then Checked = Not Checked
            If m_action IsNot Nothing Then m_action()
        End Sub
    End Class

    ''' <summary>The attributes window: one row per editable field of each selected feature; an edited value is stored in an edit operation.</summary>
    Friend Class AttributesForm
        Inherits Form
        Private ReadOnly m_grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        Private ReadOnly m_editor As Global.ESRI.ArcGIS.Editor.Editor

        Friend Shared Sub ShowFor(app As MxApplication)
            Dim f As New AttributesForm(app)
            f.Show()
        End Sub

        Private Sub New(app As MxApplication)
            m_editor = app.Editor
            Text = "属性"
            Width = 480 : Height = 400
            m_grid.Columns.Add("Layer", "レイヤ")
            m_grid.Columns.Add("OID", "OID")
            m_grid.Columns.Add("Field", "フィールド")
            m_grid.Columns.Add("Value", "値")
            For i = 0 To 2 : m_grid.Columns(i).ReadOnly = True : Next
            Controls.Add(m_grid)
            Dim id As New UID
            id.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim e = CType(app.Document, IMxDocument).FocusMap.Layers(id, True)
            e.Reset()
            Dim layer As ILayer = e.Next
            Do While layer IsNot Nothing
                Dim sel = CType(layer, IFeatureSelection).SelectionSet
                Dim cur As ICursor = Nothing
                If sel IsNot Nothing Then sel.Search(Nothing, False, cur)
                Dim row = cur?.NextRow
                Do While row IsNot Nothing
                    For i = 0 To row.Fields.FieldCount - 1
                        Dim fld = row.Fields.Field(i)
                        If Not fld.Editable OrElse fld.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
                        Dim r = m_grid.Rows.Add(layer.Name, row.OID, fld.Name, row.Value(i))
                        m_grid.Rows(r).Tag = Tuple.Create(row, i)
                    Next
                    row = cur.NextRow
                Loop
                layer = e.Next
            Loop
            AddHandler m_grid.CellEndEdit, AddressOf OnCellEndEdit
        End Sub

        Private Sub OnCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
            Dim t = CType(m_grid.Rows(e.RowIndex).Tag, Tuple(Of IRow, Integer))
            Dim v = m_grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            m_editor.StartOperation()
            Try
                t.Item1.Value(t.Item2) = If(v Is Nothing OrElse CStr(v) = "", DBNull.Value, v)
                t.Item1.Store()
                m_editor.StopOperation("属性の編集")
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text)
            Finally
                m_editor.AbortOperation()
            End Try
        End Sub
    End Class
End Namespace
