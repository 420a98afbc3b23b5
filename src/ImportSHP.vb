' Toolbar button that shows frmImportSHP modally, loading the base settings first if GDBNAME is
' still empty. OnUpdate enables it only while the editor extension reports no edit session.
Option Compare Text

Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem

''' <summary>
''' The command that opens frmImportSHP. Enabled only while not editing.
''' </summary>
Public Class ImportSHP
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button
    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        If GDBNAME = "" Then
            If InitLoadBaseSetting(1) = False Then
                Exit Sub
            End If
        End If
        Dim frm As New frmImportSHP
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' The editor is looked up by its UID on each update, and any edit state other than not-editing
    ''' disables the button.
    ''' </summary>
    Protected Overrides Sub OnUpdate()
        MyBase.OnUpdate()
        Dim appEditor As IEditor
        Dim editorUid As UID = New UIDClass
        editorUid.Value = "esriEditor.Editor"
        appEditor = basArcCommon.gApp.FindExtensionByCLSID(editorUid)
        Enabled = (appEditor.EditState = esriEditState.esriStateNotEditing)
    End Sub

End Class
