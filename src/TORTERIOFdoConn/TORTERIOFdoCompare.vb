' Compares two shape layers of the current AutoCAD Map drawing feature by feature and draws the
' differences as error entities. getShapeCompareDiff reads each shape through the MapGuide feature
' service into a DataTable via getShapeGeoms, createTableStructure and createRowData, one row per
' point, line or polygon, holding an FdoCompareGeom plus the chosen attribute columns. It then
' pairs rows of the two tables by bounding-box and centre closeness using compareVectorOne,
' linking each pair through the FoundRow column. Later passes read those links: drawErrGeom draws
' unpaired geometries, drawErrGeom2 draws pairs whose attributes differ per isRowEqual, and
' drawErrGeom3 draws lines from vertices that lack a close counterpart. Each drawing pass works
' inside its own AutoCAD transaction on model space and reports a count through the messaging
' tool.
Imports OSGeo.MapGuide

Namespace TORTERIOFdoConn
    ''' <summary>
    ''' Holds only shared members; the nested FdoCompareGeom carries each feature's geometry from
    ''' reading through pairing to drawing.
    ''' </summary>
    Public Class TORTERIOFdoCompare

        ''' <summary>
        ''' Returns False only when there is no current map or either shape yields no rows.
        ''' Differences that are found do not change the result; they are drawn and reported as
        ''' messages. Tolerance goes to every FdoCompareGeom and also serves as both vertex limits
        ''' in the vertex pass, while ToleranceExtents governs only the pairing step.
        ''' </summary>
        Public Shared Function getShapeCompareDiff( _
                    ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
                    ByVal ShpName1 As String, _
                    ByVal ShpName2 As String, ByVal CompareFieldArr() As String, _
                    ByVal Tolerance As Double, ByVal ToleranceExtents As Double) _
                    As Boolean

            Dim loCurrMap As Autodesk.Gis.Map.Platform.AcMapMap = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap
            Dim ldtTbl1 As Data.DataTable = Nothing
            Dim ldtTbl2 As Data.DataTable = Nothing
            ' Each later stage runs only while this flag is still True, so the stages form a chain
            ' that stops at the first missing input.
            getShapeCompareDiff = Not (loCurrMap Is Nothing)

            ' An empty or missing list leaves the tables with no attribute columns, so the
            ' attribute pass then finds every pair equal.
            If CompareFieldArr Is Nothing OrElse CompareFieldArr.GetUpperBound(0) < 0 Then
            Else
                For lnCnt As Integer = 0 To CompareFieldArr.GetUpperBound(0)
                    ' The elements are rewritten in place, so the caller's array also ends up
                    ' upper-cased. createTableStructure relies on this, because it matches
                    ' upper-cased property names against this list.
                    CompareFieldArr(lnCnt) = CompareFieldArr(lnCnt).ToUpper
                Next
            End If

            If getShapeCompareDiff Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Einlesen der Shapeinformationen aus " & ShpName1, True, True, True)
                ldtTbl1 = getShapeGeoms(AcadDoc, loCurrMap, ShpName1, CompareFieldArr, Tolerance)
                ' A shape with no readable rows stops the whole comparison, and nothing is drawn
                ' for either shape.
                getShapeCompareDiff = Not (ldtTbl1 Is Nothing OrElse ldtTbl1.Rows.Count <= 0)
            End If

            If getShapeCompareDiff Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Einlesen der Shapeinformationen aus " & ShpName2, True, True, True)
                ldtTbl2 = getShapeGeoms(AcadDoc, loCurrMap, ShpName2, CompareFieldArr, Tolerance)
                getShapeCompareDiff = Not (ldtTbl2 Is Nothing OrElse ldtTbl2.Rows.Count <= 0)
            End If

            If getShapeCompareDiff Then
                Dim ldrFound As Data.DataRow
                Dim ldblMinDist As Double
                Dim ldblShpDiff As Double

                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Geometrischer Vergleich Shapeinformationen", True, True, True)

                ' Greedy pairing in table-1 order: each row of table 1 takes the still-unpaired
                ' row of table 2 with the lowest compareVectorOne score. Once a table-2 row is
                ' taken, every later table-1 row skips it, even one it would fit better.
                For Each ldr1 As Data.DataRow In ldtTbl1.Rows
                    ldrFound = Nothing
                    ' Starting at Double.MaxValue means a candidate rejected by compareVectorOne,
                    ' which returns exactly that value, never passes the strict less-than test. A
                    ' row with no candidate inside the tolerance therefore stays unpaired.
                    ' Example: scores 0.45, MaxValue and 0.3 pick the third row.
                    ldblMinDist = Double.MaxValue
                    For Each ldr2 As Data.DataRow In ldtTbl2.Rows
                        ' Rows of table 2 already linked to an earlier table-1 row are not
                        ' considered again.
                        If IsDBNull(ldr2("FoundRow")) Then
                            ldblShpDiff = CType(ldr1("Entity"), FdoCompareGeom).compareVectorOne(CType(ldr2("Entity"), FdoCompareGeom), ToleranceExtents)
                            If ldblShpDiff < ldblMinDist Then
                                ldrFound = ldr2
                                ldblMinDist = ldblShpDiff
                            End If
                        End If
                    Next ldr2
                    If Not (ldrFound Is Nothing) Then
                        ' The link is written both ways. Each table can then be scanned for its
                        ' own unpaired rows, and table 1 alone is enough to visit every pair.
                        ldr1.Item("FoundRow") = ldrFound
                        ldrFound.Item("FoundRow") = ldr1
                    End If
                Next ldr1
            End If

            If getShapeCompareDiff Then
                'draw lines for all geometry-rows not found in compare-table
                Dim lnFound1 As Integer
                Dim lnFound2 As Integer
                Dim lsErrorTxt As String

                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Fehlerpolylinien zeichnen", True, True, True)

                ' Unpaired rows of each table go to a layer named after their own shape, so the
                ' two sides of a missing match stay apart.
                lnFound1 = drawErrGeom(AcadDoc, ldtTbl1, "FdoCompareErr_GeomErr_" & ShpName1)
                lnFound2 = drawErrGeom(AcadDoc, ldtTbl2, "FdoCompareErr_GeomErr_" & ShpName2)

                If lnFound1 > 0 Then
                    lsErrorTxt = "Geoms in '" & ShpName1 & "' not found in '" & ShpName2 & "': " & lnFound1.ToString
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(lsErrorTxt, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
                If lnFound2 > 0 Then
                    lsErrorTxt = "Geoms in '" & ShpName2 & "' not found in '" & ShpName1 & "': " & lnFound2.ToString
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(lsErrorTxt, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            End If

            If getShapeCompareDiff Then
                Dim lnFound As Integer
                Dim lsErrorTxt As String

                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Attributs-Vergleich Shapeinformationen", True, True, True)

                ' Only table 1 is passed, since each pair is reachable from its table-1 row; the
                ' entity drawn is the geometry from the first shape.
                lnFound = drawErrGeom2(AcadDoc, ldtTbl1, "FdoCompareErr_AttribErr")

                If lnFound > 0 Then
                    lsErrorTxt = "Attributes in '" & ShpName1 & "' not equal to '" & ShpName2 & "': " & lnFound.ToString
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(lsErrorTxt, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            End If

            If getShapeCompareDiff Then
                Dim lnFound As Integer
                Dim lsErrorTxt As String

                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Vertex-Vergleich Shapeinformationen", True, True, True)

                ' Tolerance is used here both as the vertex-to-vertex limit and as the
                ' perpendicular limit.
                lnFound = drawErrGeom3(AcadDoc, ldtTbl1, "FdoCompareErr_VertexErr", ShpName1, ShpName2, Tolerance, Tolerance)
                If lnFound > 0 Then
                    lsErrorTxt = "VertexError (ErrorLines) in '" & ShpName1 & "' not equal to '" & ShpName2 & "': " & lnFound.ToString
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(lsErrorTxt, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when there is no map, when the layer or its features cannot be read, or
        ''' on any error during reading. Otherwise it returns a table built by createTableStructure
        ''' with one row per supported feature; features of other geometry types are logged and left
        ''' out. When this is called directly, RestrictedFieldNameArr must already be upper case,
        ''' because only getShapeCompareDiff upper-cases it.
        ''' </summary>
        Public Shared Function getShapeGeoms( _
                ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
                ByRef CurrentMap As Autodesk.Gis.Map.Platform.AcMapMap, ByVal ShpName As String, _
                ByVal RestrictedFieldNameArr() As String, ByVal Tolerance As Double) _
                As Data.DataTable

            getShapeGeoms = Nothing
            Dim resdt As Data.DataTable = Nothing
            Dim tbl_nam As String

            Try 'versuche auf Fdo-Layer-Schnittstelle umzustellen
                ' Without a current map the feature query is skipped and the function returns
                ' Nothing.
                Dim lbErgebnis As Boolean = Not (CurrentMap Is Nothing)
                Dim lyr As MgLayerBase = AcadVersionSpecific.getShpLayer(ShpName)
                ' An MgException raised by the layer lookup or the class name is caught by the
                ' outer handler; other exception types are not caught at this level.
                tbl_nam = lyr.GetFeatureClassName

                'MapGuide DocumentService does not return external SHPs.
                If lbErgebnis Then
                    Try
                        'Get the services for manipulating the repository and features
                        Dim loFtrSvc As MgFeatureService = CType(Autodesk.Gis.Map.Platform.AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                        Dim loResource As New MgResourceIdentifier(lyr.GetFeatureSourceId)
                        ' Default query options carry no filter, so every feature of the class is
                        ' read.
                        Dim loQuery As New MgFeatureQueryOptions
                        Dim loFeatureReader As MgFeatureReader = loFtrSvc.SelectFeatures(loResource, tbl_nam, loQuery)

                        resdt = createTableStructure(loFeatureReader, ShpName, RestrictedFieldNameArr)

                        Dim geomReaderWriter As MgAgfReaderWriter = New MgAgfReaderWriter
                        Dim geom As MgGeometry
                        Dim byteReader As MgByteReader

                        ' createRowData reads attribute values from the reader's current record,
                        ' so each row has to be built before the next ReadNext.
                        Do While loFeatureReader.ReadNext()
                            ' Only the class's default geometry property is read; the
                            ' reader-writer turns its AGF bytes into an MgGeometry.
                            byteReader = loFeatureReader.GetGeometry(loFeatureReader.GetClassDefinition().DefaultGeometryPropertyName)
                            geom = geomReaderWriter.Read(byteReader)

                            Dim pos As MgCoordinateIterator = Nothing
                            Select Case geom.GeometryType
                                Case MgGeometryType.Polygon
                                    Dim pol As MgPolygon = CType(geom, MgPolygon)

                                    ' Only the exterior ring is taken, so polygon holes take no
                                    ' part in matching or vertex comparison. The type code passed
                                    ' here is what createAcadGeom reads: Polygon draws a closed
                                    ' polyline, LineString an open one.
                                    Dim Ent As FdoCompareGeom = New FdoCompareGeom(pol.ExteriorRing.Coordinates, MgGeometryType.Polygon, True, pol.GetLength, pol.GetArea, Tolerance)
                                    If Not (Ent Is Nothing) Then createRowData(resdt, loFeatureReader, Ent, ShpName) Else TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                Case MgGeometryType.LineString
                                    Dim lin As MgLineString = CType(geom, MgLineString)

                                    ' Closed line strings still get type LineString, so createAcadGeom
                                    ' draws them as open polylines.
                                    Dim Ent As FdoCompareGeom = New FdoCompareGeom(lin.GetCoordinates, MgGeometryType.LineString, lin.IsClosed, lin.GetLength, 0, Tolerance)
                                    If Not (Ent Is Nothing) Then createRowData(resdt, loFeatureReader, Ent, ShpName) Else TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                Case MgGeometryType.Point
                                    ' A point carries a single coordinate; createAcadGeom draws it
                                    ' from the first vertex.
                                    Dim Ent As FdoCompareGeom = New FdoCompareGeom(CType(geom, MgPoint).Coordinate, Tolerance)
                                    If Not (Ent Is Nothing) Then createRowData(resdt, loFeatureReader, Ent, ShpName) Else TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                Case Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Converting Fdo-Geometrytype '" & geom.GeometryType.ToString & "' not implemented", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Select
                        Loop

                        ' The table is handed out only after the reader has run to its end. An
                        ' exception anywhere in the loop is logged and leaves the result at
                        ' Nothing, discarding rows already read.
                        loFeatureReader.Close()
                        getShapeGeoms = resdt

                    Catch exErr As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der Geometrie aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        lbErgebnis = False

                    End Try
                End If

            Catch exMgErr As MgException
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", exMgErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            End Try
        End Function

        ''' <summary>
        ''' Draws the geometry of every row whose FoundRow is still DBNull, meaning every feature
        ''' with no partner in the other table, and returns how many were drawn. The transaction,
        ''' model space and error layer are opened only on the first such row. A table in which
        ''' every row is paired therefore creates nothing and leaves the drawing untouched.
        ''' </summary>
        Private Shared Function drawErrGeom(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
                        ByRef Table As Data.DataTable, ByVal ErrLayerName As String) _
                                As Integer

            Dim lnErrCount As Integer = 0
            Dim ltr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Dim lbtr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
            Dim lidLayer As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null

            Try
                For Each ldr As DataRow In Table.Rows
                    If IsDBNull(ldr("FoundRow")) Then
                        If ltr Is Nothing Then ltr = AcadDoc.TransactionManager.StartTransaction
                        If lbtr Is Nothing Then lbtr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ltr, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                        If Not (lidLayer.IsValid) Then lidLayer = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, AcadDoc.Database, ErrLayerName, 1, -1, 0, "", True, True)

                        Dim lEnt As Autodesk.AutoCAD.DatabaseServices.Entity = CType(ldr("Entity"), FdoCompareGeom).createAcadGeom
                        ' Each entity gets the error layer before it is appended to model space
                        ' and registered with the transaction as a new object.
                        lEnt.LayerId = lidLayer
                        lbtr.AppendEntity(lEnt)
                        ltr.AddNewlyCreatedDBObject(lEnt, True)
                        lnErrCount += 1
                    End If
                Next ldr
                ' Commit happens only after all rows are appended. On an exception the Finally
                ' block disposes the transaction without Commit, which in AutoCAD rolls back every
                ' entity added in this call.
                If Not ltr Is Nothing Then ltr.Commit()

            Catch exErr As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Finally
                If Not (ltr Is Nothing) Then ltr.Dispose() : ltr = Nothing
            End Try

            Return lnErrCount
        End Function

        ''' <summary>
        ''' Walks the paired rows of one table and draws this table's geometry wherever isRowEqual
        ''' reports an attribute difference from the partner row, returning the number drawn.
        ''' Unpaired rows are left to drawErrGeom. The lazy setup and the rollback on error follow
        ''' the same pattern as there.
        ''' </summary>
        Private Shared Function drawErrGeom2(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
                        ByRef Table As Data.DataTable, ByVal ErrLayerName As String) _
                                As Integer

            Dim lnErrCount As Integer = 0
            Dim ltr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Dim lbtr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
            Dim lidLayer As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null

            Try
                For Each ldr As DataRow In Table.Rows
                    If Not (IsDBNull(ldr("FoundRow"))) Then
                        ' FoundRow holds the partner DataRow from the other table, so this
                        ' comparison crosses tables.
                        Dim ldr2 As DataRow = CType(ldr("FoundRow"), DataRow)
                        If Not (isRowEqual(ldr, ldr2)) Then
                            If ltr Is Nothing Then ltr = AcadDoc.TransactionManager.StartTransaction
                            If lbtr Is Nothing Then lbtr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ltr, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                            If Not (lidLayer.IsValid) Then lidLayer = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, AcadDoc.Database, ErrLayerName, 1, -1, 0, "", True, True)

                            Dim lEnt As Autodesk.AutoCAD.DatabaseServices.Entity = CType(ldr("Entity"), FdoCompareGeom).createAcadGeom
                            lEnt.LayerId = lidLayer
                            lbtr.AppendEntity(lEnt)
                            ltr.AddNewlyCreatedDBObject(lEnt, True)
                            lnErrCount += 1
                        End If
                    End If
                Next ldr
                If Not ltr Is Nothing Then ltr.Commit()

            Catch exErr As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Finally
                If Not (ltr Is Nothing) Then ltr.Dispose() : ltr = Nothing
            End Try

            Return lnErrCount
        End Function

        ''' <summary>
        ''' For every paired row, checks the vertices of each geometry against the partner's in both
        ''' directions and draws a short line for each vertex without a close counterpart. It
        ''' returns the total number of lines drawn. Lines for first-shape vertices go to one pair
        ''' of layers and lines for second-shape vertices to the other; within each pair, the GrTol
        ''' and KlTol layers separate the two cases made in drawErrGeom3_compareVertizes.
        ''' </summary>
        Private Shared Function drawErrGeom3(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
                        ByRef Table As Data.DataTable, ByVal ErrLayerName As String, _
                        ByVal ShpName1 As String, ByVal ShpName2 As String, _
                        ByVal MaxDistVertex As Double, ByVal MaxDistPerpendicular As Double) _
                                As Integer

            Dim lnErrCount As Integer = 0
            Dim ltr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Dim lbtr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
            Dim lidLayerGr1 As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Dim lidLayerKl1 As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Dim lidLayerGr2 As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Dim lidLayerKl2 As Autodesk.AutoCAD.DatabaseServices.ObjectId = _
                Autodesk.AutoCAD.DatabaseServices.ObjectId.Null

            Try
                'create transaction, modelspace and layers
                ltr = AcadDoc.TransactionManager.StartTransaction
                lbtr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ltr, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                lidLayerGr1 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, _
                        AcadDoc.Database, ErrLayerName & "_" & ShpName1 & "_GrTol", 7, -1, 0, "", True, True)
                lidLayerKl1 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, _
                        AcadDoc.Database, ErrLayerName & "_" & ShpName1 & "_KlTol", 7, -1, 0, "", True, True)
                lidLayerGr2 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, _
                        AcadDoc.Database, ErrLayerName & "_" & ShpName2 & "_GrTol", 7, -1, 0, "", True, True)
                lidLayerKl2 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ltr, _
                        AcadDoc.Database, ErrLayerName & "_" & ShpName2 & "_KlTol", 7, -1, 0, "", True, True)

                For Each ldr As DataRow In Table.Rows
                    If Not (IsDBNull(ldr("FoundRow"))) Then
                        Dim ldtColl1 As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                        Dim ldtColl2 As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                        Dim lpt3dColl1 As Autodesk.AutoCAD.Geometry.Point3dCollection
                        Dim lpt3dColl2 As Autodesk.AutoCAD.Geometry.Point3dCollection
                        Dim lent As Autodesk.AutoCAD.DatabaseServices.Entity

                        lpt3dColl1 = CType(ldr("Entity"), FdoCompareGeom).PntColl
                        lpt3dColl2 = CType(CType(ldr("FoundRow"), DataRow)("Entity"), FdoCompareGeom).PntColl

                        'get errorGeoms 1-2
                        ldtColl1 = drawErrGeom3_compareVertizes(lpt3dColl1, lpt3dColl2, MaxDistVertex, MaxDistPerpendicular, lidLayerGr1, lidLayerKl1)
                        If Not (ldtColl1 Is Nothing OrElse ldtColl1.Count <= 0) Then
                            For Each lent In ldtColl1
                                lbtr.AppendEntity(lent)
                                ltr.AddNewlyCreatedDBObject(lent, True)
                            Next
                            lnErrCount += ldtColl1.Count
                        End If

                        'get errorGeoms 2-1
                        ldtColl2 = drawErrGeom3_compareVertizes(lpt3dColl2, lpt3dColl1, MaxDistVertex, MaxDistPerpendicular, lidLayerGr2, lidLayerKl2)
                        If Not (ldtColl2 Is Nothing OrElse ldtColl2.Count <= 0) Then
                            For Each lent In ldtColl2
                                lbtr.AppendEntity(lent)
                                ltr.AddNewlyCreatedDBObject(lent, True)
                            Next
                            lnErrCount += ldtColl2.Count
                        End If
                    End If
                Next ldr
                ' Committing only when at least one line was drawn means a comparison with no
                ' findings also rolls back the four layers, since disposing an uncommitted
                ' transaction aborts it.
                If lnErrCount > 0 Then ltr.Commit()

            Catch exErr As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects (VertexCompare)", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom3", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Finally
                If Not (ltr Is Nothing) Then ltr.Dispose() : ltr = Nothing
            End Try

            Return lnErrCount
        End Function

        ''' <summary>
        ''' Returns new Line entities, not yet in any database, one for each vertex of PntColl1 that
        ''' has no vertex of PntColl2 within MaxDistVertex; an empty collection means every vertex
        ''' has a counterpart. The caller adds these lines to model space. LayID3 receives lines for
        ''' vertices lying near the other outline, and LayID2 receives lines for vertices far from
        ''' it.
        ''' </summary>
        Private Shared Function drawErrGeom3_compareVertizes(ByRef PntColl1 As Autodesk.AutoCAD.Geometry.Point3dCollection, ByRef PntColl2 As Autodesk.AutoCAD.Geometry.Point3dCollection, _
                    ByVal MaxDistVertex As Double, ByVal MaxDistPerpendicular As Double, _
                     ByRef LayID2 As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef LayID3 As Autodesk.AutoCAD.DatabaseServices.ObjectId) _
                        As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection

            'check for errors in PntColl2 compared to PntColl1

            Dim ldtColl2 As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection = New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
            Dim lplPolyline1 As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing

            For Each lpt3d1 As Autodesk.AutoCAD.Geometry.Point3d In PntColl1
                Dim lbFound As Boolean = False
                Dim lpt3dGrTol As Autodesk.AutoCAD.Geometry.Point3d = Nothing
                Dim ldblDistGr As Double = Double.MaxValue
                Dim lpt3dKlTol As Autodesk.AutoCAD.Geometry.Point3d = Nothing
                Dim ldblDistKl As Double = Double.MaxValue
                Dim ldblDistance As Double

                ' The scan stops at the first vertex within MaxDistVertex. Before that it keeps
                ' the nearest vertex so far, which becomes the end of the line drawn when the
                ' vertex lies near the outline; on equal distances the earlier vertex is kept.
                For Each lpt3d2 As Autodesk.AutoCAD.Geometry.Point3d In PntColl2
                    ldblDistance = lpt3d1.DistanceTo(lpt3d2)
                    If ldblDistance <= MaxDistVertex Then
                        lbFound = True
                        Exit For
                    ElseIf ldblDistance < ldblDistGr Then
                        lpt3dGrTol = lpt3d2
                        ldblDistGr = ldblDistance
                    End If
                Next
                If Not (lbFound) Then 'error found in PntColl2 (Table.Row("Entity"))
                    If lplPolyline1 Is Nothing Then
                        'create polyline from PntColl2 to calculate perpendicular distance to line
                        lplPolyline1 = New Autodesk.AutoCAD.DatabaseServices.Polyline
                        With lplPolyline1
                            For Each lpt3d2In1 As Autodesk.AutoCAD.Geometry.Point3d In PntColl2
                                .AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(lpt3d2In1.X, lpt3d2In1.Y), 0, 0, 0)
                            Next
                        End With
                    End If

                    ' Passing False means the polyline is not extended past its ends, so the
                    ' closest point lies on the polyline itself.
                    lpt3dKlTol = lplPolyline1.GetClosestPointTo(lpt3d1, False) 'calculate perpendicular distance to polyline
                    ldblDistKl = lpt3d1.DistanceTo(lpt3dKlTol)
                End If

                ' Example with both limits at 0.1: a vertex at (0,0) checked against partner
                ' vertices (-1,0.05) and (1,0.05) finds no vertex within 0.1 and keeps (-1,0.05)
                ' as nearest. The polyline through both lies 0.05 away at (0,0.05), so a line from
                ' (0,0) to (-1,0.05) goes to LayID3. If the partner ran along y=0.5 instead, the
                ' line would end at the foot point (0,0.5) on LayID2.
                If lbFound = False Then
                    If ldblDistKl <= MaxDistPerpendicular Then 'draw greater tolerance line
                        Dim l3 As Autodesk.AutoCAD.DatabaseServices.Line
                        l3 = New Autodesk.AutoCAD.DatabaseServices.Line(lpt3d1, lpt3dGrTol)
                        l3.LayerId = LayID3
                        ldtColl2.Add(l3)
                    Else
                        Dim l2 As Autodesk.AutoCAD.DatabaseServices.Line
                        l2 = New Autodesk.AutoCAD.DatabaseServices.Line(lpt3d1, lpt3dKlTol)
                        l2.LayerId = LayID2
                        ldtColl2.Add(l2)
                    End If
                End If
            Next

            ' The helper polyline never enters the database, so it is disposed here rather than
            ' through a transaction.
            If Not lplPolyline1 Is Nothing Then lplPolyline1.Dispose() : lplPolyline1 = Nothing

            Return ldtColl2
        End Function

        ''' <summary>
        ''' Builds the empty table for one shape. It has three fixed columns, Entity for the
        ''' FdoCompareGeom, ShapeName, and FoundRow for the partner link, followed by one column per
        ''' feature property named in the list. Returns Nothing if the reader is Nothing or the
        ''' table cannot be built. Example: with the list {"NAME","AREA"} and properties Name
        ''' (String), Area (Double) and a geometry, the columns are Entity, ShapeName, FoundRow,
        ''' Name as String and Area as Double.
        ''' </summary>
        Private Shared Function createTableStructure(ByRef FtrRdr As MgFeatureReader, _
                                ByVal TableName As String, ByVal RestrictedFieldNameArr() As String) As Data.DataTable

            createTableStructure = Nothing
            If Not (FtrRdr Is Nothing) Then
                Dim ldtTable As Data.DataTable
                Dim ldrMaxInd As Integer
                Dim lsFld As String
                Dim lnIdx As Integer

                Try
                    ldtTable = New Data.DataTable(TableName)
                    ldtTable.Columns.Add(New Data.DataColumn("Entity", GetType(FdoCompareGeom), ""))
                    ldtTable.Columns.Add(New Data.DataColumn("ShapeName", GetType(String), ""))
                    ldtTable.Columns.Add(New Data.DataColumn("FoundRow", GetType(Data.DataRow), ""))

                    'determine columns for datatable with columntype mapping from mgreader
                    If RestrictedFieldNameArr Is Nothing OrElse RestrictedFieldNameArr.GetUpperBound(0) < 0 Then
                    Else
                        ' The property list is read from the reader before getShapeGeoms first
                        ' calls ReadNext.
                        ldrMaxInd = FtrRdr.GetPropertyCount - 1
                        For lnIdx = 0 To ldrMaxInd
                            lsFld = FtrRdr.GetPropertyName(lnIdx)
                            ' Only properties whose upper-cased name is in the compare list become
                            ' columns, under their own names. Geometry properties are never added, and
                            ' types other than Double, Int32 and String are stored as text.
                            If Array.IndexOf(RestrictedFieldNameArr, lsFld.ToUpper) >= 0 Then
                                Select Case FtrRdr.GetPropertyType(lsFld)
                                    Case MgPropertyType.Double
                                        ldtTable.Columns.Add(New Data.DataColumn(lsFld, GetType(Double), ""))
                                    Case MgPropertyType.Int32
                                        ldtTable.Columns.Add(New Data.DataColumn(lsFld, GetType(Integer), ""))
                                    Case MgPropertyType.String
                                        ldtTable.Columns.Add(New Data.DataColumn(lsFld, GetType(String), ""))
                                    Case MgPropertyType.Geometry
                                        'nix
                                    Case Else
                                        ldtTable.Columns.Add(New Data.DataColumn(lsFld, GetType(String), ""))
                                End Select
                            End If
                        Next
                    End If
                    createTableStructure = ldtTable

                Catch exErr As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.createTableStructure", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

                End Try
            End If
        End Function

        ''' <summary>
        ''' Appends one row for the reader's current record. Entity gets the geometry object,
        ''' ShapeName the shape name, and FoundRow is left empty for the pairing step. Each
        ''' attribute column gets the property of the same name, read with the getter that matches
        ''' its property type, and null properties stay DBNull. Returns False only when building or
        ''' adding the row throws; when the guard skips the row it still returns True.
        ''' </summary>
        Private Shared Function createRowData(ByRef Table As Data.DataTable, ByRef FtrRdr As MgFeatureReader, ByRef Ent As FdoCompareGeom, _
                                ByVal ShapeName As String) As Boolean

            createRowData = True
            Dim lrRowData As Data.DataRow
            Dim lsFld As String

            If Not (Table Is Nothing OrElse Table.Columns.Count <= 0 OrElse Ent Is Nothing OrElse FtrRdr Is Nothing) Then
                Try
                    lrRowData = Table.NewRow
                    For Each ldc As Data.DataColumn In Table.Columns
                        lsFld = ldc.ColumnName
                        If lsFld = "Entity" Then
                            lrRowData.Item("Entity") = Ent
                        ElseIf lsFld = "ShapeName" Then
                            lrRowData.Item("ShapeName") = ShapeName
                        ElseIf lsFld = "FoundRow" Then
                            lrRowData.Item("FoundRow") = Nothing
                        ElseIf Not (FtrRdr.IsNull(ldc.ColumnName)) Then
                            Select Case FtrRdr.GetPropertyType(ldc.ColumnName)
                                Case MgPropertyType.Double
                                    lrRowData.Item(ldc.ColumnName) = FtrRdr.GetDouble(ldc.ColumnName)
                                Case MgPropertyType.Int32
                                    lrRowData.Item(ldc.ColumnName) = FtrRdr.GetInt32(ldc.ColumnName)
                                Case MgPropertyType.String
                                    lrRowData.Item(ldc.ColumnName) = FtrRdr.GetString(ldc.ColumnName)
                                Case MgPropertyType.Geometry
                                    'nix
                                Case Else
                                    lrRowData.Item(ldc.ColumnName) = FtrRdr.GetString(ldc.ColumnName)
                            End Select
                        End If
                    Next
                    Table.Rows.Add(lrRowData)
                    createRowData = True

                Catch exErr As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.createRowData", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    createRowData = False

                End Try
            End If
        End Function

        ''' <summary>
        ''' Compares the attribute columns of two rows as text and stops at the first difference.
        ''' DBNull on both sides counts as equal and DBNull on one side as different; otherwise the
        ''' ToString results must match exactly, so Integer 7 and String "7" match while "abc" and
        ''' "ABC" do not. Nothing for either row, or an exception such as a column missing from
        ''' Row2's table, yields False.
        ''' </summary>
        Private Shared Function isRowEqual(ByRef Row1 As Data.DataRow, ByRef Row2 As Data.DataRow) As Boolean

            isRowEqual = True
            If Not (Row1 Is Nothing OrElse Row2 Is Nothing) Then
                Try
                    ' Columns come from Row1's table and are looked up by name in Row2, so only
                    ' the first shape's attribute columns decide the result.
                    For Each ldc As Data.DataColumn In Row1.Table.Columns
                        Select Case ldc.ColumnName
                            Case "Entity", "ShapeName", "FoundRow"
                                'do not check attributes ShpNam and Geoms
                            Case Else
                                If IsDBNull(Row1.Item(ldc.ColumnName)) AndAlso IsDBNull(Row2.Item(ldc.ColumnName)) Then
                                    'nix 
                                ElseIf IsDBNull(Row1.Item(ldc.ColumnName)) AndAlso Not (IsDBNull(Row2.Item(ldc.ColumnName))) Then
                                    isRowEqual = False
                                ElseIf Not (IsDBNull(Row1.Item(ldc.ColumnName))) AndAlso IsDBNull(Row2.Item(ldc.ColumnName)) Then
                                    isRowEqual = False
                                ElseIf Not (Row1.Item(ldc.ColumnName).ToString = Row2.Item(ldc.ColumnName).ToString) Then
                                    isRowEqual = False
                                End If
                        End Select
                        If Not (isRowEqual) Then Exit For
                    Next

                Catch exErr As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.isRowEqual", exErr, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    isRowEqual = False

                End Try
            Else
                isRowEqual = False
            End If
        End Function

        Partial Private Class FdoCompareGeom

            Private pPntCollOK As Boolean
            ''' <summary>
            ''' Vertices in reading order; createAcadGeom builds the drawn entity from them and
            ''' drawErrGeom3 compares them.
            ''' </summary>
            Private pPntColl As Autodesk.AutoCAD.Geometry.Point3dCollection
            Private pLength As Double
            Private pArea As Double
            ''' <summary>
            ''' Holds an MgGeometryType value as an Integer; createAcadGeom compares it with Point
            ''' and Polygon to choose the kind of entity.
            ''' </summary>
            Private pGeomType As Integer
            Private pTolerance As Double

            ''' <summary>
            ''' Bounding box whose corners compareVectorOne measures against those of the other
            ''' geometry.
            ''' </summary>
            Private pExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d
            Private pExtentsTolO As Autodesk.AutoCAD.DatabaseServices.Extents3d
            Private pExtentsTolI As Autodesk.AutoCAD.DatabaseServices.Extents3d
            ''' <summary>
            ''' Centre point that compareVectorOne compares with the other geometry's Center2D.
            ''' </summary>
            Private pCenter2D As Autodesk.AutoCAD.Geometry.Point3d
            Private pCenter2DEvaluated As Boolean

            ''' <summary>
            ''' Returns a new entity that is not yet in any database; the drawing passes set its
            ''' layer and append it inside their own transaction.
            ''' </summary>
            Friend Function createAcadGeom() As Autodesk.AutoCAD.DatabaseServices.Entity
                createAcadGeom = Nothing

                ' Type Point is drawn as a point at the first vertex. Every other type becomes a
                ' polyline in plan with Z dropped, closed only for type Polygon.
                If pGeomType = MgGeometryType.Point Then
                    'return point
                    createAcadGeom = New Autodesk.AutoCAD.DatabaseServices.DBPoint(pPntColl(0))

                Else
                    Dim lPolyline As Autodesk.AutoCAD.DatabaseServices.Polyline = New Autodesk.AutoCAD.DatabaseServices.Polyline
                    For lnCnt As Integer = 0 To pPntColl.Count - 1
                        ' A bulge of 0 and widths of 0 give straight segments of zero width.
                        lPolyline.AddVertexAt(lnCnt, New Autodesk.AutoCAD.Geometry.Point2d(pPntColl(lnCnt).X, pPntColl(lnCnt).Y), 0, 0, 0)
                    Next
                    If pGeomType = MgGeometryType.Polygon Then lPolyline.Closed = True
                    createAcadGeom = lPolyline
                End If
            End Function

            ''' <summary>
            ''' Returns the stored collection itself, so a caller that changes it also changes this
            ''' geometry.
            ''' </summary>
            Friend ReadOnly Property PntColl() As Autodesk.AutoCAD.Geometry.Point3dCollection
                Get
                    Return pPntColl
                End Get
            End Property

            Friend ReadOnly Property Length() As Double
                Get
                    Return pLength
                End Get
            End Property

            Friend ReadOnly Property Area() As Double
                Get
                    Return pArea
                End Get
            End Property

            Friend ReadOnly Property Extents() As Autodesk.AutoCAD.DatabaseServices.Extents3d
                Get
                    Return pExtents
                End Get
            End Property

            Friend ReadOnly Property ExtentsTolO() As Autodesk.AutoCAD.DatabaseServices.Extents3d
                Get
                    Return pExtentsTolO
                End Get
            End Property

            Friend ReadOnly Property ExtentsTolI() As Autodesk.AutoCAD.DatabaseServices.Extents3d
                Get
                    Return pExtentsTolI
                End Get
            End Property

            ''' <summary>
            ''' Scores how well another geometry lines up with this one. The distance between the
            ''' two minimum corners, between the two maximum corners and between the centres must
            ''' each be within ExtentsTolerance, and the score is their sum, with lower being
            ''' better. Otherwise it returns Double.MaxValue, which getShapeCompareDiff treats as no
            ''' match. Example with tolerance 0.5: corner gaps of 0.1 and 0.2 and a centre gap of
            ''' 0.15 give 0.45, while a corner gap of 0.6 gives Double.MaxValue.
            ''' </summary>
            Friend Function compareVectorOne(ByRef Geom As FdoCompareGeom, ByVal ExtentsTolerance As Double) As Double
                Dim ldblExtendsDist As Double

                'quick check for shape in same bounding box

                compareVectorOne = Double.MaxValue

                ' The checks are nested, so each later distance is computed only if the earlier
                ' ones passed.
                ldblExtendsDist = Geom.Extents.MinPoint.DistanceTo(pExtents.MinPoint)
                If ldblExtendsDist <= ExtentsTolerance Then
                    Dim ldblExtendsDist2 As Double

                    ldblExtendsDist2 = Geom.Extents.MaxPoint.DistanceTo(pExtents.MaxPoint)
                    If ldblExtendsDist2 <= ExtentsTolerance Then
                        'measure distance of centers of geoms
                        If pCenter2D.DistanceTo(Geom.Center2D) <= ExtentsTolerance Then
                            compareVectorOne = ldblExtendsDist + ldblExtendsDist2 + pCenter2D.DistanceTo(Geom.Center2D)
                        End If
                    End If
                End If

            End Function

        End Class

    End Class

End Namespace
