Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

' One add-in host per test process and shared globals: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared test helpers: the ArcMap stand-in host (loaded once; the add-in reads its hook once), a
''' fresh install per test, and a driver for modal dialogs.
''' </summary>
Public Module TestEnv
    Private mHost As Global.ArcMap.AddInHost
    Private mRoot As String

    ''' <summary>The repository folder (the one holding src/Config.esaddinx).</summary>
    Public ReadOnly Property RepoRoot As String
        Get
            If mRoot Is Nothing Then
                Dim d = Path.GetDirectoryName(GetType(TestEnv).Assembly.Location)
                Do Until d Is Nothing OrElse File.Exists(Path.Combine(d, "src", "Config.esaddinx"))
                    d = Path.GetDirectoryName(d)
                Loop
                mRoot = If(d, throwNoRoot())
            End If
            Return mRoot
        End Get
    End Property

    Private Function throwNoRoot() As String
        Throw New InvalidOperationException("src/Config.esaddinx not found above the test assembly")
    End Function

    ''' <summary>The shared host: application, document and editor with the add-in loaded.</summary>
    Public ReadOnly Property Host As Global.ArcMap.AddInHost
        Get
            If mHost Is Nothing Then
                ' Mono reads the machine registry folder at its first registry access.
                If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")) Then
                    Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "rc-registry-" & Process.GetCurrentProcess().Id))
                End If
                mHost = Global.ArcMap.AddInHost.Load(Path.Combine(RepoRoot, "src", "Config.esaddinx"), GetType(ExportGDB).Assembly.Location)
            End If
            Return mHost
        End Get
    End Property

    ''' <summary>
    ''' A fresh install: a temp folder with a copy of src/SoldaDor under tmp/src/, the registry's
    ''' InstallDir = tmp/src/, %APPDATA% = tmp/appdata (XDG_CONFIG_HOME), no edit session, an empty
    ''' map and the add-in's settings globals cleared. Returns tmp.
    ''' </summary>
    Public Function NewInstall() As String
        Dim h = Host
        Dim tmp = Path.Combine(Path.GetTempPath(), "rc-test-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        CopyDir(Path.Combine(RepoRoot, "src", "SoldaDor"), Path.Combine(tmp, "src", "SoldaDor"))
        Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ESRI\RiverCensus\")
            k.SetValue("InstallDir", Path.Combine(tmp, "src") & "/")
        End Using
        Directory.CreateDirectory(Path.Combine(tmp, "appdata"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(tmp, "appdata"))
        Dim app As ESRI.ArcGIS.Framework.IApplication = h.Application, uid As New UIDClass
        uid.Value = "esriEditor.Editor"
        Dim ed = TryCast(app.FindExtensionByCLSID(uid), ESRI.ArcGIS.Editor.Editor)
        If ed IsNot Nothing AndAlso ed.EditState <> esriEditState.esriStateNotEditing Then ed.StopEditing(False)
        CType(app.Document, ESRI.ArcGIS.ArcMapUI.MxDocument).NewMap()
        GDBNAME = "" : MASTERMDB = "" : MASTERGDB = "" : BasePath = "" : BasePath2 = "" : gDir = "" : NewOld = ""
        KUBUN = "" : VER = "" : SOKUCHIKEI = 0
        EditLayerName = "" : EditFeatureClassName = "" : EditCommand = "" : MeshMakeNumber = ""
        Return tmp
    End Function

    Private Sub CopyDir(src As String, dst As String)
        Directory.CreateDirectory(dst)
        For Each f In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(dst, Path.GetFileName(f)), True)
        Next
        For Each d In Directory.GetDirectories(src)
            CopyDir(d, Path.Combine(dst, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Runs action (which opens modal dialogs) and drives them: a WinForms timer takes the newest
    ''' visible form of Application.OpenForms (Mono's MsgBox is one) and runs the next step on it.
    ''' A step runs only on a form other than the one the previous step ran on, so it waits for the
    ''' form that step opened: put everything done on one form into one step. A step that throws,
    ''' or a form left without a step for 30 s, fails the call after closing the open forms; so do
    ''' steps that never ran.
    ''' </summary>
    Public Sub RunModal(action As Action, ParamArray steps() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(steps)
        Dim last As Form = Nothing, failure As Exception = Nothing, since = DateTime.Now
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick,
            Sub()
                Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                If f Is Nothing Then Return
                If failure IsNot Nothing Then f.Close() : Return
                If f Is last OrElse pending.Count = 0 Then
                    If (DateTime.Now - since).TotalSeconds > 30 Then
                        failure = New TimeoutException("no dialog step for " & f.GetType().Name & " """ & MessageText(f) & """")
                        f.Close()
                    End If
                    Return
                End If
                last = f : since = DateTime.Now
                Try
                    pending.Dequeue()(f)
                Catch ex As Exception
                    failure = ex
                    f.Close()
                End Try
            End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop() : t.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("dialog step failed: " & failure.Message, failure)
        If pending.Count > 0 Then Throw New Exception(pending.Count & " dialog step(s) never ran")
    End Sub

    ''' <summary>The message of a MsgBox form (Mono draws it from a private field), else the form's title.</summary>
    Public Function MessageText(f As Form) As String
        Dim fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.Text)
    End Function

    ''' <summary>The control named name (or, for MsgBox buttons, with that text) anywhere on the form.</summary>
    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (c.Name = name OrElse (c.Name = "" AndAlso c.Text = name)) Then Return CType(c, T)
            Dim r = Find(Of T)(c, name)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks the button named (or, on a MsgBox, labelled) name: "OK", "Yes", "No", "Cancel".</summary>
    Public Sub Click(f As Form, name As String)
        Dim b = Find(Of Button)(f, name)
        If b Is Nothing Then Throw New InvalidOperationException("no button " & name & " on " & f.GetType().Name)
        b.PerformClick()
    End Sub

    ''' <summary>The host's focus map.</summary>
    Public ReadOnly Property Map As Global.ESRI.ArcGIS.Carto.Map
        Get
            Return CType(CType(Host.Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap, Global.ESRI.ArcGIS.Carto.Map)
        End Get
    End Property

    ''' <summary>The host's editor.</summary>
    Public ReadOnly Property Editor As ESRI.ArcGIS.Editor.Editor
        Get
            Return Host.Application.Editor
        End Get
    End Property

    ''' <summary>The map's layers as text: groups as name{children}.</summary>
    Public Function MapTree() As String
        Return String.Join(",", Enumerable.Range(0, Map.LayerCount).Select(Function(i) Tree(Map.Layer(i))))
    End Function

    Private Function Tree(l As ILayer) As String
        Dim g = TryCast(l, ICompositeLayer)
        If g Is Nothing Then Return l.Name
        Return l.Name & "{" & String.Join(",", Enumerable.Range(0, g.Count).Select(Function(i) Tree(g.Layer(i)))) & "}"
    End Function

    ''' <summary>A step that notes a MsgBox's text and presses OK.</summary>
    Public Function Ok(msgs As List(Of String)) As Action(Of Form)
        Return Sub(m)
                   msgs.Add(MessageText(m))
                   Click(m, "OK")
               End Sub
    End Function

    ''' <summary>Clicks CreateGDB; on frmCreateGDB picks 編集対象 row type, folder, kind (0 .mdb, 1 .gdb), 水系 row suikei, 作成; runs more; returns the messages.</summary>
    Public Function CreateThroughForm(folder As String, type As Integer, suikei As Integer, kind As Integer, ParamArray more() As Action(Of Form)) As List(Of String)
        Dim msgs As New List(Of String)
        Dim steps As New List(Of Action(Of Form)) From {
            Sub(f)
                Dim frm = CType(f, frmCreateGDB)
                frm.cboTypeSetting.SelectedIndex = type
                frm.cboGDBSetting.SelectedIndex = kind
                frm.labGDBFolder.Text = folder
                frm.BeginInvoke(Sub() frm.cboSuikeiSetting.SelectedIndex = suikei)
            End Sub,
            Ok(msgs),
            Sub(f) f.BeginInvoke(Sub() CType(f, frmCreateGDB).btnCreateGDB.PerformClick()),
            Ok(msgs)}
        steps.AddRange(more)
        RunModal(Sub() Host.Click("CreateGDB"), steps.ToArray())
        Return msgs
    End Function

    ''' <summary>A geodatabase (.mdb file or .gdb folder) as the stand-ins' stored DataSet.</summary>
    Public Function ReadGdb(path As String) As DataSet
        Dim ds As New DataSet
        ds.ReadXml(If(Directory.Exists(path), IO.Path.Combine(path, "gdb.xml"), path), XmlReadMode.ReadSchema)
        Return ds
    End Function

    ''' <summary>Clicks インポート, adds the empty 河川図 layer name by 新規レイヤー追加 and presses OK; returns the messages shown.</summary>
    Public Function LayerAddThroughForm(name As String) As List(Of String)
        Dim msgs As New List(Of String)
        RunModal(Sub() Host.Click("ImportGDB"),
            Sub(f)
                Dim frm = CType(f, frmImportGDB)
                frm.btnLayerAdd.PerformClick()
                frm.cboDataset.SelectedItem = "河川図"
                For i = 0 To frm.lstAddLayerList.Items.Count - 1
                    frm.lstAddLayerList.SetSelected(i, CStr(frm.lstAddLayerList.Items(i)) = name)
                Next
                frm.BeginInvoke(Sub() frm.btnImport.PerformClick())
            End Sub,
            Ok(msgs))
        Return msgs
    End Function

    ''' <summary>Makes the empty master feature class fc in dataset of GDBNAME and adds it to the map as layer name.</summary>
    Public Function AddMasterLayer(fc As String, dataset As String, name As String) As IFeatureLayer
        Assert.True(CopyFeatureClass(MASTERGDB, GDBNAME, fc, dataset))
        Dim l As New FeatureLayer With {.FeatureClass = CType(Workspace.Open(GDBNAME), IFeatureWorkspace).OpenFeatureClass(fc), .Name = name}
        Map.AddLayer(l)
        Return l
    End Function

    ''' <summary>The control of the edit-layer window (編集対象レイヤー, 編集コマンド).</summary>
    Public Function Panel() As dcwEditLayer
        Return CType(CType(EditLayerExt.GetEditLayerWindow(), ESRI.ArcGIS.ArcMapUI.DockWindow).Control, dcwEditLayer)
    End Function

    ''' <summary>Chooses the command in the edit-layer window and clicks 編集コマンド実行 (MapPointEdit).</summary>
    Public Sub RunEditCommand(command As String)
        Panel().lstCommand.SelectedItem = command
        Host.Click("MapPointEdit")
    End Sub

    ''' <summary>Chooses the layer in the edit-layer window, makes it the editor's target, runs アーク作成 and finishes one sketch per line.</summary>
    Public Sub DrawArcs(layer As IFeatureLayer, ParamArray lines() As String)
        Panel().lstLayer.SelectedItem = layer.Name
        Editor.SetCurrentLayer(layer, 0)
        RunEditCommand("アーク作成")
        For Each line In lines
            Editor.Geometry = ESRI.ArcGIS.Geometry.GeometryBridge.FromWkt(line, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline, Nothing)
            Editor.FinishSketch()
        Next
    End Sub

    ''' <summary>The layer's features, in object id order.</summary>
    Public Function Features(layer As IFeatureLayer) As List(Of IFeature)
        Dim c = layer.FeatureClass.Search(Nothing, False)
        Dim r As New List(Of IFeature), f = c.NextFeature()
        Do Until f Is Nothing
            r.Add(f) : f = c.NextFeature()
        Loop
        Return r
    End Function

    ''' <summary>The features of the map layer of feature class fcName, in object id order.</summary>
    Public Function Features(fcName As String) As List(Of IFeature)
        Return Features(CType(fncGetLayerObjct(fcName), IFeatureLayer))
    End Function

    ''' <summary>A feature's value of field as text ("" for Null).</summary>
    Public Function Value(f As IFeature, field As String) As String
        Return f.Value(f.Fields.FindField(field)).ToString()
    End Function
End Module

''' <summary>
''' Base of every test class: its constructor loads the host before xunit compiles the test
''' method, since Mono initializes the add-in's module (which reads the hook once) as soon as it
''' compiles a method that names one of its globals.
''' </summary>
Public MustInherit Class HostTest
    Protected Sub New()
        Dim h = TestEnv.Host
    End Sub
End Class
