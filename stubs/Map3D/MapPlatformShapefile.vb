' Stand-in for the host's map platform API: the shapefile provider behind the feature service.
' A feature source (FeatureSource XML with Provider OSGeo.SHP.* and the DefaultFileLocation
' parameter: a .shp file or a folder of them) is read and written with
' NetTopologySuite.IO.Esri.Shapefile.

Namespace OSGeo.MapGuide

    ''' <summary>One feature read from a shapefile: its record number, DBF values and geometry.</summary>
    Friend Class ShpFeature
        ''' <summary>Name of the identity property (the 1-based record number).</summary>
        Friend Const IdentityName As String = "FeatId"
        ''' <summary>Name of the geometric property.</summary>
        Friend Const GeometryName As String = "Geometry"

        Friend FeatId As Integer
        Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Friend Geometry As NetTopologySuite.Geometries.Geometry
    End Class

    ''' <summary>One shapefile of a feature source: one feature class.</summary>
    Friend Class ShpFile
        Friend ClassName As String
        Friend ShpPath As String
    End Class

    ''' <summary>A shapefile feature source as its FeatureSource resource describes it.</summary>
    Friend Class ShpSource
        Friend Const DefaultSchema As String = "Default"

        Friend SchemaName As String = DefaultSchema
        Friend ReadOnly Files As New List(Of ShpFile)
        Friend Location As String

        ''' <summary>Reads the FeatureSource resource and finds its shapefiles.</summary>
        Friend Shared Function Open(resource As MgResourceIdentifier) As ShpSource
            If resource Is Nothing Then Throw New MgException("Feature source id is Nothing")
            Dim xmlText As String = MapPlatformStore.ResourceService.HostGetResourceXml(resource)
            Dim doc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Parse(xmlText)
            If doc.Root Is Nothing OrElse doc.Root.Name.LocalName <> "FeatureSource" Then
                Throw New MgException("Resource " & resource.ToString & " is not a FeatureSource")
            End If
            Dim provider As String = ChildText(doc.Root, "Provider")
            ' Any provider other than OSGeo.SHP throws here. MapGuide's feature service also
            ' serves feature sources of other FDO providers, such as OSGeo.SDF and OSGeo.SQLite.
            If provider Is Nothing OrElse Not provider.Trim.StartsWith("OSGeo.SHP", StringComparison.OrdinalIgnoreCase) Then
                Throw New MgException("Provider '" & provider & "' of " & resource.ToString & " is not supported (only OSGeo.SHP)")
            End If
            Dim location As String = Nothing
            For Each p As System.Xml.Linq.XElement In doc.Root.Elements.Where(Function(e) e.Name.LocalName = "Parameter")
                If String.Equals(ChildText(p, "Name"), "DefaultFileLocation", StringComparison.OrdinalIgnoreCase) Then
                    location = ChildText(p, "Value")
                End If
            Next
            If String.IsNullOrEmpty(location) Then Throw New MgException("Feature source " & resource.ToString & " has no DefaultFileLocation")

            Dim src As New ShpSource With {.Location = location}
            Dim localPath As String = Host.ResolvePath(location.Trim)
            If IO.Directory.Exists(localPath) Then
                For Each f As String In IO.Directory.GetFiles(localPath).Where(Function(n) IO.Path.GetExtension(n).Equals(".shp", StringComparison.OrdinalIgnoreCase)).OrderBy(Function(n) n, StringComparer.Ordinal)
                    src.Files.Add(New ShpFile With {.ClassName = IO.Path.GetFileNameWithoutExtension(f), .ShpPath = f})
                Next
            ElseIf IO.File.Exists(localPath) Then
                src.Files.Add(New ShpFile With {.ClassName = IO.Path.GetFileNameWithoutExtension(localPath), .ShpPath = localPath})
            Else
                Throw New MgException("Shapefile location '" & location & "' (here '" & localPath & "') does not exist")
            End If
            Return src
        End Function

        Friend Shared Function ChildText(parent As System.Xml.Linq.XElement, localName As String) As String
            Dim e As System.Xml.Linq.XElement = parent.Elements.FirstOrDefault(Function(x) x.Name.LocalName = localName)
            If e Is Nothing Then Return Nothing
            Return e.Value
        End Function

        ''' <summary>The class named "Class" or "Schema:Class".</summary>
        Friend Function FindClass(className As String) As ShpFile
            If String.IsNullOrEmpty(className) Then Throw New MgException("Feature class name is empty")
            Dim name As String = className
            Dim colon As Integer = className.IndexOf(":"c)
            If colon >= 0 Then
                Dim schema As String = className.Substring(0, colon)
                If Not String.Equals(schema, SchemaName, StringComparison.OrdinalIgnoreCase) Then
                    Throw New MgException("Schema '" & schema & "' not found in feature source at '" & Location & "'")
                End If
                name = className.Substring(colon + 1)
            End If
            Dim f As ShpFile = Files.FirstOrDefault(Function(x) x.ClassName = name)
            If f Is Nothing Then f = Files.FirstOrDefault(Function(x) String.Equals(x.ClassName, name, StringComparison.OrdinalIgnoreCase))
            If f Is Nothing Then Throw New MgException("Feature class '" & className & "' not found in feature source at '" & Location & "'")
            Return f
        End Function
    End Class

    ''' <summary>A shapefile read into memory: its class definition and (when asked) its features.</summary>
    Friend Class ShpData
        Friend ClassDef As MgClassDefinition
        Friend ReadOnly Features As New List(Of ShpFeature)
        Friend GeometryTypes As Integer

        ''' <summary>The sibling file with the extension (any case), or the default name.</summary>
        Friend Shared Function Sibling(shpPath As String, extension As String) As String
            Dim dir As String = IO.Path.GetDirectoryName(shpPath)
            Dim baseName As String = IO.Path.GetFileNameWithoutExtension(shpPath)
            If dir = "" Then dir = "."
            For Each f As String In IO.Directory.GetFiles(dir)
                If IO.Path.GetFileNameWithoutExtension(f) = baseName AndAlso IO.Path.GetExtension(f).Equals(extension, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return IO.Path.Combine(dir, baseName & extension)
        End Function

        Private Shared Function OpenReader(file As ShpFile, ByRef shp As IO.Stream, ByRef dbf As IO.Stream) As NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReader
            Dim dbfPath As String = Sibling(file.ShpPath, ".dbf")
            If Not IO.File.Exists(dbfPath) Then Throw New MgException("DBF file of '" & file.ShpPath & "' is missing")
            shp = IO.File.OpenRead(file.ShpPath)
            dbf = IO.File.OpenRead(dbfPath)
            Return NetTopologySuite.IO.Esri.Shapefile.OpenRead(shp, dbf, New NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReaderOptions)
        End Function

        ''' <summary>MgPropertyType of a DBF field.</summary>
        Friend Shared Function FieldDataType(field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField) As Integer
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfCharacterField Then Return MgPropertyType.String
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt32Field Then Return MgPropertyType.Int32
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt64Field Then Return MgPropertyType.Int64
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfLogicalField Then Return MgPropertyType.Boolean
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfDateField Then Return MgPropertyType.DateTime
            ' Double, float and decimal numbers.
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericField Then Return MgPropertyType.Double
            Return MgPropertyType.String
        End Function

        ''' <summary>MgFeatureGeometricType of a shape type.</summary>
        Friend Shared Function GeometricTypeOf(shapeType As NetTopologySuite.IO.Esri.ShapeType) As Integer
            Select Case shapeType
                Case NetTopologySuite.IO.Esri.ShapeType.Point, NetTopologySuite.IO.Esri.ShapeType.PointM, NetTopologySuite.IO.Esri.ShapeType.PointZM,
                     NetTopologySuite.IO.Esri.ShapeType.MultiPoint, NetTopologySuite.IO.Esri.ShapeType.MultiPointM, NetTopologySuite.IO.Esri.ShapeType.MultiPointZM
                    Return MgFeatureGeometricType.Point
                Case NetTopologySuite.IO.Esri.ShapeType.PolyLine, NetTopologySuite.IO.Esri.ShapeType.PolyLineM, NetTopologySuite.IO.Esri.ShapeType.PolyLineZM
                    Return MgFeatureGeometricType.Curve
                Case NetTopologySuite.IO.Esri.ShapeType.Polygon, NetTopologySuite.IO.Esri.ShapeType.PolygonM, NetTopologySuite.IO.Esri.ShapeType.PolygonZM,
                     NetTopologySuite.IO.Esri.ShapeType.MultiPatch
                    Return MgFeatureGeometricType.Surface
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>A single-part multi-geometry becomes its part; empty geometry becomes Nothing.</summary>
        Friend Shared Function Normalize(g As NetTopologySuite.Geometries.Geometry) As NetTopologySuite.Geometries.Geometry
            If g Is Nothing OrElse g.IsEmpty Then Return Nothing
            If (TypeOf g Is NetTopologySuite.Geometries.MultiPolygon OrElse TypeOf g Is NetTopologySuite.Geometries.MultiLineString OrElse
                TypeOf g Is NetTopologySuite.Geometries.MultiPoint) AndAlso g.NumGeometries = 1 Then
                Return g.GetGeometryN(0)
            End If
            Return g
        End Function

        Private Shared Function ReadValue(field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField) As Object
            Dim v As Object = field.Value
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)
            If TypeOf v Is String Then Return DirectCast(v, String).TrimEnd()
            Return v
        End Function

        ''' <summary>Reads the class definition and, when withFeatures, every feature that is not deleted.</summary>
        Friend Shared Function Read(file As ShpFile, withFeatures As Boolean) As ShpData
            Dim shp As IO.Stream = Nothing, dbf As IO.Stream = Nothing
            Dim data As New ShpData
            Try
                Using reader As NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReader = OpenReader(file, shp, dbf)
                    data.GeometryTypes = GeometricTypeOf(reader.ShapeType)
                    data.ClassDef = New MgClassDefinition(file.ClassName)
                    data.ClassDef.HostAdd(New MgDataPropertyDefinition(ShpFeature.IdentityName, MgPropertyType.Int32, True, False))
                    For Each field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField In reader.Fields
                        data.ClassDef.HostAdd(New MgDataPropertyDefinition(field.Name, FieldDataType(field), False, True))
                    Next
                    data.ClassDef.HostAdd(New MgGeometricPropertyDefinition(ShpFeature.GeometryName, data.GeometryTypes))
                    If withFeatures Then
                        Dim recNo As Integer = 0
                        Dim deleted As Boolean
                        While reader.Read(deleted)
                            recNo += 1
                            If deleted Then Continue While
                            Dim f As New ShpFeature With {.FeatId = recNo, .Geometry = Normalize(reader.Geometry)}
                            For Each field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField In reader.Fields
                                f.Values(field.Name) = ReadValue(field)
                            Next
                            data.Features.Add(f)
                        End While
                    End If
                End Using
            Catch ex As MgException
                Throw
            Catch ex As Exception
                Throw New MgException("Cannot read shapefile '" & file.ShpPath & "': " & ex.Message, ex)
            Finally
                If shp IsNot Nothing Then shp.Dispose()
                If dbf IsNot Nothing Then dbf.Dispose()
            End Try
            Return data
        End Function

        ''' <summary>A value of an MgPropertyType converted to what the DBF field stores.</summary>
        Private Shared Function ToFieldValue(field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField, v As Object) As Object
            If v Is Nothing Then Return Nothing
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfCharacterField Then Return Convert.ToString(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt32Field Then Return Convert.ToInt32(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt64Field Then Return Convert.ToInt64(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericDecimalField Then Return Convert.ToDecimal(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericField Then Return Convert.ToDouble(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfLogicalField Then Return Convert.ToBoolean(v, inv)
            If TypeOf field Is NetTopologySuite.IO.Esri.Dbf.Fields.DbfDateField Then Return Convert.ToDateTime(v, inv)
            Return v
        End Function

        ''' <summary>
        ''' Rewrites the shapefile with its features (deleted records dropped) followed by the new
        ''' ones, keeping shape type, DBF fields and encoding.
        ''' </summary>
        Friend Shared Sub Append(file As ShpFile, newFeatures As List(Of ShpFeature))
            Dim shp As IO.Stream = Nothing, dbf As IO.Stream = Nothing
            Dim options As NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriterOptions
            Dim all As New List(Of NetTopologySuite.Features.IFeature)
            Try
                Using reader As NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReader = OpenReader(file, shp, dbf)
                    options = New NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriterOptions(reader)
                    Dim deleted As Boolean
                    While reader.Read(deleted)
                        If deleted Then Continue While
                        Dim attrs As New NetTopologySuite.Features.AttributesTable
                        For Each field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField In reader.Fields
                            attrs.Add(field.Name, field.Value)
                        Next
                        all.Add(New NetTopologySuite.Features.Feature(reader.Geometry, attrs))
                    End While
                End Using
            Catch ex As MgException
                Throw
            Catch ex As Exception
                Throw New MgException("Cannot read shapefile '" & file.ShpPath & "': " & ex.Message, ex)
            Finally
                If shp IsNot Nothing Then shp.Dispose()
                If dbf IsNot Nothing Then dbf.Dispose()
            End Try

            For Each nf As ShpFeature In newFeatures
                Dim attrs As New NetTopologySuite.Features.AttributesTable
                For Each field As NetTopologySuite.IO.Esri.Dbf.Fields.DbfField In options.Fields
                    Dim v As Object = Nothing
                    nf.Values.TryGetValue(field.Name, v)
                    Try
                        attrs.Add(field.Name, ToFieldValue(field, v))
                    Catch ex As Exception
                        Throw New MgException("Value '" & Convert.ToString(v) & "' does not fit field " & field.Name & ": " & ex.Message, ex)
                    End Try
                Next
                ' The SHP writer takes an X/Y-only point's Y as its Z and M: give it a NaN Z (written as 0).
                Dim g As NetTopologySuite.Geometries.Geometry = nf.Geometry
                If TypeOf g Is NetTopologySuite.Geometries.Point AndAlso Double.IsNaN(g.Coordinate.Z) Then g = MgGeometryFactory.HostFactory.CreatePoint(New NetTopologySuite.Geometries.CoordinateZ(g.Coordinate.X, g.Coordinate.Y))
                all.Add(New NetTopologySuite.Features.Feature(g, attrs))
            Next

            Dim tempDir As String = IO.Path.Combine(IO.Path.GetTempPath, "mapplatform_" & Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(tempDir)
            Try
                Dim baseName As String = IO.Path.GetFileNameWithoutExtension(file.ShpPath)
                Dim tempShp As String = IO.Path.Combine(tempDir, baseName & ".shp")
                Try
                    Using writer As NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriter = NetTopologySuite.IO.Esri.Shapefile.OpenWrite(tempShp, options)
                        writer.Write(all)
                    End Using
                    KeepRingOrder(tempShp, newFeatures)
                Catch ex As Exception
                    Throw New MgException("Cannot write shapefile '" & file.ShpPath & "': " & ex.Message, ex)
                End Try
                Dim shxPath As String = Sibling(file.ShpPath, ".shx")
                Dim dbfPath As String = Sibling(file.ShpPath, ".dbf")
                IO.File.Copy(tempShp, file.ShpPath, True)
                IO.File.Copy(IO.Path.Combine(tempDir, baseName & ".shx"), shxPath, True)
                IO.File.Copy(IO.Path.Combine(tempDir, baseName & ".dbf"), dbfPath, True)
            Finally
                Try
                    IO.Directory.Delete(tempDir, True)
                Catch
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' The SHP writer turns every shell clockwise and every hole counterclockwise; the provider
        ''' writes the rings of new polygons in the vertex order it is given, so their X and Y are
        ''' put back in that order (new features have no Z or M of their own).
        ''' </summary>
        Private Shared Sub KeepRingOrder(shpPath As String, newFeatures As List(Of ShpFeature))
            Dim bytes As Byte() = IO.File.ReadAllBytes(shpPath)
            Dim records As New List(Of Integer)
            Dim pos As Integer = 100
            While pos + 8 <= bytes.Length
                records.Add(pos + 8)
                pos += 8 + 2 * ((bytes(pos + 4) * 256 + bytes(pos + 5)) * 65536 + bytes(pos + 6) * 256 + bytes(pos + 7))
            End While
            For i As Integer = 0 To newFeatures.Count - 1
                Dim g As NetTopologySuite.Geometries.Geometry = newFeatures(i).Geometry
                If Not TypeOf g Is NetTopologySuite.Geometries.Polygon AndAlso Not TypeOf g Is NetTopologySuite.Geometries.MultiPolygon Then Continue For
                Dim rec As Integer = records(records.Count - newFeatures.Count + i)
                Dim at As Integer = rec + 44 + 4 * BitConverter.ToInt32(bytes, rec + 36)
                For n As Integer = 0 To g.NumGeometries - 1
                    Dim pg As NetTopologySuite.Geometries.Polygon = DirectCast(g.GetGeometryN(n), NetTopologySuite.Geometries.Polygon)
                    For Each c As NetTopologySuite.Geometries.Coordinate In pg.Shell.Coordinates.Concat(pg.Holes.SelectMany(Function(h) h.Coordinates))
                        BitConverter.GetBytes(c.X).CopyTo(bytes, at)
                        BitConverter.GetBytes(c.Y).CopyTo(bytes, at + 8)
                        at += 16
                    Next
                Next
            Next
            IO.File.WriteAllBytes(shpPath, bytes)
        End Sub
    End Class

End Namespace
