' Stand-in for the ArcObjects DataSourcesGDB library (personal and file geodatabase workspace factories,
' ESRI.ArcGIS.DataSourcesGDB) and the DataSourcesFile library (shapefile workspace factory,
' ESRI.ArcGIS.DataSourcesFile). Geodatabases are the DataSet XML files of Geodatabase.vb; shapefiles are
' read with NetTopologySuite.IO.Esri.Shapefile (text in Shift_JIS unless a .cpg file names the code page).
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesGDB

    ''' <summary>Personal geodatabase: X.mdb, one DataSet XML file.</summary>
    Public Class AccessWorkspaceFactory
        Implements IWorkspaceFactory
        Public Function Create(parentDirectory As String, name As String, connectionProperties As Object, hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Return Workspace.CreateNew(parentDirectory, name, "mdb", "esriDataSourcesGDB.AccessWorkspaceFactory")
        End Function
        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(fileName, "mdb")
        End Function
    End Class
    Public Class AccessWorkspaceFactoryClass : Inherits AccessWorkspaceFactory : End Class

    ''' <summary>File geodatabase: a folder X.gdb holding gdb.xml.</summary>
    Public Class FileGDBWorkspaceFactory
        Implements IWorkspaceFactory
        Public Function Create(parentDirectory As String, name As String, connectionProperties As Object, hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Return Workspace.CreateNew(parentDirectory, name, "gdb", "esriDataSourcesGDB.FileGDBWorkspaceFactory")
        End Function
        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(fileName, "gdb")
        End Function
    End Class
    Public Class FileGDBWorkspaceFactoryClass : Inherits FileGDBWorkspaceFactory : End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile

    ''' <summary>A folder of shapefiles, read only; each X.shp is the feature class X.</summary>
    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory
        Public Function Create(parentDirectory As String, name As String, connectionProperties As Object, hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Dim full = Workspace.Norm(IO.Path.Combine(Workspace.Norm(parentDirectory), name))
            IO.Directory.CreateDirectory(full)
            Return New WorkspaceName With {.PathName = full, .WorkspaceFactoryProgID = "esriDataSourcesFile.ShapefileWorkspaceFactory"}
        End Function
        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(fileName, "shp")
        End Function

        ''' <summary>
        ''' Reads folder/name.shp into the workspace's DataSet as a feature class: FID (from 0), Shape (WKT),
        ''' then the dBASE fields (text: String, date: Date, whole numbers up to 9 digits: Integer, other
        ''' numbers: Double). Nothing when there is no such shapefile.
        ''' </summary>
        Friend Shared Function ReadShapefile(ws As Workspace, name As String) As DataTable
            Dim path = IO.Path.Combine(ws.FullPath, If(name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), name, name & ".shp"))
            If Not IO.File.Exists(path) Then Return Nothing
            Dim opts As New NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReaderOptions
            If Not IO.File.Exists(IO.Path.ChangeExtension(path, ".cpg")) Then opts.Encoding = Text.Encoding.GetEncoding(932)
            Dim t As New DataTable(IO.Path.GetFileNameWithoutExtension(path))
            Using rd = NetTopologySuite.IO.Esri.Shapefile.OpenRead(path, opts)
                Dim kind = If(TypeOf rd Is NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefilePointReader, 1,
                           If(TypeOf rd Is NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileMultiPointReader, 2,
                           If(TypeOf rd Is NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefilePolyLineReader, 3, 4)))
                t.ExtendedProperties("FeatureDataset") = ""
                t.ExtendedProperties("GeometryType") = CStr(kind)
                ' The .prj file beside the shapefile is not read, so the spatial reference entry
                ' is this fixed value whatever the .prj holds, whereas ArcObjects takes a
                ' shapefile's spatial reference from its .prj.
                t.ExtendedProperties("SR") = "0"
                Dim types As New List(Of esriFieldType) From {esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeGeometry}
                Dim names As New List(Of String) From {"FID", "Shape"}
                For Each f In rd.Fields
                    names.Add(f.Name)
                    If TypeOf f Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfCharacterField OrElse TypeOf f Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfLogicalField Then
                        types.Add(esriFieldType.esriFieldTypeString)
                    ElseIf TypeOf f Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfDateField Then
                        types.Add(esriFieldType.esriFieldTypeDate)
                    ElseIf TypeOf f Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt32Field Then
                        types.Add(esriFieldType.esriFieldTypeInteger)
                    Else
                        types.Add(esriFieldType.esriFieldTypeDouble)
                    End If
                Next
                For i = 0 To names.Count - 1
                    Dim c = t.Columns.Add(names(i), Field.ClrType(types(i)))
                    c.ExtendedProperties("FieldType") = CStr(CInt(types(i)))
                    If i >= 2 Then c.ExtendedProperties("Length") = CStr(rd.Fields(i - 2).Length)
                Next
                Dim oid = 0
                Do While rd.Read()
                    Dim r = t.NewRow()
                    r(0) = oid
                    If rd.Geometry IsNot Nothing AndAlso Not rd.Geometry.IsEmpty Then r(1) = rd.Geometry.AsText()
                    For i = 2 To names.Count - 1
                        Dim v = rd.Fields(i - 2).Value
                        If v IsNot Nothing Then r(i) = Convert.ChangeType(v, t.Columns(i).DataType)
                    Next
                    t.Rows.Add(r)
                    oid += 1
                Loop
            End Using
            t.PrimaryKey = {t.Columns(0)}
            ws.Data.Tables.Add(t)
            Return t
        End Function
    End Class
    Public Class ShapefileWorkspaceFactoryClass : Inherits ShapefileWorkspaceFactory : End Class

End Namespace
