' Stand-in for ArcMap's add-in loader: reads the add-in's Config.esaddinx, loads its assembly, initializes its
' startup object with the application as hook, and creates its extensions, dockable windows and commands.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.esriSystem

Public Class AddInHost
    ''' <summary>A declared command: its id, class, caption and the created button.</summary>
    Public Class AddInCommand
        Public Id, ClassName, Caption As String
        Public Button As Button
    End Class

    Public ReadOnly Property Application As MxApplication
    ''' <summary>The add-in's commands in toolbar order.</summary>
    Public ReadOnly Commands As New List(Of AddInCommand)
    Private m_startup As AddInEntryPoint
    Private ReadOnly m_extensions As New List(Of Extension)
    Private ReadOnly m_windows As New List(Of DockableWindow)

    Private Sub New()
        Application = New MxApplication
    End Sub

    ''' <summary>Creates the application, document and editor, and loads the add-in (does not show a window).</summary>
    Public Shared Function Load(configPath As String, addinDll As String) As AddInHost
        Dim host As New AddInHost
        Dim cfg = XDocument.Load(configPath)
        Dim ns = cfg.Root.Name.Namespace
        Dim addIn = cfg.Root.Element(ns + "AddIn")
        Dim asm = Assembly.LoadFrom(addinDll)
        Dim prefix = addIn.@<namespace> & "."
        Dim create = Function(e As XElement) As Object
                         Dim t = asm.GetType(prefix & e.@<class>)
                         If t Is Nothing Then
                             Console.Error.WriteLine("ArcMap: class not found, entry skipped: " & e.@<class>)
                             Return Nothing
                         End If
                         Return Activator.CreateInstance(t)
                     End Function

        ' The startup object first: the add-in's module reads the hook once, when it is first touched.
        Dim startType = asm.GetTypes().FirstOrDefault(Function(t) t.GetCustomAttributes(GetType(StartupObjectAttribute), False).Any())
        If startType IsNot Nothing Then
            host.m_startup = CType(Activator.CreateInstance(startType), AddInEntryPoint)
            host.m_startup.DoInitialize(host.Application)
        End If
        For Each e In addIn.Descendants(ns + "Extension").Where(Function(x) x.@autoLoad = "true")
            Dim ext = TryCast(create(e), Extension)
            If ext Is Nothing Then Continue For
            host.m_extensions.Add(ext)
        Next
        For Each e In addIn.Descendants(ns + "DockableWindow")
            Dim w = TryCast(create(e), DockableWindow)
            If w Is Nothing Then Continue For
            host.m_windows.Add(w)
            Dim ctl = Control.FromHandle(w.DoCreateChild())
            Dim dw As New DockWindow(e.@caption, ctl)
            host.Application.DockableWindows(e.@id) = dw
            Dim placement = e.Element(ns + "InitialPlacement")
            If placement Is Nothing OrElse placement.@state <> "hidden" Then dw.Show(True)
        Next
        Dim buttons = addIn.Descendants().Where(Function(x) x.Parent.Name = ns + "Commands").ToDictionary(Function(x) x.@id)
        Dim order = addIn.Descendants(ns + "Items").Elements().Select(Function(x) x.@refID).Concat(buttons.Keys).Distinct()
        For Each id In order
            If Not buttons.ContainsKey(id) Then Continue For
            Dim b = TryCast(create(buttons(id)), Button)
            If b IsNot Nothing Then host.Commands.Add(New AddInCommand With {.Id = id, .ClassName = buttons(id).@<class>, .Caption = buttons(id).@caption, .Button = b})
        Next
        Return host
    End Function

    ''' <summary>The add-in's button by its Config id or its class name (Nothing when not declared).</summary>
    Public Function Command(idOrClassName As String) As Button
        Return Commands.FirstOrDefault(Function(c) String.Equals(c.Id, idOrClassName, StringComparison.OrdinalIgnoreCase) OrElse
                                                   String.Equals(c.ClassName, idOrClassName, StringComparison.OrdinalIgnoreCase))?.Button
    End Function

    ''' <summary>As ArcMap does on a click: update the button's state, then click it if it is enabled.</summary>
    Public Sub Click(idOrClassName As String)
        Dim b = Command(idOrClassName)
        b.DoUpdate()
        If b.Enabled Then b.DoClick()
    End Sub

    ''' <summary>Runs one of the host's own commands by UID (e.g. start, save, stop editing).</summary>
    Public Sub ExecuteHostCommand(uid As String)
        Dim id As New UID
        id.Value = uid
        Application.Document.CommandBars.Find(id, False, False).Execute()
    End Sub

    ''' <summary>Ends the add-in: dockable windows, then the startup object.</summary>
    Public Sub Shutdown()
        For Each w In m_windows : w.Dispose() : Next
        If m_startup IsNot Nothing Then m_startup.DoShutdown()
    End Sub
End Class
