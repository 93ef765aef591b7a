' Stand-in for the host's map platform API (OSGeo.MapGuide geometry): coordinates and their
' iterators and collections, points, line strings, polygons with rings, multi-geometries, the
' geometry factory and the AGF reader/writer. The geometries are held as NetTopologySuite
' geometries; the AGF bytes are written and read as WKB.

Namespace OSGeo.MapGuide

    ''' <summary>One vertex. MgCoordinateXY has no Z (NaN); MgCoordinateXYZ has one.</summary>
    Public MustInherit Class MgCoordinate
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double

        Friend Sub New(x As Double, y As Double)
            pX = x
            pY = y
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return pX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return pY
            End Get
        End Property

        Public MustOverride ReadOnly Property Z As Double

        Friend Function HostToNts() As NetTopologySuite.Geometries.Coordinate
            If Double.IsNaN(Z) Then Return New NetTopologySuite.Geometries.Coordinate(X, Y)
            Return New NetTopologySuite.Geometries.CoordinateZ(X, Y, Z)
        End Function

        Friend Shared Function HostFromNts(c As NetTopologySuite.Geometries.Coordinate) As MgCoordinate
            If Double.IsNaN(c.Z) Then Return New MgCoordinateXY(c.X, c.Y)
            Return New MgCoordinateXYZ(c.X, c.Y, c.Z)
        End Function
    End Class

    Public Class MgCoordinateXY
        Inherits MgCoordinate

        Friend Sub New(x As Double, y As Double)
            MyBase.New(x, y)
        End Sub

        ''' <summary>A 2D coordinate has no Z: NaN.</summary>
        Public Overrides ReadOnly Property Z As Double
            Get
                Return Double.NaN
            End Get
        End Property
    End Class

    Public Class MgCoordinateXYZ
        Inherits MgCoordinate

        Private ReadOnly pZ As Double

        Friend Sub New(x As Double, y As Double, z As Double)
            MyBase.New(x, y)
            pZ = z
        End Sub

        Public Overrides ReadOnly Property Z As Double
            Get
                Return pZ
            End Get
        End Property
    End Class

    ''' <summary>Walks a list of coordinates: MoveNext before the first GetCurrent; Reset starts over.</summary>
    Public Class MgCoordinateIterator
        Private ReadOnly pCoords As NetTopologySuite.Geometries.Coordinate()
        Private pIndex As Integer = -1

        Friend Sub New(coords As IEnumerable(Of NetTopologySuite.Geometries.Coordinate))
            pCoords = coords.ToArray
        End Sub

        Public Function MoveNext() As Boolean
            If pIndex < pCoords.Length Then pIndex += 1
            Return pIndex < pCoords.Length
        End Function

        Public Function GetCurrent() As MgCoordinate
            If pIndex < 0 OrElse pIndex >= pCoords.Length Then Throw New MgException("MgCoordinateIterator: no current coordinate")
            Return MgCoordinate.HostFromNts(pCoords(pIndex))
        End Function

        Public Sub Reset()
            pIndex = -1
        End Sub
    End Class

    Public Class MgCoordinateCollection
        Friend ReadOnly HostItems As New List(Of MgCoordinate)

        Public Sub New()
        End Sub

        Public Sub Add(coordinate As MgCoordinate)
            If coordinate Is Nothing Then Throw New MgException("MgCoordinateCollection.Add: coordinate is Nothing")
            HostItems.Add(coordinate)
        End Sub

        Friend Function HostToNts() As NetTopologySuite.Geometries.Coordinate()
            Return HostItems.Select(Function(c) c.HostToNts()).ToArray
        End Function
    End Class

    Public Class MgLinearRingCollection
        Friend ReadOnly HostItems As New List(Of MgLinearRing)

        Public Sub New()
        End Sub

        Public Sub Add(ring As MgLinearRing)
            If ring Is Nothing Then Throw New MgException("MgLinearRingCollection.Add: ring is Nothing")
            HostItems.Add(ring)
        End Sub
    End Class

    ''' <summary>A closed ring of a polygon.</summary>
    Public MustInherit Class MgRing
        Friend ReadOnly HostRing As NetTopologySuite.Geometries.LinearRing

        Friend Sub New(ring As NetTopologySuite.Geometries.LinearRing)
            HostRing = ring
        End Sub

        Public ReadOnly Property Coordinates As MgCoordinateIterator
            Get
                Return New MgCoordinateIterator(HostRing.Coordinates)
            End Get
        End Property
    End Class

    Public Class MgLinearRing
        Inherits MgRing

        Friend Sub New(ring As NetTopologySuite.Geometries.LinearRing)
            MyBase.New(ring)
        End Sub
    End Class

    ''' <summary>Base of all geometries; holds the NetTopologySuite geometry.</summary>
    Public MustInherit Class MgGeometry
        Friend ReadOnly HostGeometry As NetTopologySuite.Geometries.Geometry

        Friend Sub New(geometry As NetTopologySuite.Geometries.Geometry)
            HostGeometry = geometry
        End Sub

        ''' <summary>One of the MgGeometryType codes.</summary>
        Public MustOverride ReadOnly Property GeometryType As Integer

        ''' <summary>Area (0 for points and lines).</summary>
        Public Function GetArea() As Double
            Return HostGeometry.Area
        End Function

        ''' <summary>Length of lines, perimeter (all rings) of polygons, 0 for points.</summary>
        Public Function GetLength() As Double
            Return HostGeometry.Length
        End Function

        ''' <summary>The Mg geometry for a NetTopologySuite geometry.</summary>
        Friend Shared Function HostWrap(g As NetTopologySuite.Geometries.Geometry) As MgGeometry
            If g Is Nothing Then Return Nothing
            If TypeOf g Is NetTopologySuite.Geometries.Point Then Return New MgPoint(DirectCast(g, NetTopologySuite.Geometries.Point))
            If TypeOf g Is NetTopologySuite.Geometries.LineString Then Return New MgLineString(DirectCast(g, NetTopologySuite.Geometries.LineString))
            If TypeOf g Is NetTopologySuite.Geometries.Polygon Then Return New MgPolygon(DirectCast(g, NetTopologySuite.Geometries.Polygon))
            If TypeOf g Is NetTopologySuite.Geometries.MultiPoint Then Return New MgMultiPoint(DirectCast(g, NetTopologySuite.Geometries.MultiPoint))
            If TypeOf g Is NetTopologySuite.Geometries.MultiLineString Then Return New MgMultiLineString(DirectCast(g, NetTopologySuite.Geometries.MultiLineString))
            If TypeOf g Is NetTopologySuite.Geometries.MultiPolygon Then Return New MgMultiPolygon(DirectCast(g, NetTopologySuite.Geometries.MultiPolygon))
            Throw New MgException("Geometry type " & g.GeometryType & " is not supported")
        End Function
    End Class

    Public Class MgPoint
        Inherits MgGeometry

        Friend Sub New(point As NetTopologySuite.Geometries.Point)
            MyBase.New(point)
        End Sub

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.Point
            End Get
        End Property

        Public ReadOnly Property Coordinate As MgCoordinate
            Get
                Return MgCoordinate.HostFromNts(HostGeometry.Coordinate)
            End Get
        End Property
    End Class

    Public Class MgLineString
        Inherits MgGeometry

        Friend Sub New(line As NetTopologySuite.Geometries.LineString)
            MyBase.New(line)
        End Sub

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.LineString
            End Get
        End Property

        Public Function GetCoordinates() As MgCoordinateIterator
            Return New MgCoordinateIterator(HostGeometry.Coordinates)
        End Function

        ''' <summary>True when the first and the last vertex are the same.</summary>
        Public Function IsClosed() As Boolean
            Return DirectCast(HostGeometry, NetTopologySuite.Geometries.LineString).IsClosed
        End Function
    End Class

    Public Class MgPolygon
        Inherits MgGeometry

        Friend Sub New(polygon As NetTopologySuite.Geometries.Polygon)
            MyBase.New(polygon)
        End Sub

        Private ReadOnly Property Poly As NetTopologySuite.Geometries.Polygon
            Get
                Return DirectCast(HostGeometry, NetTopologySuite.Geometries.Polygon)
            End Get
        End Property

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.Polygon
            End Get
        End Property

        Public ReadOnly Property ExteriorRing As MgLinearRing
            Get
                Return New MgLinearRing(DirectCast(Poly.ExteriorRing, NetTopologySuite.Geometries.LinearRing))
            End Get
        End Property

        Public ReadOnly Property InteriorRingCount As Integer
            Get
                Return Poly.NumInteriorRings
            End Get
        End Property

        Public Function GetInteriorRingCount() As Integer
            Return Poly.NumInteriorRings
        End Function

        Public Function GetInteriorRing(index As Integer) As MgLinearRing
            If index < 0 OrElse index >= Poly.NumInteriorRings Then Throw New MgException("GetInteriorRing: index " & index & " out of range")
            Return New MgLinearRing(DirectCast(Poly.GetInteriorRingN(index), NetTopologySuite.Geometries.LinearRing))
        End Function

        ''' <summary>The vertices of the exterior ring, then those of each interior ring.</summary>
        Public Function GetCoordinates() As MgCoordinateIterator
            Return New MgCoordinateIterator(HostGeometry.Coordinates)
        End Function
    End Class

    Public Class MgMultiPoint
        Inherits MgGeometry

        Friend Sub New(points As NetTopologySuite.Geometries.MultiPoint)
            MyBase.New(points)
        End Sub

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.MultiPoint
            End Get
        End Property
    End Class

    Public Class MgMultiLineString
        Inherits MgGeometry

        Friend Sub New(lines As NetTopologySuite.Geometries.MultiLineString)
            MyBase.New(lines)
        End Sub

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.MultiLineString
            End Get
        End Property
    End Class

    Public Class MgMultiPolygon
        Inherits MgGeometry

        Friend Sub New(polygons As NetTopologySuite.Geometries.MultiPolygon)
            MyBase.New(polygons)
        End Sub

        Public Overrides ReadOnly Property GeometryType As Integer
            Get
                Return MgGeometryType.MultiPolygon
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return HostGeometry.NumGeometries
            End Get
        End Property

        Public Function GetPolygon(index As Integer) As MgPolygon
            If index < 0 OrElse index >= Count Then Throw New MgException("GetPolygon: index " & index & " out of range")
            Return New MgPolygon(DirectCast(HostGeometry.GetGeometryN(index), NetTopologySuite.Geometries.Polygon))
        End Function
    End Class

    ''' <summary>Builds coordinates and geometries.</summary>
    Public Class MgGeometryFactory
        Friend Shared ReadOnly HostFactory As New NetTopologySuite.Geometries.GeometryFactory()

        Public Sub New()
        End Sub

        Public Function CreateCoordinateXY(x As Double, y As Double) As MgCoordinate
            Return New MgCoordinateXY(x, y)
        End Function

        ''' <summary>A ring through the coordinates; the first one is repeated at the end when the list is not closed.</summary>
        Public Function CreateLinearRing(coordinates As MgCoordinateCollection) As MgLinearRing
            If coordinates Is Nothing Then Throw New MgException("CreateLinearRing: coordinates are Nothing")
            Dim pts As List(Of NetTopologySuite.Geometries.Coordinate) = coordinates.HostToNts().ToList
            If pts.Count > 0 AndAlso Not pts(0).Equals2D(pts(pts.Count - 1)) Then pts.Add(pts(0).Copy)
            Try
                Return New MgLinearRing(HostFactory.CreateLinearRing(pts.ToArray))
            Catch ex As Exception
                Throw New MgException("CreateLinearRing: " & ex.Message, ex)
            End Try
        End Function

        ''' <summary>A polygon of the exterior ring and the interior rings (Nothing: no holes).</summary>
        Public Function CreatePolygon(outerRing As MgLinearRing, innerRings As MgLinearRingCollection) As MgPolygon
            If outerRing Is Nothing Then Throw New MgException("CreatePolygon: exterior ring is Nothing")
            Dim holes As NetTopologySuite.Geometries.LinearRing() = New NetTopologySuite.Geometries.LinearRing() {}
            If innerRings IsNot Nothing Then holes = innerRings.HostItems.Select(Function(r) r.HostRing).ToArray
            Return New MgPolygon(HostFactory.CreatePolygon(outerRing.HostRing, holes))
        End Function

        Public Function CreateLineString(coordinates As MgCoordinateCollection) As MgLineString
            If coordinates Is Nothing Then Throw New MgException("CreateLineString: coordinates are Nothing")
            Try
                Return New MgLineString(HostFactory.CreateLineString(coordinates.HostToNts()))
            Catch ex As Exception
                Throw New MgException("CreateLineString: " & ex.Message, ex)
            End Try
        End Function

        Public Function CreatePoint(coordinate As MgCoordinate) As MgPoint
            If coordinate Is Nothing Then Throw New MgException("CreatePoint: coordinate is Nothing")
            Return New MgPoint(HostFactory.CreatePoint(coordinate.HostToNts()))
        End Function
    End Class

    ''' <summary>Turns geometries into bytes and back (the bytes are WKB).</summary>
    Public Class MgAgfReaderWriter
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The bytes are WKB, which the platform's real MgAgfReaderWriter does not produce. Bytes
        ''' written here can only be read back by this stub's Read, and real AGF bytes cannot be
        ''' read here.
        ''' </summary>
        Public Function Write(geometry As MgGeometry) As MgByteReader
            If geometry Is Nothing Then Throw New MgException("MgAgfReaderWriter.Write: geometry is Nothing")
            Return New MgByteReader(HostToBytes(geometry.HostGeometry))
        End Function

        Public Function Read(agf As MgByteReader) As MgGeometry
            If agf Is Nothing Then Throw New MgException("MgAgfReaderWriter.Read: byte reader is Nothing")
            Return MgGeometry.HostWrap(HostFromBytes(agf.HostBytes))
        End Function

        Friend Shared Function HostToBytes(g As NetTopologySuite.Geometries.Geometry) As Byte()
            Dim hasZ As Boolean = g.Coordinates.Any(Function(c) Not Double.IsNaN(c.Z))
            Dim writer As New NetTopologySuite.IO.WKBWriter(NetTopologySuite.IO.ByteOrder.LittleEndian, False, hasZ, False)
            Return writer.Write(g)
        End Function

        Friend Shared Function HostFromBytes(bytes As Byte()) As NetTopologySuite.Geometries.Geometry
            Try
                Return New NetTopologySuite.IO.WKBReader().Read(bytes)
            Catch ex As Exception
                Throw New MgException("MgAgfReaderWriter.Read: invalid geometry bytes: " & ex.Message, ex)
            End Try
        End Function
    End Class

End Namespace
