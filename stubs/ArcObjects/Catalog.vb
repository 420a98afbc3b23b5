' Stand-in for the ArcObjects libraries ESRI.ArcGIS.Catalog and ESRI.ArcGIS.CatalogUI: catalog objects for files,
' layer files (.lyr, read as the stand-in's own XML: <Layer type="Group|Feature" name=".." featureClass="..">),
' geodatabase filters, and the GxDialog (a plain form: path box txtPath, buttons btnOK and btnCancel).
' ESRI.ArcGIS.ArcCatalog is imported by the add-in but nothing of it is used: it holds only a Friend placeholder,
' which keeps the namespace in existence (an Imports of a missing namespace warns BC40056).
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.Catalog

    Public Interface IGxObject
        ReadOnly Property FullName As String
    End Interface

    Public Interface IEnumGxObject
        Function [Next]() As IGxObject
    End Interface

    Public Interface IGxFile
        Property Path As String
    End Interface

    Public Interface IGxLayer
        ReadOnly Property Layer As ILayer
    End Interface

    ''' <summary>Decides which catalog objects a dialog lets the user choose.</summary>
    Public Interface IGxObjectFilter
        ReadOnly Property Description As String
        Function CanChooseObject(obj As IGxObject) As Boolean
    End Interface

    Public Interface IGxObjectFilterCollection
        Sub AddFilter(filter As IGxObjectFilter, isDefault As Boolean)
    End Interface

    ''' <summary>A file or folder in the catalog, named by its path.</summary>
    Friend Class GxFileObject
        Implements IGxObject, IGxFile
        Public Property Path As String Implements IGxFile.Path
        Public ReadOnly Property FullName As String Implements IGxObject.FullName
            Get
                Return Path
            End Get
        End Property
    End Class

    Friend Class EnumGxObject
        Implements IEnumGxObject
        Private ReadOnly m_items As List(Of IGxObject)
        Private m_pos As Integer

        Public Sub New(items As List(Of IGxObject))
            m_items = items
        End Sub

        Public Function [Next]() As IGxObject Implements IEnumGxObject.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function
    End Class

    ''' <summary>A layer file; setting Path reads the file and builds its layer.</summary>
    Public Class GxLayer
        Implements IGxLayer, IGxFile, IGxObject
        Private m_path As String
        Private m_layer As ILayer

        Public Property Path As String Implements IGxFile.Path
            Get
                Return m_path
            End Get
            Set(value As String)
                Dim doc As New System.Xml.XmlDocument()
                Using s = System.IO.File.OpenRead(value)
                    doc.Load(s)
                End Using
                m_layer = Build(doc.DocumentElement)
                m_path = value
            End Set
        End Property

        Private Shared Function Build(e As System.Xml.XmlElement) As ILayer
            If e.LocalName <> "Layer" Then Throw New FormatException("Not a layer file element: " & e.LocalName)
            Select Case e.GetAttribute("type")
                Case "Group"
                    Dim g As New GroupLayer With {.Name = e.GetAttribute("name")}
                    For Each c In e.ChildNodes.OfType(Of System.Xml.XmlElement)() : g.Items.Add(Build(c)) : Next
                    Return g
                Case "Feature"
                    Return New FeatureLayer With {.Name = e.GetAttribute("name"), .DataSourceName = e.GetAttribute("featureClass")}
                Case Else
                    Throw New FormatException("Unknown layer type: " & e.GetAttribute("type"))
            End Select
        End Function

        Public ReadOnly Property Layer As ILayer Implements IGxLayer.Layer
            Get
                Return m_layer
            End Get
        End Property

        Public ReadOnly Property FullName As String Implements IGxObject.FullName
            Get
                Return m_path
            End Get
        End Property
    End Class

    ''' <summary>Personal geodatabases: existing .mdb files.</summary>
    Public Class GxFilterPersonalGeodatabases
        Implements IGxObjectFilter
        Public ReadOnly Property Description As String = "Personal Geodatabases (*.mdb)" Implements IGxObjectFilter.Description
        Public Function CanChooseObject(obj As IGxObject) As Boolean Implements IGxObjectFilter.CanChooseObject
            Return obj.FullName.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) AndAlso System.IO.File.Exists(obj.FullName)
        End Function
    End Class

    ''' <summary>File geodatabases: existing .gdb folders.</summary>
    Public Class GxFilterFileGeodatabases
        Implements IGxObjectFilter
        Public ReadOnly Property Description As String = "File Geodatabases (*.gdb)" Implements IGxObjectFilter.Description
        Public Function CanChooseObject(obj As IGxObject) As Boolean Implements IGxObjectFilter.CanChooseObject
            Return obj.FullName.TrimEnd("\"c, "/"c).EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) AndAlso System.IO.Directory.Exists(obj.FullName)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.CatalogUI

    Public Interface IGxApplication
    End Interface

    Public Interface IGxDialog
        Property AllowMultiSelect As Boolean
        Property Title As String
        Function DoModalOpen(parentHWnd As Integer, ByRef selection As Catalog.IEnumGxObject) As Boolean
    End Interface

    ''' <summary>The catalog's open dialog as a plain form: the user types a path (with AllowMultiSelect, paths
    ''' separated by ";"); OK accepts it when any filter lets it be chosen, and otherwise says why and stays open.</summary>
    Public Class GxDialog
        Inherits Form
        Implements IGxDialog, Catalog.IGxObjectFilterCollection

        Private ReadOnly m_filters As New List(Of Catalog.IGxObjectFilter)
        Private ReadOnly txtPath As New TextBox With {.Name = "txtPath", .Left = 12, .Top = 34, .Width = 456}
        Private ReadOnly lblFilter As New Label With {.Name = "lblFilter", .Left = 12, .Top = 10, .Width = 456}
        Private ReadOnly btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Left = 312, .Top = 70}
        Private ReadOnly btnCancel As New Button With {.Name = "btnCancel", .Text = "キャンセル", .Left = 393, .Top = 70, .DialogResult = DialogResult.Cancel}
        Private m_chosen As List(Of Catalog.IGxObject)

        Public Sub New()
            ClientSize = New System.Drawing.Size(480, 105)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False : MaximizeBox = False
            Controls.AddRange({lblFilter, txtPath, btnOK, btnCancel})
            AcceptButton = btnOK : CancelButton = btnCancel
            AddHandler btnOK.Click, AddressOf OK_Click
        End Sub

        Public Property AllowMultiSelect As Boolean Implements IGxDialog.AllowMultiSelect

        Public Property Title As String Implements IGxDialog.Title
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Sub AddFilter(filter As Catalog.IGxObjectFilter, isDefault As Boolean) Implements Catalog.IGxObjectFilterCollection.AddFilter
            If isDefault Then m_filters.Insert(0, filter) Else m_filters.Add(filter)
            lblFilter.Text = String.Join(" / ", m_filters.Select(Function(f) f.Description))
        End Sub

        Private Sub OK_Click(sender As Object, e As EventArgs)
            Dim paths = If(AllowMultiSelect, txtPath.Text.Split(";"c), {txtPath.Text})
            Dim chosen As New List(Of Catalog.IGxObject)
            For Each p In paths.Select(Function(s) s.Trim()).Where(Function(s) s <> "")
                Dim o As New Catalog.GxFileObject With {.Path = p}
                If m_filters.Count > 0 AndAlso Not m_filters.Any(Function(f) f.CanChooseObject(o)) Then
                    lblFilter.Text = "選択できません: " & p
                    Return
                End If
                chosen.Add(o)
            Next
            If chosen.Count = 0 Then Return
            m_chosen = chosen
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>Shows the dialog; on OK, selection enumerates the chosen objects and the result is True.</summary>
        Public Function DoModalOpen(parentHWnd As Integer, ByRef selection As Catalog.IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            m_chosen = Nothing
            selection = Nothing
            If ShowDialog() <> DialogResult.OK Then Return False
            selection = New Catalog.EnumGxObject(m_chosen)
            Return True
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.ArcCatalog
    Friend Module Placeholder
    End Module
End Namespace
