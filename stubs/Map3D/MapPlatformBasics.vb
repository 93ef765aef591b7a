' Stand-in for the host's map platform API (OSGeo.MapGuide): constant classes, exceptions,
' resource identifiers, byte sources and readers, string collections, colours and the services
' (resource and feature service) with the factory that hands them out.

Namespace OSGeo.MapGuide

    ''' <summary>Kinds of service that AcMapServiceFactory.GetService hands out.</summary>
    Public Class MgServiceType
        Public Const ResourceService As Integer = 0
        Public Const FeatureService As Integer = 1
    End Class

    ''' <summary>Geometry type codes returned by MgGeometry.GeometryType.</summary>
    Public Class MgGeometryType
        Public Const Point As Integer = 1
        Public Const LineString As Integer = 2
        Public Const Polygon As Integer = 3
        Public Const MultiPoint As Integer = 4
        Public Const MultiLineString As Integer = 5
        Public Const MultiPolygon As Integer = 6
    End Class

    ''' <summary>Value types of properties and data property definitions.</summary>
    Public Class MgPropertyType
        Public Const Null As Integer = 0
        Public Const [Boolean] As Integer = 1
        Public Const [Byte] As Integer = 2
        Public Const DateTime As Integer = 3
        Public Const [Single] As Integer = 4
        Public Const [Double] As Integer = 5
        Public Const Int16 As Integer = 6
        Public Const Int32 As Integer = 7
        Public Const Int64 As Integer = 8
        Public Const [String] As Integer = 9
        Public Const Blob As Integer = 10
        Public Const Clob As Integer = 11
        Public Const Feature As Integer = 12
        Public Const Geometry As Integer = 13
        Public Const Raster As Integer = 14
    End Class

    ''' <summary>Kinds of property definition in a class definition.</summary>
    Public Class MgFeaturePropertyType
        Public Const DataProperty As Integer = 100
        Public Const GeometricProperty As Integer = 102
    End Class

    ''' <summary>Bit flags of the geometry kinds a geometric property allows.</summary>
    Public Class MgFeatureGeometricType
        Public Const Point As Integer = 1
        Public Const Curve As Integer = 2
        Public Const Surface As Integer = 4
        Public Const Solid As Integer = 8
    End Class

    ''' <summary>Any failure of the map platform.</summary>
    Public Class MgException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>A colour given as hexadecimal text (e.g. "88444444").</summary>
    Public Class MgColor
        Private ReadOnly pColor As String

        Public Sub New(color As String)
            If color Is Nothing Then Throw New MgException("MgColor: colour text is Nothing")
            Dim value As UInteger
            If Not UInteger.TryParse(color, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New MgException("MgColor: not a hexadecimal colour: " & color)
            End If
            pColor = color
        End Sub

        Public ReadOnly Property Color As String
            Get
                Return pColor
            End Get
        End Property
    End Class

    ''' <summary>Names a resource of the repository, e.g. "Library://FLWI.FeatureSource".</summary>
    Public Class MgResourceIdentifier
        Private ReadOnly pId As String

        Public Sub New(resourceId As String)
            If String.IsNullOrEmpty(resourceId) Then Throw New MgException("MgResourceIdentifier: empty resource id")
            Dim sep As Integer = resourceId.IndexOf("://", StringComparison.Ordinal)
            If sep <= 0 Then Throw New MgException("MgResourceIdentifier: invalid resource id '" & resourceId & "'")
            pId = resourceId
        End Sub

        ''' <summary>The repository type before "://", e.g. "Library".</summary>
        Friend ReadOnly Property RepositoryType As String
            Get
                Return pId.Substring(0, pId.IndexOf("://", StringComparison.Ordinal))
            End Get
        End Property

        ''' <summary>The resource type after the last dot, e.g. "FeatureSource".</summary>
        Friend ReadOnly Property ResourceType As String
            Get
                Dim dot As Integer = pId.LastIndexOf("."c)
                If dot < 0 Then Return ""
                Return pId.Substring(dot + 1)
            End Get
        End Property

        ''' <summary>The name between the last "/" and the type, e.g. "FLWI".</summary>
        Friend ReadOnly Property Name As String
            Get
                Dim start As Integer = pId.LastIndexOf("/"c) + 1
                Dim dot As Integer = pId.LastIndexOf("."c)
                If dot < start Then dot = pId.Length
                Return pId.Substring(start, dot - start)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return pId
        End Function
    End Class

    ''' <summary>Bytes handed to the platform; GetReader reads them.</summary>
    Public Class MgByteSource
        Private ReadOnly pBytes As Byte()

        Public Sub New(buffer As Byte(), length As Integer)
            If buffer Is Nothing Then Throw New MgException("MgByteSource: buffer is Nothing")
            If length < 0 OrElse length > buffer.Length Then Throw New MgException("MgByteSource: length out of range")
            pBytes = New Byte(length - 1) {}
            Array.Copy(buffer, pBytes, length)
        End Sub

        Public Function GetReader() As MgByteReader
            Return New MgByteReader(pBytes)
        End Function
    End Class

    ''' <summary>A block of bytes: resource XML or geometry (AGF, here WKB).</summary>
    Public Class MgByteReader
        Private ReadOnly pBytes As Byte()

        Friend Sub New(bytes As Byte())
            pBytes = bytes
        End Sub

        Friend ReadOnly Property HostBytes As Byte()
            Get
                Return pBytes
            End Get
        End Property

        ''' <summary>The bytes read as UTF-8 text (a leading byte order mark is dropped).</summary>
        Friend Function HostText() As String
            Dim content As String = System.Text.Encoding.UTF8.GetString(pBytes)
            If content.Length > 0 AndAlso content(0) = ChrW(&HFEFF) Then content = content.Substring(1)
            Return content
        End Function
    End Class

    ''' <summary>An indexed list of strings.</summary>
    Public Class MgStringCollection
        Private ReadOnly pItems As New List(Of String)

        Friend Sub New()
        End Sub

        Friend Sub New(items As IEnumerable(Of String))
            pItems.AddRange(items)
        End Sub

        Public Function GetCount() As Integer
            Return pItems.Count
        End Function

        Public Function GetItem(index As Integer) As String
            If index < 0 OrElse index >= pItems.Count Then Throw New MgException("MgStringCollection: index " & index & " out of range")
            Return pItems(index)
        End Function
    End Class

    ''' <summary>Base of the services.</summary>
    Public MustInherit Class MgService
    End Class

    ''' <summary>The resource repository of the current map: XML documents by resource id.</summary>
    Public Class MgResourceService
        Inherits MgService

        Friend Sub New()
        End Sub

        ''' <summary>Stores (or replaces) the resource's XML. The header argument is not kept.</summary>
        Public Sub SetResource(resource As MgResourceIdentifier, content As MgByteReader, header As MgByteReader)
            If resource Is Nothing Then Throw New MgException("SetResource: resource id is Nothing")
            If content Is Nothing Then
                If Not MapPlatformStore.Resources.ContainsKey(resource.ToString) Then
                    Throw New MgException("SetResource: no content for new resource " & resource.ToString)
                End If
                Return
            End If
            Dim xmlText As String = content.HostText()
            Try
                System.Xml.Linq.XDocument.Load(New IO.MemoryStream(content.HostBytes))
            Catch ex As Exception
                Throw New MgException("SetResource: content of " & resource.ToString & " is not XML: " & ex.Message, ex)
            End Try
            MapPlatformStore.Resources(resource.ToString) = xmlText
        End Sub

        ''' <summary>The stored XML of the resource; throws when it does not exist.</summary>
        Friend Function HostGetResourceXml(resource As MgResourceIdentifier) As String
            Dim xmlText As String = Nothing
            If Not MapPlatformStore.Resources.TryGetValue(resource.ToString, xmlText) Then
                Throw New MgException("Resource not found: " & resource.ToString)
            End If
            Return xmlText
        End Function

        Friend Function HostResourceExists(resource As MgResourceIdentifier) As Boolean
            Return MapPlatformStore.Resources.ContainsKey(resource.ToString)
        End Function
    End Class

    ''' <summary>Shared state of the map platform: the resource repository of the current map.</summary>
    Friend Module MapPlatformStore
        Friend ReadOnly Resources As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Friend ReadOnly ResourceService As New MgResourceService
        Friend ReadOnly FeatureService As New MgFeatureService
    End Module

End Namespace

Namespace Autodesk.Gis.Map.Platform

    ''' <summary>Hands out the services of the current map.</summary>
    Public Class AcMapServiceFactory
        Public Shared Function GetService(serviceType As Integer) As Global.OSGeo.MapGuide.MgService
            Select Case serviceType
                Case Global.OSGeo.MapGuide.MgServiceType.ResourceService
                    Return Global.OSGeo.MapGuide.MapPlatformStore.ResourceService
                Case Global.OSGeo.MapGuide.MgServiceType.FeatureService
                    Return Global.OSGeo.MapGuide.MapPlatformStore.FeatureService
                Case Else
                    Throw New Global.OSGeo.MapGuide.MgException("GetService: service type " & serviceType & " is not supported")
            End Select
        End Function
    End Class

End Namespace
