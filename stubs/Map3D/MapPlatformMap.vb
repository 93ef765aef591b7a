' Stand-in for the host's map platform API (OSGeo.MapGuide layers and selections,
' Autodesk.Gis.Map.Platform map and layers, Autodesk.Gis.Map.Platform.Interop feature entity
' service): the current map with its layers, layers made from LayerDefinition resources, feature
' inserts saved into the shapefile, and one pickable feature entity in the drawing per feature.

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace OSGeo.MapGuide

    ''' <summary>A map layer: a feature class of a feature source, drawn by a layer definition.</summary>
    Public Class MgLayerBase
        Private pName As String
        Private pVisible As Boolean = True
        Private ReadOnly pLayerDefinition As MgResourceIdentifier
        Private ReadOnly pFeatureSourceId As String
        Private ReadOnly pFeatureClassName As String
        Private ReadOnly pGeometryName As String

        ''' <summary>Inserted features not yet saved to the feature source.</summary>
        Friend ReadOnly HostPending As New List(Of ShpFeature)
        ''' <summary>The feature entities in the drawing, by feature identity.</summary>
        Friend ReadOnly HostEntities As New Dictionary(Of Integer, Autodesk.Gis.Map.Platform.MapFeatureEntity)
        Friend HostDatabase As Database

        Friend Sub New(name As String, layerDefinition As MgResourceIdentifier, featureSourceId As String, featureClassName As String, geometryName As String)
            pName = name
            pLayerDefinition = layerDefinition
            pFeatureSourceId = featureSourceId
            pFeatureClassName = featureClassName
            pGeometryName = geometryName
        End Sub

        Public Property Name As String
            Get
                Return pName
            End Get
            Set(value As String)
                SetName(value)
            End Set
        End Property

        Public Sub SetName(name As String)
            If String.IsNullOrEmpty(name) Then Throw New MgException("Layer name is empty")
            pName = name
            For Each ent As Autodesk.Gis.Map.Platform.MapFeatureEntity In HostEntities.Values
                ent.Layer = name
            Next
        End Sub

        Public Property Visible As Boolean
            Get
                Return pVisible
            End Get
            Set(value As Boolean)
                pVisible = value
            End Set
        End Property

        Public ReadOnly Property LayerDefinition As MgResourceIdentifier
            Get
                Return pLayerDefinition
            End Get
        End Property

        Public ReadOnly Property FeatureSourceId As String
            Get
                Return pFeatureSourceId
            End Get
        End Property

        Public Function GetFeatureSourceId() As String
            Return pFeatureSourceId
        End Function

        ''' <summary>"Schema:Class".</summary>
        Public ReadOnly Property FeatureClassName As String
            Get
                Return pFeatureClassName
            End Get
        End Property

        Public Function GetFeatureClassName() As String
            Return pFeatureClassName
        End Function

        Friend ReadOnly Property HostGeometryName As String
            Get
                Return pGeometryName
            End Get
        End Property

        Public Function GetClassDefinition() As MgClassDefinition
            Dim parts As String() = pFeatureClassName.Split({":"c}, 2)
            If parts.Length = 2 Then
                Return MapPlatformStore.FeatureService.GetClassDefinition(New MgResourceIdentifier(pFeatureSourceId), parts(0), parts(1))
            End If
            Return MapPlatformStore.FeatureService.GetClassDefinition(New MgResourceIdentifier(pFeatureSourceId), "", pFeatureClassName)
        End Function

        ''' <summary>
        ''' Applies the commands to the layer: each MgInsertFeatures adds its features to the
        ''' layer's unsaved changes (AcMapLayer.SaveFeatureChanges writes them). Every value is
        ''' checked against the class first; nothing is kept when one fails. The result holds per
        ''' command an MgInt32Property named by its index with the number of features inserted.
        ''' </summary>
        Public Function UpdateFeatures(commands As MgFeatureCommandCollection) As MgPropertyCollection
            If commands Is Nothing Then Throw New MgException("UpdateFeatures: commands are Nothing")
            Dim classDef As MgClassDefinition = GetClassDefinition()
            Dim className As String = pFeatureClassName.Substring(pFeatureClassName.IndexOf(":"c) + 1)
            Dim added As New List(Of ShpFeature)
            Dim result As New MgPropertyCollection
            For i As Integer = 0 To commands.HostItems.Count - 1
                Dim insert As MgInsertFeatures = TryCast(commands.HostItems(i), MgInsertFeatures)
                ' The real UpdateFeatures also applies MgUpdateFeatures and MgDeleteFeatures
                ' commands. This stub accepts only inserts and throws on any other command.
                If insert Is Nothing Then Throw New MgException("UpdateFeatures: only MgInsertFeatures is supported")
                Dim target As String = insert.HostClassName.Substring(insert.HostClassName.IndexOf(":"c) + 1)
                If Not String.Equals(target, className, StringComparison.OrdinalIgnoreCase) Then
                    Throw New MgException("UpdateFeatures: class '" & insert.HostClassName & "' is not the layer's class '" & pFeatureClassName & "'")
                End If
                For Each values As MgPropertyCollection In insert.HostValues.HostItems
                    added.Add(ToFeature(classDef, values))
                Next
                ' For an insert command, the real UpdateFeatures returns a property holding a
                ' reader over the inserted features. This stub stores only the count of inserted
                ' features as an MgInt32Property.
                result.Add(New MgInt32Property(i.ToString(Globalization.CultureInfo.InvariantCulture), insert.HostValues.HostItems.Count))
            Next
            HostPending.AddRange(added)
            Return result
        End Function

        Private Shared Function ToFeature(classDef As MgClassDefinition, values As MgPropertyCollection) As ShpFeature
            Dim f As New ShpFeature
            For Each p As MgProperty In values.HostItems
                Dim def As MgPropertyDefinition = classDef.GetProperties.HostFind(p.Name)
                If def Is Nothing Then Throw New MgException("UpdateFeatures: property '" & p.Name & "' not in class " & classDef.HostName)
                If TypeOf def Is MgGeometricPropertyDefinition Then
                    Dim bytes As MgByteReader = TryCast(p.HostValue, MgByteReader)
                    If bytes Is Nothing Then
                        f.Geometry = Nothing
                    Else
                        Dim g As NetTopologySuite.Geometries.Geometry = MgAgfReaderWriter.HostFromBytes(bytes.HostBytes)
                        CheckGeometry(g, DirectCast(def, MgGeometricPropertyDefinition).GeometryTypes)
                        f.Geometry = g
                    End If
                Else
                    Dim dataDef As MgDataPropertyDefinition = DirectCast(def, MgDataPropertyDefinition)
                    If dataDef.ReadOnly Then Throw New MgException("UpdateFeatures: property '" & p.Name & "' is read-only")
                    f.Values(dataDef.Name) = ConvertValue(p, dataDef)
                End If
            Next
            Return f
        End Function

        Private Shared Sub CheckGeometry(g As NetTopologySuite.Geometries.Geometry, geometryTypes As Integer)
            Dim kind As Integer
            If TypeOf g Is NetTopologySuite.Geometries.Point OrElse TypeOf g Is NetTopologySuite.Geometries.MultiPoint Then
                kind = MgFeatureGeometricType.Point
            ElseIf TypeOf g Is NetTopologySuite.Geometries.LineString OrElse TypeOf g Is NetTopologySuite.Geometries.MultiLineString Then
                kind = MgFeatureGeometricType.Curve
            ElseIf TypeOf g Is NetTopologySuite.Geometries.Polygon OrElse TypeOf g Is NetTopologySuite.Geometries.MultiPolygon Then
                kind = MgFeatureGeometricType.Surface
            End If
            If (kind And geometryTypes) = 0 Then
                Throw New MgException("UpdateFeatures: a " & g.GeometryType & " does not fit a layer of geometry types " & geometryTypes)
            End If
        End Sub

        ''' <summary>The value for the property's data type: numbers convert among themselves, other types must match.</summary>
        Private Shared Function ConvertValue(p As MgProperty, def As MgDataPropertyDefinition) As Object
            Dim v As Object = p.HostValue
            If v Is Nothing Then Return Nothing
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim isNumber As Boolean = TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Double
            Try
                Select Case def.DataType
                    Case MgPropertyType.String
                        If TypeOf v Is String Then Return v
                    Case MgPropertyType.Boolean
                        If TypeOf v Is Boolean Then Return v
                    Case MgPropertyType.DateTime
                        If TypeOf v Is DateTime Then Return v
                    Case MgPropertyType.Double
                        If isNumber Then Return Convert.ToDouble(v, inv)
                    Case MgPropertyType.Single
                        If isNumber Then Return Convert.ToSingle(v, inv)
                    Case MgPropertyType.Byte
                        If isNumber Then Return Convert.ToByte(v, inv)
                    Case MgPropertyType.Int16
                        If isNumber Then Return Convert.ToInt16(v, inv)
                    Case MgPropertyType.Int32
                        If isNumber Then Return Convert.ToInt32(v, inv)
                    Case MgPropertyType.Int64
                        If isNumber Then Return Convert.ToInt64(v, inv)
                End Select
            Catch ex As OverflowException
                Throw New MgException("UpdateFeatures: value " & Convert.ToString(v, inv) & " out of range for property '" & def.Name & "'", ex)
            End Try
            Throw New MgException("UpdateFeatures: a " & v.GetType.Name & " value does not fit property '" & def.Name & "' (type " & def.DataType & ")")
        End Function

        ''' <summary>Brings the layer's feature entities in the drawing up to date with the feature source.</summary>
        Public Sub ForceRefresh()
            If HostDatabase IsNot Nothing Then HostSyncEntities(HostDatabase)
        End Sub

        ''' <summary>Releases this reference; the layer stays in its map.</summary>
        Public Sub Dispose()
        End Sub

        ''' <summary>
        ''' Creates a feature entity for every feature without one, updates the vertices of the
        ''' others and erases those whose feature is gone. Handles of kept features stay the same.
        ''' </summary>
        Friend Sub HostSyncEntities(db As Database)
            If HostDatabase IsNot Nothing AndAlso HostDatabase IsNot db Then
                HostEntities.Clear()
            End If
            HostDatabase = db
            Dim data As ShpData = MapPlatformStore.FeatureService.HostReadAll(pFeatureSourceId, pFeatureClassName)
            Dim seen As New HashSet(Of Integer)
            For Each f As ShpFeature In data.Features
                seen.Add(f.FeatId)
                Dim ent As Autodesk.Gis.Map.Platform.MapFeatureEntity = Nothing
                If HostEntities.TryGetValue(f.FeatId, ent) AndAlso Not ent.IsErased Then
                    ent.HostSetGeometry(f.Geometry)
                Else
                    ent = New Autodesk.Gis.Map.Platform.MapFeatureEntity(Me, f.FeatId, f.Geometry)
                    ent.Layer = pName
                    db.HostAppend(ent)
                    HostEntities(f.FeatId) = ent
                End If
            Next
            For Each id As Integer In HostEntities.Keys.ToList
                If Not seen.Contains(id) Then
                    If Not HostEntities(id).IsErased Then db.HostErase(HostEntities(id).ObjectId)
                    HostEntities.Remove(id)
                End If
            Next
        End Sub
    End Class

    ''' <summary>An ordered list of layers (of a map, or of a selection).</summary>
    Public Class MgLayerCollection
        Implements IEnumerable(Of MgLayerBase)

        Friend ReadOnly HostItems As New List(Of MgLayerBase)
        Private ReadOnly pMap As Autodesk.Gis.Map.Platform.AcMapMap

        Friend Sub New(map As Autodesk.Gis.Map.Platform.AcMapMap)
            pMap = map
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return HostItems.Count
            End Get
        End Property

        ''' <summary>Adds the layer; in a map its features then get their entities in the drawing.</summary>
        Public Sub Add(value As MgLayerBase)
            If value Is Nothing Then Throw New MgException("MgLayerCollection.Add: layer is Nothing")
            If HostItems.Contains(value) Then Throw New MgException("MgLayerCollection.Add: layer '" & value.Name & "' is already in the collection")
            If pMap IsNot Nothing Then
                pMap.HostLayerAdded(value)
            End If
            HostItems.Add(value)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of MgLayerBase) Implements IEnumerable(Of MgLayerBase).GetEnumerator
            Return HostItems.ToList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Picked features, grouped by layer.</summary>
    Public Class MgSelectionBase
        Friend ReadOnly HostPicks As New List(Of KeyValuePair(Of MgLayerBase, List(Of Integer)))

        Friend Sub New()
        End Sub

        Friend Sub HostAdd(layer As MgLayerBase, featId As Integer)
            Dim entry As KeyValuePair(Of MgLayerBase, List(Of Integer)) = HostPicks.FirstOrDefault(Function(p) p.Key Is layer)
            If entry.Key Is Nothing Then
                entry = New KeyValuePair(Of MgLayerBase, List(Of Integer))(layer, New List(Of Integer))
                HostPicks.Add(entry)
            End If
            If Not entry.Value.Contains(featId) Then entry.Value.Add(featId)
        End Sub

        ''' <summary>The layers with picked features, in picking order; Nothing when nothing was picked.</summary>
        Public Function GetLayers() As MgLayerCollection
            If HostPicks.Count = 0 Then Return Nothing
            Dim layers As New MgLayerCollection(Nothing)
            For Each p As KeyValuePair(Of MgLayerBase, List(Of Integer)) In HostPicks
                layers.Add(p.Key)
            Next
            Return layers
        End Function

        ''' <summary>A reader over the picked features of the layer (class "Schema:Class" of the layer).</summary>
        Public Function GetSelectedFeatures(layer As MgLayerBase, className As String, mappedOnly As Boolean) As MgFeatureReader
            If layer Is Nothing Then Throw New MgException("GetSelectedFeatures: layer is Nothing")
            Dim entry As KeyValuePair(Of MgLayerBase, List(Of Integer)) = HostPicks.FirstOrDefault(Function(p) p.Key Is layer)
            Dim ids As New HashSet(Of Integer)
            If entry.Key IsNot Nothing Then ids.UnionWith(entry.Value)
            Dim target As String = className.Substring(className.IndexOf(":"c) + 1)
            Dim own As String = layer.FeatureClassName.Substring(layer.FeatureClassName.IndexOf(":"c) + 1)
            If Not String.Equals(target, own, StringComparison.OrdinalIgnoreCase) Then
                Throw New MgException("GetSelectedFeatures: class '" & className & "' is not the class of layer '" & layer.Name & "'")
            End If
            Return MapPlatformStore.FeatureService.HostSelectByIds(layer.FeatureSourceId, layer.FeatureClassName, ids)
        End Function
    End Class

End Namespace

Namespace Autodesk.Gis.Map.Platform

    ''' <summary>The drawing entity of one map feature: pickable, with a handle; its points are the feature's vertices.</summary>
    Friend Class MapFeatureEntity
        Inherits Entity

        Friend ReadOnly HostLayer As Global.OSGeo.MapGuide.MgLayerBase
        Friend ReadOnly FeatId As Integer
        Private pPoints As New List(Of Point3d)

        Friend Sub New(layer As Global.OSGeo.MapGuide.MgLayerBase, featId As Integer, geometry As NetTopologySuite.Geometries.Geometry)
            HostLayer = layer
            Me.FeatId = featId
            HostSetGeometry(geometry)
        End Sub

        Friend Sub HostSetGeometry(geometry As NetTopologySuite.Geometries.Geometry)
            Dim pts As New List(Of Point3d)
            If geometry IsNot Nothing Then
                For Each c As NetTopologySuite.Geometries.Coordinate In geometry.Coordinates
                    pts.Add(New Point3d(c.X, c.Y, If(Double.IsNaN(c.Z), 0.0, c.Z)))
                Next
            End If
            pPoints = pts
        End Sub

        Friend Overrides ReadOnly Property HostTypeName As String
            Get
                Return "MapFeature"
            End Get
        End Property

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d)(pPoints)
        End Function
    End Class

    ''' <summary>The map of the current document with its layers.</summary>
    Public Class AcMapMap
        Private Shared sCurrent As AcMapMap
        Private ReadOnly pLayers As Global.OSGeo.MapGuide.MgLayerCollection

        Private Sub New()
            pLayers = New Global.OSGeo.MapGuide.MgLayerCollection(Me)
        End Sub

        Public Shared Function GetCurrentMap() As AcMapMap
            ' The real GetCurrentMap gives the map of the active document. This stub keeps one
            ' shared map until HostReset replaces it, so switching between documents that are
            ' already open keeps the same map.
            If sCurrent Is Nothing Then sCurrent = New AcMapMap
            Return sCurrent
        End Function

        Public Function GetLayers() As Global.OSGeo.MapGuide.MgLayerCollection
            Return pLayers
        End Function

        ''' <summary>A layer joins this map: when it is the current map, its features get entities in the current drawing.</summary>
        Friend Sub HostLayerAdded(layer As Global.OSGeo.MapGuide.MgLayerBase)
            If Me IsNot sCurrent Then Return
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If doc Is Nothing Then Return
            layer.HostSyncEntities(doc.Database)
        End Sub

        ''' <summary>The host opened a new document: a new, empty current map and resource repository.</summary>
        Friend Shared Sub HostReset()
            Global.OSGeo.MapGuide.MapPlatformStore.Resources.Clear()
            sCurrent = New AcMapMap
        End Sub

        ''' <summary>
        ''' What "--layer NAME=file.shp" does: a feature source and a layer definition resource for
        ''' the shapefile, a layer NAME in the current map, and its feature entities in the drawing.
        ''' </summary>
        Friend Shared Sub HostAttachShapefile(layerName As String, shpPath As String)
            Dim fsId As New Global.OSGeo.MapGuide.MgResourceIdentifier("Library://Connect/" & layerName & ".FeatureSource")
            Dim ldId As New Global.OSGeo.MapGuide.MgResourceIdentifier("Library://Connect/" & layerName & ".LayerDefinition")
            Dim resSvc As Global.OSGeo.MapGuide.MgResourceService = Global.OSGeo.MapGuide.MapPlatformStore.ResourceService
            Dim fsvc As Global.OSGeo.MapGuide.MgFeatureService = Global.OSGeo.MapGuide.MapPlatformStore.FeatureService

            Dim fs As New System.Xml.Linq.XElement("FeatureSource", New System.Xml.Linq.XAttribute("version", "1.0.0"),
                New System.Xml.Linq.XElement("Provider", "OSGeo.SHP"),
                New System.Xml.Linq.XElement("Parameter",
                    New System.Xml.Linq.XElement("Name", "DefaultFileLocation"),
                    New System.Xml.Linq.XElement("Value", shpPath)))
            resSvc.SetResource(fsId, HostXmlReader(fs), Nothing)

            Dim schema As String = fsvc.GetSchemas(fsId).GetItem(0)
            Dim className As String = fsvc.GetClasses(fsId, schema).GetItem(0)
            Dim classDef As Global.OSGeo.MapGuide.MgClassDefinition = fsvc.GetClassDefinition(fsId, schema, className)
            Dim geomName As String = classDef.DefaultGeometryPropertyName
            Dim geomTypes As Integer = DirectCast(classDef.GetProperties.GetItem(geomName), Global.OSGeo.MapGuide.MgGeometricPropertyDefinition).GeometryTypes

            Dim ld As New System.Xml.Linq.XElement("LayerDefinition", New System.Xml.Linq.XAttribute("version", "1.0.0"),
                New System.Xml.Linq.XElement("VectorLayerDefinition",
                    New System.Xml.Linq.XElement("ResourceId", fsId.ToString),
                    New System.Xml.Linq.XElement("FeatureName", schema & ":" & className),
                    New System.Xml.Linq.XElement("FeatureNameType", "FeatureClass"),
                    New System.Xml.Linq.XElement("Geometry", geomName),
                    New System.Xml.Linq.XElement("VectorScaleRange", DefaultStyle(geomTypes))))
            resSvc.SetResource(ldId, HostXmlReader(ld), Nothing)

            Dim layer As AcMapLayer = AcMapLayer.Create(ldId, resSvc)
            layer.SetName(layerName)
            GetCurrentMap().GetLayers.Add(layer)
        End Sub

        Private Shared Function HostXmlReader(root As System.Xml.Linq.XElement) As Global.OSGeo.MapGuide.MgByteReader
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(root.ToString(System.Xml.Linq.SaveOptions.DisableFormatting))
            Return New Global.OSGeo.MapGuide.MgByteSource(bytes, bytes.Length).GetReader
        End Function

        Private Shared Function XStroke(elementName As String) As System.Xml.Linq.XElement
            Return New System.Xml.Linq.XElement(elementName,
                New System.Xml.Linq.XElement("LineStyle", "Solid"),
                New System.Xml.Linq.XElement("Thickness", "0.0"),
                New System.Xml.Linq.XElement("Color", "FF000000"),
                New System.Xml.Linq.XElement("Unit", "Points"))
        End Function

        Private Shared Function XFill() As System.Xml.Linq.XElement
            Return New System.Xml.Linq.XElement("Fill",
                New System.Xml.Linq.XElement("FillPattern", "Solid"),
                New System.Xml.Linq.XElement("ForegroundColor", "FFA0A0A0"),
                New System.Xml.Linq.XElement("BackgroundColor", "FF000000"))
        End Function

        ''' <summary>One plain rule for the layer's kind of geometry.</summary>
        Private Shared Function DefaultStyle(geometryTypes As Integer) As System.Xml.Linq.XElement
            Select Case geometryTypes
                Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Point
                    Return New System.Xml.Linq.XElement("PointTypeStyle",
                        New System.Xml.Linq.XElement("DisplayAsText", "false"),
                        New System.Xml.Linq.XElement("AllowOverpost", "false"),
                        New System.Xml.Linq.XElement("PointRule",
                            New System.Xml.Linq.XElement("LegendLabel", ""),
                            New System.Xml.Linq.XElement("PointSymbolization2D",
                                New System.Xml.Linq.XElement("Mark",
                                    New System.Xml.Linq.XElement("Unit", "Points"),
                                    New System.Xml.Linq.XElement("SizeContext", "DeviceUnits"),
                                    New System.Xml.Linq.XElement("SizeX", "5"),
                                    New System.Xml.Linq.XElement("SizeY", "5"),
                                    New System.Xml.Linq.XElement("Rotation", "0"),
                                    New System.Xml.Linq.XElement("Shape", "Square"),
                                    XFill(), XStroke("Edge")))))
                Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Curve
                    Return New System.Xml.Linq.XElement("LineTypeStyle",
                        New System.Xml.Linq.XElement("LineRule",
                            New System.Xml.Linq.XElement("LegendLabel", ""),
                            XStroke("LineSymbolization2D")))
                Case Else
                    Return New System.Xml.Linq.XElement("AreaTypeStyle",
                        New System.Xml.Linq.XElement("AreaRule",
                            New System.Xml.Linq.XElement("LegendLabel", ""),
                            New System.Xml.Linq.XElement("AreaSymbolization2D", XFill(), XStroke("Stroke"))))
            End Select
        End Function

        ''' <summary>The map's layers for the host's final print.</summary>
        Friend Shared Function HostDescribe() As String
            Dim sb As New System.Text.StringBuilder
            Dim map As AcMapMap = GetCurrentMap()
            If map.pLayers.Count = 0 Then
                sb.AppendLine("  (none)")
                Return sb.ToString
            End If
            Dim resSvc As Global.OSGeo.MapGuide.MgResourceService = Global.OSGeo.MapGuide.MapPlatformStore.ResourceService
            For Each layer As Global.OSGeo.MapGuide.MgLayerBase In map.pLayers
                sb.AppendLine("  " & layer.Name & " visible " & layer.Visible.ToString & " source " & layer.FeatureSourceId &
                              " class " & layer.FeatureClassName & " definition " & layer.LayerDefinition.ToString)
                Try
                    Dim data As Global.OSGeo.MapGuide.ShpData = Global.OSGeo.MapGuide.MapPlatformStore.FeatureService.HostReadAll(layer.FeatureSourceId, layer.FeatureClassName)
                    sb.Append("    features " & data.Features.Count)
                    If layer.HostPending.Count > 0 Then sb.Append(" (unsaved inserts " & layer.HostPending.Count & ")")
                    sb.AppendLine()
                Catch ex As Exception
                    sb.AppendLine("    features: error: " & ex.Message)
                End Try
                If resSvc.HostResourceExists(layer.LayerDefinition) Then
                    Try
                        Dim doc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Parse(resSvc.HostGetResourceXml(layer.LayerDefinition))
                        For Each ruleText As String In DescribeRules(doc)
                            sb.AppendLine("    " & ruleText)
                        Next
                    Catch ex As Exception
                        sb.AppendLine("    layer definition: error: " & ex.Message)
                    End Try
                End If
            Next
            Return sb.ToString
        End Function

        ''' <summary>Each rule of the layer definition: its kind, filter, legend label, colours and line style and thickness.</summary>
        Private Shared Function DescribeRules(doc As System.Xml.Linq.XDocument) As List(Of String)
            Dim lines As New List(Of String)
            Dim rangeNo As Integer = 0
            For Each range As System.Xml.Linq.XElement In doc.Descendants.Where(Function(e) e.Name.LocalName = "VectorScaleRange")
                rangeNo += 1
                Dim rules As List(Of System.Xml.Linq.XElement) = range.Descendants.Where(
                    Function(e) e.Elements.Any(Function(c) c.Name.LocalName = "LegendLabel" OrElse c.Name.LocalName = "Filter")).ToList
                lines.Add("scale range " & rangeNo & ": " & rules.Count & " rule(s)")
                For Each rule As System.Xml.Linq.XElement In rules
                    Dim filter As String = Global.OSGeo.MapGuide.ShpSource.ChildText(rule, "Filter")
                    Dim label As String = Global.OSGeo.MapGuide.ShpSource.ChildText(rule, "LegendLabel")
                    Dim colours As New List(Of String)
                    For Each c As System.Xml.Linq.XElement In rule.Descendants.Where(Function(e) e.Name.LocalName = "ForegroundColor" OrElse e.Name.LocalName = "Color" OrElse
                                                                                         e.Name.LocalName = "LineStyle" OrElse e.Name.LocalName = "Thickness")
                        colours.Add(c.Parent.Name.LocalName & "." & c.Name.LocalName & "=" & c.Value)
                    Next
                    lines.Add("  " & rule.Name.LocalName & " filter """ & If(filter, "") & """ label """ & If(label, "") & """" &
                              If(colours.Count > 0, " " & String.Join(" ", colours), ""))
                Next
            Next
            Return lines
        End Function
    End Class

    ''' <summary>A layer of the current map.</summary>
    Public Class AcMapLayer
        Inherits Global.OSGeo.MapGuide.MgLayerBase

        Private Sub New(name As String, layerDefinition As Global.OSGeo.MapGuide.MgResourceIdentifier, featureSourceId As String, featureClassName As String, geometryName As String)
            MyBase.New(name, layerDefinition, featureSourceId, featureClassName, geometryName)
        End Sub

        ''' <summary>
        ''' A layer for the stored LayerDefinition: its VectorLayerDefinition names the feature
        ''' source (ResourceId), the class (FeatureName "Schema:Class") and the geometry property.
        ''' The layer is named after the resource; it is not yet in a map.
        ''' </summary>
        Public Shared Function Create(layerDefinitionId As Global.OSGeo.MapGuide.MgResourceIdentifier, resourceService As Global.OSGeo.MapGuide.MgResourceService) As AcMapLayer
            If layerDefinitionId Is Nothing Then Throw New Global.OSGeo.MapGuide.MgException("AcMapLayer.Create: layer definition id is Nothing")
            If resourceService Is Nothing Then Throw New Global.OSGeo.MapGuide.MgException("AcMapLayer.Create: resource service is Nothing")
            Dim doc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Parse(resourceService.HostGetResourceXml(layerDefinitionId))
            If doc.Root Is Nothing OrElse doc.Root.Name.LocalName <> "LayerDefinition" Then
                Throw New Global.OSGeo.MapGuide.MgException("Resource " & layerDefinitionId.ToString & " is not a LayerDefinition")
            End If
            Dim vl As System.Xml.Linq.XElement = doc.Root.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "VectorLayerDefinition")
            If vl Is Nothing Then Throw New Global.OSGeo.MapGuide.MgException("Layer definition " & layerDefinitionId.ToString & " has no VectorLayerDefinition")
            Dim resourceId As String = Global.OSGeo.MapGuide.ShpSource.ChildText(vl, "ResourceId")
            Dim featureName As String = Global.OSGeo.MapGuide.ShpSource.ChildText(vl, "FeatureName")
            Dim geometry As String = Global.OSGeo.MapGuide.ShpSource.ChildText(vl, "Geometry")
            If String.IsNullOrEmpty(resourceId) Then Throw New Global.OSGeo.MapGuide.MgException("Layer definition " & layerDefinitionId.ToString & " has no ResourceId")
            If String.IsNullOrEmpty(featureName) Then Throw New Global.OSGeo.MapGuide.MgException("Layer definition " & layerDefinitionId.ToString & " has no FeatureName")
            Dim fsId As New Global.OSGeo.MapGuide.MgResourceIdentifier(resourceId.Trim)
            ' The feature source and class must exist.
            Dim src As Global.OSGeo.MapGuide.ShpSource = Global.OSGeo.MapGuide.ShpSource.Open(fsId)
            src.FindClass(featureName.Trim)
            Return New AcMapLayer(layerDefinitionId.Name, layerDefinitionId, fsId.ToString, featureName.Trim, If(geometry, "").Trim)
        End Function

        ''' <summary>Writes the layer's inserted features into the shapefile, after the features it had.</summary>
        Public Sub SaveFeatureChanges(options As Global.OSGeo.MapGuide.MgFeatureQueryOptions)
            If HostPending.Count = 0 Then Return
            Global.OSGeo.MapGuide.MapPlatformStore.FeatureService.HostAppend(FeatureSourceId, FeatureClassName, HostPending)
            HostPending.Clear()
            If HostDatabase IsNot Nothing Then HostSyncEntities(HostDatabase)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Gis.Map.Platform.Interop

    ''' <summary>Turns picked drawing entities into the map features they stand for.</summary>
    Public Class AcMapFeatureEntityService
        Public Shared Function GetSelection(selection As Autodesk.AutoCAD.EditorInput.SelectionSet) As Global.OSGeo.MapGuide.MgSelectionBase
            If selection Is Nothing Then Throw New Global.OSGeo.MapGuide.MgException("GetSelection: selection set is Nothing")
            Return FromIds(selection.GetObjectIds)
        End Function

        Public Shared Function GetFeatures(ids As ObjectIdCollection) As Global.OSGeo.MapGuide.MgSelectionBase
            If ids Is Nothing Then Throw New Global.OSGeo.MapGuide.MgException("GetFeatures: id collection is Nothing")
            Return FromIds(ids)
        End Function

        ''' <summary>Only feature entities of layers still in the current map count; other picks are ignored.</summary>
        Private Shared Function FromIds(ids As IEnumerable(Of ObjectId)) As Global.OSGeo.MapGuide.MgSelectionBase
            Dim sel As New Global.OSGeo.MapGuide.MgSelectionBase
            Dim layers As Global.OSGeo.MapGuide.MgLayerCollection = AcMapMap.GetCurrentMap.GetLayers
            For Each id As ObjectId In ids
                If id.IsNull Then Continue For
                Dim ent As MapFeatureEntity = TryCast(id.Target, MapFeatureEntity)
                If ent Is Nothing OrElse ent.IsErased Then Continue For
                If Not layers.HostItems.Contains(ent.HostLayer) Then Continue For
                sel.HostAdd(ent.HostLayer, ent.FeatId)
            Next
            Return sel
        End Function
    End Class

End Namespace
