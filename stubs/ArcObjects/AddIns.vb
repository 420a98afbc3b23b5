' Stand-in for ESRI.ArcGIS.Desktop.AddIns: the add-in base classes (Button, Extension, DockableWindow,
' AddInEntryPoint, StartupObjectAttribute) with the members add-ins override, and the calls the host makes.
Namespace ESRI.ArcGIS.Desktop.AddIns
    ''' <summary>Marks the class the host creates first and initializes with its hook.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute
    End Class

    Public MustInherit Class AddInEntryPoint
        Protected Overridable Function Initialize(hook As Object) As Boolean
            Return True
        End Function
        Protected Overridable Sub Shutdown()
        End Sub
        Public Function DoInitialize(hook As Object) As Boolean
            Return Initialize(hook)
        End Function
        Public Sub DoShutdown()
            Shutdown()
        End Sub
    End Class

    ''' <summary>A toolbar button. The host calls DoUpdate to refresh Enabled and DoClick on a click.</summary>
    Public MustInherit Class Button
        Public Property Enabled As Boolean = True
        Protected Overridable Sub OnClick()
        End Sub
        Protected Overridable Sub OnUpdate()
        End Sub
        Public Sub DoClick()
            OnClick()
        End Sub
        Public Sub DoUpdate()
            OnUpdate()
        End Sub
    End Class

    ''' <summary>An add-in extension, created by the host at start when it is declared autoLoad.</summary>
    Public MustInherit Class Extension
    End Class

    ''' <summary>
    ''' An add-in dockable window: the add-in's nested AddinImpl class creates its UserControl in
    ''' OnCreateChild and returns the control's window handle; the host places that control.
    ''' </summary>
    Public MustInherit Class DockableWindow
        Implements IDisposable
        Protected Overridable Function OnCreateChild() As IntPtr
            Return IntPtr.Zero
        End Function
        Protected Overridable Sub Dispose(disposing As Boolean)
        End Sub
        Public Function DoCreateChild() As IntPtr
            Return OnCreateChild()
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
    End Class
End Namespace
