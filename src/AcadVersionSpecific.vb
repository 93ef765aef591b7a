' Moves geometry and attributes between AutoCAD entities and Map 3D feature layers, and registers
' shapefile layers in the current map. Lookups start from getShpLayer, which finds a layer of the
' current map by name. getFdoStructure turns that layer's schema into an empty DataTable named
' after the layer. writeEntsToFDO later finds the layer again from that table name, converts each
' row's entity through the private converters and inserts all rows as one batch. In the other
' direction, getFdoSelection turns a drawing pick into a platform selection, and the two convert
' functions read it back into new, unsaved entities. LoadShp and CreateFeatureSource serialize
' schema objects to XML and store them through the resource service, while the create and
' makeDefaultStyle functions nest fill, stroke, rule and scale-range objects into layer styles;
' the module holds only constants, so each call fetches the current map and services anew.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports OSGeo.MapGuide
Imports TORTERIO.TORTERIOTools
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Map 3D geospatial platform access: lookup of map layers, conversion between AutoCAD entities and
''' FDO geometry, and registration and styling of shapefile layers. Most entry points report
''' failures through TORTERIOMessaging and return a fallback value instead of throwing.
''' </summary>
Friend Module AcadVersionSpecific

    Public Const FdoConnVersion As String = "003.003"
    ''' <summary>
    ''' Points unit offered to callers; makeDefaultStyle passes the same unit literally instead of
    ''' reading this constant.
    ''' </summary>
    Public Const LWUnit As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points

    ''' <summary>
    ''' Shapefile location written as the DefaultFileLocation parameter by both LoadShp and
    ''' CreateFeatureSource; CreateFeatureSource does not take the file from its resource id, so
    ''' every source it creates points here.
    ''' </summary>
    Private Const SHPFileName As String = "C:\data_user\Projects\Sample\shpPlay\FLWI.shp"
    ''' <summary>
    ''' Library resource id base; LoadShp appends .FeatureSource for the source and swaps that
    ''' suffix for .LayerDefinition to get the layer definition id.
    ''' </summary>
    Private Const ResIDStr As String = "Library://FLWI"
    ''' <summary>
    ''' Name set on every layer LoadShp adds, so a source with several geometry classes yields
    ''' several layers with this one name, and getShpLayer then returns the first of them.
    ''' </summary>
    Private Const LayerName As String = "FLWI"
    Private Const ConnName As String = ""
    Private Const DefPath As String = "C:\data_user\Projects\Sample\shpPlay"

    ''' <summary>
    ''' Returns the names of the current map's visible layers in collection order, added without
    ''' keys, so equal names appear twice. The result is never Nothing: with no map or no layers it
    ''' is empty, and after an exception it holds whatever was added before the failure.
    ''' </summary>
    Public Function getLoadedShapes() As Collection
        Dim LoadedShapes As New Collection
        Try
            Dim acMap As Autodesk.Gis.Map.Platform.AcMapMap = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap
            ' A map whose layer collection is Nothing gives an empty result without any message.
            If acMap IsNot Nothing AndAlso acMap.GetLayers IsNot Nothing Then
                Dim acLayers As MgLayerCollection = acMap.GetLayers
                If acLayers IsNot Nothing AndAlso acLayers.Count > 0 Then
                    For Each acLayer As MgLayerBase In acLayers
                        ' Hidden layers are left out; the layer name is what callers later pass to
                        ' getShpLayer.
                        If acLayer.Visible = True Then LoadedShapes.Add(acLayer.Name)
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der geladenen Shape-Dateien", "TORTERIO.TORTERIOFdoConn.getLoadedShapes", Nothing, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
        End Try
        Return LoadedShapes
    End Function

    ''' <summary>
    ''' Finds a layer of the current map by name, ignoring case, and returns the first match or
    ''' Nothing. Only an empty layer collection and an exception are reported; a missing map or an
    ''' unknown name return Nothing silently, so callers must test the result. A Nothing name fails
    ''' at ToUpper and is reported through the catch. Example: "flwi" and "FLWI" both become "FLWI"
    ''' and match.
    ''' </summary>
    Friend Function getShpLayer(ByVal ShpName As String) As MgLayerBase
        Dim ShpLayer As MgLayerBase = Nothing
        Try
            Dim acMap As Autodesk.Gis.Map.Platform.AcMapMap = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap
            If acMap IsNot Nothing Then
                Dim acLayers As MgLayerCollection = acMap.GetLayers
                If acLayers IsNot Nothing AndAlso acLayers.Count > 0 Then
                    For Each acLayer As MgLayerBase In acMap.GetLayers
                        ' ToUpper uses the current culture, so the comparison follows that
                        ' culture's case rules.
                        If acLayer.Name.ToUpper = ShpName.ToUpper Then
                            ShpLayer = acLayer
                            ' Stops at the first hit, so later layers with the same name are never
                            ' returned.
                            Exit For
                        End If
                    Next
                Else
                    ' Reported only when the map has no layers; the result stays Nothing.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Zugriff auf FDO_MgLayers", "TORTERIO.TORTERIOFdoConn.getShpLayer", Nothing, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Auslesen des ShapeLayers", "TORTERIO.TORTERIOFdoConn.getShpLayer", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
        End Try
        Return ShpLayer
    End Function

    ''' <summary>
    ''' Lists the property names of the named layer's feature class, taken from a feature reader's
    ''' column description without reading any feature. Each name is both key and value, so callers
    ''' can test membership by name. An unknown layer yields an empty collection, while a failure
    ''' before or while opening the reader yields Nothing; a failure while listing keeps the names
    ''' collected so far.
    ''' </summary>
    Friend Function getShpDataFieldNames(ByVal ShpName As String) As Collection
        Dim ShpFieldNames As New Collection
        Dim ShpLayer As MgLayerBase = getShpLayer(ShpName)
        Dim ClassStr As String
        If ShpLayer IsNot Nothing Then
            Try
                ' The feature source id and the class name both come from the layer itself.
                Dim ResId As New MgResourceIdentifier(ShpLayer.GetFeatureSourceId)
                ClassStr = ShpLayer.GetFeatureClassName
                Dim FeatureService As MgFeatureService = CType(Autodesk.Gis.Map.Platform.AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                Dim ReadOptions As New MgFeatureQueryOptions()
                ' Empty query options select the whole class; only the reader's column description
                ' is used, and ReadNext is never called.
                Dim readerv As MgFeatureReader = FeatureService.SelectFeatures(ResId, ClassStr, ReadOptions)
                If readerv IsNot Nothing Then
                    Try
                        For ColIdx As Integer = 0 To readerv.GetPropertyCount - 1
                            ' Collection keys must be unique, so a repeated name raises here and
                            ' ends the listing through the inner catch.
                            ShpFieldNames.Add(readerv.GetPropertyName(ColIdx), readerv.GetPropertyName(ColIdx))
                        Next
                    Catch ex As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                    End Try
                    ' Closing after the inner Try releases the reader both after success and after
                    ' a listing failure.
                    readerv.Close()
                End If
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Analyse der Shape-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                ' Nothing, rather than an empty collection, tells callers that the structure could
                ' not be read.
                ShpFieldNames = Nothing
            End Try
        End If
        getShpDataFieldNames = ShpFieldNames
    End Function

    ''' <summary>
    ''' Inserts one feature per DataTable row into the map layer named by Table.TableName, the
    ''' naming that getFdoStructure uses. The layer's default geometry property decides how the
    ''' entity in column DBEnt is converted, and surface layers also read hole polylines from
    ''' DBIslandEnts. Writable data properties are filled from same-named columns; all rows go out
    ''' in one insert, after which the changes are saved and the layer refreshed. False comes only
    ''' from a failed conversion, a failed insert or an outer error; an empty table, an unknown
    ''' layer or an unsupported geometry kind still return True.
    ''' </summary>
    Public Function writeEntsToFDO(ByRef Table As DataTable) As Boolean
        Dim OutBool As Boolean = True
        Try
            If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                Dim ShpLayer As MgLayerBase = getShpLayer(Table.TableName)
                If ShpLayer IsNot Nothing Then
                    ' Schema, class name and geometry property all come from the layer found by
                    ' the table's name.
                    Dim layDef As MgClassDefinition = ShpLayer.GetClassDefinition
                    Dim ClassStr As String = ShpLayer.FeatureClassName
                    Dim fdoPropDefs As MgPropertyDefinitionCollection = layDef.GetProperties
                    ' If the class has no default geometry property, GetItem fails and the outer
                    ' catch returns False.
                    Dim geomPropDef As MgGeometricPropertyDefinition = CType(fdoPropDefs.GetItem(layDef.DefaultGeometryPropertyName), MgGeometricPropertyDefinition)
                    Dim geomTypes As Integer = geomPropDef.GeometryTypes
                    Dim FdoGeomType As Integer = 0
                    ' GeometryTypes is matched exactly, so a property that allows more than one
                    ' kind carries a combined value and lands in Case Else, leaving FdoGeomType at
                    ' 0.
                    Select Case geomTypes
                        Case MgFeatureGeometricType.Point
                            ' Local codes: 1 point, 2 curve, 3 surface; the row loop below
                            ' switches on them.
                            FdoGeomType = 1
                        Case MgFeatureGeometricType.Curve
                            FdoGeomType = 2
                        Case MgFeatureGeometricType.Surface
                            FdoGeomType = 3
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown FDO-Geomtype for Theme: '" & ClassStr & "'", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", Nothing, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                    End Select
                    ' 0 means the kind was unsupported; nothing is converted or written and the
                    ' function still returns True.
                    If FdoGeomType > 0 Then
                        Dim FdoCmds As New MgFeatureCommandCollection
                        Dim FdoProCol As New MgBatchPropertyCollection
                        Dim FdoObjCount As Integer = 0
                        ' Rows are converted in table order; a row whose conversion fails is
                        ' reported, marks the result False and is skipped, while the remaining
                        ' rows are still written.
                        For Each dtRow As DataRow In Table.Rows
                            Dim FdoGeom As MgGeometry = Nothing
                            Try
                                Select Case FdoGeomType
                                    Case 1
                                        ' CType raises InvalidCastException when the cell holds
                                        ' another entity type; the catch below handles it for this
                                        ' row only.
                                        Dim AcadPnt As DBPoint = CType(dtRow("DBEnt"), DBPoint)
                                        FdoGeom = convertAcadPoint_to_FdoGeom(AcadPnt)
                                    ' Open and closed polylines become line strings, as a line
                                    ' layer takes no polygons. Vertex order is kept as stored.
                                    Case 2
                                        Dim AcadPLine As Polyline = CType(dtRow("DBEnt"), Polyline)
                                        FdoGeom = convertAcadPLine_to_FdoGeom(AcadPLine)
                                    Case 3
                                        Dim AcadPLine As Polyline = CType(dtRow("DBEnt"), Polyline)
                                        ' Holes for this outline; the converter accepts Nothing or
                                        ' an empty collection as a polygon without holes.
                                        Dim Islands As DBObjectCollection = CType(dtRow("DBIslandEnts"), DBObjectCollection)
                                        ' The outline ring is ordered by its signed area and each
                                        ' hole is reversed, as done in
                                        ' convertAcadPoly_to_FdoGeomVertizes.
                                        FdoGeom = convertAcadPLine_to_FdoGeom(AcadPLine, Islands)
                                End Select
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Falscher Geometrietyp bei ShapeExport '" & Table.TableName & "'", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                                ' A conversion failure marks the result False but does not stop
                                ' the loop.
                                OutBool = False
                            End Try
                            ' The entity is disposed whether or not conversion worked, so DBEnt
                            ' values are spent after this call. An empty DBEnt cell raises here,
                            ' outside the row's Try, and the outer catch ends the export before
                            ' any insert.
                            CType(dtRow("DBEnt"), Entity).Dispose()
                            ' Rows with no geometry contribute nothing, so the batch can hold
                            ' fewer features than the table has rows.
                            If FdoGeom IsNot Nothing Then
                                Dim FdoDataRowProCol As New MgPropertyCollection
                                For Each FdoProp As MgPropertyDefinition In fdoPropDefs
                                    If FdoProp.PropertyType = MgFeaturePropertyType.GeometricProperty Then
                                        ' Every geometric property of the class receives the same
                                        ' geometry, serialized to AGF bytes.
                                        Dim FdoGeomProp As New MgGeometryProperty(FdoProp.Name, (New MgAgfReaderWriter).Write(FdoGeom))
                                        FdoDataRowProCol.Add(FdoGeomProp)
                                    Else
                                        Dim DataPropDef As MgDataPropertyDefinition = CType(FdoProp, MgDataPropertyDefinition)
                                        ' Read-only properties and null cells are left out. IsNull
                                        ' needs a column for each writable data property; a
                                        ' missing column throws outside the row's Try and the
                                        ' outer catch ends the export with False, which is why
                                        ' getFdoStructure creates one column per property.
                                        If Not DataPropDef.ReadOnly AndAlso Not dtRow.IsNull(DataPropDef.Name) Then
                                            ' Each value goes through its string form and is
                                            ' parsed back to the property type; a parse failure
                                            ' also ends the export through the outer catch.
                                            Dim PropValueStr As String = dtRow(DataPropDef.Name).ToString
                                            Select Case DataPropDef.DataType
                                                Case MgPropertyType.Boolean
                                                    FdoDataRowProCol.Add(New MgBooleanProperty(DataPropDef.Name, Boolean.Parse(PropValueStr)))
                                                Case MgPropertyType.Byte
                                                    FdoDataRowProCol.Add(New MgByteProperty(DataPropDef.Name, Byte.Parse(PropValueStr)))
                                                Case MgPropertyType.DateTime
                                                    Dim dtVal As DateTime = DateTime.Parse(PropValueStr)
                                                    ' Parts are narrowed to Short for MgDateTime and
                                                    ' milliseconds are kept; parsing follows the current
                                                    ' culture.
                                                    FdoDataRowProCol.Add(New MgDateTimeProperty(DataPropDef.Name, New MgDateTime(CShort(dtVal.Year), CShort(dtVal.Month), CShort(dtVal.Day), CShort(dtVal.Hour), CShort(dtVal.Minute), CShort(dtVal.Second), dtVal.Millisecond)))
                                                Case MgPropertyType.Single
                                                    FdoDataRowProCol.Add(New MgSingleProperty(DataPropDef.Name, Single.Parse(PropValueStr)))
                                                Case MgPropertyType.Double
                                                    ' Commas become points before an invariant parse, so
                                                    ' "12,5" and "12.5" both give 12.5.
                                                    FdoDataRowProCol.Add(New MgDoubleProperty(DataPropDef.Name, Double.Parse(PropValueStr.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)))
                                                Case MgPropertyType.Int16
                                                    FdoDataRowProCol.Add(New MgInt16Property(DataPropDef.Name, Int16.Parse(PropValueStr)))
                                                Case MgPropertyType.Int32
                                                    FdoDataRowProCol.Add(New MgInt32Property(DataPropDef.Name, Int32.Parse(PropValueStr)))
                                                Case MgPropertyType.Int64
                                                    FdoDataRowProCol.Add(New MgInt64Property(DataPropDef.Name, Int64.Parse(PropValueStr)))
                                                Case MgPropertyType.String
                                                    FdoDataRowProCol.Add(New MgStringProperty(DataPropDef.Name, PropValueStr))
                                                Case Else
                                                    ' Blob, Clob and other types are not written; the
                                                    ' property is left out of the row's collection.
                                                    If DataPropDef.Nullable Then Debug.Print("")
                                            End Select
                                        End If
                                    End If
                                Next
                                ' A row's collection holds at least its geometry whenever the
                                ' class has a geometric property, so this check drops only rows
                                ' with nothing to write.
                                If FdoDataRowProCol.Count > 0 Then FdoProCol.Add(FdoDataRowProCol)
                            Else
                                Debug.Print("")
                            End If
                        Next
                        If FdoProCol IsNot Nothing AndAlso FdoProCol.Count > 0 Then
                            ' All rows travel in a single insert command inside a single command
                            ' collection.
                            Dim InsertCmds As New MgInsertFeatures(ClassStr, FdoProCol)
                            Dim ShpFeatureCmds As New MgFeatureCommandCollection
                            ShpFeatureCmds.Add(InsertCmds)
                            Try
                                ' Order matters: UpdateFeatures applies the insert to the layer,
                                ' SaveFeatureChanges then saves the layer's feature changes, and
                                ' ForceRefresh redraws. The cast to AcMapLayer raises for any
                                ' other layer type, which the catch reports as a failed export.
                                Dim FdoOutput As MgPropertyCollection = ShpLayer.UpdateFeatures(ShpFeatureCmds)
                                Dim AcFeatureQueryOptions As New MgFeatureQueryOptions()
                                CType(ShpLayer, Autodesk.Gis.Map.Platform.AcMapLayer).SaveFeatureChanges(AcFeatureQueryOptions)
                                ShpLayer.ForceRefresh()
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Export nach FDO", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                                OutBool = False
                            End Try
                            ' The layer is disposed only after a batch was sent; each call fetches
                            ' it anew through getShpLayer.
                            ShpLayer.Dispose()
                        End If
                    Else
                        Debug.Print("")
                    End If
                Else
                    Debug.Print("")
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Export nach FDO", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            OutBool = False
        End Try
        Return OutBool
    End Function

    ''' <summary>
    ''' Returns the property definitions of the layer's class, or Nothing for a Nothing layer.
    ''' Exceptions are not caught here, so callers get them directly; getFdoStructure wraps the call
    ''' in its outer Try.
    ''' </summary>
    Friend Function getPropertyDefs(ByRef FdoLayer As MgLayerBase) As MgPropertyDefinitionCollection
        Dim fieldInfos As MgPropertyDefinitionCollection = Nothing
        If FdoLayer IsNot Nothing Then
            Dim FdoLayerDef As MgClassDefinition = FdoLayer.GetClassDefinition
            fieldInfos = FdoLayerDef.GetProperties
        End If
        Return fieldInfos
    End Function

    ''' <summary>
    ''' Builds an empty DataTable named after ShpName with one column per non-geometric property of
    ''' the layer's class, typed from its data type. With AddOOCFields it appends the working
    ''' columns that writeEntsToFDO reads. Returns Nothing when the layer is missing, which is
    ''' reported as a warning, or on an outer error; a failure while adding columns returns the
    ''' table as built up to that point.
    ''' </summary>
    Public Function getFdoStructure(ByRef AcadDoc As Document, ByVal ShpName As String, Optional ByVal AddOOCFields As Boolean = False) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim ShpLayer As MgLayerBase = getShpLayer(ShpName)
            If ShpLayer IsNot Nothing Then
                Dim PropDefs As MgPropertyDefinitionCollection = TORTERIO.getPropertyDefs(ShpLayer)
                If PropDefs IsNot Nothing Then
                    Try
                        ' The table name is the requested name, not the layer's own spelling;
                        ' writeEntsToFDO looks the layer up again by it, ignoring case.
                        dt = New DataTable(ShpName)
                        For Each Prop As MgPropertyDefinition In PropDefs
                            If Prop.PropertyType = MgFeaturePropertyType.GeometricProperty Then
                                ' Geometry is carried as an entity in DBEnt instead of a column,
                                ' so geometric properties are skipped.
                                Continue For
                            Else
                                Dim dc As New DataColumn
                                dc.ColumnName = Prop.Name
                                ' The cast to MgDataPropertyDefinition raises for any other
                                ' non-geometric kind, ending the column loop through the inner
                                ' catch. A type matched by no Case keeps DataColumn's default
                                ' type, String.
                                Select Case CType(Prop, MgDataPropertyDefinition).DataType
                                    ' Null and the non-scalar kinds below map to Object; scalar
                                    ' kinds map to the matching CLR type, which writeEntsToFDO
                                    ' parses back from the cell's string.
                                    Case MgPropertyType.Null
                                        dc.DataType = GetType(Object)
                                    Case MgPropertyType.Boolean
                                        dc.DataType = GetType(Boolean)
                                    Case MgPropertyType.Byte
                                        dc.DataType = GetType(Byte)
                                    Case MgPropertyType.DateTime
                                        ' Date is DateTime, matching the DateTime.Parse in
                                        ' writeEntsToFDO.
                                        dc.DataType = GetType(Date)
                                    Case MgPropertyType.Single
                                        dc.DataType = GetType(Single)
                                    Case MgPropertyType.Double
                                        dc.DataType = GetType(Double)
                                    Case MgPropertyType.Int16
                                        dc.DataType = GetType(Int16)
                                    Case MgPropertyType.Int32
                                        dc.DataType = GetType(Int32)
                                    Case MgPropertyType.Int64
                                        dc.DataType = GetType(Int64)
                                    Case MgPropertyType.String
                                        dc.DataType = GetType(String)
                                    Case MgPropertyType.Blob
                                        dc.DataType = GetType(Object)
                                    Case MgPropertyType.Clob
                                        dc.DataType = GetType(Object)
                                    Case MgPropertyType.Feature
                                        dc.DataType = GetType(Object)
                                    Case MgPropertyType.Geometry
                                        dc.DataType = GetType(Object)
                                    Case MgPropertyType.Raster
                                        dc.DataType = GetType(Object)
                                End Select
                                dt.Columns.Add(dc)
                            End If
                        Next
                        If AddOOCFields Then
                            ' A property that already has one of these names makes Columns.Add
                            ' raise DuplicateNameException, which is caught below with the table
                            ' left partial.
                            dt.Columns.Add(New DataColumn("OOCExternalID", GetType(Int64)))
                            dt.Columns.Add(New DataColumn("OOCDrawFuncID", GetType(Int64)))
                            ' DBEnt carries the entity that writeEntsToFDO converts and then
                            ' disposes; DBIslandEnts carries the hole polylines it reads for
                            ' surface layers.
                            dt.Columns.Add(New DataColumn("DBEnt", GetType(Entity)))
                            dt.Columns.Add(New DataColumn("DBIslandEnts", GetType(DBObjectCollection)))
                            dt.Columns.Add(New DataColumn("AnnoPosX", GetType(Double)))
                            dt.Columns.Add(New DataColumn("AnnoPosY", GetType(Double)))
                            dt.Columns.Add(New DataColumn("AnnoRotRad", GetType(Double)))
                        End If
                    Catch ex As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
                    End Try
                End If
            Else
                ' A missing layer is only a warning, and the caller gets Nothing.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Shapefile '" & ShpName & "' nicht zugreifbar", "TORTERIO.TORTERIOFdoConn.getFdoStructure", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Zugriff aus Shape", "TORTERIO.TORTERIOFdoConn.getFdoStructure", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Builds a 2D point from the entity's position, dropping Z. Errors are reported and yield
    ''' Nothing, which writeEntsToFDO treats as a skipped row.
    ''' </summary>
    Private Function convertAcadPoint_to_FdoGeom(ByRef AcadPnt As DBPoint) As MgGeometry
        Dim FdoGeom As MgGeometry = Nothing
        Try
            Dim GeomFactory As New MgGeometryFactory
            Dim FdoPntCoord As MgCoordinate = GeomFactory.CreateCoordinateXY(AcadPnt.Position.X, AcadPnt.Position.Y)
            FdoGeom = GeomFactory.CreatePoint(FdoPntCoord)
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Punkt==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPoint_to_FdoGeom", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            FdoGeom = Nothing
        End Try
        Return FdoGeom
    End Function

    ''' <summary>
    ''' Turns the polyline into a line string in stored vertex order. Only vertex positions are
    ''' read, so bulged segments become straight. A closed polyline gets its first vertex repeated
    ''' at the end, and errors yield Nothing.
    ''' </summary>
    Private Function convertAcadPLine_to_FdoGeom(ByRef AcadPLine As Polyline) As MgGeometry
        Dim FdoGeom As MgGeometry = Nothing
        Try
            Dim GeomFactory As New MgGeometryFactory
            Dim FdoPolyVertCol As MgCoordinateCollection = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, AcadPLine)
            FdoGeom = GeomFactory.CreateLineString(FdoPolyVertCol)
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Polylinie==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPLine_to_FdoGeom", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            FdoGeom = Nothing
        End Try
        Return FdoGeom
    End Function

    ''' <summary>
    ''' Builds a polygon from an outline and optional hole polylines, ordering the outline by its
    ''' signed area and reversing every hole. A non-Polyline in Islands fails the For Each cast, and
    ''' any error yields Nothing for the whole polygon.
    ''' </summary>
    Private Function convertAcadPLine_to_FdoGeom(ByRef AcadPLine As Polyline, ByRef Islands As DBObjectCollection) As MgGeometry
        Dim FdoGeom As MgGeometry = Nothing
        Try
            Dim GeomFactory As New MgGeometryFactory
            Dim acadOutlinePoly As MgLinearRing = Nothing
            Dim acadIslandPolys As New MgLinearRingCollection
            ' 1 asks for area-based ordering of the outer ring.
            Dim FdoPolyVertCol As MgCoordinateCollection = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, AcadPLine, 1)
            acadOutlinePoly = GeomFactory.CreateLinearRing(FdoPolyVertCol)
            If Islands IsNot Nothing AndAlso Islands.Count > 0 Then
                For Each Pline As Polyline In Islands
                    ' -1 reverses each hole unconditionally.
                    FdoPolyVertCol = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, Pline, -1)
                    acadIslandPolys.Add(GeomFactory.CreateLinearRing(FdoPolyVertCol))
                Next
            End If
            ' With no islands the collection stays empty and the polygon has no holes.
            FdoGeom = GeomFactory.CreatePolygon(acadOutlinePoly, acadIslandPolys)
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Polylinien/Flächen==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPLine_to_FdoGeom", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            FdoGeom = Nothing
        End Try
        Return FdoGeom
    End Function

    ''' <summary>
    ''' Converts an MPolygon: loop 0 becomes the outer ring and every later loop a hole. Vertices
    ''' are copied as stored with bulges ignored; no closing point is added and no reordering is
    ''' done.
    ''' </summary>
    Private Function convertAcadMPoly_to_FdoGeom(ByRef AcadMPoly As MPolygon) As MgGeometry
        Dim FdoGeom As MgGeometry = Nothing
        Try
            Dim GeomFactory As New MgGeometryFactory
            Dim acadOutlinePoly As MgLinearRing = Nothing
            Dim acadIslandPolys As New MgLinearRingCollection
            For MPLcntr As Integer = 0 To AcadMPoly.NumMPolygonLoops - 1
                Dim FdoPolyVertCol As New MgCoordinateCollection
                Dim AcadPolyLoop As MPolygonLoop = AcadMPoly.GetMPolygonLoopAt(MPLcntr)
                For Each pBuf As BulgeVertex In AcadPolyLoop
                    FdoPolyVertCol.Add(GeomFactory.CreateCoordinateXY(pBuf.Vertex.X, pBuf.Vertex.Y))
                Next
                ' Loop order decides the role, and only index 0 is treated as the outline.
                If MPLcntr = 0 Then
                    acadOutlinePoly = GeomFactory.CreateLinearRing(FdoPolyVertCol)
                Else
                    acadIslandPolys.Add(GeomFactory.CreateLinearRing(FdoPolyVertCol))
                End If
            Next
            FdoGeom = GeomFactory.CreatePolygon(acadOutlinePoly, acadIslandPolys)
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung MPolygon==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadMPoly_to_FdoGeom", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            FdoGeom = Nothing
        End Try
        Return FdoGeom
    End Function

    ''' <summary>
    ''' Copies a polyline's vertex positions into coordinates, optionally reversed. calcClockWise 0
    ''' keeps stored order. A positive value keeps it only when getArea returns a negative value and
    ''' reverses it otherwise. A negative value always reverses, though the area is still computed.
    ''' Example: calcClockWise 1 with area -50 keeps A,B,C,D; with area 50 it gives D,C,B,A.
    ''' </summary>
    Private Function convertAcadPoly_to_FdoGeomVertizes(ByRef GeomFactory As MgGeometryFactory, ByRef AcadPLine As Polyline, Optional ByVal calcClockWise As Integer = 0) As MgCoordinateCollection
        Dim FdoCoordCol As New MgCoordinateCollection
        Dim Area As Double = 0
        ' The area is fetched only when an orientation is requested.
        If calcClockWise <> 0 Then Area = TORTERIOAcadConn.MPolygon_TORTERIO.getArea(AcadPLine)
        If (calcClockWise <> 0 AndAlso calcClockWise > 0 AndAlso Area < 0) OrElse calcClockWise = 0 Then
            For AcadVertIdx As Integer = 0 To AcadPLine.NumberOfVertices - 1
                Dim pBuf As Point2d = AcadPLine.GetPoint2dAt(AcadVertIdx)
                FdoCoordCol.Add(GeomFactory.CreateCoordinateXY(pBuf.X, pBuf.Y))
            Next
            ' A closed polyline does not store its closing point, so the first vertex is appended:
            ' closed A,B,C,D gives A,B,C,D,A, five coordinates. Open polylines get no extra point.
            If AcadPLine.Closed Then
                Dim pBuf As Point2d = AcadPLine.GetPoint2dAt(0)
                FdoCoordCol.Add(GeomFactory.CreateCoordinateXY(pBuf.X, pBuf.Y))
            End If
        Else
            For AcadVertIdx As Integer = AcadPLine.NumberOfVertices - 1 To 0 Step -1
                Dim pBuf As Point2d = AcadPLine.GetPoint2dAt(AcadVertIdx)
                FdoCoordCol.Add(GeomFactory.CreateCoordinateXY(pBuf.X, pBuf.Y))
            Next
            ' Reversed output starts at the last stored vertex, so repeating that vertex closes
            ' the ring: closed A,B,C,D gives D,C,B,A,D.
            If AcadPLine.Closed Then
                Dim pBuf As Point2d = AcadPLine.GetPoint2dAt(AcadPLine.NumberOfVertices - 1)
                FdoCoordCol.Add(GeomFactory.CreateCoordinateXY(pBuf.X, pBuf.Y))
            End If

        End If
        Return FdoCoordCol
    End Function

    ''' <summary>
    ''' Reads the features of a platform selection and creates new AutoCAD entities from them, not
    ''' added to any database; the caller owns and must dispose them. FdoSelSet must be an
    ''' MgSelectionBase, as returned by getFdoSelection, else Nothing is returned. GeomType filters
    ''' the result: 0 takes all, 1 points, 2 line strings and polygon rings as polylines, 3 polygons
    ''' as MPolygons built with Tolerance. On an error every entity made so far is disposed and
    ''' Nothing is returned.
    ''' </summary>
    Public Function convertFdoGeomToAcadGeom(ByRef FdoSelSet As Object, ByVal GeomType As Integer, ByVal Tolerance As Double) As DBObjectCollection
        Dim AcadEntSet As DBObjectCollection = Nothing
        Try
            If FdoSelSet IsNot Nothing Then
                Dim FdoSelection As MgSelectionBase = TryCast(FdoSelSet, MgSelectionBase)
                If FdoSelection IsNot Nothing Then
                    For Each FdoLayerTmp As MgLayerBase In FdoSelection.GetLayers
                        ' One reader per selected layer; it is closed after its features are read
                        ' or when the layer is skipped.
                        Dim FdoFeatReaderTmp As MgFeatureReader = FdoSelection.GetSelectedFeatures(FdoLayerTmp, FdoLayerTmp.FeatureClassName, False)
                        Dim geometryProp As String = FdoLayerTmp.GetClassDefinition.DefaultGeometryPropertyName
                        ' Layers without a default geometry property are skipped, closing their
                        ' reader first.
                        If String.IsNullOrEmpty(geometryProp) Then FdoFeatReaderTmp.Close() : Continue For
                        While FdoFeatReaderTmp.ReadNext
                            Dim geometryValue As MgByteReader = FdoFeatReaderTmp.GetGeometry(geometryProp)
                            Dim agfRW As MgAgfReaderWriter = New MgAgfReaderWriter()
                            Dim geometry As MgGeometry = agfRW.Read(geometryValue)
                            If geometry IsNot Nothing Then
                                ' The result is created on the first geometry read, even one the
                                ' filter then rejects; with no geometry at all the function
                                ' returns Nothing instead of an empty collection.
                                If AcadEntSet Is Nothing Then AcadEntSet = New DBObjectCollection
                                Select Case geometry.GeometryType
                                    Case MgGeometryType.Point
                                        If GeomType = 0 OrElse GeomType = 1 Then
                                            Dim acadPnt As MgCoordinate = CType(geometry, MgPoint).Coordinate
                                            ' Exact type test: an XY coordinate gets Z 0, and any
                                            ' other coordinate type keeps its Z.
                                            If acadPnt.GetType.Equals(GetType(MgCoordinateXY)) Then
                                                AcadEntSet.Add(New Autodesk.AutoCAD.DatabaseServices.DBPoint(New Point3d(acadPnt.X, acadPnt.Y, 0)))
                                            Else
                                                AcadEntSet.Add(New Autodesk.AutoCAD.DatabaseServices.DBPoint(New Point3d(acadPnt.X, acadPnt.Y, acadPnt.Z)))
                                            End If
                                        End If
                                    Case MgGeometryType.LineString
                                        If GeomType = 0 OrElse GeomType = 2 Then
                                            Dim acadPLine As New Polyline
                                            Dim FdoLineString As MgLineString = CType(geometry, MgLineString)
                                            Dim acadVertIter As MgCoordinateIterator = FdoLineString.GetCoordinates
                                            While acadVertIter.MoveNext
                                                Dim acadPnt As MgCoordinate = acadVertIter.GetCurrent
                                                Dim pBuf As Point2d = New Point2d(acadPnt.X, acadPnt.Y)
                                                ' Appending at NumberOfVertices adds to the end;
                                                ' bulge and widths of 0 give straight segments.
                                                acadPLine.AddVertexAt(acadPLine.NumberOfVertices, pBuf, 0, 0, 0)
                                            End While
                                            ' Line strings with fewer than two vertices produce no
                                            ' polyline.
                                            If acadPLine IsNot Nothing AndAlso acadPLine.NumberOfVertices > 1 Then AcadEntSet.Add(acadPLine)
                                        End If
                                    Case MgGeometryType.Polygon
                                        ' GeomType 2 walks all polygon coordinates as one stream:
                                        ' the first point of a ring starts a closed polyline, and
                                        ' when that point comes round again the ring is finished.
                                        ' Example: A,B,C,A then D,E,F,D gives two closed
                                        ' polylines, A,B,C and D,E,F.
                                        If GeomType = 0 OrElse GeomType = 2 Then
                                            Dim acadPLine As Polyline = Nothing
                                            Dim FdoPolygon As MgPolygon = CType(geometry, MgPolygon)
                                            Dim acadPLineStartPnt As Point2d
                                            Dim acadVertIter As MgCoordinateIterator = FdoPolygon.GetCoordinates
                                            While acadVertIter.MoveNext
                                                Dim acadPnt As MgCoordinate = acadVertIter.GetCurrent
                                                Dim pBuf As Point2d = New Point2d(acadPnt.X, acadPnt.Y)
                                                If pBuf = acadPLineStartPnt Then
                                                    If acadPLine IsNot Nothing AndAlso acadPLine.NumberOfVertices > 1 Then AcadEntSet.Add(acadPLine)
                                                    acadPLine = Nothing
                                                Else
                                                    If acadPLine Is Nothing Then
                                                        acadPLine = New Polyline
                                                        ' Closed is set so the repeated start point is not
                                                        ' stored as a vertex.
                                                        acadPLine.Closed = True
                                                        acadPLineStartPnt = pBuf
                                                    End If
                                                    acadPLine.AddVertexAt(acadPLine.NumberOfVertices, pBuf, 0, 0, 0)
                                                End If
                                            End While
                                            ' A ring that never returns to its start is still kept
                                            ' if it has two or more vertices.
                                            If acadPLine IsNot Nothing AndAlso acadPLine.NumberOfVertices > 1 Then AcadEntSet.Add(acadPLine)
                                        ElseIf GeomType = 3 Then
                                            Dim ExcludeCrossing As Boolean = False
                                            Dim MPoly As MPolygon = Nothing
                                            Dim FdoPolyIter As MgCoordinateIterator = CType(geometry, MgPolygon).ExteriorRing.Coordinates
                                            Dim OutlinePLine As Polyline2d = TORTERIOFdoConn.TORTERIOFdoConn.createPolyFromFdo(FdoPolyIter, True)
                                            If OutlinePLine IsNot Nothing Then
                                                MPoly = New MPolygon
                                                MPoly.AppendLoopFromBoundary(OutlinePLine, ExcludeCrossing, Tolerance)
                                                ' The temporary boundary is disposed as soon as its
                                                ' loop is appended; the same happens for each hole
                                                ' in the Finally below.
                                                OutlinePLine.Dispose()
                                                If CType(geometry, MgPolygon).GetInteriorRingCount > 0 Then
                                                    For IsletIdx As Integer = 0 To CType(geometry, MgPolygon).GetInteriorRingCount - 1
                                                        Dim AcadPLineInner As Polyline2d = Nothing
                                                        ' A hole that fails is logged as development info
                                                        ' and skipped, so the MPolygon keeps its other
                                                        ' loops.
                                                        Try
                                                            FdoPolyIter = CType(geometry, MgPolygon).GetInteriorRing(IsletIdx).Coordinates
                                                            AcadPLineInner = TORTERIOFdoConn.TORTERIOFdoConn.createPolyFromFdo(FdoPolyIter, True)
                                                            MPoly.AppendLoopFromBoundary(AcadPLineInner, ExcludeCrossing, Tolerance)
                                                        Catch ex As Exception
                                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating IsLand in MPolygon", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                                        Finally
                                                            If AcadPLineInner IsNot Nothing Then AcadPLineInner.Dispose()
                                                        End Try
                                                    Next
                                                End If
                                                If MPoly IsNot Nothing Then AcadEntSet.Add(MPoly)
                                            End If
                                        End If
                                    ' Kinds other than point, line string and polygon, such as
                                    ' multi-geometries, are only logged. A supported kind that the
                                    ' GeomType filter rejects is dropped silently.
                                    Case Else
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Non supported FDO-Geometrytype: '" & geometry.GeometryType.ToString & "'", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                End Select
                            End If
                        End While
                        FdoFeatReaderTmp.Close()
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
            ' Disposing the partial set on failure means callers never receive a half-built result
            ' to clean up.
            If AcadEntSet IsNot Nothing Then
                For Each Ent As DBObject In AcadEntSet
                    Ent.Dispose()
                Next
                AcadEntSet.Dispose()
                AcadEntSet = Nothing
            End If
        End Try
        Return AcadEntSet
    End Function

    ''' <summary>
    ''' Splits selected polygons into outline and hole polylines. The returned Collection always has
    ''' two items: item 1 holds every exterior ring and item 2 every interior ring, with no link
    ''' kept between a hole and its outline. Points and line strings are skipped without a message;
    ''' an error is logged and the entries gathered so far are still returned.
    ''' </summary>
    Public Function convertFdoPolygonToAcadPolylines(ByRef FdoSelSet As Object, ByVal Tolerance As Double) As Collection
        Dim AcadEntSet As New Collection
        Dim OutlinePlines As New DBObjectCollection
        Dim IslandPlines As New DBObjectCollection
        ' Collection is 1-based, so callers read outlines as item 1 and holes as item 2.
        AcadEntSet.Add(OutlinePlines)
        AcadEntSet.Add(IslandPlines)
        Try
            If FdoSelSet IsNot Nothing Then
                Dim FdoSelection As MgSelectionBase = TryCast(FdoSelSet, MgSelectionBase)
                If FdoSelection IsNot Nothing Then
                    For Each FdoLayerTmp As MgLayerBase In FdoSelection.GetLayers
                        Dim FdoFeatReaderTmp As MgFeatureReader = FdoSelection.GetSelectedFeatures(FdoLayerTmp, FdoLayerTmp.FeatureClassName, False)
                        Dim geometryProp As String = FdoLayerTmp.GetClassDefinition.DefaultGeometryPropertyName
                        If String.IsNullOrEmpty(geometryProp) Then FdoFeatReaderTmp.Close() : Continue For
                        While FdoFeatReaderTmp.ReadNext
                            Dim geometryValue As MgByteReader = FdoFeatReaderTmp.GetGeometry(geometryProp)
                            Dim agfRW As MgAgfReaderWriter = New MgAgfReaderWriter()
                            Dim geometry As MgGeometry = agfRW.Read(geometryValue)
                            If geometry IsNot Nothing Then
                                Select Case geometry.GeometryType
                                    Case MgGeometryType.Point
                                    Case MgGeometryType.LineString
                                    Case MgGeometryType.Polygon
                                        Dim FdoPolyIter As MgCoordinateIterator = CType(geometry, MgPolygon).ExteriorRing.Coordinates
                                        Dim AcadOutlinePLine As Polyline2d = TORTERIOFdoConn.TORTERIOFdoConn.createPolyFromFdo(FdoPolyIter, True)
                                        ' Holes are read only when the outline was created, so an
                                        ' outline failure drops the whole feature.
                                        If AcadOutlinePLine IsNot Nothing Then
                                            OutlinePlines.Add(AcadOutlinePLine)
                                            If CType(geometry, MgPolygon).GetInteriorRingCount > 0 Then
                                                For IsletIdx As Integer = 0 To CType(geometry, MgPolygon).GetInteriorRingCount - 1
                                                    Dim AcadIslandPLine As Polyline2d = Nothing
                                                    Try
                                                        FdoPolyIter = CType(geometry, MgPolygon).GetInteriorRing(IsletIdx).Coordinates
                                                        AcadIslandPLine = TORTERIOFdoConn.TORTERIOFdoConn.createPolyFromFdo(FdoPolyIter, True)
                                                        ' A Nothing result and an exception are logged with
                                                        ' different texts.
                                                        If AcadIslandPLine IsNot Nothing Then IslandPlines.Add(AcadIslandPLine) Else TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                                    Catch ex As Exception
                                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly (2)", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                                    End Try
                                                Next
                                            End If
                                        Else
                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Outline-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                        End If
                                    Case Else
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Non supported FDO-Geometrytype: '" & geometry.GeometryType.ToString & "'", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIOMessaging.MsgTypes.DevelopInfo, False, Nothing)
                                End Select
                            End If
                        End While
                        FdoFeatReaderTmp.Close()
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
        End Try
        Return AcadEntSet
    End Function

    ''' <summary>
    ''' Prompts the user with MsgStr, either for one entity or for a selection, and converts the
    ''' picked entities into a platform feature selection. It returns that MgSelectionBase as
    ''' Object, the form the convert functions accept. It returns Nothing when the prompt is
    ''' cancelled, nothing is picked, no selection results or an error occurs, the last being
    ''' reported as a warning.
    ''' </summary>
    Public Function getFdoSelection(ByRef AcadDocED As Editor, ByVal MsgStr As String, ByVal SingleEntOnly As Boolean) As Object
        Dim SelObj As Object = Nothing
        Try
            Dim AcadPSS As SelectionSet = Nothing
            If SingleEntOnly Then
                Dim AcadPER As PromptEntityResult = AcadDocED.GetEntity(MsgStr)
                If AcadPER.Status = PromptStatus.OK Then
                    ' A single pick is wrapped in a one-entry SelectionSet, so both prompt paths
                    ' feed the same conversion.
                    AcadPSS = SelectionSet.FromObjectIds(New ObjectId() {AcadPER.ObjectId})
                End If
            Else
                Dim PO As New PromptSelectionOptions
                PO.MessageForAdding = MsgStr
                Dim PSR As PromptSelectionResult = AcadDocED.GetSelection(PO)
                If PSR.Status = PromptStatus.OK Then
                    AcadPSS = PSR.Value
                End If
            End If
            If AcadPSS IsNot Nothing AndAlso AcadPSS.Count > 0 Then
                ' A Nothing result from the Map interop service leaves SelObj Nothing.
                Dim FdoPSO As MgSelectionBase = Autodesk.Gis.Map.Platform.Interop.AcMapFeatureEntityService.GetSelection(AcadPSS)
                If FdoPSO IsNot Nothing Then SelObj = FdoPSO
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.getFdoSelection", ex, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
            SelObj = Nothing
        End Try
        Return SelObj
    End Function

    ''' <summary>
    ''' Registers the shapefile at SHPFileName as the library feature source ResIDStr plus
    ''' ".FeatureSource". For each feature class with a geometry property, it builds a layer
    ''' definition with one solid area style and adds it to the current map as LayerName. Any
    ''' exception ends the sub with a message.
    ''' </summary>
    Public Sub LoadShp()
        Try
            Dim ShpFeatureSource As New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.FeatureSourceType
            ' Provider name of the FDO shapefile provider; the file itself comes from the
            ' DefaultFileLocation parameter below.
            ShpFeatureSource.Provider = "OSGeo.SHP.3.0"
            Dim NewParam As New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType
            NewParam.Name = "DefaultFileLocation"
            NewParam.Value = SHPFileName
            ShpFeatureSource.Parameter = New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType() {NewParam}
            Dim sw As New System.IO.StringWriter()
            Dim xmlSer As New System.Xml.Serialization.XmlSerializer(ShpFeatureSource.GetType)
            ' The declaration is omitted because the text is re-encoded to UTF-8 below and stored
            ' as resource content.
            xmlSer.Serialize(System.Xml.XmlWriter.Create(sw, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ShpFeatureSource)
            Dim GeneratedXmlDoc As String = sw.ToString()
            Debug.Print("")
            'Ressource setzen...
            Dim acResource As New MgResourceIdentifier(ResIDStr & ".FeatureSource")
            ' The StringWriter produced a UTF-16 string; these two steps turn it into UTF-8 bytes
            ' for the byte source.
            Dim ByteSourceBuf() As Byte = System.Text.Encoding.Unicode.GetBytes(GeneratedXmlDoc)
            Dim ByteSourceBufUTF8() As Byte = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, ByteSourceBuf)
            Dim byteSource As New MgByteSource(ByteSourceBufUTF8, ByteSourceBufUTF8.Length)
            Dim acResourceServce As MgResourceService = TryCast(Autodesk.Gis.Map.Platform.AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)
            ' The feature source has to be stored before GetSchemas and GetClasses below can
            ' describe it.
            acResourceServce.SetResource(acResource, byteSource.GetReader, Nothing)
            Debug.Print("")
            ' Describe schema
            Dim FdoFeatureSvc As MgFeatureService = TryCast(Autodesk.Gis.Map.Platform.AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
            ' The map is fetched once; if it is Nothing, the first failure comes only when a layer
            ' is added, after the resources are already stored.
            Dim currMap As Autodesk.Gis.Map.Platform.AcMapMap = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap
            Dim loadedLayers As New List(Of MgLayerBase)
            Dim schemaNames As MgStringCollection = FdoFeatureSvc.GetSchemas(acResource)
            Debug.Print("")
            ' Every class of every schema of the source is a candidate for a layer.
            For FSidx As Integer = 0 To schemaNames.GetCount - 1
                Dim schemaName As String = schemaNames.GetItem(FSidx)
                Dim classNames As MgStringCollection = FdoFeatureSvc.GetClasses(acResource, schemaName)
                Dim classNm As String = ""
                If classNames.GetCount > 1 Then
                End If
                For FCIdx As Integer = 0 To classNames.GetCount - 1
                    Dim layerResName As String = LayerName & "_" & Format(FSidx, "000") & "_" & Format(FCIdx, "000")
                    ' The layer definition id is the source id with its suffix swapped, so
                    ' X.FeatureSource becomes X.LayerDefinition.
                    Dim layerStr As String = acResource.ToString.Replace(".FeatureSource", ".LayerDefinition")
                    Dim layerRes As New MgResourceIdentifier(layerStr)
                    Dim classDef As MgClassDefinition = FdoFeatureSvc.GetClassDefinition(acResource, schemaName, classNames.GetItem(FCIdx))
                    Dim geometryPropName As String = classDef.DefaultGeometryPropertyName
                    ' Classes without a default geometry property get no layer.
                    If String.IsNullOrEmpty(geometryPropName) Then Continue For
                    Dim fdoPropDefs As MgPropertyDefinitionCollection = classDef.GetProperties
                    Dim geomPropDef As MgGeometricPropertyDefinition = CType(fdoPropDefs.GetItem(geometryPropName), MgGeometricPropertyDefinition)
                    Dim CurrGeometricType As Integer = geomPropDef.GeometryTypes
                    ' Fixed fill and stroke values; every class gets this one area style whatever
                    ' its geometry type.
                    Dim fillColor As String = "A0FBAF5A"
                    Dim fillType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType()
                    fillType.FillPattern = "Solid"
                    fillType.ForegroundColor = fillColor
                    fillType.BackgroundColor = "FF000000"
                    Dim lineType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType()
                    lineType.LineStyle = "Solid"
                    lineType.Thickness = "0.0"
                    lineType.Color = "FF000000"
                    lineType.Unit = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Centimeters
                    Dim areaType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
                    areaType.Fill = fillType
                    areaType.Stroke = lineType
                    Dim areaRule As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
                    areaRule.Item = areaType
                    areaRule.LegendLabel = ""
                    Dim areaStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType
                    areaStyle.AreaRule = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType() {areaRule}
                    Dim scaleRange As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType
                    scaleRange.Items = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType() {areaStyle}
                    Dim vectorLayer As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
                    ' One scale range with no scale limits set.
                    vectorLayer.VectorScaleRange = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
                    vectorLayer.VectorScaleRange.SetValue(scaleRange, 0)
                    vectorLayer.ResourceId = acResource.ToString
                    ' The feature name is schema and class joined by a colon.
                    vectorLayer.FeatureName = schemaName & ":" & classNames.GetItem(FCIdx)
                    vectorLayer.Geometry = geometryPropName
                    'auf TORTERIO-Struct setzen und serialisieren
                    Dim FdoLayer As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition
                    FdoLayer.Item = vectorLayer
                    FdoLayer.version = "1.2.0"
                    sw = New System.IO.StringWriter()
                    xmlSer = New System.Xml.Serialization.XmlSerializer(FdoLayer.GetType)
                    ' Serialized the same way as the feature source, then stored under layerRes.
                    xmlSer.Serialize(System.Xml.XmlWriter.Create(sw, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), FdoLayer)
                    Dim GeneratedXmlDocLyr As String = sw.ToString()
                    'Ressource setzen...
                    Dim ByteSourceBufLyr() As Byte = System.Text.Encoding.Unicode.GetBytes(GeneratedXmlDocLyr)
                    Dim ByteSourceBufUTF8Lyr() As Byte = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, ByteSourceBufLyr)
                    Dim byteSourceLyr As New MgByteSource(ByteSourceBufUTF8Lyr, ByteSourceBufUTF8Lyr.Length)
                    acResourceServce.SetResource(layerRes, byteSourceLyr.GetReader, Nothing)
                    'Layer an Map anhaengen
                    Dim shpLayer As MgLayerBase = Autodesk.Gis.Map.Platform.AcMapLayer.Create(layerRes, acResourceServce)
                    ' The name is set through both SetName and the Name property, to LayerName for
                    ' every class.
                    shpLayer.SetName(LayerName)
                    shpLayer.Name = LayerName
                    ' Appended to the current map; a layer added here stays even if a later class
                    ' fails and the catch ends the sub.
                    currMap.GetLayers.Add(shpLayer)
                    loadedLayers.Add(shpLayer)
                Next
            Next
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Laden des Shapes '" & SHPFileName & "'", "TORTERIO.AcadVersionSpecific.LoadShp", ex, TORTERIOMessaging.MsgTypes.FatalError, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a shapefile feature source at the id given in ResStr, which must already carry the
    ''' .FeatureSource suffix, and returns that id. The file is always SHPFileName. Exceptions are
    ''' not caught and reach the caller.
    ''' </summary>
    Private Function CreateFeatureSource(ByVal ResStr As String) As MgResourceIdentifier
        Dim acResourceServce As MgResourceService = CType(Autodesk.Gis.Map.Platform.AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)
        Dim acResource As New MgResourceIdentifier(ResStr)

        Dim ShpFeatureSource As New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.FeatureSourceType
        ShpFeatureSource.Provider = "OSGeo.SHP.3.0"

        Dim NewParam As New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType
        NewParam.Name = "DefaultFileLocation"
        NewParam.Value = SHPFileName

        ShpFeatureSource.Parameter = New TORTERIO.OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType() {NewParam}

        Dim sw As New System.IO.StringWriter()
        Dim xmlSer As New System.Xml.Serialization.XmlSerializer(ShpFeatureSource.GetType)
        xmlSer.Serialize(System.Xml.XmlWriter.Create(sw, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ShpFeatureSource)
        Dim GeneratedXmlDoc As String = sw.ToString()

        Dim ByteSourceBuf() As Byte = System.Text.Encoding.Unicode.GetBytes(GeneratedXmlDoc)
        ' UTF-16 text from the StringWriter is re-encoded as UTF-8 bytes before it is stored.
        Dim ByteSourceBufUTF8() As Byte = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, ByteSourceBuf)
        Dim byteSource As New MgByteSource(ByteSourceBufUTF8, ByteSourceBufUTF8.Length)

        ' Stores or replaces the resource at ResStr; no header is passed.
        acResourceServce.SetResource(acResource, byteSource.GetReader, Nothing)
        Return acResource
    End Function

    ' Create TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
    Friend Function createStrokeType(ByVal LineColor As String, ByVal LineType As String, ByVal LineWeight As String, ByVal LineWeightUnits As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        ' Copies the four stroke values into a new StrokeType; Thickness is given as a string, for
        ' example "0.0".
        Dim NewLType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        NewLType.Color = LineColor
        NewLType.LineStyle = LineType
        NewLType.Unit = LineWeightUnits
        NewLType.Thickness = LineWeight
        Return NewLType
    End Function

    ' Create TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
    Friend Function createFillType(ByVal FillFGColor As String, ByVal FillBgColor As String, ByVal FillPattern As String) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        ' Fills a new FillType with the given colors and a pattern name, for example "Solid".
        Dim NewFill As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        NewFill.ForegroundColor = FillFGColor
        NewFill.BackgroundColor = FillBgColor
        NewFill.FillPattern = FillPattern
        Return NewFill
    End Function

    ' Create a new marker symbol for the point rule
    Private Function createMarkSymbolType(ByRef NewFillType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType, _
                                          ByRef NewEdgeType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, _
                                          ByVal LineWeightUnit As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType, _
                                          ByVal SizeContext As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType, _
                                          ByVal SizeX As String, ByVal SizeY As String, ByVal Rotation As String) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType
        ' Builds a square marker of SizeX by SizeY in the given unit and size context, rotated by
        ' Rotation, with the given fill and edge attached.
        Dim OutMarker As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType
        OutMarker.Unit = LineWeightUnit
        OutMarker.SizeContext = SizeContext
        OutMarker.SizeX = SizeX
        OutMarker.SizeY = SizeY
        OutMarker.Rotation = Rotation
        OutMarker.Shape = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.ShapeType.Square
        OutMarker.Fill = NewFillType
        OutMarker.Edge = NewEdgeType
        Return OutMarker
    End Function

    ' Create area rule
    Friend Function createAreaRule(ByVal LineColor As String, ByVal LineType As String, ByVal LineWeight As String, ByVal LineWeightUnits As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType, _
                                   ByVal FillFGColor As String, ByVal FillBgColor As String, ByVal FillPattern As String, ByVal Filter As String) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        ' Builds an area rule from plain values through createStrokeType and createFillType. The
        ' filter is set only when non-empty, so an empty or Nothing filter leaves Filter unset; no
        ' legend label is set.
        Dim NewLayerDefArea As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim AreaType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
        AreaType.Stroke = createStrokeType(LineColor, LineType, LineWeight, LineWeightUnits)
        AreaType.Fill = createFillType(FillFGColor, FillBgColor, FillPattern)
        NewLayerDefArea.Item = AreaType
        If Filter IsNot Nothing AndAlso Filter.Length > 0 Then NewLayerDefArea.Filter = Filter
        Return NewLayerDefArea
    End Function

    ''' <summary>
    ''' Overload taking ready-made fill and stroke objects; the same filter rule applies, and
    ''' LegendLabel is always assigned, even when empty.
    ''' </summary>
    Friend Function createAreaRule(ByRef AreaFill As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType, _
                                   ByRef AreaStroke As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, _
                                   ByVal FilterStr As String, _
                                   ByVal LegendLabel As String) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim OutAreaRule As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim AreaType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
        AreaType.Stroke = AreaStroke
        AreaType.Fill = AreaFill
        OutAreaRule.Item = AreaType
        If FilterStr IsNot Nothing AndAlso FilterStr.Length > 0 Then OutAreaRule.Filter = FilterStr
        OutAreaRule.LegendLabel = LegendLabel
        Return OutAreaRule
    End Function

    ' Create line rule
    Friend Function createLineRule(ByRef LineStroke As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, ByVal FilterStr As String, ByVal LegendLabel As String) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType
        ' Wraps one stroke in a line rule; the filter is set only when non-empty.
        Dim NewLayerDefLine As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType
        NewLayerDefLine.Items = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType() {LineStroke}
        If FilterStr IsNot Nothing AndAlso FilterStr.Length > 0 Then NewLayerDefLine.Filter = FilterStr
        NewLayerDefLine.LegendLabel = LegendLabel
        Return NewLayerDefLine
    End Function

    ' Create point rule
    Friend Function createPointRule(ByRef PntFill As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType, _
                                    ByRef PntStroke As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, _
                                    ByVal FilterStr As String, _
                                    ByVal LegendLabel As String, _
                                    ByVal UnitType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        ' Point rule with a fixed square marker of 0.3 by 0.3 in mapping units and rotation 0;
        ' makeDefaultStyleForPoint uses device units instead.
        Dim OutPointRule As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        Dim ptSymbol As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointSymbolization2DType
        ptSymbol.Item = createMarkSymbolType(PntFill, PntStroke, UnitType, TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType.MappingUnits, "0.3", "0.3", "0")
        OutPointRule.Item = ptSymbol
        OutPointRule.LegendLabel = LegendLabel
        If FilterStr IsNot Nothing AndAlso FilterStr.Length > 0 Then OutPointRule.Filter = FilterStr
        Return OutPointRule
    End Function

    ''' <summary>
    ''' Picks a default style by the exact geometry kind; Solid, a combined value or any other kind
    ''' returns Nothing. The style holds only scale ranges, so the caller still has to set the
    ''' resource id, feature name and geometry property, as LoadShp does for its own style.
    ''' </summary>
    Public Function makeDefaultStyle(ByVal GeometricType As Integer, ByVal DefaultColor As MgColor) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim NewStyle As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType = Nothing

        Select Case GeometricType
            Case MgFeatureGeometricType.Point
                NewStyle = makeDefaultStyleForPoint(DefaultColor, TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
            Case MgFeatureGeometricType.Curve
                NewStyle = makeDefaultStyleForCurve(DefaultColor, TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
            Case MgFeatureGeometricType.Surface
                NewStyle = makeDefaultStyleForSurface(DefaultColor, TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
            Case MgFeatureGeometricType.Solid
        End Select

        Return NewStyle
    End Function

    ''' <summary>
    ''' Area style in which the fill foreground and the outline both take defaultColor.Color, in one
    ''' rule with no filter and an empty legend label, inside a single scale range without limits.
    ''' </summary>
    Public Function makeDefaultStyleForSurface(ByVal defaultColor As MgColor, ByVal LineWeightUnit As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        ' Create the TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        Dim areaFillType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType = createFillType(defaultColor.Color, "FF000000", "Solid")

        ' Create the TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        Dim areaStroke As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType(defaultColor.Color, "Solid", "0.0", LineWeightUnit)
        Dim areaSym As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType()
        areaSym.Fill = areaFillType
        areaSym.Stroke = areaStroke
        ' The rule is built from the same fill and stroke objects made above.
        Dim areaSymRule As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType = createAreaRule(areaFillType, areaStroke, "", "")

        Dim areaStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType
        areaStyle.AreaRule = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType() {areaSymRule}

        Dim scaleRange As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType
        scaleRange.Items = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType() {areaStyle}

        Dim newStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        newStyle.VectorScaleRange = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        newStyle.VectorScaleRange.SetValue(scaleRange, 0)
        Return newStyle
    End Function

    ''' <summary>
    ''' Line style with one solid stroke of defaultColor.Color and thickness 0.0 inside one scale
    ''' range.
    ''' </summary>
    Public Function makeDefaultStyleForCurve(ByVal defaultColor As MgColor, ByVal LineWeightUnit As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        ' Create the TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType
        Dim lineStroke As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType(defaultColor.Color, "Solid", "0.0", LineWeightUnit)
        Dim lineRule As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType = createLineRule(lineStroke, "", "")

        Dim scaleRange As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType
        ' Items is a one-slot array of LineRuleType arrays; its slot gets an array holding
        ' lineRule.
        scaleRange.Items = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType(0)() {}
        scaleRange.Items.SetValue(New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType() {lineRule}, 0)
        ' Limits run from 0 to Double.MaxValue, set explicitly, unlike in the surface and point
        ' builders.
        scaleRange.MinScale = 0.0
        scaleRange.MaxScale = Double.MaxValue

        Dim newStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        newStyle.VectorScaleRange = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        newStyle.VectorScaleRange.SetValue(scaleRange, 0)
        Return newStyle
    End Function

    ''' <summary>
    ''' Point style: a square marker of 0.3 by 0.3 in device units, filled with DefaultColor and
    ''' edged with a fixed stroke, in one rule and one scale range.
    ''' </summary>
    Public Function makeDefaultStyleForPoint(ByVal DefaultColor As MgColor, ByVal LineWeightUnit As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim pointFillType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType = createFillType(DefaultColor.Color, "FF000000", "Solid")

        Dim newStrokeType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType("FF000000", "Solid", "0.0", LineWeightUnit)
        Dim pointSym As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType = createMarkSymbolType(pointFillType, _
                                                                                                        newStrokeType, _
                                                                                                        LineWeightUnit, _
                                                                                                        TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType.DeviceUnits, _
                                                                                                        "0.3", _
                                                                                                        "0.3", _
                                                                                                        "0")
        Dim newPntSymbolizationType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointSymbolization2DType
        newPntSymbolizationType.Item = pointSym
        Dim newPointRuleType As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        newPointRuleType.LegendLabel = ""
        newPointRuleType.Item = newPntSymbolizationType

        Dim pointStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointTypeStyleType
        ' Text display and overposting are both turned off for this point style.
        pointStyle.DisplayAsText = False
        pointStyle.AllowOverpost = False
        pointStyle.PointRule = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType() {newPointRuleType}
        Dim scaleRange As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType
        scaleRange.Items = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointTypeStyleType(0) {}
        scaleRange.Items.SetValue(pointStyle, 0)

        Dim newStyle As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        newStyle.VectorScaleRange = New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        newStyle.VectorScaleRange.SetValue(scaleRange, 0)
        Return newStyle
    End Function

End Module
