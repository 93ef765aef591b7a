#Const DEBUG = True

Imports Autodesk.Gis.Map.Platform
Imports Autodesk.Gis.Map.Platform.Interop

Namespace ObleTia
''' <summary>
''' Links AutoCAD drawing entities with the FDO feature layers of the current AutoCAD Map map. It
''' finds loaded layers, writes entities with their attributes, reads selections back as entities
''' and builds layer styles. Most methods report errors through TORTERIOMessaging and return Nothing
''' or False instead of throwing.
''' </summary>
Module AcadVersionSpecific

    Public Const FdoConnVersion As String = "003.003"
    ''' <summary>
    ''' The unit for line weights and marker sizes in every style that makeDefaultStyle builds.
    ''' </summary>
    Public Const LWUnit As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType = OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points     'Points Pixels

    'für MapGuide=========================================================================
    Private Const SHPFileName As String = "C:\data_user\Projects\A__Region\Client_00001\Raumplanung\200802\FwpNutzBRes\shpPlay\FLWI.shp"
    Private Const ResIDStr As String = "Library://FLWI"
    Private Const LayerName As String = "FLWI"
    Private Const ConnName As String = ""
    Private Const DefPath As String = "C:\data_user\Projects\A__Region\Client_00001\Raumplanung\200802\FwpNutzBRes\shpPlay"


    ' 20070413.01...
    ''' <summary>
    ''' Gibt alle in AutoCADMap geladenen Shape-Layer zurück
    ''' </summary>
    Function getLoadedShapes() As Collection
        Dim back As Collection = New Collection
        Dim m As AcMapMap

        Try
            m = AcMapMap.GetCurrentMap()
            If Not m Is Nothing AndAlso Not m.GetLayers Is Nothing Then
                Dim colLayers As Global.OSGeo.MapGuide.MgLayerCollection = m.GetLayers()
                If Not colLayers Is Nothing AndAlso colLayers.Count > 0 Then
                    For Each l As Global.OSGeo.MapGuide.MgLayerBase In colLayers
                        ' Only visible layers are listed, and every visible layer counts, whatever
                        ' its provider.
                        If l.Visible Then back.Add(l.Name)
                    Next
                End If
            End If
        Catch ex As Exception
            ' On error, the names collected so far are returned.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der geladenen Shape-Dateien", "TORTERIO.TORTERIOFdoConn.getLoadedShapes")
        End Try

        Return back
    End Function

    ' 20070412.01...
    ''' <summary>
    ''' Sucht einen Shape-Layer, der &lt;ShpName&gt; entspricht und gibt diesen zurück
    ''' </summary>
    ''' <param name="ShpName">zu suchender Name des Shape-Dateilayers in AutoCAD Map</param>
    ''' <returns>gefundener Layer oder &lt;Nothing&gt; (falls Layer nicht vorhanden)</returns>
    Friend Function getShpLayer(ByVal ShpName As String) As Global.OSGeo.MapGuide.MgLayerBase
        Dim retVal As Global.OSGeo.MapGuide.MgLayerBase = Nothing
        Dim AcMap As AcMapMap

        Try
            AcMap = AcMapMap.GetCurrentMap()
            ' With no current map, Nothing is returned without a message. A map without layers is
            ' reported.
            If Not AcMap Is Nothing Then
                Dim colLayers As Global.OSGeo.MapGuide.MgLayerCollection = AcMap.GetLayers()
                If Not colLayers Is Nothing AndAlso colLayers.Count > 0 Then
                    For Each l As Global.OSGeo.MapGuide.MgLayerBase In AcMap.GetLayers
                        ' Both names are compared after ToUpper, so the match ignores case, and
                        ' the first matching layer is returned.
                        If l.Name.ToUpper = ShpName.ToUpper Then
                            retVal = l
                            Exit For
                        End If
                    Next
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Zugriff auf FDO_MgLayers", "TORTERIO.TORTERIOFdoConn.getShpLayer")
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Auslesen des ShapeLayers", "TORTERIO.TORTERIOFdoConn.getShpLayer", ex)
        End Try

        Return retVal
    End Function

    ' 20070412.01...
    ''' <summary>
    ''' Gibt die Namen der im Shape &lt;ShpName&gt; vorhandenen Attributfelder als Collection zurück (DatafieldNames).  
    ''' Diese werden ueber FDO aus der Shape-Datei gelesen und zurückgegeben.
    ''' </summary>
    ''' <param name="ShpName">Name des Shape-Dateilayers in AutoCAD Map</param>
    ''' <returns>Collection mit DatafieldNames des Shapes</returns>
    Friend Function getShpDataFieldNames(ByVal ShpName As String) As Collection
        Dim retVal As New Collection
        Dim FdoLayer As Global.OSGeo.MapGuide.MgLayerBase = getShpLayer(ShpName)

        If Not FdoLayer Is Nothing Then
            Try
                Dim FdoResID As New Global.OSGeo.MapGuide.MgResourceIdentifier(FdoLayer.GetFeatureSourceId())
                Dim FeatureClassName As String = FdoLayer.GetFeatureClassName()
                Dim FeatureSvc As Global.OSGeo.MapGuide.MgFeatureService = AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.FeatureService)
                Dim objQueryOptions As New Global.OSGeo.MapGuide.MgFeatureQueryOptions
                ' The reader is opened only for its property list; no feature is read from it.
                Dim FeatureReader As Global.OSGeo.MapGuide.MgFeatureReader = FeatureSvc.SelectFeatures(FdoResID, FeatureClassName, objQueryOptions)

                If Not FeatureReader Is Nothing Then
                    Try
                        For i As Integer = 0 To FeatureReader.GetPropertyCount - 1
                            ' Each name is also its key. Collection keys ignore case, so two
                            ' properties that differ only in case throw on the second Add, and the
                            ' inner Catch then returns the names added so far.
                            retVal.Add(FeatureReader.GetPropertyName(i), FeatureReader.GetPropertyName(i))
                        Next
                    Catch ex As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex)
                    End Try
                    FeatureReader.Close()
                End If
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Analyse der Shape-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex)
                ' Nothing comes back only when a failure happens before the reader exists. A
                ' missing layer yields an empty collection.
                retVal = Nothing
            End Try
        End If

        Return retVal
    End Function
    ' 20080429.01 ... nun wieder richtig...
    Public Function writeEntsToFDO(ByRef Table As DataTable) As Boolean
        ' True means no row failed to convert and the insert did not fail. An empty table, a
        ' missing layer and an unsupported geometry type also return True.
        Dim retVal As Boolean = True

        Try
            ' Table.TableName selects the target layer; getShpLayer matches it without regard to
            ' case.
            If Not Table Is Nothing AndAlso Table.Rows.Count > 0 Then
                Dim FdoLayer As Global.OSGeo.MapGuide.MgLayerBase = getShpLayer(Table.TableName)
                If Not FdoLayer Is Nothing Then
                    Dim ClassDefinition As Global.OSGeo.MapGuide.MgClassDefinition = FdoLayer.GetClassDefinition()
                    ' The class name that the insert command targets.
                    Dim FdoFeatureClassName As String = FdoLayer.FeatureClassName

                    Dim FdoPropertyDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection = ClassDefinition.GetProperties()
                    Dim GeomPropDef As Global.OSGeo.MapGuide.MgGeometricPropertyDefinition = FdoPropertyDefs.GetItem(ClassDefinition.DefaultGeometryPropertyName)
                    ' GeometryTypes is a bit set of MgFeatureGeometricType flags. Only a layer
                    ' that allows exactly one of Point, Curve or Surface gets a code. A combined
                    ' set, such as points and curves together, matches no Case. It is reported and
                    ' leaves the code at zero, so nothing is written.
                    Dim FdoGeomType As Integer = GeomPropDef.GeometryTypes
                    Dim FdoShapeGeomCode As Integer = 0
                    Select Case FdoGeomType
                        Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Point
                            FdoShapeGeomCode = 1
                        Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Curve
                            FdoShapeGeomCode = 2
                        Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Surface
                            FdoShapeGeomCode = 3
                        Case Else
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown FDO-Geomtype for Theme: '" & FdoFeatureClassName & "'", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO")
                    End Select

                    'Folgendes wird nur durchgeführt, wenn es Entities gibt, die in den Layer passen (2007/10/18);
                    'sonst keine Shape-Manipulation vornehmen!
                    If FdoShapeGeomCode > 0 Then
                        Dim FDOCommands As New Global.OSGeo.MapGuide.MgFeatureCommandCollection
                        Dim FDOProperties As New Global.OSGeo.MapGuide.MgBatchPropertyCollection

                        Dim FdoGeom As Global.OSGeo.MapGuide.MgGeometry
                        Dim cnt As Integer = 0
                        ' Each row must carry its entity in column DBEnt: a DBPoint for code 1 and
                        ' a Polyline for codes 2 and 3. For code 3, DBIslandEnts must hold a
                        ' DBObjectCollection, which may be empty. A DBNull there fails the cast,
                        ' and the row is skipped with the result set to False. getFdoStructure
                        ' with AddOOCFields creates both columns.
                        For Each FdoDataRow As DataRow In Table.Rows
                            FdoGeom = Nothing
                            ' A wrong entity type fails its CType. The failure is reported, the
                            ' result becomes False and this row is skipped, while the remaining
                            ' rows are still converted.
                            Try
                                Select Case FdoShapeGeomCode
                                    Case 1 '===================================
                                        Dim CurPoint As Autodesk.AutoCAD.DatabaseServices.DBPoint
                                        CurPoint = CType(FdoDataRow.Item("DBEnt"), Autodesk.AutoCAD.DatabaseServices.DBPoint)
                                        FdoGeom = convertAcadPoint_to_FdoGeom(CurPoint)
                                    Case 2 '===================================
                                        Dim CurPoly As Autodesk.AutoCAD.DatabaseServices.Polyline
                                        CurPoly = CType(FdoDataRow.Item("DBEnt"), Autodesk.AutoCAD.DatabaseServices.Polyline)
                                        FdoGeom = convertAcadPLine_to_FdoGeom(CurPoly)
                                    Case 3 '===================================
                                        Dim CurPoly As Autodesk.AutoCAD.DatabaseServices.Polyline
                                        Dim EntColl As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                                        CurPoly = CType(FdoDataRow.Item("DBEnt"), Autodesk.AutoCAD.DatabaseServices.Polyline)
                                        EntColl = CType(FdoDataRow.Item("DBIslandEnts"), Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)
                                        FdoGeom = convertAcadPLine_to_FdoGeom(CurPoly, EntColl)
                                End Select
                            Catch ex As Exception
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Falscher Geometrietyp bei ShapeExport '" & Table.TableName & "'", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex)
                                retVal = False
                            End Try

                            'Dispose jetzt hier....
                            CType(FdoDataRow.Item("DBEnt"), Autodesk.AutoCAD.DatabaseServices.Entity).Dispose()

                            '=========================================================================================================
                            If Not FdoGeom Is Nothing Then
                                'BatchProperties im Punkteshape aktualisieren
                                Dim FDOProperty As New Global.OSGeo.MapGuide.MgPropertyCollection

                                For Each PropDef As Global.OSGeo.MapGuide.MgPropertyDefinition In FdoPropertyDefs
                                    ' Each geometric property of the class receives the same
                                    ' AGF-encoded geometry.
                                    If PropDef.PropertyType = Global.OSGeo.MapGuide.MgFeaturePropertyType.GeometricProperty Then
                                        Dim FdoRW As New Global.OSGeo.MapGuide.MgAgfReaderWriter
                                        Dim GeomBinReader As Global.OSGeo.MapGuide.MgByteReader = FdoRW.Write(FdoGeom)
                                        FDOProperty.Add(New Global.OSGeo.MapGuide.MgGeometryProperty(PropDef.Name, GeomBinReader))
                                    Else
                                        Dim DataPropDef As Global.OSGeo.MapGuide.MgDataPropertyDefinition = CType(PropDef, Global.OSGeo.MapGuide.MgDataPropertyDefinition)
                                        ' Read-only properties and DBNull cells are left out of
                                        ' the insert, so the provider supplies their values. Every
                                        ' other property name must exist as a column of Table.
                                        ' DataRow.IsNull throws for an unknown column, and the
                                        ' outer Catch then ends the whole export before any
                                        ' insert.
                                        If Not DataPropDef.ReadOnly AndAlso Not FdoDataRow.IsNull(DataPropDef.Name) Then
                                            ' Every value goes through ToString and is parsed
                                            ' again for its property type under the current
                                            ' culture. A cell that does not parse, such as text in
                                            ' an Int32 property, throws. The outer Catch then ends
                                            ' the whole export, as above.
                                            Dim FdoPropertyStr As String = FdoDataRow.Item(DataPropDef.Name).ToString
                                            ' 20070629...
                                            Select Case DataPropDef.DataType
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Boolean
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgBooleanProperty(DataPropDef.Name, Boolean.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Byte
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgByteProperty(DataPropDef.Name, Byte.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.DateTime
                                                    Dim fdt As DateTime = DateTime.Parse(FdoPropertyStr)
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgDateTimeProperty(DataPropDef.Name, New Global.OSGeo.MapGuide.MgDateTime(CShort(fdt.Year), CShort(fdt.Month), CShort(fdt.Day), CShort(fdt.Hour), CShort(fdt.Minute), CShort(fdt.Second), fdt.Millisecond)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Single
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgSingleProperty(DataPropDef.Name, Single.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Double
                                                    ' Commas become periods before parsing, so "12,5" is
                                                    ' read as 12.5 whatever the culture's decimal
                                                    ' separator.
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgDoubleProperty(DataPropDef.Name, Double.Parse(FdoPropertyStr.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)))
                                                    '20080416 Strings sind länger, resp. MgDoubleProperty .....
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Int16
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgInt16Property(DataPropDef.Name, Int16.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Int32
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgInt32Property(DataPropDef.Name, Int32.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.Int64
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgInt64Property(DataPropDef.Name, Int64.Parse(FdoPropertyStr)))
                                                Case Global.OSGeo.MapGuide.MgPropertyType.String
                                                    FDOProperty.Add(New Global.OSGeo.MapGuide.MgStringProperty(DataPropDef.Name, FdoPropertyStr))
                                                ' Properties of any other type, such as Blob or
                                                ' Clob, are left out of the insert.
                                                Case Else
                                                    If DataPropDef.Nullable Then Debug.Print("")
                                            End Select
                                        End If
                                    End If
                                Next
                                ' A converted row always carries at least its geometry property.
                                ' Rows whose geometry failed never reach this point and are not
                                ' inserted.
                                If FDOProperty.Count > 0 Then FDOProperties.Add(FDOProperty)
                            Else
                                Debug.Print("")
                            End If 'Not FdoGeom Is Nothing Then
                        Next

                        'Export...
                        If Not FDOProperties Is Nothing AndAlso FDOProperties.Count > 0 Then
                            ' All rows go into one insert command, so the layer receives them in a
                            ' single UpdateFeatures call.
                            Dim InsertCommand As New Global.OSGeo.MapGuide.MgInsertFeatures(FdoFeatureClassName, FDOProperties)
                            Dim FDOCommand As New Global.OSGeo.MapGuide.MgFeatureCommandCollection
                            FDOCommand.Add(InsertCommand)
                            Try
                                ' UpdateFeatures applies the insert to the layer, then
                                ' SaveFeatureChanges writes the changes to the shapefile, and
                                ' ForceRefresh redraws it. The cast fails for a layer that is not
                                ' an AcMapLayer; that failure is caught and reported.
                                Dim updatedCount As Global.OSGeo.MapGuide.MgPropertyCollection = FdoLayer.UpdateFeatures(FDOCommand)
                                Dim options As New Global.OSGeo.MapGuide.MgFeatureQueryOptions
                                CType(FdoLayer, AcMapLayer).SaveFeatureChanges(options)
                                FdoLayer.ForceRefresh()
                            Catch ex As Exception
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Export nach FDO", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex)
                                retVal = False
                            End Try
                            ' 20080425 ...
                            FdoLayer.Dispose()
                        End If
                    Else
                        Debug.Print("")
                    End If
                Else
                    Debug.Print("")
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Export nach FDO", "TORTERIO.TORTERIOFdoConn.writeEntsToFDO", ex)
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Gibt die Attributliste des Layers FdoLayer als MgPropertyDefinitionCollection zurück
    ''' </summary>
    Friend Function getPropertyDefs(ByRef FdoLayer As Global.OSGeo.MapGuide.MgLayerBase) As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection
        Dim retVal As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection = Nothing

        ' A Nothing layer gives Nothing. Errors from GetClassDefinition are not caught here.
        If Not FdoLayer Is Nothing Then
            Dim ClassDefinition As Global.OSGeo.MapGuide.MgClassDefinition = FdoLayer.GetClassDefinition()
            retVal = ClassDefinition.GetProperties()
        End If

        Return retVal
    End Function

    ' 20080427.01 ... Textfeld sind derzeit leer !
    ''' <summary>
    ''' Gibt die Struktur des Shapes &lt;ShpName&gt; als DataTable zurück.
    ''' </summary>
    ''' <param name="AcadDoc">Aktuelles Zeichnungsfenster (ActiveDocument)</param>
    ''' <param name="ShpName">Name des Shapes, der untersucht werden soll</param>
    ''' <param name="AddOOCFields">Gibt an, ob OOC-Standardfelder zusätzlich hinzugefügt werden sollen</param>
    Public Function getFdoStructure(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ShpName As String, Optional ByVal AddOOCFields As Boolean = False) As DataTable
        Dim retVal As DataTable = Nothing
        Dim FdoLayer As Global.OSGeo.MapGuide.MgLayerBase

        Try
            FdoLayer = getShpLayer(ShpName)
            If Not FdoLayer Is Nothing Then
                Dim propDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection = getPropertyDefs(FdoLayer)
                If Not propDefs Is Nothing Then
                    Try
                        ' The table takes ShpName as its name, so writeEntsToFDO can find the
                        ' layer again through Table.TableName.
                        retVal = New DataTable(ShpName)
                        For Each elem As Global.OSGeo.MapGuide.MgPropertyDefinition In propDefs
                            ' Geometry properties get no column; the geometry travels as the
                            ' entity in DBEnt instead.
                            If elem.PropertyType = Global.OSGeo.MapGuide.MgFeaturePropertyType.GeometricProperty Then
                            Else
                                Dim NewCol As New DataColumn
                                NewCol.ColumnName = elem.Name

                                ' Types with no Case keep the DataColumn default type, String.
                                Select Case CType(elem, Global.OSGeo.MapGuide.MgDataPropertyDefinition).DataType
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Null
                                        NewCol.DataType = GetType(Object)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Boolean
                                        NewCol.DataType = GetType(Boolean)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Byte
                                        NewCol.DataType = GetType(Byte)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.DateTime
                                        NewCol.DataType = GetType(DateTime)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Single
                                        NewCol.DataType = GetType(Single)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Double
                                        NewCol.DataType = GetType(Double)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Int16
                                        NewCol.DataType = GetType(Int16)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Int32
                                        NewCol.DataType = GetType(Int32)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Int64
                                        NewCol.DataType = GetType(Int64)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.String
                                        NewCol.DataType = GetType(String)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Blob
                                        NewCol.DataType = GetType(Object)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Clob
                                        NewCol.DataType = GetType(Object)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Feature
                                        NewCol.DataType = GetType(Object)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Geometry
                                        NewCol.DataType = GetType(Object)
                                    Case Global.OSGeo.MapGuide.MgPropertyType.Raster
                                        NewCol.DataType = GetType(Object)
                                End Select
                                retVal.Columns.Add(NewCol)
                            End If
                        Next

                        ' These columns are not layer properties. writeEntsToFDO reads DBEnt and
                        ' DBIslandEnts, and it ignores any column that does not match a layer
                        ' property name.
                        If AddOOCFields Then
                            'ExternalID-Spalte in Tabelle einfügen: 
                            Dim idNewCol As New DataColumn("OOCExternalID", GetType(Long))
                            retVal.Columns.Add(idNewCol)
                            'Image-Funktionsspalte ==> FuncID in Tabelle einfügen: 
                            Dim funcidNewCol As New DataColumn("OOCDrawFuncID", GetType(Long))
                            retVal.Columns.Add(funcidNewCol)

                            Dim ents As New DataColumn("DBEnt", GetType(Autodesk.AutoCAD.DatabaseServices.Entity))
                            retVal.Columns.Add(ents)
                            Dim islands As New DataColumn("DBIslandEnts", GetType(Autodesk.AutoCAD.DatabaseServices.DBObjectCollection))
                            retVal.Columns.Add(islands)

                            Dim annoPointX As New DataColumn("AnnoPosX", GetType(Double))
                            retVal.Columns.Add(annoPointX)
                            Dim annoPointY As New DataColumn("AnnoPosY", GetType(Double))
                            retVal.Columns.Add(annoPointY)
                            Dim annoRotRad As New DataColumn("AnnoRotRad", GetType(Double))
                            retVal.Columns.Add(annoRotRad)
                        End If
                    Catch ex As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex)
                    End Try
                End If
            Else
                ' A layer that is not found is reported and the function returns Nothing.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Shapefile '" & ShpName & "' nicht zugreifbar", "TORTERIO.TORTERIOFdoConn.getFdoStructure", Nothing, CType(160, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes))
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Zugriff aus Shape", "TORTERIO.TORTERIOFdoConn.getFdoStructure", ex)
        End Try

        Return retVal
    End Function

    '==========================================================================================================
    ' ######## Routinenblock für AutoCAD==>FDO-Konversion

    ''' <summary>
    ''' Konvertierung eines AutoCAD-Punktes nach FDO-Geometrie (MgGeometry)...
    ''' </summary>
    Private Function convertAcadPoint_to_FdoGeom(ByRef AcadPnt As Autodesk.AutoCAD.DatabaseServices.DBPoint) As Global.OSGeo.MapGuide.MgGeometry
        Dim retVal As Global.OSGeo.MapGuide.MgGeometry = Nothing

        Try
            Dim myFactory As New Global.OSGeo.MapGuide.MgGeometryFactory()
            ' Only X and Y are written; the point's Z value is dropped.
            Dim myCoordinateXY As Global.OSGeo.MapGuide.MgCoordinate = myFactory.CreateCoordinateXY(AcadPnt.Position.X, AcadPnt.Position.Y)

            'create a point
            retVal = myFactory.CreatePoint(myCoordinateXY)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Punkt==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPoint_to_FdoGeom", ex)
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Konvertierung einer AutoCAD-Polylinie nach MgGeometry für einen Linienlayer: Dabei MUSS der Typ entweder 
    ''' <list type="bullet">
    ''' <item>LineString, wenn die Polylinie NICHT geschlossen ist, sondern 2 verschiedene Endpunkte aufweist oder </item>
    ''' <item>geschlossener LineString, wenn die Polylinie geschlossen ist </item>
    ''' </list>
    ''' sein!
    ''' </summary>
    ''' <param name="AcadPLine">In &lt;AcadSym&gt; gespeicherte AutoCAD-Polylinie, die konvertiert werden soll</param>
    ''' <returns>Pointer auf FDO-LineString</returns>
    Private Function convertAcadPLine_to_FdoGeom(ByRef AcadPLine As Autodesk.AutoCAD.DatabaseServices.Polyline) As Global.OSGeo.MapGuide.MgGeometry
        ' 20070323 Aus Entity-Routine...

        'In dieser Routine wird eine Autodesk.AutoCAD.DatabaseServices.Polyline nach FdoGeometry konvertiert.
        Dim retVal As Global.OSGeo.MapGuide.MgGeometry = Nothing

        Try
            Dim GeomFactory As New Global.OSGeo.MapGuide.MgGeometryFactory

            Dim Koorlist As Global.OSGeo.MapGuide.MgCoordinateCollection = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, AcadPLine)
            ' A line layer takes line strings only: a closed polyline repeats its first vertex and
            ' gives a closed line string. Vertex order stays as drawn, because no orientation is
            ' requested.
            retVal = GeomFactory.CreateLineString(Koorlist)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Polylinie==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPLine_to_FdoGeom", ex)
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ' 20080407.01 ... Insel auch einlesen...
    ''' <summary>
    ''' Konvertierung einer AutoCad-DBPolyline nach MgGeometry: Dabei MUSS der Typ Polygon sein!
    ''' </summary>
    ''' <param name="AcadPLine">In &lt;AcadSym&gt; gespeicherte AutoCAD-Polylinie, die konvertiert werden soll</param>
    ''' <returns>Pointer auf FDO-Polygon</returns>
    Private Function convertAcadPLine_to_FdoGeom(ByRef AcadPLine As Autodesk.AutoCAD.DatabaseServices.Polyline, ByRef Islands As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection) As Global.OSGeo.MapGuide.MgGeometry
        ' 20070323 Aus Entity-Routine...

        'In dieser Routine wird eine Autodesk.AutoCAD.DatabaseServices.Polyline nach FdoGeometry konvertiert.
        Dim retVal As Global.OSGeo.MapGuide.MgGeometry = Nothing

        Try
            Dim GeomFactory As New Global.OSGeo.MapGuide.MgGeometryFactory
            Dim Polygone_Aussenring As Global.OSGeo.MapGuide.MgLinearRing = Nothing
            Dim Polygone_Innenring As New Global.OSGeo.MapGuide.MgLinearRingCollection

            ' The outer ring is requested clockwise and each island counterclockwise, whatever
            ' direction they were drawn in. The boundary's Closed flag still decides whether the
            ' closing vertex is appended.
            Dim Koorlist As Global.OSGeo.MapGuide.MgCoordinateCollection = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, AcadPLine, 1)
            Polygone_Aussenring = GeomFactory.CreateLinearRing(Koorlist)

            ' Without islands, the polygon is created with an empty interior ring collection.
            If Not Islands Is Nothing AndAlso Islands.Count > 0 Then
                ' Every item in Islands must be a Polyline. Any other entity fails the loop cast,
                ' and the whole polygon becomes Nothing.
                For Each tmpPLine As Autodesk.AutoCAD.DatabaseServices.Polyline In Islands
                    Dim Koorlist1 As Global.OSGeo.MapGuide.MgCoordinateCollection = convertAcadPoly_to_FdoGeomVertizes(GeomFactory, tmpPLine, -1)
                    Polygone_Innenring.Add(GeomFactory.CreateLinearRing(Koorlist1))
                Next
            End If

            retVal = GeomFactory.CreatePolygon(Polygone_Aussenring, Polygone_Innenring)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung Polylinien/Flächen==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadPLine_to_FdoGeom", ex)
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Wandelt einen MPolygon von AutoCAD nach FdoGeometry
    ''' </summary>
    ''' <param name="AcadMPoly">zu konvertierendes Objekt</param>
    ''' <returns>konvertiertes FdoGeometry-Objekt</returns>
    Private Function convertAcadMPoly_to_FdoGeom(ByRef AcadMPoly As Autodesk.AutoCAD.DatabaseServices.MPolygon) As Global.OSGeo.MapGuide.MgGeometry
        Dim retVal As Global.OSGeo.MapGuide.MgGeometry = Nothing

        Try
            Dim GeomFactory As New Global.OSGeo.MapGuide.MgGeometryFactory
            Dim Polygone_Aussenring As Global.OSGeo.MapGuide.MgLinearRing = Nothing
            Dim Polygone_Innenring As New Global.OSGeo.MapGuide.MgLinearRingCollection

            '#################################################################################
            'Konvertierung MPolygon => FDO-Geometry:
            For i As Integer = 0 To AcadMPoly.NumMPolygonLoops - 1
                Dim MPolyCoords As New Global.OSGeo.MapGuide.MgCoordinateCollection
                Dim MPolyLoop As Autodesk.AutoCAD.DatabaseServices.MPolygonLoop = AcadMPoly.GetMPolygonLoopAt(i)

                For Each MPLVert As Autodesk.AutoCAD.DatabaseServices.BulgeVertex In MPolyLoop
                    ' Only the vertex of each BulgeVertex is used. Bulges are dropped, so arcs
                    ' become chords.
                    Dim MCVertex As Global.OSGeo.MapGuide.MgCoordinate = GeomFactory.CreateCoordinateXY(MPLVert.Vertex.X, MPLVert.Vertex.Y)
                    MPolyCoords.Add(MCVertex)
                Next

                'Feststellen, ob Loop Innen- oder Aussenring...
                If i = 0 Then
                    'Rasterform des MGPolygons definieren...
                    Polygone_Aussenring = GeomFactory.CreateLinearRing(MPolyCoords)
                Else
                    Polygone_Innenring.Add(GeomFactory.CreateLinearRing(MPolyCoords))
                End If
            Next
            retVal = GeomFactory.CreatePolygon(Polygone_Aussenring, Polygone_Innenring)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Konvertierung MPolygon==>FDO", "TORTERIO.TORTERIOFdoConn.convertAcadMPoly_to_FdoGeom", ex)
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ' 20041112.3 , POlygon wird im Uhrzeigersinn geshaped !
    ' 20070323 ... aus Entity-Routine...
    ' 20090713 CalcClockWise mit Default auf 0
    ''' <summary>
    ''' Konvertiert einen AutoCAD-Linienzug nach einer Liste von Punkten (MgCoordinateCollection)
    ''' </summary>
    ''' <param name="GeomFactory">MgGeometriefactory für alle Operationen des Polygons</param>
    ''' <param name="AcadPLine">Polygon zum Konvertieren nach FDO</param>
    ''' <param name="calcClockWise">
    ''' <list type="bullet">
    ''' <item>0 (Normalfall) = Orientierung ist unerheblich</item>
    ''' <item>1 = Ausgabe soll im Uhrzeigersinn erfolgen (Außenring)</item>
    ''' <item>-1 = Ausgabe soll im Gegenuhrzeigersinn erfolgen (Innenring)</item>
    ''' </list>
    ''' </param>
    ''' <returns>Liste aller Punkte der AutoCAD-Polylinie (im Uhrzeigersinn)</returns>
    Private Function convertAcadPoly_to_FdoGeomVertizes(ByRef GeomFactory As Global.OSGeo.MapGuide.MgGeometryFactory, _
                                                        ByRef AcadPLine As Autodesk.AutoCAD.DatabaseServices.Polyline, _
                                                        Optional ByVal calcClockWise As Integer = 0 _
                                                        ) As Global.OSGeo.MapGuide.MgCoordinateCollection
        Dim KoorListe As New Global.OSGeo.MapGuide.MgCoordinateCollection
        Dim Area As Double = 0.0

        ' The signed area is computed only when an orientation is requested. Its sign alone
        ' decides the vertex order.
        If calcClockWise <> 0 Then
            Area = TORTERIO.TORTERIOAcadConn.MPolygon_TORTERIO.getArea(AcadPLine)
        End If

        ' Forward order is kept for 0, for clockwise when Area is negative, and for
        ' counterclockwise when Area is positive. Every other case takes the reversed branch,
        ' including an Area of exactly 0 with an orientation requested.
        If calcClockWise = 0 OrElse ((calcClockWise > 0 AndAlso Area < 0.0) OrElse (calcClockWise < 0 AndAlso Area > 0.0)) Then
            '####################################################################################
            'Der Vertex 0 ist nicht im Uhrzeigersinn, daher verkehrt erfassen:
            For i As Integer = 0 To AcadPLine.NumberOfVertices - 1
                ' GetPoint2dAt returns vertex positions only. Bulges are ignored, so arc segments
                ' become straight chords, and the elevation is dropped.
                Dim Point As Autodesk.AutoCAD.Geometry.Point2d = AcadPLine.GetPoint2dAt(i)
                KoorListe.Add(GeomFactory.CreateCoordinateXY(Point.X, Point.Y))
            Next
            ' A closed polyline repeats its first vertex so the ring ends where it starts. An open
            ' polyline gets no closing vertex.
            If AcadPLine.Closed Then
                Dim Point As Autodesk.AutoCAD.Geometry.Point2d = AcadPLine.GetPoint2dAt(0)
                KoorListe.Add(GeomFactory.CreateCoordinateXY(Point.X, Point.Y))
            End If
        Else
            '########################################
            'verkehrtherum auslesen...
            For i As Integer = AcadPLine.NumberOfVertices - 1 To 0 Step -1
                Dim Point As Autodesk.AutoCAD.Geometry.Point2d = AcadPLine.GetPoint2dAt(i)
                KoorListe.Add(GeomFactory.CreateCoordinateXY(Point.X, Point.Y))
            Next
            If AcadPLine.Closed Then
                Dim Point As Autodesk.AutoCAD.Geometry.Point2d = AcadPLine.GetPoint2dAt(AcadPLine.NumberOfVertices - 1)
                KoorListe.Add(GeomFactory.CreateCoordinateXY(Point.X, Point.Y))
            End If
        End If

        Return KoorListe
    End Function

    ' 2007123...
    ''' <summary>
    ''' Konvertiert den aktuellen FdoSelSet (Fdo-ObjektListe) zu einer Liste von AutoCAD-Objekten, 
    ''' wobei AutoCAD-Konform wiederum Polylinien oder Polylinien-Cluster auftreten:
    ''' <list type="bullet">
    ''' <item>Kreise werden als Polylinie ausgegeben</item>
    ''' <item>Punkte werden als Punkt(e) ausgegeben</item>
    ''' <item>ursprünglich als Polygon-Elemente werden als Flächen ausgegeben</item>
    ''' </list>
    ''' </summary>
    ''' <param name="FdoSelSet">ursprüngliche FdoAuswahl</param>
    ''' <param name="GeomType">-1 = Unbekannt (innerhalb einer FDOSelection, 0 = Punkte, 1 = Linien, 2 = Flächen</param>
    ''' <returns>&lt;Nothing&gt; bei Fehler</returns>
    ''' <history>
    ''' 20090312.02 erste saubere Implementierung als Übung, Versionierung beginnt
    ''' </history>
    Public Function convertFdoGeomToAcadGeom(ByRef FdoSelSet As Object, ByVal GeomType As Integer, ByVal Tolerance As Double _
                                             ) As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
        Dim retVal As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection = Nothing

        'Konvert...
        Try
            If Not FdoSelSet Is Nothing Then
                Dim FdoSelection As Global.OSGeo.MapGuide.MgSelectionBase = TryCast(FdoSelSet, Global.OSGeo.MapGuide.MgSelectionBase)

                If Not FdoSelection Is Nothing Then
                    'Alle selektierten Layer abarbeiten...
                    For Each MgLayer As Global.OSGeo.MapGuide.MgLayerBase In FdoSelection.GetLayers
                        'Feature-Reader der selektierten Features im Selection-Layer eröffnen
                        Dim FeatReader As Global.OSGeo.MapGuide.MgFeatureReader = FdoSelection.GetSelectedFeatures(MgLayer, MgLayer.FeatureClassName, False)
                        Dim GeomAttributeName As String = MgLayer.GetClassDefinition().DefaultGeometryPropertyName

                        'Geometrie lesen...
                        If String.IsNullOrEmpty(GeomAttributeName) Then
                        Else
                            ' Initialisierung auf denk gleichen F, sonst eine Polyline vergessen...
                            Dim CurrentPolygonPoint As Autodesk.AutoCAD.Geometry.Point2d

                            'Durchlaufen der Elemente und in AutoCAD-AblageContainer geben
                            While FeatReader.ReadNext
                                Dim byteReader As Global.OSGeo.MapGuide.MgByteReader = FeatReader.GetGeometry(GeomAttributeName)
                                Dim agfRW As Global.OSGeo.MapGuide.MgAgfReaderWriter = New Global.OSGeo.MapGuide.MgAgfReaderWriter()
                                Dim geom As Global.OSGeo.MapGuide.MgGeometry = agfRW.Read(byteReader)

                                'Geometry je nach Typ convertieren und eintragen...
                                If Not geom Is Nothing Then
                                    'Fläche(n) eintragen...
                                    If retVal Is Nothing Then retVal = New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                                    ' GeometryType is compared with the MgGeometryType numbers 1
                                    ' (Point), 2 (LineString) and 3 (Polygon). Multi-geometries
                                    ' and all other types are reported as warnings and skipped.
                                    Select Case geom.GeometryType
                                        Case Global.OSGeo.MapGuide.MgGeometryType.Point
                                            ' GeomType chooses the output. 0 or 1 takes points. 0
                                            ' or 2 takes line strings and takes polygons as closed
                                            ' polylines. 3 takes polygons as MPolygons.
                                            If GeomType = 0 OrElse GeomType = 1 Then
                                                Dim mgP As Global.OSGeo.MapGuide.MgCoordinate = CType(geom, Global.OSGeo.MapGuide.MgPoint).Coordinate

                                                ' A 2D coordinate gives Z = 0; any other coordinate
                                                ' type supplies its own Z.
                                                If mgP.GetType().Equals(GetType(Global.OSGeo.MapGuide.MgCoordinateXY)) Then
                                                    retVal.Add(New Autodesk.AutoCAD.DatabaseServices.DBPoint(New Autodesk.AutoCAD.Geometry.Point3d(mgP.X, mgP.Y, 0.0)))
                                                Else
                                                    retVal.Add(New Autodesk.AutoCAD.DatabaseServices.DBPoint(New Autodesk.AutoCAD.Geometry.Point3d(mgP.X, mgP.Y, mgP.Z)))
                                                End If
                                            End If

                                        Case Global.OSGeo.MapGuide.MgGeometryType.LineString
                                            If GeomType = 0 OrElse GeomType = 2 Then
                                                Dim AcadPLine As New Autodesk.AutoCAD.DatabaseServices.Polyline

                                                Dim linString As Global.OSGeo.MapGuide.MgCoordinateIterator = CType(geom, Global.OSGeo.MapGuide.MgLineString).GetCoordinates()
                                                While linString.MoveNext()
                                                    Dim curPoint As Global.OSGeo.MapGuide.MgCoordinate = linString.GetCurrent
                                                    Dim acadP As New Autodesk.AutoCAD.Geometry.Point2d(curPoint.X, curPoint.Y)
                                                    AcadPLine.AddVertexAt(AcadPLine.NumberOfVertices, acadP, 0.0, 0.0, 0.0)
                                                End While
                                                ' Line strings with fewer than two vertices are not
                                                ' returned.
                                                If Not AcadPLine Is Nothing AndAlso AcadPLine.NumberOfVertices > 1 Then
                                                    retVal.Add(AcadPLine)
                                                End If
                                            End If

                                        Case Global.OSGeo.MapGuide.MgGeometryType.Polygon
                                            ' Only GeomType 3 builds MPolygons, because GeomType 0
                                            ' has already taken the polyline branch above.
                                            If GeomType = 0 OrElse GeomType = 2 Then
                                                Dim AcadPLine As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing

                                                ' The splitting below reads exterior and interior
                                                ' rings as one coordinate stream. A ring ends when a
                                                ' coordinate equals its first point, and the next
                                                ' coordinate starts a new closed polyline. Example:
                                                ' the ring (0,0),(4,0),(4,4),(0,4),(0,0) gives one
                                                ' closed polyline with four vertices, because the
                                                ' repeated end point is not added.
                                                Dim linString As Global.OSGeo.MapGuide.MgCoordinateIterator = CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetCoordinates()
                                                While linString.MoveNext()
                                                    Dim curPoint As Global.OSGeo.MapGuide.MgCoordinate = linString.GetCurrent
                                                    Dim acadP As New Autodesk.AutoCAD.Geometry.Point2d(curPoint.X, curPoint.Y)
                                                    If Not AcadPLine Is Nothing AndAlso acadP = CurrentPolygonPoint Then
                                                        If Not AcadPLine Is Nothing AndAlso AcadPLine.NumberOfVertices > 1 Then
                                                            retVal.Add(AcadPLine)
                                                        End If
                                                        AcadPLine = Nothing
                                                    Else
                                                        If AcadPLine Is Nothing Then
                                                            AcadPLine = New Autodesk.AutoCAD.DatabaseServices.Polyline
                                                            AcadPLine.Closed = True
                                                            CurrentPolygonPoint = acadP
                                                        End If
                                                        AcadPLine.AddVertexAt(AcadPLine.NumberOfVertices, acadP, 0.0, 0.0, 0.0)
                                                    End If
                                                End While
                                                If Not AcadPLine Is Nothing AndAlso AcadPLine.NumberOfVertices > 1 Then
                                                    retVal.Add(AcadPLine)
                                                End If
                                            ElseIf GeomType = 3 Then
                                                Dim ExcludeCrossing As Boolean = False
                                                Dim AddPolygon As Autodesk.AutoCAD.DatabaseServices.MPolygon = Nothing
                                                Dim enumer As Global.OSGeo.MapGuide.MgCoordinateIterator = CType(geom, Global.OSGeo.MapGuide.MgPolygon).ExteriorRing.Coordinates
                                                ' If no outline polyline comes back, this polygon is
                                                ' skipped without a message.
                                                Dim AddPline As Autodesk.AutoCAD.DatabaseServices.Polyline2d = TORTERIOFdoConn.createPolyFromFdo(enumer, True)

                                                '22.03.2011 --> Bulge in Polylinie enthalten.

                                                If Not AddPline Is Nothing Then
                                                    AddPolygon = New Autodesk.AutoCAD.DatabaseServices.MPolygon
                                                    ' ExcludeCrossing stays False for every loop, the interior
                                                    ' rings included. Tolerance is passed unchanged to
                                                    ' each append.
                                                    AddPolygon.AppendLoopFromBoundary(AddPline, ExcludeCrossing, Tolerance)
                                                    AddPline.Dispose()

                                                    'Analog innenliegende Bögen generieren....
                                                    If CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRingCount > 0 Then
                                                        For aug As Integer = 0 To CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRingCount - 1
                                                            Dim Island As Autodesk.AutoCAD.DatabaseServices.Polyline2d = Nothing

                                                            Try
                                                                enumer = CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRing(aug).Coordinates
                                                                Island = TORTERIOFdoConn.createPolyFromFdo(enumer, True)
                                                                AddPolygon.AppendLoopFromBoundary(Island, ExcludeCrossing, Tolerance)
                                                            Catch ex As Exception
                                                                ' A failing island is reported as a warning, the
                                                                ' remaining islands are still appended, and the
                                                                ' MPolygon is returned without it.
                                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating IsLand in MPolygon", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                            Finally
                                                                If Not Island Is Nothing Then Island.Dispose()
                                                            End Try
                                                        Next
                                                    End If

                                                    If Not AddPolygon Is Nothing Then
                                                        retVal.Add(AddPolygon)
                                                    End If
                                                Else
                                                End If
                                            End If
                                        Case Else
                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Non supported FDO-Geometrytype: '" & geom.GeometryType.ToString & "'", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                    End Select
                                End If
                            End While
                        End If
                        FeatReader.Close()
                    Next
                    'Selection-Liste (FDO) ==> AutoCAD-Objekte, Liste erstellen...
                Else
                End If
            Else
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.convertFdoGeomToAcadGeom", ex)

            ' On any error, every object collected so far is disposed together with the
            ' collection. Callers therefore get either the full result or Nothing.
            If Not retVal Is Nothing Then
                For Each ConvObj As Autodesk.AutoCAD.DatabaseServices.DBObject In retVal
                    ConvObj.Dispose()
                Next
                retVal.Dispose()
                retVal = Nothing
            End If
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Konvertiert ein FDO-Geometrie-Polygon in ein AutoCAD-Polylinie
    ''' </summary>
    ''' <param name="FdoSelSet">das nach AutoCAD zu konvertierende Polygon-Objekt</param>
    ''' <returns>AutoCAD-äquivalente Objektstruktur</returns>
    Public Function convertFdoPolygonToAcadPolylines(ByRef FdoSelSet As Object, ByVal Tolerance As Double _
                                                     ) As Collection
        ' 20040430 ...aufgepeppt, mit STD-Polygon+Outline-ConsoleInfo
        ' 20091227... MultiPolygon-Support

        'Die Liste kann nur Polylinien(2-dim Entities) halten, constant
        Dim retVal As New Collection
        Dim LayerDb As New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
        Dim IslandDb As New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
        ' The result always holds two items in this order, even when nothing converts: item 1
        ' holds the outline polylines and item 2 the island polylines. An island is not linked to
        ' its outline; only the order of the two lists relates them.
        retVal.Add(LayerDb)
        retVal.Add(IslandDb)

        '#############################################################
        'Konvert...
        Try
            If Not FdoSelSet Is Nothing Then
                Dim FdoSelection As Global.OSGeo.MapGuide.MgSelectionBase = TryCast(FdoSelSet, Global.OSGeo.MapGuide.MgSelectionBase)

                If Not FdoSelection Is Nothing Then
                    'Alle selektierten Layer abarbeiten...
                    For Each MgLayer As Global.OSGeo.MapGuide.MgLayerBase In FdoSelection.GetLayers
                        'Feature-Reader der selektierten Features im Selection-Layer eröffnen
                        Dim FeatReader As Global.OSGeo.MapGuide.MgFeatureReader = FdoSelection.GetSelectedFeatures(MgLayer, MgLayer.FeatureClassName, False)
                        Dim GeomAttributeName As String = MgLayer.GetClassDefinition().DefaultGeometryPropertyName

                        'Geometrie lesen...
                        If String.IsNullOrEmpty(GeomAttributeName) Then
                        Else
                            'Durchlaufen der Elemente und in AutoCAD-AblageContainer geben
                            While FeatReader.ReadNext
                                Dim byteReader As Global.OSGeo.MapGuide.MgByteReader = FeatReader.GetGeometry(GeomAttributeName)
                                Dim agfRW As Global.OSGeo.MapGuide.MgAgfReaderWriter = New Global.OSGeo.MapGuide.MgAgfReaderWriter()
                                Dim geom As Global.OSGeo.MapGuide.MgGeometry = agfRW.Read(byteReader)

                                If Not geom Is Nothing Then
                                    Dim IsIsland As Boolean = False

                                    Select Case geom.GeometryType
                                        ' Points and line strings are skipped without a message;
                                        ' only polygons and multipolygons are converted.
                                        Case Global.OSGeo.MapGuide.MgGeometryType.Point
                                        Case Global.OSGeo.MapGuide.MgGeometryType.LineString
                                        Case Global.OSGeo.MapGuide.MgGeometryType.Polygon
                                            Dim AddPolygon As Autodesk.AutoCAD.DatabaseServices.Polyline2d = Nothing
                                            Dim enumer As Global.OSGeo.MapGuide.MgCoordinateIterator = CType(geom, Global.OSGeo.MapGuide.MgPolygon).ExteriorRing.Coordinates

                                            '22.03.2011 --> Bulge in Polylinie enthalten.
                                            AddPolygon = TORTERIOFdoConn.createPolyFromFdo(enumer, True)

                                            If Not AddPolygon Is Nothing Then
                                                LayerDb.Add(AddPolygon)

                                                'Analog innenliegende Bögen generieren....
                                                If CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRingCount > 0 Then
                                                    For i As Integer = 0 To CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRingCount - 1
                                                        Dim Island As Autodesk.AutoCAD.DatabaseServices.Polyline2d = Nothing

                                                        Try
                                                            enumer = CType(geom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRing(i).Coordinates
                                                            Island = TORTERIOFdoConn.createPolyFromFdo(enumer, True)

                                                            If Not Island Is Nothing Then
                                                                IslandDb.Add(Island)
                                                            Else
                                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                            End If
                                                        Catch ex As Exception
                                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly (2)", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                        Finally
                                                        End Try
                                                    Next
                                                End If
                                            Else
                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Outline-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                            End If
                                        Case Global.OSGeo.MapGuide.MgGeometryType.MultiPolygon
                                            Dim MPolyg As Global.OSGeo.MapGuide.MgMultiPolygon = CType(geom, Global.OSGeo.MapGuide.MgMultiPolygon)

                                            ' Each part of a multipolygon adds its own outline and
                                            ' islands, so LayerDb can hold more outlines than
                                            ' there are features.
                                            For i As Integer = 0 To MPolyg.Count - 1
                                                Dim AddPolygon As Autodesk.AutoCAD.DatabaseServices.Polyline2d = Nothing
                                                Dim enumer As Global.OSGeo.MapGuide.MgCoordinateIterator = MPolyg.GetPolygon(i).ExteriorRing.Coordinates

                                                '22.03.2011 --> Bulge in Polylinie enthalten.
                                                AddPolygon = TORTERIOFdoConn.createPolyFromFdo(enumer, True)

                                                If Not AddPolygon Is Nothing Then
                                                    LayerDb.Add(AddPolygon)

                                                    'Analog innenliegende Bögen generieren....
                                                    If MPolyg.GetPolygon(i).GetInteriorRingCount > 0 Then
                                                        For j As Integer = 0 To MPolyg.GetPolygon(i).GetInteriorRingCount - 1
                                                            Dim Island As Autodesk.AutoCAD.DatabaseServices.Polyline2d = Nothing

                                                            Try
                                                                enumer = MPolyg.GetPolygon(i).GetInteriorRing(j).Coordinates
                                                                Island = TORTERIOFdoConn.createPolyFromFdo(enumer, True)

                                                                If Not Island Is Nothing Then
                                                                    IslandDb.Add(Island)
                                                                Else
                                                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                                End If
                                                            Catch ex As Exception
                                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Island-Poly (2)", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                            Finally
                                                            End Try
                                                        Next
                                                    End If
                                                Else
                                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating Outline-Poly", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                                End If
                                            Next
                                        Case Else
                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Non supported FDO-Geometrytype: '" & geom.GeometryType.ToString & "'", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                    End Select
                                End If
                            End While
                        End If
                        FeatReader.Close()
                    Next
                Else
                End If
            Else
            End If
        Catch ex As Exception
            ' Unlike convertFdoGeomToAcadGeom, an error here keeps everything converted so far in
            ' both lists.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.convertFdoPolygonToAcadPolylines", ex)
        End Try

        Return retVal
    End Function

    ' 20070410.01 ... Abfrage, ob SingleEnt
    ''' <summary>
    ''' Gibt eine Selektionsliste von Fdo zurück, die den AutoCAD-Selektionskriterien entspricht (oder &lt;Nothing&gt;)...
    ''' </summary>
    ''' <param name="AcadDocED">Schnittstelle zur Kommunikation mit der AutoCAD-Laufzeit (Dokumenten-Teil)...</param>
    ''' <param name="MsgStr">Eingabehilfe für Selektionsaufforderung</param>
    ''' <param name="SingleEntOnly">Einzelnes dBObjekt / Selektionsset</param>
    Public Function getFdoSelection(ByRef AcadDocED As Autodesk.AutoCAD.EditorInput.Editor, ByVal MsgStr As String, ByVal SingleEntOnly As Boolean) As Object
        ' The result is an MgSelectionBase typed as Object, in the form that
        ' convertFdoGeomToAcadGeom and convertFdoPolygonToAcadPolylines take as FdoSelSet.
        Dim retVal As Object = Nothing

        Try
            Dim SelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = Nothing
            ' A single pick is wrapped in a one-item selection set, so both prompt paths continue
            ' the same way.
            If SingleEntOnly Then
                Dim Result As Autodesk.AutoCAD.EditorInput.PromptEntityResult = AcadDocED.GetEntity(MsgStr)
                If Result.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                    SelSet = Autodesk.AutoCAD.EditorInput.SelectionSet.FromObjectIds(New Autodesk.AutoCAD.DatabaseServices.ObjectId() {Result.ObjectId})
                End If
            Else
                Dim Options As New Autodesk.AutoCAD.EditorInput.PromptSelectionOptions
                Options.MessageForAdding = MsgStr
                Dim Result As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = AcadDocED.GetSelection(Options)
                If Result.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then SelSet = Result.Value
            End If

            ' A cancelled prompt or an empty selection returns Nothing.
            If Not SelSet Is Nothing AndAlso SelSet.GetObjectIds.Length > 0 Then
                Dim AcadAppVersion As Double = TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionDouble
                Dim selectable As Global.OSGeo.MapGuide.MgSelectionBase = Nothing

                ' AutoCAD release 19.x goes through GetFeatures with an ObjectIdCollection, and
                ' every other release uses GetSelection with the selection set. The ElseIf
                ' condition covers exactly the remaining versions.
                If AcadAppVersion >= 19 AndAlso AcadAppVersion < 20 Then
                    Dim QueryOids As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection()
                    'Autodesk.Gis.map.parallelversioning
                    For Each id In SelSet.GetObjectIds()
                        QueryOids.Add(id)
                    Next

                    selectable = AcMapFeatureEntityService.GetFeatures(QueryOids)
                ElseIf AcadAppVersion >= 20 OrElse AcadAppVersion < 19 Then
                    selectable = AcMapFeatureEntityService.GetSelection(SelSet)
                End If

                If Not selectable Is Nothing Then
                    retVal = selectable
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown error selecting FDO-Objects", "TORTERIO.TORTERIOFdoConn.getFdoSelection", ex, CType(160, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes))
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Registers SHPFileName as a shapefile feature source, then builds a solid-fill area style
    ''' layer for each feature class and adds it to the current map.
    ''' </summary>
    Public Sub LoadShp()
        Try
            'start with a FeatureSource (a resource)...
            Dim fs As New OSGeo.MapGuide.Schema.FeatureSource.FeatureSourceType

            'Represents the type of feature source.
            fs.Provider = "OSGeo.SHP.3.0"

            'Represents the contents of a Shapefile as uploaded by the user. 
            'Used when storing a Shapefile in the library.
            Dim SHPParameter As New OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType
            SHPParameter.Name = "DefaultFileLocation"
            SHPParameter.Value = SHPFileName
            fs.Parameter = {SHPParameter}

            ' XmlSerializer writing into a StringWriter yields a UTF-16 string. Its bytes are
            ' converted to UTF-8 before going into the byte source, so the XML declaration, which
            ' would name UTF-16, is left out.
            Dim fsw As New System.IO.StringWriter()
            Dim serializer As New System.Xml.Serialization.XmlSerializer(fs.GetType())
            serializer.Serialize(System.Xml.XmlWriter.Create(fsw, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), fs)
            Dim fsXml As String = fsw.ToString
            Debug.Print("")

            'write the FeatureSource to Library://FLWI.FeatureSource
            Dim fsId As New Global.OSGeo.MapGuide.MgResourceIdentifier("Library://FLWI.FeatureSource")
            Dim fsBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(fsXml)
            Dim bytes As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, fsBytes)
            Dim mgBytes As New Global.OSGeo.MapGuide.MgByteSource(bytes, bytes.Length)

            'Save the FeatureSource to repository
            Dim resSvc As Global.OSGeo.MapGuide.MgResourceService = TryCast(AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.ResourceService), Global.OSGeo.MapGuide.MgResourceService)
            ' SetResource creates the feature source at this id or replaces the one already stored
            ' there.
            resSvc.SetResource(fsId, mgBytes.GetReader, Nothing)
            Debug.Print("")

            Dim fsvc As Global.OSGeo.MapGuide.MgFeatureService = TryCast(AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.FeatureService), Global.OSGeo.MapGuide.MgFeatureService)
            Dim AcMap As AcMapMap = AcMapMap.GetCurrentMap()
            Dim LayDefList As New List(Of Global.OSGeo.MapGuide.MgLayerBase)


            Dim Schemas As Global.OSGeo.MapGuide.MgStringCollection = fsvc.GetSchemas(fsId)
            Debug.Print("")
            For SchNo As Integer = 0 To Schemas.GetCount - 1
                Dim Schema As String = Schemas.GetItem(SchNo)
                Dim SchemaClasses As Global.OSGeo.MapGuide.MgStringCollection = fsvc.GetClasses(fsId, Schema)

                Dim FeatureName As String = ""
                If SchemaClasses.GetCount > 1 Then
                End If

                For ClassNo As Integer = 0 To SchemaClasses.GetCount - 1
                    ' Example: schema 0 and class 2 give "FLWI_000_002".
                    Dim NewLayerName As String = "FLWI_" & Format(SchNo, "000") & "_" & Format(ClassNo, "000")
                    'add a new LayerDefinition to the FeatureSource.
                    '... for each feature class in the SHP file create a polygon style
                    Dim ldfid As String = fsId.ToString.Replace(".FeatureSource", ".LayerDefinition")
                    Dim resId As New Global.OSGeo.MapGuide.MgResourceIdentifier(ldfid)
                    Dim ClassDef As Global.OSGeo.MapGuide.MgClassDefinition = fsvc.GetClassDefinition(fsId, Schema, SchemaClasses.GetItem(ClassNo))
                    '20110116 Property hat sich geändert...
                    Dim GeomApropName As String = ClassDef.DefaultGeometryPropertyName

                    ' Classes without a default geometry property get no layer.
                    If String.IsNullOrEmpty(GeomApropName) Then
                        Continue For
                    Else
                        Dim props As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection = ClassDef.GetProperties
                        Dim PropDef As Global.OSGeo.MapGuide.MgGeometricPropertyDefinition = props.GetItem(GeomApropName)

                        'Find corresponding FDO-Shape-Type of this new Layer/Class...
                        Dim FdoGeomType As Integer = PropDef.GeometryTypes


                        'define the polygon style for the new LayerDefinition.
                        'FillType.....
                        Dim ForeColor As String = "A0FBAF5A"

                        Dim LayDefFillType As New OSGeo.MapGuide.Schema.LayerDefinition.FillType
                        LayDefFillType.FillPattern = "Solid"
                        LayDefFillType.ForegroundColor = ForeColor
                        LayDefFillType.BackgroundColor = "FF000000"

                        'StrokeType....
                        Dim LayDefStrokeType As New OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
                        LayDefStrokeType.LineStyle = "Solid"
                        LayDefStrokeType.Thickness = "0.0"
                        LayDefStrokeType.Color = "FF000000"
                        LayDefStrokeType.Unit = OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Centimeters

                        Dim BasicFillType As New OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
                        BasicFillType.Fill = LayDefFillType
                        BasicFillType.Stroke = LayDefStrokeType

                        Dim LayDefAreaRule As New OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
                        LayDefAreaRule.LegendLabel = ""
                        LayDefAreaRule.Item = BasicFillType

                        ' Add the areaRule to an AreaTypeStyle
                        Dim LayDefAreaTypeStyle As New OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType()
                        LayDefAreaTypeStyle.AreaRule = {LayDefAreaRule}

                        ' Add the AreaTypeStyle to a VectorScaleRange
                        Dim LayDefVectorScaleRange As New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType()
                        LayDefVectorScaleRange.Items = {LayDefAreaTypeStyle}

                        ' Add the VectorScaleRange to a new VectorLayerDefinition.
                        Dim LayDefVectorLayerDef As New OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType()

                        LayDefVectorLayerDef.VectorScaleRange = New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
                        LayDefVectorLayerDef.VectorScaleRange.SetValue(LayDefVectorScaleRange, 0)

                        LayDefVectorLayerDef.ResourceId = fsId.ToString
                        ' The feature name is qualified as schema:class.
                        LayDefVectorLayerDef.FeatureName = Schema & ":" & SchemaClasses.GetItem(ClassNo)
                        LayDefVectorLayerDef.Geometry = GeomApropName

                        ' Add the VectorLayerDefinitionType to a new LayerDefinition.
                        Dim LayDefinition As New OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition()
                        LayDefinition.Item = LayDefVectorLayerDef
                        LayDefinition.version = "1.2.0"

                        'Serialization/Deserialization and conversion, if necessary
                        Dim ResStream As New System.IO.StringWriter
                        Dim ResSerializer As New System.Xml.Serialization.XmlSerializer(LayDefinition.GetType())
                        ResSerializer.Serialize(System.Xml.XmlWriter.Create(ResStream, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), LayDefinition)
                        Dim ResString As String = ResStream.ToString
                        Dim ResBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(ResString)
                        Dim ResConvBytes As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, ResBytes)
                        Dim ResByteSource As New Global.OSGeo.MapGuide.MgByteSource(ResConvBytes, ResConvBytes.Length)

                        'Save the FeatureSource to repository
                        resSvc.SetResource(resId, ResByteSource.GetReader, Nothing)

                        'Save Feature into Map...
                        Dim Layer As Global.OSGeo.MapGuide.MgLayerBase = AcMapLayer.Create(resId, resSvc)
                        ' Every layer added here gets the constant LayerName.
                        Layer.SetName(LayerName)
                        Layer.Name = LayerName
                        AcMap.GetLayers.Add(Layer)
                        LayDefList.Add(Layer)
                    End If
                Next
            Next
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Laden des Shapes '" & SHPFileName & "'", "TORTERIO.ObleTia.AcadVersionSpecific.LoadShp", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Abfrage, ob die angegebene Ressource in MGServer abgefragt werden kann, wenn Ja, dann OBJECTID der Ressource wird zurückgegeben,
    ''' ansonsten Nothing/NULL
    ''' </summary>
    Private Function CreateFeatureSource(ByVal ResStr As String) As Global.OSGeo.MapGuide.MgResourceIdentifier
        ' Writes the feature source for SHPFileName at ResStr and returns its id. Exceptions are
        ' not caught and reach the caller.
        Dim resSvc As Global.OSGeo.MapGuide.MgResourceService = CType(AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.ResourceService), Global.OSGeo.MapGuide.MgResourceService)
        Dim fsId As New Global.OSGeo.MapGuide.MgResourceIdentifier(ResStr)

        'start with a FeatureSource (a resource)...
        Dim fs As New OSGeo.MapGuide.Schema.FeatureSource.FeatureSourceType

        'Represents the type of feature source.
        fs.Provider = "OSGeo.SHP.3.0"

        'Represents the contents of a Shapefile as uploaded by the user. 
        'Used when storing a Shapefile in the library.
        Dim SHPParameter As New OSGeo.MapGuide.Schema.FeatureSource.NameValuePairType
        SHPParameter.Name = "DefaultFileLocation"
        SHPParameter.Value = SHPFileName
        fs.Parameter = {SHPParameter}

        Dim fsw As New System.IO.StringWriter()
        Dim serializer As New System.Xml.Serialization.XmlSerializer(fs.GetType())
        serializer.Serialize(System.Xml.XmlWriter.Create(fsw, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), fs)
        Dim fsXml As String = fsw.ToString

        'write the FeatureSource to Library://FLWI.FeatureSource
        Dim fsBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(fsXml)
        Dim bytes As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, fsBytes)
        Dim mgBytes As New Global.OSGeo.MapGuide.MgByteSource(bytes, bytes.Length)

        'Save the FeatureSource to repository
        resSvc.SetResource(fsId, mgBytes.GetReader, Nothing)

        Return fsId
    End Function

    ' Default-Stylesheets...
    ''' <summary>
    ''' Erzeugung einer FDO-Vector-Linienart (StrokeType) aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="LineColor">Verbindungslinienfarbe des Kreuzchens des Marker point element,(MARKER) Value must be between 16 and 16777215, for 24-bit color.</param>
    ''' <param name="LineType">Verbindungslinientyp des Kreuzchens des Marker point element,(MARKER)</param>
    ''' <param name="LineWeight">Verbindungslinienstärke des Kreuzchens des Marker point element,(MARKER)</param>
    Friend Function createStrokeType(ByVal LineColor As String, ByVal LineType As String, ByVal LineWeight As String, _
                                     ByVal LineWeightUnits As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType _
                                     ) As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        ' Values are copied as given, and LineWeight is the thickness as text in LineWeightUnits.
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        'Line generieren...
        retVal.Color = LineColor
        retVal.LineStyle = LineType
        retVal.Unit = LineWeightUnits
        retVal.Thickness = LineWeight

        Return retVal
    End Function

    ''' <summary>
    ''' Erzeugung eines FDO-Vektor-Fülltypes aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="FillFGColor">Fill foregroung color, Füllvordergrundfarbe um es zu unterscheiden (MARKER).Value must be between 0 and 16777215.</param>
    ''' <param name="FillBgColor">Füll hintergrundfarbe (MARKER)</param>
    ''' <param name="FillPattern">Füllpattern (MARKER)</param>
    Friend Function createFillType(ByVal FillFGColor As String, ByVal FillBgColor As String, ByVal FillPattern As String _
                                   ) As OSGeo.MapGuide.Schema.LayerDefinition.FillType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.FillType

        'Fill....
        retVal.ForegroundColor = FillFGColor
        retVal.BackgroundColor = FillBgColor
        retVal.FillPattern = FillPattern

        Return retVal
    End Function

    ''' <summary>
    ''' Erzeugt ein FDO-Pointelement  aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="Rotation">Rotationswinkel des Kreuzchens (MARKER)</param>
    ''' <param name="LineWeightUnit">Maßeinheit der Linienstärke des Markersymbols (MARKER)</param>
    ''' <param name="NewFillType">Füllart des Markers im Markersymbol (MARKER)</param>
    ''' <param name="NewEdgeType">Randausbildung des Markers im Markersymbol (MARKER), Value must be between 16 and 16777215, for 24-bit color.</param>
    ''' <param name="SizeContext">Markergröße unabhängig von der Ausgabeeinheit (MARKER)Ex."DeviceUnits","MappingUnits".</param>
    ''' <param name="SizeX">Markergröße in der X-Richtung (MARKER)</param>
    ''' <param name="SizeY">Markergröße in der Y-Richtung (MARKER)</param>
    Private Function createMarkSymbolType(ByRef NewFillType As OSGeo.MapGuide.Schema.LayerDefinition.FillType, _
                                           ByRef NewEdgeType As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, _
                                           ByVal LineWeightUnit As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType, _
                                           ByVal SizeContext As OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType, _
                                           ByVal SizeX As String, ByVal SizeY As String, ByVal Rotation As String) As OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType

        'Marker konfigurieren...
        retVal.Unit = LineWeightUnit
        retVal.SizeContext = SizeContext
        retVal.SizeX = SizeX
        retVal.SizeY = SizeY
        retVal.Rotation = Rotation
        ' The marker shape is always a square, and its size and rotation are passed as text.
        retVal.Shape = OSGeo.MapGuide.Schema.LayerDefinition.ShapeType.Square
        retVal.Fill = NewFillType
        retVal.Edge = NewEdgeType

        Return retVal
    End Function

    ''' <summary>
    ''' Erzeugung einer FDO-Flaechenregel (AreaRuleType) aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="LineColor">Farbe der StrokeType/Linie der Flächenregel (AREARULE),Value must be between 16 and 16777215,for 24-bit color.</param>
    ''' <param name="LineType">Linienart der StrokeType/Linie der Flächenregel (AREARULE)</param>
    ''' <param name="LineWeight">Linienstärke der StrokeType/Linie der Flächenregel (AREARULE)</param>
    ''' <param name="LineWeightUnits">Maßeinheit der StrokeType/Linienstärke der Flächenregel (AREARULE)</param>
    ''' <param name="FillFGColor">Fill foregroung color, Füllvordergrundfarbe um es zu unterscheiden (MARKER)Value must be between 0 and 16777215.</param>
    ''' <param name="FillBgColor">Füll hintergrundfarbe (MARKER)</param>
    ''' <param name="FillPattern">Füllpattern (MARKER)</param>
    ''' <param name="Filter">Fdo filter, der als string gesendet wird,ein neuer filter wird erzeugt abhängig von den parametern (AREARULE)</param>
    Friend Function createAreaRule(ByVal LineColor As String, ByVal LineType As String, ByVal LineWeight As String, _
                                   ByVal LineWeightUnits As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType, _
                                   ByVal FillFGColor As String, ByVal FillBgColor As String, ByVal FillPattern As String, _
                                   ByVal Filter As String) As OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim AreaFill As New OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
        AreaFill.Stroke = createStrokeType(LineColor, LineType, LineWeight, LineWeightUnits)
        AreaFill.Fill = createFillType(FillFGColor, FillBgColor, FillPattern)


        retVal.Item = AreaFill
        ' An empty or Nothing filter leaves Filter unset, so the rule is not restricted by a
        ' filter.
        If Not Filter Is Nothing AndAlso Filter.Length > 0 Then retVal.Filter = Filter
        Return retVal
    End Function

    ''' <summary>
    ''' Erzeug der VectorLayerDefinitionsklasse entsprechend der Geometrie mit jeweils einem Regel
    ''' </summary>
    ''' <param name="AreaFill">Objekt der Klase OSGeo.MapGuide.Schema.LayerDefinition.FillType mit den Füllmerkmalen des layers,</param>
    ''' <param name="AreaStroke">Objekt der Klase OSGeo.MapGuide.Schema.LayerDefinition.StrokeType mit den Linienmerkmalen des layers,</param>
    ''' <param name="FilterStr">object die Klase StrokeType reprämentiert die Linie die es Benötigt um zu zeichnen(Funktion schon extra),</param>
    ''' <param name="LegendLabel">LegendenBeschriftung</param>
    Friend Function createAreaRule(ByRef AreaFill As OSGeo.MapGuide.Schema.LayerDefinition.FillType, _
                                   ByRef AreaStroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, _
                                   ByVal FilterStr As String, ByVal LegendLabel As String) As OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType
        Dim AreaFillStroke As New OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType


        'Parameter eintragen...
        AreaFillStroke.Stroke = AreaStroke
        AreaFillStroke.Fill = AreaFill

        'TypechoiceAttribut beschrieben
        retVal.Item = AreaFillStroke
        If Not FilterStr Is Nothing AndAlso FilterStr.Length > 0 Then retVal.Filter = FilterStr
        retVal.LegendLabel = LegendLabel

        Return retVal
    End Function

    ''' <summary>
    ''' Erzeugt eine FDO-Liniensymbolisierungsregel(fangobjekte,linienart) aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="LineStroke">Objekt ist fuer die Angabe der Linienart verantwortlich,des Polylinienlayers.</param>
    ''' <param name="FilterStr">Wichtige Information fuer das Zeichnen der Linie.Es werden nur die Linien gezeichnet die dem Filter entsprechen.</param>
    ''' <param name="LegendLabel">Fuer qualitativ hochwertige Darstellungseigentschaften(Namelinie).</param>
    Friend Function createLineRule(ByRef LineStroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, ByVal FilterStr As String, ByVal LegendLabel As String) As OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType

        'Parameter eintragen...
        retVal.Items = {LineStroke}
        If Not FilterStr Is Nothing AndAlso FilterStr.Length > 0 Then retVal.Filter = FilterStr
        retVal.LegendLabel = LegendLabel

        Return retVal
    End Function

    ''' <summary>
    ''' Erzeugt die FDO-VektorPointzugriffsfilterregel(punktsymbolisierungsregel) o.ä. aus den angegebenen Parametern
    ''' </summary>
    ''' <param name="PntFill">Objekt das Fangobjekt entspricht(MARKER)</param>
    ''' <param name="PntStroke">l</param>
    ''' <param name="FilterStr">Wichtige Information fuer das Zeichnen des Punktes..</param>
    ''' <param name="LegendLabel">Für qualitativ hochwertige Anzeige der Eigenschaften(AREARULE).</param>
    Friend Function createPointRule(ByRef PntFill As OSGeo.MapGuide.Schema.LayerDefinition.FillType, ByRef PntStroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType, ByVal FilterStr As String, ByVal LegendLabel As String, ByVal UnitType As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        Dim retVal As New OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        Dim RuleSymb As New OSGeo.MapGuide.Schema.LayerDefinition.PointSymbolization2DType

        'Parameter eintragen...
        RuleSymb.Item = createMarkSymbolType(PntFill, PntStroke, UnitType, OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType.MappingUnits, "0.3", "0.3", "0")

        'Regelwerk belegen
        'TypechoiceAttribut beschrieben
        retVal.Item = RuleSymb
        retVal.LegendLabel = LegendLabel
        If Not FilterStr Is Nothing AndAlso FilterStr.Length > 0 Then retVal.Filter = FilterStr

        Return retVal
    End Function


    ' 20080702 ... Für ShapeManipulation
    ''' <summary>
    ''' Vorbereitet der Layerkonfiguration (ursprünglich WarpManipulation), aufgrund des Geometrietypes (Punkt, Linie, Polygon)  
    ''' </summary>
    ''' <param name="GeometricType">
    ''' <list type="number">
    ''' <item>Punktemuster</item>
    ''' <item>Linienmuster</item>
    ''' <item>Flächenmuster</item>
    ''' </list>
    ''' </param>
    ''' <param name="DefaultColor">Farbe, die für das Symbol vorgesehen ist</param>
    ''' <returns>Konfiguration oder &lt;Nothing&gt;</returns>
    Public Function makeDefaultStyle(ByVal GeometricType As Integer, ByVal DefaultColor As Global.OSGeo.MapGuide.MgColor _
                                    ) As OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim retVal As OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType = Nothing

        ' GeometricType must equal exactly one MgFeatureGeometricType value. A combined flag set
        ' or any other number returns Nothing.
        Select Case GeometricType
            Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Point
                ' Every default style receives LWUnit as the unit for line weights and marker
                ' sizes.
                retVal = makeDefaultStyleForPoint(DefaultColor, LWUnit)
            Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Curve
                retVal = makeDefaultStyleForCurve(DefaultColor, LWUnit)
            Case Global.OSGeo.MapGuide.MgFeatureGeometricType.Surface
                retVal = makeDefaultStyleForSurface(DefaultColor, LWUnit)
        End Select

        'Style, die zurückgegeben wird...
        Return retVal
    End Function

    ' 20080702 ... aus Warp2 PolyStyle kopiert...
    ''' <summary>
    ''' Erzeuge der VectorLayerDefinitionsklasse entsprechend der Geometrie mit jeweils einem Regel, so ist es für die infrastruktur  
    ''' möglich in Zukunft auch andere geometrische Darstellungen anzuzeigen wie Polygone oder Kurven, hier werden nur default 
    ''' Darstellungen programmiert, diese können nachher weiter personalisiert werden im Anwendungsfall.
    ''' </summary>
    ''' <param name="defaultColor">Farbe der Objekte, default Darstellung von DWG Linien,
    ''' Objekt wird als DWG Farbe betrachtet und in Fdo-Farbe gewandelt  </param>
    Public Function makeDefaultStyleForSurface(ByVal defaultColor As Global.OSGeo.MapGuide.MgColor, ByVal LineWeightUnit As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim layer As New OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim areaRule As OSGeo.MapGuide.Schema.LayerDefinition.AreaRuleType

        'Polygon Variablen erstellung und beschreibung aus dem defaultcolor
        Dim fill As OSGeo.MapGuide.Schema.LayerDefinition.FillType = createFillType(defaultColor.Color, "FF000000", "Solid")
        Dim stroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType(defaultColor.Color, "Solid", "0.0", LineWeightUnit)

        'Polygon Darstellung zusammenstellen
        Dim areaFill As New OSGeo.MapGuide.Schema.LayerDefinition.AreaSymbolizationFillType
        areaFill.Fill = fill
        areaFill.Stroke = stroke
        areaRule = createAreaRule(fill, stroke, "", "")



        ' Add the areaRule to an AreaTypeStyle
        Dim tsa As New OSGeo.MapGuide.Schema.LayerDefinition.AreaTypeStyleType()
        tsa.AreaRule = {areaRule}

        ' Add the AreaTypeStyle to a VectorScaleRange
        Dim vsr As New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType()
        vsr.Items = {tsa}

        ' Add the VectorScaleRange to a new VectorLayerDefinition.
        ' One style for points, one for text
        layer.VectorScaleRange = New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        layer.VectorScaleRange.SetValue(vsr, 0)


        Return layer
    End Function

    ''' <summary>
    ''' Erzeuge der VectorLayerDefinitionsklasse entsprechend der Geometrie mit jeweils einem Regel, so ist es für die infrastruktur
    ''' möglich in Zukunft auch andere geometrische Darstellungen anzuzeigen wie Polygone oder Kurven, hier werden nur default
    ''' Darstellungen programmiert, diese können nachher weiter personalisiert werden im Anwendungsfall.
    ''' </summary>
    ''' <param name="defaultColor">Farbe der Objekte, default Darstellung von DWG Linien, Objekt wird als DWG Farbe betrachtet und 
    ''' in Fdo-Farbe gewandelt</param>
    Public Function makeDefaultStyleForCurve(ByVal defaultColor As Global.OSGeo.MapGuide.MgColor, ByVal LineWeightUnit As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim stroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType(defaultColor.Color, "Solid", "0.0", LineWeightUnit)
        Dim ruleLine As OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType = createLineRule(stroke, "", "")

        ' Add the ruleLine to a VectorScaleRange
        Dim vsr As New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType()
        vsr.Items = New OSGeo.MapGuide.Schema.LayerDefinition.LineRuleType(0)() {}
        vsr.Items.SetValue({ruleLine}, 0)
        ' MinScale 0 and MaxScale Double.MaxValue let the line style apply at every scale.
        vsr.MinScale = 0
        vsr.MaxScale = Double.MaxValue

        ' Noch als neuer Layer eintragen, sonst fehlt Typ....
        Dim layer As New OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        layer.VectorScaleRange = New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        layer.VectorScaleRange.SetValue(vsr, 0)

        Return layer
    End Function

    ''' <summary>
    ''' Erzeuger der VectorLayerDefinitionsklasse entsprechend der Geometrie mit jeweils einem Regel, so ist es für die infrastruktur 
    ''' möglich in Zukunft auch andere geometrische Darstellungen anzuzeigen wie Polygone oder Kurven, hier werden nur default 
    ''' Darstellungen programmiert, diese können nachher weiter personalisiert werden im Anwendungsfall.
    ''' </summary>
    ''' <param name="DefaultColor">Farbe der Objekte, default Darstellung von DWG Punkt , Objekt wird als DWG Farbe betrachtet und 
    ''' in Fdo-Farbe gewandelt</param>
    Public Function makeDefaultStyleForPoint(ByVal DefaultColor As Global.OSGeo.MapGuide.MgColor, ByVal LineWeightUnit As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType) As OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType
        Dim layer As New OSGeo.MapGuide.Schema.LayerDefinition.VectorLayerDefinitionType

        'PolyStyle NCl_DWG
        Dim fill As OSGeo.MapGuide.Schema.LayerDefinition.FillType = createFillType(DefaultColor.Color, "FF000000", "Solid")
        Dim stroke As OSGeo.MapGuide.Schema.LayerDefinition.StrokeType = createStrokeType("FF000000", "Solid", "0.0", LineWeightUnit)

        'Marker generieren...
        Dim ruleSymb As OSGeo.MapGuide.Schema.LayerDefinition.MarkSymbolType = createMarkSymbolType(fill, stroke, LineWeightUnit, OSGeo.MapGuide.Schema.LayerDefinition.SizeContextType.DeviceUnits, "0.3", "0.3", "0")

        ' Class eintragen...
        Dim buildRules As New OSGeo.MapGuide.Schema.LayerDefinition.PointSymbolization2DType
        buildRules.Item = ruleSymb

        'Eintragen..
        Dim pointRule As New OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        pointRule.LegendLabel = ""
        pointRule.Item = buildRules


        ' Add the pointRule to a PointTypeStyle
        Dim tsp As New OSGeo.MapGuide.Schema.LayerDefinition.PointTypeStyleType
        ' DisplayAsText False draws the marker rather than a text label.
        tsp.DisplayAsText = False
        tsp.AllowOverpost = False
        tsp.PointRule = {pointRule}

        ' Add the PointTypeStyle to a VectorScaleRange
        Dim vsr As New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType()
        vsr.Items = New OSGeo.MapGuide.Schema.LayerDefinition.PointTypeStyleType(0) {} 'tsp
        vsr.Items.SetValue(tsp, 0)

        ' Add the VectorScaleRange to a new VectorLayerDefinition.
        ' One style for points, one for text
        layer.VectorScaleRange = New OSGeo.MapGuide.Schema.LayerDefinition.VectorScaleRangeType(0) {}
        layer.VectorScaleRange.SetValue(vsr, 0)

        Return layer
    End Function

End Module
End Namespace
