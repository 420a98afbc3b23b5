' Stand-in for the ArcObjects Geodatabase library (ESRI.ArcGIS.Geodatabase): workspaces, feature datasets,
' tables, feature classes, fields, rows, features, cursors, filters, selection sets, query definitions,
' name objects, the field checker and the feature data converter. A geodatabase is a System.Data.DataSet
' kept as XML (X.mdb: one file; X.gdb: a folder holding gdb.xml); a shape is WKT text; a shapefile folder
' is read into the same form (DataSources.vb). Where clauses run with DataTable.Select.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriDatasetType
        esriDTFeatureDataset = 4
        esriDTFeatureClass = 5
        esriDTTable = 10
    End Enum

    ''' <summary>Values 0 (SmallInteger) and 2 (Single) are only named by position in Field's type tables.</summary>
    Public Enum esriFieldType
        esriFieldTypeInteger = 1
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 1
        esriSpatialRelRelation = 9
    End Enum

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
    End Interface
    Public Interface IObjectClass : Inherits IClass : End Interface
    Public Interface ITable : Inherits IClass
        Function CreateRowBuffer() As IRowBuffer
        Function Insert(useBuffering As Boolean) As ICursor
        Function RowCount(queryFilter As IQueryFilter) As Integer
        Function Search(queryFilter As IQueryFilter, recycling As Boolean) As ICursor
        Function Update(queryFilter As IQueryFilter, recycling As Boolean) As ICursor
    End Interface
    Public Interface IFeatureClass : Inherits IObjectClass
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function FeatureCount(queryFilter As IQueryFilter) As Integer
        Function Insert(useBuffering As Boolean) As IFeatureCursor
        Function Search(queryFilter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property ShapeType As esriGeometryType
    End Interface
    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface
    Public Interface IDataset
        ReadOnly Property BrowseName As String
        ReadOnly Property Name As String
        ReadOnly Property Subsets As IEnumDataset
        ReadOnly Property Type As esriDatasetType
        ReadOnly Property Workspace As IWorkspace
    End Interface
    Public Interface IFeatureDataset : Inherits IDataset : End Interface
    Public Interface IEnumDataset
        Function [Next]() As IDataset
    End Interface
    Public Interface IWorkspace
        ReadOnly Property Datasets(datasetType As esriDatasetType) As IEnumDataset
        Sub ExecuteSQL(sqlStmt As String)
        ReadOnly Property PathName As String
    End Interface
    Public Interface IFeatureWorkspace
        Function CreateFeatureDataset(name As String, spatialReference As ISpatialReference) As IFeatureDataset
        Function CreateQueryDef() As IQueryDef
        Function OpenFeatureClass(name As String) As IFeatureClass
        Function OpenTable(name As String) As ITable
    End Interface
    Public Interface IWorkspaceFactory
        Function Create(parentDirectory As String, name As String, connectionProperties As Object, hWnd As Integer) As IWorkspaceName
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
    End Interface
    Public Interface IWorkspaceName
        Property PathName As String
        Property WorkspaceFactoryProgID As String
    End Interface
    Public Interface IDatasetName
        Property Name As String
        Property WorkspaceName As IWorkspaceName
    End Interface
    Public Interface ITableName : End Interface
    Public Interface IFeatureClassName : End Interface
    Public Interface IFeatureDatasetName : End Interface
    Public Interface IField
        ReadOnly Property Editable As Boolean
        ReadOnly Property GeometryDef As IGeometryDef
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property VarType As Integer
    End Interface
    Public Interface IFields
        ReadOnly Property Field(index As Integer) As IField
        ReadOnly Property FieldCount As Integer
        Function FindField(name As String) As Integer
    End Interface
    Public Interface IGeometryDef : End Interface
    Public Interface IGeometryDefEdit
        WriteOnly Property GridCount As Integer
        WriteOnly Property GridSize(index As Integer) As Double
    End Interface
    Public Interface IEnumFieldError : End Interface
    Public Interface IEnumInvalidObject : End Interface
    Public Interface IFieldChecker
        Sub Validate(fields As IFields, ByRef fieldError As IEnumFieldError, ByRef fixedFields As IFields)
    End Interface
    Public Interface IFeatureDataConverter
        Function ConvertFeatureClass(inputDatasetName As IFeatureClassName, inputQueryFilter As IQueryFilter, outputFDatasetName As IFeatureDatasetName, outputFClassName As IFeatureClassName, outputGeometryDef As IGeometryDef, outputFields As IFields, configKey As String, flushInterval As Integer, parentHWnd As Integer) As IEnumInvalidObject
        Function ConvertTable(inputDatasetName As IDatasetName, inputQueryFilter As IQueryFilter, outputDatasetName As IDatasetName, outputFields As IFields, configKey As String, flushInterval As Integer, parentHWnd As Integer) As IEnumInvalidObject
    End Interface
    Public Interface IRowBuffer
        Property Value(index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface
    Public Interface IRow : Inherits IRowBuffer
        ReadOnly Property OID As Integer
        Sub Store()
        Sub Delete()
    End Interface
    Public Interface IObject : Inherits IRow : End Interface
    Public Interface IFeature : Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
    End Interface
    Public Interface IFeatureBuffer : Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface
    Public Interface ICursor
        Function InsertRow(buffer As IRowBuffer) As Object
        Function NextRow() As IRow
        Sub UpdateRow(row As IRow)
    End Interface
    Public Interface IFeatureCursor
        Sub Flush()
        Function InsertFeature(buffer As IFeatureBuffer) As Object
        Function NextFeature() As IFeature
    End Interface
    Public Interface IQueryFilter
        Property WhereClause As String
    End Interface
    Public Interface IQueryFilterDefinition : End Interface
    Public Interface ISpatialFilter : Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
        Property SpatialRelDescription As String
    End Interface
    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        Sub Search(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor)
    End Interface
    Public Interface IQueryDef
        Function Evaluate() As ICursor
        Property SubFields As String
        Property Tables As String
        Property WhereClause As String
    End Interface

    ''' <summary>
    ''' A geodatabase (kind "mdb" or "gdb") or a shapefile folder ("shp", read only), one object per full path.
    ''' Outside an edit session each change is written to the file at once; inside, on SaveEdits or
    ''' StopEditSession(True). StopEditSession(False) reloads the file; AbortOperation restores the state at
    ''' StartOperation. Tables and classes are looked up by name each time, so a reload reaches them all.
    ''' </summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace
        Private Shared ReadOnly Cache As New Dictionary(Of String, Workspace)(StringComparer.OrdinalIgnoreCase)
        Friend Data As DataSet
        Friend ReadOnly FullPath As String, Kind As String
        Private Editing As Boolean, OpSnapshot As DataSet, Stamp As Date
        Private ReadOnly Classes As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly LastOid As New Dictionary(Of DataTable, Integer)

        Private Sub New(full As String, kind As String)
            FullPath = full : Me.Kind = kind
        End Sub

        Friend Shared Function Norm(path As String) As String
            Dim sep = IO.Path.DirectorySeparatorChar
            Return IO.Path.GetFullPath(path.Replace("\"c, sep)).TrimEnd(sep)
        End Function

        Private ReadOnly Property FilePath As String
            Get
                Return If(Kind = "gdb", IO.Path.Combine(FullPath, "gdb.xml"), FullPath)
            End Get
        End Property

        ''' <summary>The workspace at path (a .gdb folder, a shapefile folder or a geodatabase file), shared by all opens.</summary>
        Public Shared Function Open(path As String) As Workspace
            Dim full = Norm(path)
            Return Open(full, If(Not IO.Directory.Exists(full), "mdb", If(IO.File.Exists(IO.Path.Combine(full, "gdb.xml")), "gdb", "shp")))
        End Function

        Friend Shared Function Open(path As String, kind As String) As Workspace
            Dim full = Norm(path), ws As Workspace = Nothing
            SyncLock Cache
                If Not Cache.TryGetValue(full, ws) OrElse ws.Kind <> kind Then ws = New Workspace(full, kind)
                If kind = "shp" Then
                    If Not IO.Directory.Exists(full) Then Throw New IO.DirectoryNotFoundException("Workspace not found: " & path)
                    ws.Data = New DataSet("Shapefiles") ' each open reads the files afresh
                ElseIf Not IO.File.Exists(ws.FilePath) OrElse (kind = "mdb") = IO.Directory.Exists(full) Then
                    Throw New IO.FileNotFoundException("Workspace not found or not a " & kind & ": " & path)
                ElseIf ws.Data Is Nothing OrElse (Not ws.Editing AndAlso IO.File.GetLastWriteTimeUtc(ws.FilePath) <> ws.Stamp) Then
                    ws.Load()
                End If
                Cache(full) = ws
            End SyncLock
            Return ws
        End Function

        ''' <summary>IWorkspaceFactory.Create: writes an empty geodatabase (name gets the extension if it lacks it).</summary>
        Friend Shared Function CreateNew(parent As String, name As String, kind As String, progId As String) As IWorkspaceName
            If Not name.EndsWith("." & kind, StringComparison.OrdinalIgnoreCase) Then name &= "." & kind
            Dim full = Norm(IO.Path.Combine(Norm(parent), name))
            If IO.File.Exists(full) OrElse IO.Directory.Exists(full) Then Throw New IO.IOException("Workspace already exists: " & full)
            Dim ws As New Workspace(full, kind) With {.Data = New DataSet("Geodatabase")}
            ws.Data.ExtendedProperties("FeatureDatasets") = ""
            If kind = "gdb" Then IO.Directory.CreateDirectory(full)
            ws.Write()
            SyncLock Cache
                Cache(full) = ws
            End SyncLock
            Return New WorkspaceName With {.PathName = full, .WorkspaceFactoryProgID = progId}
        End Function

        Private Sub Load()
            Dim ds As New DataSet
            ds.ReadXml(FilePath, XmlReadMode.ReadSchema)
            For Each t As DataTable In ds.Tables
                If t.PrimaryKey.Length = 0 AndAlso t.Columns.Count > 0 Then t.PrimaryKey = {t.Columns(0)}
            Next
            Data = ds : LastOid.Clear()
            Stamp = IO.File.GetLastWriteTimeUtc(FilePath)
        End Sub

        Private Sub Write()
            If Kind = "shp" Then Return
            Data.WriteXml(FilePath, XmlWriteMode.WriteSchema)
            Stamp = IO.File.GetLastWriteTimeUtc(FilePath)
        End Sub

        ''' <summary>Called after every change: written at once outside an edit session.</summary>
        Friend Sub Changed()
            If Not Editing Then Write()
        End Sub

        Public Sub StartEditSession()
            Editing = True
        End Sub
        Public Sub StopEditSession(save As Boolean)
            If save Then Write() Else If Kind <> "shp" Then Load()
            Editing = False : OpSnapshot = Nothing
        End Sub
        Public Sub SaveEdits()
            Write()
        End Sub
        Public Sub StartOperation()
            OpSnapshot = Data.Copy()
        End Sub
        Public Sub StopOperation()
            OpSnapshot = Nothing
        End Sub
        ''' <summary>Restores the state at StartOperation; does nothing after StopOperation.</summary>
        Public Sub AbortOperation()
            If OpSnapshot Is Nothing Then Return
            Data = OpSnapshot : OpSnapshot = Nothing : LastOid.Clear()
            Changed()
        End Sub

        Friend Function FindTable(name As String) As DataTable
            For Each t As DataTable In Data.Tables
                If String.Equals(t.TableName, name, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            If Kind = "shp" Then Return ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory.ReadShapefile(Me, name)
            Return Nothing
        End Function

        Friend Function NewOid(t As DataTable) As Integer
            Dim n As Integer
            If Not LastOid.TryGetValue(t, n) Then
                For Each r As DataRow In t.Rows
                    n = Math.Max(n, CInt(r(0)))
                Next
            End If
            LastOid(t) = n + 1
            Return n + 1
        End Function

        ''' <summary>The one Table or FeatureClass object for a name.</summary>
        Friend Function GetClass(name As String) As Table
            Dim t = FindTable(name)
            If t Is Nothing Then Throw New Exception("Table or feature class not found: " & name)
            Dim c As Table = Nothing
            If Not Classes.TryGetValue(t.TableName, c) Then
                c = If(t.ExtendedProperties.Contains("GeometryType"), New FeatureClass(Me, t.TableName), New Table(Me, t.TableName))
                Classes(t.TableName) = c
            End If
            Return c
        End Function

        Friend Function DatasetNames() As List(Of String)
            Return CStr(If(Data.ExtendedProperties("FeatureDatasets"), "")).Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).ToList()
        End Function

        Friend Function DatasetSR(name As String) As Integer
            Return CInt(If(Data.ExtendedProperties("SR:" & name), "0"))
        End Function

        ''' <summary>The feature classes of a feature dataset.</summary>
        Friend Function Members(dataset As String) As List(Of IDataset)
            Return (From t As DataTable In Data.Tables
                    Where t.ExtendedProperties.Contains("GeometryType") AndAlso String.Equals(CStr(If(t.ExtendedProperties("FeatureDataset"), "")), dataset, StringComparison.OrdinalIgnoreCase)
                    Select CType(GetClass(t.TableName), IDataset)).ToList()
        End Function

        ''' <summary>A new table or feature class (geometryType -1: a plain table) with these fields.</summary>
        Friend Function AddTable(name As String, fields As Fields, dataset As String, geometryType As Integer, srCode As Integer) As Table
            If FindTable(name) IsNot Nothing Then Throw New Exception("Table already exists: " & name)
            If dataset <> "" AndAlso Not DatasetNames().Contains(dataset, StringComparer.OrdinalIgnoreCase) Then Throw New Exception("Feature dataset not found: " & dataset)
            Dim t As New DataTable(name)
            t.ExtendedProperties("FeatureDataset") = dataset
            If geometryType >= 0 Then t.ExtendedProperties("GeometryType") = CStr(geometryType) : t.ExtendedProperties("SR") = CStr(srCode)
            For Each f In fields.Items
                If f.Type = esriFieldType.esriFieldTypeGeometry AndAlso geometryType < 0 Then Continue For
                Dim c = t.Columns.Add(f.Name, Field.ClrType(f.Type))
                c.ExtendedProperties("FieldType") = CStr(CInt(f.Type))
                If f.Length > 0 Then c.ExtendedProperties("Length") = CStr(f.Length)
            Next
            t.PrimaryKey = {t.Columns(0)}
            Data.Tables.Add(t)
            Return GetClass(name)
        End Function

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return FullPath
            End Get
        End Property

        ''' <summary>The feature datasets (the only kind the add-in lists).</summary>
        Public ReadOnly Property Datasets(datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                ' Only feature datasets can be listed here; any other type throws, unlike
                ' ArcObjects, where IWorkspace.Datasets also enumerates feature classes, tables
                ' and esriDTAny.
                If datasetType <> esriDatasetType.esriDTFeatureDataset Then Throw New NotSupportedException("Datasets of type " & datasetType.ToString())
                Return New EnumDataset(DatasetNames().Select(Function(n) CType(New FeatureDataset(Me, n), IDataset)))
            End Get
        End Property

        ''' <summary>DELETE FROM t [WHERE …] and UPDATE t SET f = v, … [WHERE …].</summary>
        Public Sub ExecuteSQL(sqlStmt As String) Implements IWorkspace.ExecuteSQL
            Dim opt = Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline
            ' Only DELETE FROM and UPDATE … SET statements matching this pattern are run, against
            ' the in-memory table; anything else throws NotSupportedException, unlike ArcObjects,
            ' which passes the statement to the underlying database.
            Dim m = Text.RegularExpressions.Regex.Match(sqlStmt, "^\s*(DELETE\s+FROM|UPDATE)\s+\[?([^\s\]]+)\]?\s*(?:SET\s+(.*?))?\s*(?:\bWHERE\b(.*))?$", opt)
            If Not m.Success Then Throw New NotSupportedException("SQL not supported: " & sqlStmt)
            Dim t = GetClass(m.Groups(2).Value), dt = t.DT
            Dim oids = t.SelectOids(New QueryFilter With {.WhereClause = m.Groups(4).Value})
            For Each oid In oids
                Dim r = dt.Rows.Find(oid)
                If Not m.Groups(3).Success Then dt.Rows.Remove(r) : Continue For
                For Each a As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(m.Groups(3).Value, "\[?([^\s=,\]]+)\]?\s*=\s*('(?:[^']|'')*'|[^,]+)", opt)
                    Dim v = a.Groups(2).Value.Trim()
                    r(t.FindField(a.Groups(1).Value)) = If(v.StartsWith("'"), CObj(v.Substring(1, v.Length - 2).Replace("''", "'")), If(v.ToUpper() = "NULL", DBNull.Value, CObj(Val(v))))
                Next
            Next
            Changed()
        End Sub

        Public Function CreateFeatureDataset(name As String, spatialReference As ISpatialReference) As IFeatureDataset Implements IFeatureWorkspace.CreateFeatureDataset
            Dim names = DatasetNames()
            If names.Contains(name, StringComparer.OrdinalIgnoreCase) OrElse FindTable(name) IsNot Nothing Then Throw New Exception("Dataset already exists: " & name)
            names.Add(name)
            Data.ExtendedProperties("FeatureDatasets") = String.Join("|", names)
            Data.ExtendedProperties("SR:" & name) = CStr(GeometryBridge.SpatialReferenceCode(spatialReference))
            Changed()
            Return New FeatureDataset(Me, name)
        End Function

        Public Function CreateQueryDef() As IQueryDef Implements IFeatureWorkspace.CreateQueryDef
            Return New QueryDef(Me)
        End Function

        Public Function OpenFeatureClass(name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Dim c = TryCast(GetClass(name), FeatureClass)
            If c Is Nothing Then Throw New Exception("Not a feature class: " & name)
            Return c
        End Function

        Public Function OpenTable(name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Return GetClass(name)
        End Function
    End Class

    Friend Class EnumDataset
        Implements IEnumDataset
        Private ReadOnly Items As Queue(Of IDataset)
        Public Sub New(items As IEnumerable(Of IDataset))
            Me.Items = New Queue(Of IDataset)(items)
        End Sub
        Public Function [Next]() As IDataset Implements IEnumDataset.Next
            Return If(Items.Count = 0, Nothing, Items.Dequeue())
        End Function
    End Class

    Friend Class FeatureDataset
        Implements IFeatureDataset
        Private ReadOnly Ws As Workspace
        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName
        Public Sub New(ws As Workspace, name As String)
            Me.Ws = ws : Me.Name = name
        End Sub
        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return New EnumDataset(Ws.Members(Name))
            End Get
        End Property
        Public ReadOnly Property Type As esriDatasetType = esriDatasetType.esriDTFeatureDataset Implements IDataset.Type
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Ws
            End Get
        End Property
    End Class

    ''' <summary>A table: rows of its DataTable (column 0 the object id), searched as snapshots of object ids.</summary>
    Public Class Table
        Implements ITable, IObjectClass, IDataset
        Friend ReadOnly Ws As Workspace, TName As String
        Private mShapeIndex As Integer = -2

        Friend Sub New(ws As Workspace, name As String)
            Me.Ws = ws : TName = name
        End Sub

        Friend ReadOnly Property DT As DataTable
            Get
                Dim t = Ws.FindTable(TName)
                If t Is Nothing Then Throw New Exception("Table not found: " & TName)
                Return t
            End Get
        End Property

        ''' <summary>Index of the geometry column, -1 for a plain table.</summary>
        Friend ReadOnly Property ShapeIndex As Integer
            Get
                If mShapeIndex = -2 Then
                    Dim t = DT
                    mShapeIndex = If(t.ExtendedProperties.Contains("GeometryType"), CType(Fields, Fields).Items.FindIndex(Function(f) f.Type = esriFieldType.esriFieldTypeGeometry), -1)
                End If
                Return mShapeIndex
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Dim t = DT
                Return New Fields((From c As DataColumn In t.Columns Select Field.FromColumn(t, c)).ToList())
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IClass.FindField
            Return DT.Columns.IndexOf(name)
        End Function

        ''' <summary>Object ids of the rows the filter admits, in id order (Nothing: all rows).</summary>
        Friend Function SelectOids(filter As IQueryFilter) As List(Of Integer)
            Dim where = If(filter Is Nothing, "", If(filter.WhereClause, ""))
            where = Text.RegularExpressions.Regex.Replace(where, "<>\s*NULL\b", " IS NOT NULL", Text.RegularExpressions.RegexOptions.IgnoreCase)
            where = Text.RegularExpressions.Regex.Replace(where, "(?<![<>!])=\s*NULL\b", " IS NULL", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim sf = TryCast(filter, ISpatialFilter), result As New List(Of Integer)
            Dim si = ShapeIndex, fc = TryCast(Me, FeatureClass)
            For Each r In DT.Select(where, DT.Columns(0).ColumnName)
                If sf IsNot Nothing AndAlso sf.Geometry IsNot Nothing Then
                    If si < 0 OrElse IsDBNull(r(si)) Then Continue For
                    Dim shape = GeometryBridge.FromWkt(CStr(r(si)), fc.ShapeType, fc.SpatialReference)
                    If Not GeometryBridge.Relate(sf.Geometry, shape, sf.SpatialRel, sf.SpatialRelDescription) Then Continue For
                End If
                result.Add(CInt(r(0)))
            Next
            Return result
        End Function

        Friend Overridable Function MakeRow(oid As Integer, values() As Object) As Row
            Return New Row(Me, oid, values)
        End Function

        Friend Function Fetch(oid As Integer) As Row
            Dim r = DT.Rows.Find(oid)
            Return If(r Is Nothing, Nothing, MakeRow(oid, r.ItemArray))
        End Function

        Friend Function BlankRow(oid As Integer) As Row
            Return MakeRow(oid, Enumerable.Repeat(CObj(DBNull.Value), DT.Columns.Count).ToArray())
        End Function

        ''' <summary>A value as the field's column holds it (the shape stays a geometry until stored).</summary>
        Friend Function Coerce(index As Integer, value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If index = ShapeIndex Then Return value
            Dim type = DT.Columns(index).DataType
            If TypeOf value Is String AndAlso type IsNot GetType(String) AndAlso CStr(value).Trim() = "" Then Return DBNull.Value
            Return Convert.ChangeType(value, type)
        End Function

        ''' <summary>Writes values under oid (a new row if there is none), keeps Shape_Length/Shape_Area.</summary>
        Friend Sub StoreValues(oid As Integer, values() As Object)
            Dim t = DT, r = t.Rows.Find(oid), isNew = r Is Nothing, si = ShapeIndex
            If isNew Then r = t.NewRow()
            For i = 1 To t.Columns.Count - 1
                Dim v = values(i)
                If i = si AndAlso TypeOf v Is IGeometry Then
                    Dim n = GeometryBridge.ToNts(CType(v, IGeometry)), wkt = GeometryBridge.ToWkt(CType(v, IGeometry))
                    v = If(wkt = "", DBNull.Value, CObj(wkt))
                    Dim lenIdx = FindField("Shape_Length"), areaIdx = FindField("Shape_Area")
                    If lenIdx > 0 Then values(lenIdx) = If(wkt = "", DBNull.Value, CObj(n.Length))
                    If areaIdx > 0 Then values(areaIdx) = If(wkt = "", DBNull.Value, CObj(n.Area))
                End If
                r(i) = v
            Next
            If isNew Then r(0) = oid : t.Rows.Add(r)
            Ws.Changed()
        End Sub

        Friend Sub DeleteOid(oid As Integer)
            Dim r = DT.Rows.Find(oid)
            If r IsNot Nothing Then DT.Rows.Remove(r) : Ws.Changed()
        End Sub

        Friend Function InsertValues(values() As Object) As Integer
            Dim oid = Ws.NewOid(DT)
            StoreValues(oid, CType(values.Clone(), Object()))
            Return oid
        End Function

        Public Function CreateRowBuffer() As IRowBuffer Implements ITable.CreateRowBuffer
            Return BlankRow(-1)
        End Function
        Private Function ITable_Insert(useBuffering As Boolean) As ICursor Implements ITable.Insert
            ' useBuffering is ignored: each InsertRow writes its row at once, unlike ArcObjects,
            ' where a buffered insert cursor holds rows until Flush or until the cursor is
            ' released.
            Return New Cursor(Me, New List(Of Integer))
        End Function
        Public Function RowCount(queryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return SelectOids(queryFilter).Count
        End Function
        Private Function ITable_Search(queryFilter As IQueryFilter, recycling As Boolean) As ICursor Implements ITable.Search
            ' recycling is ignored: every NextRow returns a new Row object, unlike an ArcObjects
            ' recycling cursor, which reuses one row object for each fetch.
            Return New Cursor(Me, SelectOids(queryFilter))
        End Function
        Public Function Update(queryFilter As IQueryFilter, recycling As Boolean) As ICursor Implements ITable.Update
            Return New Cursor(Me, SelectOids(queryFilter))
        End Function

        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName
            Get
                Return DT.TableName
            End Get
        End Property
        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return New EnumDataset({})
            End Get
        End Property
        Public ReadOnly Property Type As esriDatasetType Implements IDataset.Type
            Get
                Return If(ShapeIndex < 0, esriDatasetType.esriDTTable, esriDatasetType.esriDTFeatureClass)
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Ws
            End Get
        End Property
    End Class

    Public Class FeatureClass
        Inherits Table
        Implements IFeatureClass, IGeoDataset
        Private mSR As ISpatialReference

        Friend Sub New(ws As Workspace, name As String)
            MyBase.New(ws, name)
        End Sub

        Friend Overrides Function MakeRow(oid As Integer, values() As Object) As Row
            Return New Feature(Me, oid, values)
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return CType(BlankRow(Ws.NewOid(DT)), Feature)
        End Function
        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return CType(BlankRow(-1), Feature)
        End Function
        Public Function FeatureCount(queryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return SelectOids(queryFilter).Count
        End Function
        Public Function Insert(useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            ' useBuffering is ignored here too: InsertFeature stores each feature immediately, so
            ' Flush has nothing left to write.
            Return New Cursor(Me, New List(Of Integer))
        End Function
        Public Function Search(queryFilter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' recycling is ignored: each NextFeature gives a separate Feature object, so a
            ' reference kept from one call still holds that feature's values after later calls,
            ' unlike a recycling cursor in ArcObjects.
            Return New Cursor(Me, SelectOids(queryFilter))
        End Function
        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return DT.Columns(ShapeIndex).ColumnName
            End Get
        End Property
        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return CType(CInt(DT.ExtendedProperties("GeometryType")), esriGeometryType)
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                If mSR Is Nothing Then mSR = GeometryBridge.SpatialReferenceFromCode(CInt(If(DT.ExtendedProperties("SR"), "0")))
                Return mSR
            End Get
        End Property
    End Class

    ''' <summary>A row or row buffer (oid -1) of a table: a copy of its values, written by Store.</summary>
    Public Class Row
        Implements IRow, IObject
        Friend ReadOnly Table As Table
        Friend ReadOnly Vals() As Object
        Friend ReadOnly mOid As Integer
        Friend Flds As Fields

        Friend Sub New(table As Table, oid As Integer, values() As Object)
            Me.Table = table : mOid = oid : Vals = values
        End Sub

        Public Property Value(index As Integer) As Object Implements IRowBuffer.Value
            Get
                If index = Table.ShapeIndex AndAlso Flds Is Nothing Then Return If(CType(Me, Feature).Shape, CObj(DBNull.Value))
                Return Vals(index)
            End Get
            Set(value As Object)
                If index = 0 Then Return ' the object id is the system's
                Vals(index) = Table.Coerce(index, value)
            End Set
        End Property
        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return If(Flds, Table.Fields)
            End Get
        End Property
        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return mOid
            End Get
        End Property
        Public Sub Store() Implements IRow.Store
            Table.StoreValues(mOid, Vals)
        End Sub
        Public Sub Delete() Implements IRow.Delete
            Table.DeleteOid(mOid)
        End Sub
    End Class

    Public Class Feature
        Inherits Row
        Implements IFeature, IFeatureBuffer

        Friend Sub New(fc As FeatureClass, oid As Integer, values() As Object)
            MyBase.New(fc, oid, values)
        End Sub

        ''' <summary>The feature's own geometry object (read from WKT on first use); Store writes it back.</summary>
        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Dim si = Table.ShapeIndex, fc = CType(Table, FeatureClass)
                If TypeOf Vals(si) Is String Then Vals(si) = If(GeometryBridge.FromWkt(CStr(Vals(si)), fc.ShapeType, fc.SpatialReference), CObj(DBNull.Value))
                Return TryCast(Vals(si), IGeometry)
            End Get
            Set(value As IGeometry)
                Vals(Table.ShapeIndex) = If(value, CObj(DBNull.Value))
            End Set
        End Property
        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Return GeometryBridge.CopyGeometry(Shape)
            End Get
        End Property
    End Class

    ''' <summary>Search, update and insert cursor over a snapshot of object ids; rows deleted meanwhile are skipped.</summary>
    Friend Class Cursor
        Implements ICursor, IFeatureCursor
        Private ReadOnly T As Table, Oids As List(Of Integer), Cols() As Integer
        Private Pos As Integer

        Public Sub New(table As Table, oids As List(Of Integer), Optional cols() As Integer = Nothing)
            T = table : Me.Oids = oids : Me.Cols = cols
        End Sub

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Do While Pos < Oids.Count
                Pos += 1
                Dim r = T.Fetch(Oids(Pos - 1))
                If r Is Nothing Then Continue Do
                If Cols Is Nothing Then Return r
                Dim f = CType(r.Fields, Fields)
                Return New Row(T, r.OID, Cols.Select(Function(i) r.Vals(i)).ToArray()) With {.Flds = New Fields(Cols.Select(Function(i) f.Items(i)).ToList())}
            Loop
            Return Nothing
        End Function
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return CType(NextRow(), IFeature)
        End Function
        Public Function InsertRow(buffer As IRowBuffer) As Object Implements ICursor.InsertRow
            Return T.InsertValues(CType(buffer, Row).Vals)
        End Function
        Public Function InsertFeature(buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return T.InsertValues(CType(buffer, Row).Vals)
        End Function
        Public Sub UpdateRow(row As IRow) Implements ICursor.UpdateRow
            row.Store()
        End Sub
        Public Sub Flush() Implements IFeatureCursor.Flush
            ' Inserted rows are written at once.
        End Sub
    End Class

    Friend Class Field
        Implements IField
        Public Property Name As String Implements IField.Name
        Public Property Type As esriFieldType Implements IField.Type
        Public Property Length As Integer
        Public Property GeometryDefValue As GeometryDef

        Friend Shared Function FromColumn(t As DataTable, c As DataColumn) As Field
            Dim ft = c.ExtendedProperties("FieldType"), f As New Field With {.Name = c.ColumnName}
            If ft IsNot Nothing Then
                f.Type = CType(CInt(ft), esriFieldType)
            ElseIf c.Ordinal = 0 Then
                f.Type = esriFieldType.esriFieldTypeOID
            Else
                f.Type = CType(Array.IndexOf({GetType(Short), GetType(Integer), GetType(Single), GetType(Double), GetType(String), GetType(Date)}, c.DataType), esriFieldType)
                If f.Type < 0 Then f.Type = esriFieldType.esriFieldTypeString
            End If
            f.Length = CInt(If(c.ExtendedProperties("Length"), If(f.Type = esriFieldType.esriFieldTypeString, "50", "0")))
            If f.Type = esriFieldType.esriFieldTypeGeometry Then
                f.GeometryDefValue = New GeometryDef With {.GeometryType = CInt(If(t.ExtendedProperties("GeometryType"), "0")), .SRCode = CInt(If(t.ExtendedProperties("SR"), "0"))}
            End If
            Return f
        End Function

        Friend Shared Function ClrType(type As esriFieldType) As Type
            Return {GetType(Short), GetType(Integer), GetType(Single), GetType(Double), GetType(String), GetType(Date), GetType(Integer), GetType(String)}(CInt(type))
        End Function

        ''' <summary>The object id and the shape's length and area are kept by the geodatabase.</summary>
        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return Type <> esriFieldType.esriFieldTypeOID AndAlso Not {"Shape_Length", "Shape_Area"}.Contains(Name, StringComparer.OrdinalIgnoreCase)
            End Get
        End Property
        Public ReadOnly Property GeometryDef As IGeometryDef Implements IField.GeometryDef
            Get
                Return GeometryDefValue
            End Get
        End Property
        ''' <summary>The COM variant type of the field's values (VariantType codes).</summary>
        Public ReadOnly Property VarType As Integer Implements IField.VarType
            Get
                Return {VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.String, VariantType.Date, VariantType.Integer, VariantType.Object}(CInt(Type))
            End Get
        End Property
    End Class

    Friend Class Fields
        Implements IFields
        Friend ReadOnly Items As List(Of Field)
        Public Sub New(items As List(Of Field))
            Me.Items = items
        End Sub
        Public ReadOnly Property Field(index As Integer) As IField Implements IFields.Field
            Get
                Return Items(index)
            End Get
        End Property
        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return Items.Count
            End Get
        End Property
        Public Function FindField(name As String) As Integer Implements IFields.FindField
            Return Items.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Friend Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Public GeometryType, SRCode As Integer
        ' The spatial index grid has no effect here.
        Public WriteOnly Property GridCount As Integer Implements IGeometryDefEdit.GridCount
            Set(value As Integer)
            End Set
        End Property
        Public WriteOnly Property GridSize(index As Integer) As Double Implements IGeometryDefEdit.GridSize
            Set(value As Double)
            End Set
        End Property
    End Class

    Public Class QueryFilter
        Implements IQueryFilter
        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
    End Class
    Public Class QueryFilterClass : Inherits QueryFilter : End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String = "" Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
        Public Property SpatialRelDescription As String = "" Implements ISpatialFilter.SpatialRelDescription
    End Class

    ''' <summary>Object ids of one table (for a layer's selection); Search reads them through a filter.</summary>
    Public Class SelectionSet
        Implements ISelectionSet
        Private ReadOnly T As Table
        Public ReadOnly Property Oids As New List(Of Integer)
        Public Sub New(table As ITable)
            T = CType(table, Table)
        End Sub
        Public Sub Add(oid As Integer)
            If Not Oids.Contains(oid) Then Oids.Add(oid)
        End Sub
        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return Oids.Count
            End Get
        End Property
        Public Sub Search(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            Dim ids = Oids.ToList()
            If queryFilter IsNot Nothing Then
                Dim hit As New HashSet(Of Integer)(T.SelectOids(queryFilter))
                ids = ids.Where(AddressOf hit.Contains).ToList()
            End If
            cursor = New Cursor(T, ids)
        End Sub
    End Class

    ''' <summary>A query on one table: SubFields "*" or a comma-separated field list.</summary>
    Friend Class QueryDef
        Implements IQueryDef
        Private ReadOnly Ws As Workspace
        Public Sub New(ws As Workspace)
            Me.Ws = ws
        End Sub
        Public Property SubFields As String = "*" Implements IQueryDef.SubFields
        Public Property Tables As String = "" Implements IQueryDef.Tables
        Public Property WhereClause As String = "" Implements IQueryDef.WhereClause
        Public Function Evaluate() As ICursor Implements IQueryDef.Evaluate
            ' Tables must name a single table; a comma-separated list throws, unlike an ArcObjects
            ' query definition, which joins the listed tables.
            If Tables.Contains(",") Then Throw New NotSupportedException("Joins are not supported: " & Tables)
            Dim t = Ws.GetClass(Tables.Trim())
            Dim cols As Integer() = Nothing
            If SubFields.Trim() <> "*" Then
                cols = SubFields.Split(","c).Select(Function(s) t.FindField(s.Trim())).ToArray()
                If cols.Contains(-1) Then Throw New Exception("Field not found in: " & SubFields)
            End If
            Return New Cursor(t, t.SelectOids(New QueryFilter With {.WhereClause = WhereClause}), cols)
        End Function
    End Class

    Public Class WorkspaceName
        Implements IWorkspaceName, IName
        Public Property PathName As String = "" Implements IWorkspaceName.PathName
        Public Property WorkspaceFactoryProgID As String = "" Implements IWorkspaceName.WorkspaceFactoryProgID
        ''' <summary>Opens the workspace through the factory its ProgID names.</summary>
        Public Function Open() As Object Implements IName.Open
            Dim id = If(WorkspaceFactoryProgID, "")
            Dim f As IWorkspaceFactory
            If id.StartsWith("esriDataSourcesGDB.AccessWorkspaceFactory", StringComparison.OrdinalIgnoreCase) Then
                f = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
            ElseIf id.StartsWith("esriDataSourcesGDB.FileGDBWorkspaceFactory", StringComparison.OrdinalIgnoreCase) Then
                f = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory
            ElseIf id.StartsWith("esriDataSourcesFile.ShapefileWorkspaceFactory", StringComparison.OrdinalIgnoreCase) Then
                f = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
            Else
                Throw New Exception("Unknown workspace factory: " & id)
            End If
            Return f.OpenFromFile(PathName, 0)
        End Function
    End Class
    Public Class WorkspaceNameClass : Inherits WorkspaceName : End Class

    Public MustInherit Class DatasetName
        Implements IDatasetName, IName
        Public Property Name As String = "" Implements IDatasetName.Name
        Public Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName
        Friend Function Ws() As Workspace
            Return CType(CType(WorkspaceName, IName).Open(), Workspace)
        End Function
        Public MustOverride Function Open() As Object Implements IName.Open
    End Class
    Public Class TableNameClass
        Inherits DatasetName
        Implements ITableName
        Public Overrides Function Open() As Object
            Return Ws().OpenTable(Name)
        End Function
    End Class
    Public Class FeatureClassName
        Inherits DatasetName
        Implements IFeatureClassName
        Public Overrides Function Open() As Object
            Return Ws().OpenFeatureClass(Name)
        End Function
    End Class
    Public Class FeatureDatasetName
        Inherits DatasetName
        Implements IFeatureDatasetName
        Public Overrides Function Open() As Object
            Dim w = Ws()
            If Not w.DatasetNames().Contains(Name, StringComparer.OrdinalIgnoreCase) Then Throw New Exception("Feature dataset not found: " & Name)
            Return New FeatureDataset(w, Name)
        End Function
    End Class

    ''' <summary>Field errors (a mended name) or invalid objects (none: every row is copied).</summary>
    Friend Class FieldErrors
        Implements IEnumFieldError, IEnumInvalidObject
    End Class

    ''' <summary>
    ''' Field names must not start with a digit or "_", must hold no space nor ASCII punctuation but "_", and
    ''' must be unique without case; others are mended in the fixed copy and reported (fieldError Nothing
    ''' when all are fine).
    ''' </summary>
    Public Class FieldChecker
        Implements IFieldChecker
        Public Sub Validate(fields As IFields, ByRef fieldError As IEnumFieldError, ByRef fixedFields As IFields) Implements IFieldChecker.Validate
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase), mended = False, out As New List(Of Field)
            For Each f In CType(fields, Fields).Items
                Dim n = New String(f.Name.Select(Function(c) If(Char.IsWhiteSpace(c) OrElse (AscW(c) < 128 AndAlso Not Char.IsLetterOrDigit(c) AndAlso c <> "_"c), "_"c, c)).ToArray())
                If n = "" OrElse Char.IsDigit(n(0)) OrElse n(0) = "_"c Then n = "F" & n
                Do While seen.Contains(n) : n &= "_1" : Loop
                seen.Add(n)
                If n <> f.Name Then mended = True
                out.Add(New Field With {.Name = n, .Type = f.Type, .Length = f.Length, .GeometryDefValue = f.GeometryDefValue})
            Next
            ' The returned field error object holds no entries to read, unlike ArcObjects, whose
            ' IEnumFieldError yields each problem with its field index and error type.
            fieldError = If(mended, New FieldErrors, Nothing)
            fixedFields = New Fields(out)
        End Sub
    End Class
    Public Class FieldCheckerClass : Inherits FieldChecker : End Class

    ''' <summary>Copies a table or feature class (rows the filter admits, fields matched by name) into a new one.</summary>
    Public Class FeatureDataConverter
        Implements IFeatureDataConverter

        Public Function ConvertFeatureClass(inputDatasetName As IFeatureClassName, inputQueryFilter As IQueryFilter, outputFDatasetName As IFeatureDatasetName, outputFClassName As IFeatureClassName, outputGeometryDef As IGeometryDef, outputFields As IFields, configKey As String, flushInterval As Integer, parentHWnd As Integer) As IEnumInvalidObject Implements IFeatureDataConverter.ConvertFeatureClass
            ' configKey, flushInterval and parentHWnd are ignored, and every row the filter admits
            ' is added to the output before a single write at the end, rather than being committed
            ' every flushInterval rows as in ArcObjects.
            Dim src = CType(CType(inputDatasetName, IName).Open(), Table)
            Dim dsn = CType(outputFDatasetName, DatasetName), fcn = CType(outputFClassName, DatasetName)
            Dim ws = If(dsn, fcn).Ws(), gd = CType(outputGeometryDef, GeometryDef)
            ' A class inside a feature dataset takes the dataset's spatial reference.
            Dim t = ws.AddTable(fcn.Name, CType(outputFields, Fields), If(dsn Is Nothing, "", dsn.Name), gd.GeometryType, If(dsn Is Nothing, gd.SRCode, ws.DatasetSR(dsn.Name)))
            Return Copy(src, inputQueryFilter, t)
        End Function

        Public Function ConvertTable(inputDatasetName As IDatasetName, inputQueryFilter As IQueryFilter, outputDatasetName As IDatasetName, outputFields As IFields, configKey As String, flushInterval As Integer, parentHWnd As Integer) As IEnumInvalidObject Implements IFeatureDataConverter.ConvertTable
            Dim src = CType(CType(inputDatasetName, IName).Open(), Table)
            Dim dn = CType(outputDatasetName, DatasetName)
            Return Copy(src, inputQueryFilter, dn.Ws().AddTable(dn.Name, CType(outputFields, Fields), "", -1, 0))
        End Function

        Private Shared Function Copy(src As Table, filter As IQueryFilter, dest As Table) As IEnumInvalidObject
            Dim s = src.DT, d = dest.DT
            Dim map = (From c As DataColumn In d.Columns Select s.Columns.IndexOf(c.ColumnName)).ToArray()
            For Each oid In src.SelectOids(filter)
                Dim r = s.Rows.Find(oid), nr = d.NewRow()
                For i = 1 To map.Length - 1
                    If map(i) >= 0 Then nr(i) = r(map(i))
                Next
                nr(0) = dest.Ws.NewOid(d)
                d.Rows.Add(nr)
            Next
            dest.Ws.Changed()
            ' The returned invalid object enumeration is always empty, unlike ArcObjects, which
            ' reports each row that failed to convert.
            Return New FieldErrors
        End Function
    End Class
    Public Class FeatureDataConverterClass : Inherits FeatureDataConverter : End Class

End Namespace
