' Stand-in for the ArcObjects Geometry library (ESRI.ArcGIS.Geometry): points, point collections, parts,
' envelopes and spatial references held in memory; relations and topological operations go through
' NetTopologySuite. No reprojection: coordinates are stored as given, a spatial reference keeps its
' factory code, tolerance and the XY units it is given.
Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryRing = 11
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    Public Interface ISpatialReference
        Sub SetFalseOriginAndUnits(falseX As Double, falseY As Double, xyUnits As Double)
    End Interface
    Public Interface ISpatialReferenceTolerance
        ReadOnly Property XYTolerance As Double
    End Interface
    Public Interface IGeographicCoordinateSystem : Inherits ISpatialReference : End Interface
    Public Interface IProjectedCoordinateSystem : Inherits ISpatialReference : End Interface

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem
        Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem
    End Interface

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IPoint : Inherits IGeometry
        Property X As Double
        Property Y As Double
    End Interface

    Public Interface IEnvelope : Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
    End Interface

    Public Interface IPolyline : Inherits IGeometry : End Interface
    Public Interface IMultipoint : Inherits IGeometry : End Interface
    Public Interface IPolygon : Inherits IGeometry
        ReadOnly Property ExteriorRingCount As Integer
    End Interface

    Public Interface IPointCollection
        Sub AddPoint(inPoint As IPoint)
        ReadOnly Property Point(index As Integer) As IPoint
        ReadOnly Property PointCount As Integer
        Sub RemovePoints(index As Integer, count As Integer)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ReadOnly Property Geometry(index As Integer) As IGeometry
        Sub AddGeometry(inGeometry As IGeometry)
        Sub GeometriesChanged()
    End Interface

    Public Interface ITopologicalOperator
        Sub Simplify()
        Sub Clip(clipperEnvelope As IEnvelope)
        Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry
    End Interface

    ''' <summary>Common part of every geometry: its kind and spatial reference.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry
        Friend ReadOnly Kind As esriGeometryType
        Protected Sub New(kind As esriGeometryType)
            Me.Kind = kind
        End Sub
        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return Kind
            End Get
        End Property
        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Friend MustOverride Function Nts() As NetTopologySuite.Geometries.Geometry
        Friend Overridable Function Copy() As GeometryBase
            Return CType(MemberwiseClone(), GeometryBase)
        End Function
    End Class

    ''' <summary>A new point is empty (X and Y are NaN), as in ArcObjects.</summary>
    Public Class Point
        Inherits GeometryBase
        Implements IPoint
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPoint)
        End Sub
        Public Property X As Double = Double.NaN Implements IPoint.X
        Public Property Y As Double = Double.NaN Implements IPoint.Y
        Friend Overrides Function Nts() As NetTopologySuite.Geometries.Geometry
            Return Factory.CreatePoint(If(Double.IsNaN(X) OrElse Double.IsNaN(Y), Nothing, New NetTopologySuite.Geometries.Coordinate(X, Y)))
        End Function
    End Class
    Public Class PointClass : Inherits Point : End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryEnvelope)
        End Sub
        Public Property XMin As Double = Double.NaN Implements IEnvelope.XMin
        Public Property YMin As Double = Double.NaN Implements IEnvelope.YMin
        Public Property XMax As Double = Double.NaN Implements IEnvelope.XMax
        Public Property YMax As Double = Double.NaN Implements IEnvelope.YMax
        Friend Overrides Function Nts() As NetTopologySuite.Geometries.Geometry
            If {XMin, YMin, XMax, YMax}.Any(AddressOf Double.IsNaN) Then Return Factory.CreatePolygon()
            Return Factory.ToGeometry(New NetTopologySuite.Geometries.Envelope(XMin, XMax, YMin, YMax))
        End Function
    End Class

    ''' <summary>
    ''' Vertices held as parts (paths or rings); a ring, a path and a multipoint have at most one part.
    ''' The point collection runs over all parts in order; AddPoint appends to the last part.
    ''' </summary>
    Public MustInherit Class PointCollectionBase
        Inherits GeometryBase
        Implements IPointCollection
        Friend Parts As New List(Of List(Of NetTopologySuite.Geometries.Coordinate))
        Protected Sub New(kind As esriGeometryType)
            MyBase.New(kind)
        End Sub

        Public Sub AddPoint(inPoint As IPoint) Implements IPointCollection.AddPoint
            If Parts.Count = 0 Then Parts.Add(New List(Of NetTopologySuite.Geometries.Coordinate))
            Parts(Parts.Count - 1).Add(New NetTopologySuite.Geometries.Coordinate(inPoint.X, inPoint.Y))
        End Sub
        Public ReadOnly Property Point(index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Dim part = Locate(index)
                Return MakePoint(part(index), SpatialReference)
            End Get
        End Property
        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(p) p.Count)
            End Get
        End Property
        Public Sub RemovePoints(index As Integer, count As Integer) Implements IPointCollection.RemovePoints
            For k = 1 To count
                Dim i = index
                Locate(i).RemoveAt(i)
            Next
        End Sub
        ''' <summary>The part holding point number index; index becomes the number within that part.</summary>
        Private Function Locate(ByRef index As Integer) As List(Of NetTopologySuite.Geometries.Coordinate)
            For Each p In Parts
                If index < p.Count Then Return p
                index -= p.Count
            Next
            Throw New ArgumentOutOfRangeException("index")
        End Function

        Friend Overrides Function Copy() As GeometryBase
            Dim c = CType(MyBase.Copy(), PointCollectionBase)
            c.Parts = Parts.Select(Function(p) New List(Of NetTopologySuite.Geometries.Coordinate)(p)).ToList()
            Return c
        End Function
        Friend Sub SetFrom(n As NetTopologySuite.Geometries.Geometry)
            Parts = CType(FromNts(n, Kind, SpatialReference), PointCollectionBase).Parts
        End Sub

        Friend Overrides Function Nts() As NetTopologySuite.Geometries.Geometry
            Select Case Kind
                Case esriGeometryType.esriGeometryMultipoint
                    Return Factory.CreateMultiPointFromCoords(Parts.SelectMany(Function(p) p).ToArray())
                Case esriGeometryType.esriGeometryPolyline, esriGeometryType.esriGeometryPath
                    Dim lines = Parts.Where(Function(p) p.Count > 1).Select(Function(p) Factory.CreateLineString(p.ToArray()))
                    Return If(lines.Any(), Factory.BuildGeometry(lines), Factory.CreateLineString())
            End Select
            ' Rings: closed here if open. Clockwise rings are exterior, counter-clockwise ones are holes of
            ' the exterior ring that covers them (all rings are exterior when none is clockwise).
            Dim rings = Parts.Select(Function(p) NetTopologySuite.Geometries.CoordinateArrays.RemoveRepeatedPoints(p.ToArray())) _
                .Select(Function(c) If(c.Length > 2 AndAlso Not c(0).Equals2D(c(c.Length - 1)), c.Concat({c(0).Copy()}).ToArray(), c)) _
                .Where(Function(c) c.Length > 3).Select(Function(c) Factory.CreateLinearRing(c)).ToList()
            Dim shells = rings.Where(Function(r) Not NetTopologySuite.Algorithm.Orientation.IsCCW(r.CoordinateSequence)).ToList()
            If shells.Count = 0 Then shells = rings
            Dim holes = rings.Except(shells).ToList()
            Dim polys As New List(Of NetTopologySuite.Geometries.Polygon)
            For Each s In shells
                Dim area = Factory.CreatePolygon(s)
                Dim mine = holes.Where(Function(h) area.Covers(Factory.CreatePoint(h.Coordinate))).ToArray()
                holes = holes.Except(mine).ToList()
                polys.Add(Factory.CreatePolygon(s, mine))
            Next
            polys.AddRange(holes.Select(Function(h) Factory.CreatePolygon(h)))
            Return If(polys.Count = 1, polys(0), Factory.CreateMultiPolygon(polys.ToArray()))
        End Function
    End Class

    Public Class Ring
        Inherits PointCollectionBase
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryRing)
        End Sub
    End Class

    Public Class Path
        Inherits PointCollectionBase
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPath)
        End Sub
    End Class

    ''' <summary>Polyline (parts are paths), polygon (parts are rings) and multipoint (parts are points).</summary>
    Public MustInherit Class MultiPartGeometry
        Inherits PointCollectionBase
        Implements IGeometryCollection, ITopologicalOperator
        Protected Sub New(kind As esriGeometryType)
            MyBase.New(kind)
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return If(Kind = esriGeometryType.esriGeometryMultipoint, PointCount, Parts.Count)
            End Get
        End Property
        ''' <summary>A part shares its vertices with this geometry, as in ArcObjects.</summary>
        Public ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                If Kind = esriGeometryType.esriGeometryMultipoint Then Return Point(index)
                Dim part As PointCollectionBase = If(Kind = esriGeometryType.esriGeometryPolygon, New Ring, CType(New Path, PointCollectionBase))
                part.Parts.Add(Parts(index))
                part.SpatialReference = SpatialReference
                Return part
            End Get
        End Property
        Public Sub AddGeometry(inGeometry As IGeometry) Implements IGeometryCollection.AddGeometry
            If Kind = esriGeometryType.esriGeometryMultipoint AndAlso TypeOf inGeometry Is IPoint Then
                AddPoint(inGeometry)
            ElseIf Kind = esriGeometryType.esriGeometryMultipoint Then
                Parts.Add(CType(inGeometry, PointCollectionBase).Parts.SelectMany(Function(p) p).ToList())
            Else
                Parts.AddRange(CType(inGeometry, PointCollectionBase).Parts.Select(Function(p) New List(Of NetTopologySuite.Geometries.Coordinate)(p)))
            End If
        End Sub
        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
            ' Nothing is cached, so there is nothing to refresh.
        End Sub

        ''' <summary>
        ''' Polygons: rings closed, repeated vertices dropped, self-intersections resolved (a crossing loop
        ''' becomes several rings, a collapsed one none), exterior rings clockwise and holes counter-clockwise.
        ''' Polylines: repeated vertices and degenerate paths dropped. Multipoints: duplicate points dropped.
        ''' </summary>
        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            Select Case Kind
                Case esriGeometryType.esriGeometryPolygon
                    Dim n = Nts()
                    SetFrom(If(n.IsValid, n, NetTopologySuite.Geometries.Utilities.GeometryFixer.Fix(n)))
                Case esriGeometryType.esriGeometryMultipoint
                    Parts = Parts.Select(Function(p) p.Distinct().ToList()).ToList()
                Case Else
                    Parts = Parts.Select(Function(p) NetTopologySuite.Geometries.CoordinateArrays.RemoveRepeatedPoints(p.ToArray()).ToList()).Where(Function(p) p.Count > 1).ToList()
            End Select
        End Sub
        ''' <summary>Keeps, in place, the part of this geometry inside the envelope.</summary>
        Public Sub Clip(clipperEnvelope As IEnvelope) Implements ITopologicalOperator.Clip
            Dim n = Nts()
            SetFrom(Intersection(n, ToNts(clipperEnvelope), SpatialReference, n.Dimension))
        End Sub
        ''' <summary>Result: a polygon (2 dimensions) or a polyline (1 dimension), lines merged into paths.</summary>
        Public Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim d = CInt(resultDimension) \ 2
            Dim kinds = {esriGeometryType.esriGeometryMultipoint, esriGeometryType.esriGeometryPolyline, esriGeometryType.esriGeometryPolygon}
            Return FromNts(Intersection(Nts(), ToNts(other), SpatialReference, d), kinds(d), SpatialReference)
        End Function
    End Class

    Public Class Polyline
        Inherits MultiPartGeometry
        Implements IPolyline
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPolyline)
        End Sub
    End Class
    Public Class PolylineClass : Inherits Polyline : End Class

    Public Class Polygon
        Inherits MultiPartGeometry
        Implements IPolygon
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPolygon)
        End Sub
        Public ReadOnly Property ExteriorRingCount As Integer Implements IPolygon.ExteriorRingCount
            Get
                Dim n = Nts()
                Return If(n.IsEmpty, 0, n.NumGeometries)
            End Get
        End Property
    End Class
    Public Class PolygonClass : Inherits Polygon : End Class

    Public Class Multipoint
        Inherits MultiPartGeometry
        Implements IMultipoint
        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryMultipoint)
        End Sub
    End Class
    Public Class MultipointClass : Inherits Multipoint : End Class

    ''' <summary>
    ''' A coordinate system known by its factory code. XYUnits 0 (not set) means full precision in Clip and
    ''' Intersect; an unknown coordinate system has no XY tolerance (NaN). The false origin is not kept: the
    ''' grid is anchored at 0, and the add-in's origin (-400, -400) lies on it.
    ''' </summary>
    Public MustInherit Class SpatialReferenceBase
        Implements ISpatialReference, ISpatialReferenceTolerance
        Public ReadOnly Property FactoryCode As Integer
        Public ReadOnly Property XYTolerance As Double Implements ISpatialReferenceTolerance.XYTolerance
        Public Property XYUnits As Double
        Protected Sub New(code As Integer, tolerance As Double)
            FactoryCode = code : XYTolerance = tolerance
        End Sub
        Public Sub SetFalseOriginAndUnits(falseX As Double, falseY As Double, xyUnits As Double) Implements ISpatialReference.SetFalseOriginAndUnits
            Me.XYUnits = xyUnits
        End Sub
    End Class

    Public Class UnknownCoordinateSystem
        Inherits SpatialReferenceBase
        Public Sub New()
            MyBase.New(0, Double.NaN)
        End Sub
    End Class
    Public Class UnknownCoordinateSystemClass : Inherits UnknownCoordinateSystem : End Class

    ''' <summary>4612 JGD2000 or 4301 Tokyo (degrees).</summary>
    Public Class GeographicCoordinateSystem
        Inherits SpatialReferenceBase
        Implements IGeographicCoordinateSystem
        ''' <summary>
        ''' Only codes 4612 and 4301 are accepted here; any other code throws ArgumentException.
        ''' ArcObjects instead builds any geographic coordinate system it knows by factory code.
        ''' </summary>
        Friend Sub New(code As Integer)
            MyBase.New(code, 0.000000008983153)
            If code <> 4612 AndAlso code <> 4301 Then Throw New ArgumentException("Unknown geographic coordinate system " & code)
        End Sub
    End Class

    ''' <summary>Japan plane rectangular zones 1-19: 2443-2461 on JGD2000, 30161-30179 on Tokyo (meters).</summary>
    Public Class ProjectedCoordinateSystem
        Inherits SpatialReferenceBase
        Implements IProjectedCoordinateSystem
        Friend Sub New(code As Integer)
            MyBase.New(code, 0.001)
            ' Only the two zone ranges in the summary are accepted; any other code throws
            ' ArgumentException. ArcObjects builds any projected coordinate system it knows by
            ' factory code.
            If (code < 2443 OrElse code > 2461) AndAlso (code < 30161 OrElse code > 30179) Then Throw New ArgumentException("Unknown projected coordinate system " & code)
        End Sub
    End Class

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory
        Public Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            ' Unsupported codes surface from this call as ArgumentException raised in the
            ' constructor, where ArcObjects would return a coordinate system for any factory code
            ' it knows.
            Return New GeographicCoordinateSystem(gcsType)
        End Function
        Public Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem Implements ISpatialReferenceFactory.CreateProjectedCoordinateSystem
            Return New ProjectedCoordinateSystem(pcsType)
        End Function
    End Class
    Public Class SpatialReferenceEnvironmentClass : Inherits SpatialReferenceEnvironment : End Class

    ''' <summary>Conversions between these geometries, NetTopologySuite and WKT, for the other stand-ins.</summary>
    Public Module GeometryBridge
        Friend ReadOnly Factory As New NetTopologySuite.Geometries.GeometryFactory()

        Function ToNts(g As IGeometry) As NetTopologySuite.Geometries.Geometry
            Return If(g Is Nothing, Nothing, CType(g, GeometryBase).Nts())
        End Function

        ''' <summary>Builds a geometry of shapeType (esriGeometryNull: the kind that fits n) from n.</summary>
        Function FromNts(n As NetTopologySuite.Geometries.Geometry, shapeType As esriGeometryType, sr As ISpatialReference) As IGeometry
            If n Is Nothing Then Return Nothing
            If shapeType = esriGeometryType.esriGeometryNull Then
                shapeType = If(TypeOf n Is NetTopologySuite.Geometries.Point, esriGeometryType.esriGeometryPoint,
                               {esriGeometryType.esriGeometryMultipoint, esriGeometryType.esriGeometryPolyline, esriGeometryType.esriGeometryPolygon}(Math.Max(0, CInt(n.Dimension))))
            End If
            Dim g As GeometryBase
            Select Case shapeType
                Case esriGeometryType.esriGeometryPoint
                    g = If(n.IsEmpty, New Point, MakePoint(n.Coordinate, sr))
                Case esriGeometryType.esriGeometryEnvelope
                    Dim e = New Envelope, b = n.EnvelopeInternal
                    If Not b.IsNull Then e.XMin = b.MinX : e.YMin = b.MinY : e.XMax = b.MaxX : e.YMax = b.MaxY
                    g = e
                Case esriGeometryType.esriGeometryMultipoint
                    Dim m = New Multipoint
                    m.Parts.Add(n.Coordinates.ToList())
                    g = m
                Case Else
                    Dim c As PointCollectionBase = {New Polyline, New Polygon, CType(New Path, PointCollectionBase), New Ring}.First(Function(x) x.Kind = shapeType)
                    Dim areal = shapeType = esriGeometryType.esriGeometryPolygon OrElse shapeType = esriGeometryType.esriGeometryRing
                    For i = 0 To n.NumGeometries - 1
                        Dim a = n.GetGeometryN(i)
                        If areal AndAlso TypeOf a Is NetTopologySuite.Geometries.Polygon Then
                            Dim p = CType(a, NetTopologySuite.Geometries.Polygon)
                            ' Exterior rings clockwise, holes counter-clockwise, as ArcObjects stores them.
                            c.Parts.Add(Oriented(p.Shell.Coordinates, False))
                            c.Parts.AddRange(p.Holes.Select(Function(h) Oriented(h.Coordinates, True)))
                        ElseIf Not areal AndAlso TypeOf a Is NetTopologySuite.Geometries.LineString AndAlso Not a.IsEmpty Then
                            c.Parts.Add(NetTopologySuite.Geometries.CoordinateArrays.RemoveRepeatedPoints(a.Coordinates).ToList())
                        End If
                    Next
                    g = c
            End Select
            g.SpatialReference = sr
            Return g
        End Function

        Function ToWkt(g As IGeometry) As String
            Dim n = ToNts(g)
            Return If(n Is Nothing OrElse n.IsEmpty, "", New NetTopologySuite.IO.WKTWriter().Write(n))
        End Function

        Function FromWkt(wkt As String, shapeType As esriGeometryType, sr As ISpatialReference) As IGeometry
            If String.IsNullOrEmpty(wkt) Then Return Nothing
            Return FromNts(New NetTopologySuite.IO.WKTReader().Read(wkt), shapeType, sr)
        End Function

        ''' <summary>0: UnknownCoordinateSystem; 4612, 4301: geographic; otherwise projected. A new object each call.</summary>
        Function SpatialReferenceFromCode(code As Integer) As ISpatialReference
            If code = 0 Then Return New UnknownCoordinateSystem
            If code = 4612 OrElse code = 4301 Then Return New GeographicCoordinateSystem(code)
            Return New ProjectedCoordinateSystem(code)
        End Function

        Function SpatialReferenceCode(sr As ISpatialReference) As Integer
            Dim s = TryCast(sr, SpatialReferenceBase)
            Return If(s Is Nothing, 0, s.FactoryCode)
        End Function

        ''' <summary>
        ''' The spatial filter test: a is the query geometry, b the feature's. relDescription is a DE-9IM mask
        ''' whose rows are a's interior, boundary and exterior (e.g. "TFFFTFFF*", "T*****T**").
        ''' </summary>
        Function Relate(a As IGeometry, b As IGeometry, rel As ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum, relDescription As String) As Boolean
            Dim x = ToNts(a), y = ToNts(b)
            If x Is Nothing OrElse y Is Nothing Then Return False
            Select Case rel
                Case ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                    Return x.Intersects(y)
                Case ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelRelation
                    Return x.Relate(y, relDescription)
            End Select
            Throw New NotSupportedException("Spatial relation " & rel.ToString())
        End Function

        Function CopyGeometry(g As IGeometry) As IGeometry
            Return If(g Is Nothing, Nothing, CType(g, GeometryBase).Copy())
        End Function

        Function EnvelopeOf(g As IGeometry) As IEnvelope
            Dim e = CType(FromNts(If(ToNts(g), Factory.CreatePoint()), esriGeometryType.esriGeometryEnvelope, Nothing), Envelope)
            If g IsNot Nothing Then e.SpatialReference = g.SpatialReference
            Return e
        End Function

        Friend Function MakePoint(c As NetTopologySuite.Geometries.Coordinate, sr As ISpatialReference) As Point
            Return New Point With {.X = c.X, .Y = c.Y, .SpatialReference = sr}
        End Function

        Private Function Oriented(c As NetTopologySuite.Geometries.Coordinate(), ccw As Boolean) As List(Of NetTopologySuite.Geometries.Coordinate)
            c = NetTopologySuite.Geometries.CoordinateArrays.RemoveRepeatedPoints(c)
            If c.Length > 3 AndAlso NetTopologySuite.Algorithm.Orientation.IsCCW(c) <> ccw Then Array.Reverse(c)
            Return c.ToList()
        End Function

        ''' <summary>
        ''' The parts of a ∩ b of the given dimension (lines merged into maximal paths), on the grid of the
        ''' spatial reference's XY units when they are set (SetFalseOriginAndUnits), as ArcObjects snaps.
        ''' </summary>
        Friend Function Intersection(a As NetTopologySuite.Geometries.Geometry, b As NetTopologySuite.Geometries.Geometry, sr As ISpatialReference, dimension As Integer) As NetTopologySuite.Geometries.Geometry
            Dim s = TryCast(sr, SpatialReferenceBase)
            Dim op = NetTopologySuite.Operation.Overlay.SpatialFunction.Intersection
            Dim r = If(s IsNot Nothing AndAlso s.XYUnits > 0,
                       NetTopologySuite.Operation.OverlayNG.OverlayNG.Overlay(a, b, op, New NetTopologySuite.Geometries.PrecisionModel(s.XYUnits)),
                       NetTopologySuite.Operation.OverlayNG.OverlayNGRobust.Overlay(a, b, op))
            Dim parts = Enumerable.Range(0, r.NumGeometries).Select(Function(i) r.GetGeometryN(i)).Where(Function(x) Not x.IsEmpty AndAlso CInt(x.Dimension) = dimension).ToList()
            If dimension = 1 Then
                Dim m As New NetTopologySuite.Operation.Linemerge.LineMerger()
                m.Add(parts)
                parts = m.GetMergedLineStrings().ToList()
            End If
            Return Factory.BuildGeometry(parts)
        End Function
    End Module

End Namespace
