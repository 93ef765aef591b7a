' Compares two shape layers of the current AutoCAD Map document feature by feature and draws the
' differences into the drawing as error geometry. getShapeGeoms reads every feature of each layer
' through the MapGuide feature service into a DataTable whose rows hold a FdoCompareGeom
' (flattened 2D points, extents, length, area) plus the selected attribute columns.
' getShapeCompareDiff pairs rows of the two tables by extents and midpoint distance and links
' partners through the FoundRow column of both rows. It then runs three checks in order:
' geometries without a partner, attribute mismatches of pairs, and vertices of pairs with no
' counterpart within the tolerance. Each check uses its own transaction, appends entities to model
' space on dedicated layers and reports nonzero counts through the messaging helper, so the
' pairing must finish before any drawing step reads FoundRow.
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Xml.Serialization
Imports OSGeo.MapGuide
Imports Autodesk.Gis.Map.Platform
Imports System.Data

''' <summary>
''' Holds only shared members; the nested FdoCompareGeom carries the per-feature geometry, and
''' DataTable rows carry everything else from one step to the next.
''' </summary>
Public Class TORTERIOFdoCompare


#Region "/// internal classes for comparing ///"

    ''' <summary>
    ''' Flattened 2D snapshot of one FDO feature's geometry, filled by one of two constructors and
    ''' afterwards only read. Every point gets Z = 0, so all distances and extents are planar. The
    ''' table column "Entity" stores one instance per row, and the pairing, drawing and vertex steps
    ''' all read it back from there.
    ''' </summary>
    Private Class FdoCompareGeom

#Region "/// private declarations ///"
        ''' <summary>
        ''' Set to True only at the end of a constructor's Try block, so it stays False when
        ''' building the points threw.
        ''' </summary>
        Private pPntCollOK As Boolean = False
        ''' <summary>
        ''' Vertices in source order; for closed input the first point is repeated at the end by the
        ''' first constructor, so consecutive pairs cover every edge including the closing one.
        ''' </summary>
        Private pPntColl As Point3dCollection = New Point3dCollection
        Private pLength As Double = 0.0
        Private pArea As Double = 0.0
        ''' <summary>
        ''' Holds an MgGeometryType value; createAcadGeom uses it to choose between a point and a
        ''' polyline and to decide whether the polyline is closed.
        ''' </summary>
        Private pGeomType As Integer = 0
        Private pTolerance As Double = 0.0
        ''' <summary>
        ''' Axis-aligned bounds of the points. The two tolerance extents are filled only by the
        ''' point constructor (outer grown by the tolerance, inner equal to the bounds); the line
        ''' and polygon constructor leaves them at their default.
        ''' </summary>
        Private pExtents As Extents3d = Nothing
        Private pExtentsTolO As Extents3d = Nothing
        Private pExtentsTolI As Extents3d = Nothing

        ''' <summary>
        ''' Midpoint of pExtents, computed in Center2D from the bounds.
        ''' </summary>
        Private pCenter2D As Point3d = Nothing
        Private pCenter2DEvaluated As Boolean = False

#End Region

        ''' <summary>
        ''' Builds the point list from the iterator, tracking min and max X and Y and summing
        ''' segment lengths as each point arrives. Reset comes first so an iterator that was already
        ''' walked still yields all coordinates. The stored area is the absolute value of Area, so
        ''' ring orientation does not change it, and the stored length is the sum computed here from
        ''' the points. Example: (0,0),(3,0),(3,4) with Closed True gives segments 3 and 4, then the
        ''' appended closing point (0,0) adds 5, so the length is 12.
        ''' </summary>
        Friend Sub New(ByRef MgCoordIt As MgCoordinateIterator, ByVal GeomType As Integer, ByVal Closed As Boolean, ByVal Length As Double, ByVal Area As Double, ByVal Tolerance As Double)

            ' Start at opposite extremes so the first coordinate sets both the minimum and the
            ' maximum.
            Dim XMin As Double = Double.MaxValue
            Dim YMin As Double = Double.MaxValue
            Dim XMax As Double = Double.MinValue
            Dim YMax As Double = Double.MinValue

            pGeomType = GeomType

            MgCoordIt.Reset()
            Try

                Dim CurLength As Double = 0.0

                Do While MgCoordIt.MoveNext
                    Dim MgCoordCur As MgCoordinate = MgCoordIt.GetCurrent
                    Dim Pnt3D As New Point3d(MgCoordCur.X, MgCoordCur.Y, 0.0)
                    pPntColl.Add(Pnt3D)
                    If Pnt3D.X < XMin Then
                        XMin = Pnt3D.X
                    End If
                    If Pnt3D.Y < YMin Then
                        YMin = Pnt3D.Y
                    End If
                    If Pnt3D.X > XMax Then
                        XMax = Pnt3D.X
                    End If
                    If Pnt3D.Y > YMax Then
                        YMax = Pnt3D.Y
                    End If

                    ' Adds the segment from the previous point to the one just added; the first
                    ' point has no predecessor.
                    If pPntColl.Count > 1 Then
                        CurLength += pPntColl(pPntColl.Count - 2).DistanceTo(pPntColl(pPntColl.Count - 1))
                    End If
                Loop

                ' Closes the ring only when its ends differ, so input that already repeats its
                ' first point gets no zero-length extra segment. If the iterator produced no
                ' points, pPntColl(0) throws and the Catch leaves the instance with default
                ' length, area and extents.
                If Closed AndAlso pPntColl(0).DistanceTo(pPntColl(pPntColl.Count - 1)) > 0.0 Then
                    pPntColl.Add(pPntColl(0))
                    ' Always true here, because the list held at least one point before the
                    ' append.
                    If pPntColl.Count > 1 Then
                        CurLength += pPntColl(pPntColl.Count - 2).DistanceTo(pPntColl(pPntColl.Count - 1))
                    End If
                End If

                pLength = CurLength
                pArea = Math.Abs(Area)
                pTolerance = Tolerance
                ' The extents are flattened to Z = 0, matching the points.
                pExtents = New Extents3d(New Point3d(XMin, YMin, 0.0), New Point3d(XMax, YMax, 0.0))

                pPntCollOK = True
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating point-collection from Fdo-object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.FdoCompareGeom.New", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Single-point variant: the extents collapse to the point itself and ExtentsTolO grows it
        ''' by Tolerance on each side. Example: point (10,20) with tolerance 0.5 gives outer extents
        ''' (9.5,19.5)-(10.5,20.5). Length and area stay 0.
        ''' </summary>
        Friend Sub New(ByRef MgGeom As MgCoordinate, ByVal Tolerance As Double)

            pGeomType = MgGeometryType.Point
            Try
                pPntColl.Add(New Point3d(MgGeom.X, MgGeom.Y, 0.0))
                pTolerance = Tolerance
                pExtents = New Extents3d(pPntColl.Item(0), pPntColl.Item(0))
                pExtentsTolO = New Extents3d(New Point3d(pPntColl.Item(0).X - Tolerance, pPntColl.Item(0).Y - Tolerance, 0.0), New Point3d(pPntColl.Item(0).X + Tolerance, pPntColl.Item(0).Y + Tolerance, 0.0))

                ' For a point the inner tolerance extents are the point's own extents.
                pExtentsTolI = pExtents

                pPntCollOK = True
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating point-collection from Fdo-object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.FdoCompareGeom.New", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Turns the stored points into a new entity that is not yet in the database: a DBPoint for
        ''' points, otherwise a lightweight polyline with zero bulges and widths. The caller must
        ''' append it to a block table record and register it with its transaction.
        ''' </summary>
        Friend Function createAcadGeom() As Entity

            Dim RetVal As Entity = Nothing

            If pGeomType = MgGeometryType.Point Then
                RetVal = New DBPoint(pPntColl.Item(0))
            Else
                Dim pLine As New Polyline

                For i As Integer = 0 To pPntColl.Count - 1
                    pLine.AddVertexAt(i, New Point2d(pPntColl.Item(i).X, pPntColl.Item(i).Y), 0.0, 0.0, 0.0)
                Next
                ' Only polygons are flagged Closed; closed line strings already end on their first
                ' point from the constructor, so they still draw as a closed outline.
                If pGeomType = MgGeometryType.Polygon Then
                    pLine.Closed = True
                End If
                RetVal = pLine
            End If
            Return RetVal
        End Function

#Region "/// public properties ///"

        Friend ReadOnly Property PntColl As Point3dCollection
            Get
                Return pPntColl
            End Get
        End Property

        Friend ReadOnly Property Length As Double
            Get
                Return pLength
            End Get
        End Property

        Friend ReadOnly Property Area As Double
            Get
                Return pArea
            End Get
        End Property

        Friend ReadOnly Property Extents As Extents3d
            Get
                Return pExtents
            End Get
        End Property

        Friend ReadOnly Property ExtentsTolO As Extents3d
            Get
                Return pExtentsTolO
            End Get
        End Property

        Friend ReadOnly Property ExtentsTolI As Extents3d
            Get
                Return pExtentsTolI
            End Get
        End Property

        ''' <summary>
        ''' Midpoint of the extents in X and Y, derived from pExtents when read. Example: extents
        ''' (0,0)-(10,4) give (5,2,0).
        ''' </summary>
        Friend ReadOnly Property Center2D As Point3d
            Get
                If pCenter2DEvaluated = False Then
                    pCenter2D = New Point3d((pExtents.MinPoint.X + pExtents.MaxPoint.X) / 2.0, (pExtents.MinPoint.Y + pExtents.MaxPoint.Y) / 2.0, 0.0)
                End If

                Return pCenter2D
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Scores how well Geom matches this instance: the distance between the minimum corners,
        ''' then between the maximum corners, then between the extent midpoints, each checked
        ''' against ExtentsTolerance in turn and summed only when all three pass. Any failure
        ''' returns Double.MaxValue, which the pairing loop never accepts because it keeps only
        ''' strictly smaller scores. Example: extents (0,0)-(10,10) against (0.1,0)-(10,10.2) with
        ''' tolerance 0.5 give 0.1, 0.2 and about 0.112, so the score is about 0.412.
        ''' </summary>
        Friend Function compareVectorOne(ByRef Geom As TORTERIOFdoCompare.FdoCompareGeom, ByVal ExtentsTolerance As Double) As Double
            Dim RetVal As Double = Double.MaxValue
            'Extents (Rechtecksfeld in dem das Objekt liegt)
            'und Schwerpunkt des Objekts muss im Feld der jeweils anderen Variante liegen
            Dim ext1 As Double = Geom.Extents.MinPoint.DistanceTo(pExtents.MinPoint)
            If ext1 <= ExtentsTolerance Then
                Dim ext2 As Double = Geom.Extents.MaxPoint.DistanceTo(pExtents.MaxPoint)
                If ext2 <= ExtentsTolerance Then
                    Dim ext3 As Double = Center2D.DistanceTo(Geom.Center2D)
                    If ext3 <= ExtentsTolerance Then
                        RetVal = ext1 + ext2 + ext3
                    End If
                End If
            End If

            Return RetVal
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Runs the whole comparison and returns True when a current map exists and both shapes yielded
    ''' at least one row; the counts of the drawing steps are only reported, never returned.
    ''' Tolerance feeds the geometry objects and both vertex thresholds, while ToleranceExtents only
    ''' governs the pairing. Each later stage runs only while RetVal is still True, so a missing map
    ''' or an empty first shape skips everything after it.
    ''' </summary>
    Public Shared Function getShapeCompareDiff(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ShpName1 As String, ByVal ShpName2 As String, ByVal CompareFieldArr As String(), ByVal Tolerance As Double, ByVal ToleranceExtents As Double) As Boolean
        Dim pMap As Autodesk.Gis.Map.Platform.AcMapMap = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap()
        Dim RetValGeom1 As DataTable = Nothing
        Dim RetValGeom2 As DataTable = Nothing

        ' Without a current map nothing is read and the function returns False.
        Dim RetVal As Boolean = (Not (pMap Is Nothing))
        ' The field names are upper-cased in place, so the caller's array changes too.

        'Feldnamen auf UPPER wandeln
        If Not (CompareFieldArr Is Nothing) Then
            ' GetUpperBound(0) is -1 for a zero-length array, so empty arrays skip the loop.
            If Not (CompareFieldArr.GetUpperBound(0) < 0) Then
                For i As Integer = 0 To CompareFieldArr.GetUpperBound(0)
                    ' createTableStructure matches upper-cased property names against these
                    ' entries, so they must be upper case before the shapes are read.
                    CompareFieldArr(i) = CompareFieldArr(i).ToUpper
                Next
            End If
        End If

        'Zuerst Objekte + Attribute aus der FDO-Datenbank in entsprechende 
        'Geometrieobjekte umwandeln

        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & ShpName1, True, True, True)
            ' getShapeGeoms returns Nothing on failure; both Nothing and an empty table stop the
            ' comparison here.
            RetValGeom1 = getShapeGeoms(AcadDoc, pMap, ShpName1, CompareFieldArr, Tolerance)
            RetVal = ((Not (RetValGeom1 Is Nothing)) AndAlso (RetValGeom1.Rows.Count > 0))
        End If

        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & ShpName2, True, True, True)
            RetValGeom2 = getShapeGeoms(AcadDoc, pMap, ShpName2, CompareFieldArr, Tolerance)
            RetVal = ((Not (RetValGeom2 Is Nothing)) AndAlso (RetValGeom2.Rows.Count > 0))
        End If

        'Geometrievergleich der Shapes 
        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Geometrischer Vergleich Shapeinformationen", True, True, True)

            ' Greedy pairing: each row of the first table, in table order, takes the unmatched row
            ' of the second table with the smallest score, so an earlier row can claim a candidate
            ' that a later row would have fit better. A row whose scores are all Double.MaxValue
            ' stays unmatched.
            For Each RwGeom1 As DataRow In RetValGeom1.Rows
                Dim RwSel As DataRow = Nothing
                Dim FldSumTolSel As Double = Double.MaxValue

                For Each RwGeom2 As DataRow In RetValGeom2.Rows
                    ' Rows already claimed by an earlier first-table row are skipped, so each
                    ' second-table row is linked at most once.
                    If IsDBNull(RwGeom2("FoundRow")) = True Then
                        Dim geom1 As FdoCompareGeom = CType(RwGeom1("Entity"), FdoCompareGeom)
                        Dim FldSumTolCur As Double = geom1.compareVectorOne(CType(RwGeom2("Entity"), FdoCompareGeom), ToleranceExtents)
                        If FldSumTolCur < FldSumTolSel Then
                            RwSel = RwGeom2
                            FldSumTolSel = FldSumTolCur
                        End If
                    End If
                Next
                If Not (RwSel Is Nothing) Then
                    ' The link is stored both ways: drawErrGeom reads FoundRow on both tables,
                    ' while drawErrGeom2 and drawErrGeom3 follow it from the first table only.
                    RwGeom1("FoundRow") = RwSel
                    RwSel("FoundRow") = RwGeom1
                End If
            Next

        End If

        'Ergebnis ausgeben
        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Fehlerpolylinien zeichnen", True, True, True)
            ' Geometries left without a partner in either table are drawn on one layer per shape,
            ' named after that shape. Example: shape "A" gives the layer
            ' "FdoCompareErr_GeomErr_A".
            Dim ErrCnt1 As Integer = drawErrGeom(AcadDoc, RetValGeom1, "FdoCompareErr_GeomErr_" & ShpName1)
            Dim ErrCnt2 As Integer = drawErrGeom(AcadDoc, RetValGeom2, "FdoCompareErr_GeomErr_" & ShpName2)
            If ErrCnt1 > 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Geoms in '" & ShpName1 & "' not found in '" & ShpName2 & "': " & ErrCnt1.ToString, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            If ErrCnt2 > 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Geoms in '" & ShpName2 & "' not found in '" & ShpName1 & "': " & ErrCnt2.ToString, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        'Attributvergleich der Shapes 
        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Attributs-Vergleich Shapeinformationen", True, True, True)
            ' Only pairs are checked, seen from the first table; a pair counts once however many
            ' attributes differ.
            Dim ErrCnt As Integer = drawErrGeom2(AcadDoc, RetValGeom1, "FdoCompareErr_AttribErr")
            If ErrCnt > 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Attributes in '" & ShpName1 & "' not equal to '" & ShpName2 & "': " & ErrCnt.ToString, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        'Vertexvergleich der Shapes 
        If RetVal = True Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & "Vertex-Vergleich Shapeinformationen", True, True, True)
            ' Tolerance is passed as both the vertex radius and the perpendicular threshold; the
            ' count is the number of error lines drawn in both directions, not the number of
            ' pairs.
            Dim ErrCnt As Integer = drawErrGeom3(AcadDoc, RetValGeom1, "FdoCompareErr_VertexErr", ShpName1, ShpName2, Tolerance, Tolerance)
            If ErrCnt > 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("VertexError (ErrorLines) in '" & ShpName1 & "' not equal to '" & ShpName2 & "': " & ErrCnt.ToString, "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.getShapeCompareDiff", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        Return RetVal
    End Function
    ''' <summary>
    ''' Reads every feature of the layer found for ShpName into a new table built by
    ''' createTableStructure, adding one row per polygon, line string or point feature. Polygons
    ''' contribute only their exterior ring, so holes are not compared, and other geometry types are
    ''' reported and skipped. Returns Nothing when CurrentMap is Nothing or when reading throws, in
    ''' which case the partly filled table is not returned.
    ''' </summary>
    Public Shared Function getShapeGeoms(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef CurrentMap As Autodesk.Gis.Map.Platform.AcMapMap, ByVal ShpName As String, ByVal RestrictedFieldNameArr As String(), ByVal Tolerance As Double) As DataTable
        Dim RetVal As DataTable = Nothing
        Dim TmpTable As DataTable = Nothing

        Try

            Dim MapOK As Boolean = (Not (CurrentMap Is Nothing))

            ' Resolved before the map check, inside the outer Try whose handler catches
            ' MgException.
            Dim lay As MgLayerBase = TORTERIO.ObleTia.AcadVersionSpecific.getShpLayer(ShpName)
            Dim class_name As String = lay.GetFeatureClassName()

            If MapOK Then

                Try

                    ' now, open the database
                    Dim featureService As MgFeatureService = CType(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                    Dim resourceId As MgResourceIdentifier = New MgResourceIdentifier(lay.GetFeatureSourceId())

                    ' query using no filters - fetch everything
                    Dim query As MgFeatureQueryOptions = New MgFeatureQueryOptions()
                    ' Default query options carry no filter, so the reader returns every feature
                    ' of the class.
                    Dim featureReader As MgFeatureReader = featureService.SelectFeatures(resourceId, class_name, query)

                    'first basictable with restricted fields 
                    TmpTable = createTableStructure(featureReader, ShpName, RestrictedFieldNameArr)

                    ' now, loop through the selected features and read the feature geometry
                    Dim agfReaderWriter As MgAgfReaderWriter = New MgAgfReaderWriter()
                    Do While featureReader.ReadNext() = True
                        ' Uses the class's default geometry property, so a feature is compared on
                        ' that property only.
                        Dim byteReader As MgByteReader = featureReader.GetGeometry(featureReader.GetClassDefinition().DefaultGeometryPropertyName)
                        Dim geometry As MgGeometry = agfReaderWriter.Read(byteReader)

                        Dim coordinates As MgCoordinateIterator = Nothing

                        Select Case geometry.GeometryType

                            Case MgGeometryType.Polygon
                                Dim mgPoly As MgPolygon = CType(geometry, MgPolygon)
                                ' Exterior ring only; it is passed as closed so the constructor
                                ' ends the point list on its first point.
                                coordinates = mgPoly.ExteriorRing.Coordinates

                                'Pruefen und in entsprechendes Objekt umwandeln und in Table uebertragen
                                Dim pGeom As New FdoCompareGeom(coordinates, MgGeometryType.Polygon, True, mgPoly.GetLength(), mgPoly.GetArea(), Tolerance)
                                If Not (pGeom Is Nothing) Then
                                    createRowData(TmpTable, featureReader, pGeom, ShpName)
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                End If

                            Case MgGeometryType.LineString
                                Dim mgLine As MgLineString = CType(geometry, MgLineString)
                                coordinates = mgLine.GetCoordinates()

                                'Pruefen und in entsprechendes Objekt umwandeln und in Table uebertragen
                                Dim pGeom As New FdoCompareGeom(coordinates, MgGeometryType.LineString, mgLine.IsClosed(), mgLine.GetLength(), 0.0, Tolerance)
                                If Not (pGeom Is Nothing) Then
                                    createRowData(TmpTable, featureReader, pGeom, ShpName)
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                End If

                            Case MgGeometryType.Point
                                Dim mgCoord As MgCoordinate = CType(geometry, MgPoint).Coordinate

                                'Pruefen und in entsprechendes Objekt umwandeln und in Table uebertragen
                                Dim pGeom As New FdoCompareGeom(mgCoord, Tolerance)
                                If Not (pGeom Is Nothing) Then
                                    createRowData(TmpTable, featureReader, pGeom, ShpName)
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting vertizes from Fdo-Object", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                End If

                            Case Else
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Converting Fdo-Geometrytype '" & geometry.GeometryType.ToString & "' not implemented", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        End Select
                    Loop
                    ' Remember to close the reader when done
                    featureReader.Close()

                    RetVal = TmpTable

                Catch ex As System.Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der Geometrie aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    MapOK = False
                Finally

                End Try

            End If

        Catch ex1 As MgException
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex1, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Draws every row of Table whose FoundRow is DBNull, meaning geometry without a partner, and
    ''' returns how many it drew. The transaction, the model space and the error layer are opened
    ''' only when the first such row appears, so a fully matched table leaves the drawing untouched.
    ''' On an exception the transaction is disposed without Commit, which discards everything
    ''' appended in this call, yet the count reached so far is still returned.
    ''' </summary>
    Private Shared Function drawErrGeom(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Table As DataTable, ByVal ErrLayerName As String) As Integer
        Dim RetVal As Integer = 0

        Dim trans As Transaction = Nothing
        Dim acModelSpace As BlockTableRecord = Nothing
        Dim ObjLay As ObjectId = ObjectId.Null

        Try
            For Each Row As DataRow In Table.Rows
                'Rote Fehlerpolylinien zeichnen
                If IsDBNull(Row("FoundRow")) = True Then
                    If trans Is Nothing Then trans = AcadDoc.TransactionManager.StartTransaction()

                    If acModelSpace Is Nothing Then
                        acModelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trans, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    End If

                    ' ObjectId.Null is not valid, so createLayer runs once per call and later rows
                    ' reuse the id.
                    If ObjLay.IsValid = False Then
                        ObjLay = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName, 1, -1, 0.0, "", True, True, 0)
                    End If

                    Dim pPoly As Entity = CType(Row("Entity"), FdoCompareGeom).createAcadGeom
                    pPoly.LayerId = ObjLay
                    acModelSpace.AppendEntity(pPoly)
                    ' Registers the entity with the transaction so it is committed or discarded
                    ' together with the rest.
                    trans.AddNewlyCreatedDBObject(pPoly, True)
                    RetVal = RetVal + 1
                End If
            Next

            If Not (trans Is Nothing) Then trans.Commit()
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If Not (trans Is Nothing) Then
                trans.Dispose()
                trans = Nothing
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same drawing pattern as drawErrGeom, but for paired rows whose attribute values differ from
    ''' their partner according to isRowEqual. Only the geometry of the row in Table is drawn, not
    ''' the partner's, on the single layer ErrLayerName.
    ''' </summary>
    Private Shared Function drawErrGeom2(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Table As DataTable, ByVal ErrLayerName As String) As Integer
        Dim RetVal As Integer = 0

        Dim trans As Transaction = Nothing
        Dim acModelSpace As BlockTableRecord = Nothing
        Dim ObjLay As ObjectId = ObjectId.Null

        Try
            For Each Row As DataRow In Table.Rows
                'Rote Fehlerpolylinien zeichnen
                If IsDBNull(Row("FoundRow")) = False Then
                    Dim RowFound As DataRow = CType(Row("FoundRow"), DataRow)
                    ' With no attribute columns in the table isRowEqual has nothing to compare and
                    ' returns True, so no row is drawn.
                    If isRowEqual(Row, RowFound) = False Then
                        If trans Is Nothing Then trans = AcadDoc.TransactionManager.StartTransaction()

                        If acModelSpace Is Nothing Then
                            acModelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trans, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                        End If

                        If ObjLay.IsValid = False Then
                            ObjLay = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName, 1, -1, 0.0, "", True, True, 0)
                        End If

                        Dim pPoly As Entity = CType(Row("Entity"), FdoCompareGeom).createAcadGeom
                        pPoly.LayerId = ObjLay
                        acModelSpace.AppendEntity(pPoly)
                        trans.AddNewlyCreatedDBObject(pPoly, True)
                        RetVal = RetVal + 1
                    End If
                End If
            Next
            If Not (trans Is Nothing) Then trans.Commit()
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If Not (trans Is Nothing) Then
                trans.Dispose()
                trans = Nothing
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' For every pair, checks the vertices of each side against the other side and draws one line
    ''' per vertex without a close counterpart. Unlike the other draw functions it starts the
    ''' transaction and creates all four layers up front, then commits only when at least one line
    ''' was added, so with no errors the new layers are discarded too. Layer names join
    ''' ErrLayerName, the shape name and a suffix; example: ErrLayerName "E" and shape "A" give
    ''' "E_A_GrTol" and "E_A_KlTol".
    ''' </summary>
    Private Shared Function drawErrGeom3(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Table As DataTable, ByVal ErrLayerName As String, ByVal ShpName1 As String, ByVal ShpName2 As String, ByVal MaxDistVertex As Double, ByVal MaxDistPerpendicular As Double) As Integer
        Dim RetVal As Integer = 0

        Dim trans As Transaction = Nothing
        Dim acModelSpace As BlockTableRecord = Nothing
        Dim ObjLay1 As ObjectId = ObjectId.Null
        Dim ObjLay2 As ObjectId = ObjectId.Null
        Dim ObjLay3 As ObjectId = ObjectId.Null
        Dim ObjLay4 As ObjectId = ObjectId.Null

        Try
            trans = AcadDoc.TransactionManager.StartTransaction()

            acModelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trans, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

            ObjLay1 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName & "_" & ShpName1 & "_GrTol", 7, -1, 0.0, "", True, True, 0)
            ObjLay2 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName & "_" & ShpName1 & "_KlTol", 7, -1, 0.0, "", True, True, 0)
            ObjLay3 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName & "_" & ShpName2 & "_GrTol", 7, -1, 0.0, "", True, True, 0)
            ObjLay4 = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(trans, AcadDoc.Database, ErrLayerName & "_" & ShpName2 & "_KlTol", 7, -1, 0.0, "", True, True, 0)

            For Each Row As DataRow In Table.Rows
                If IsDBNull(Row("FoundRow")) = False Then
                    Dim PntColl1 As Point3dCollection = CType(Row("Entity"), FdoCompareGeom).PntColl
                    Dim PntColl2 As Point3dCollection = CType(CType(Row("FoundRow"), DataRow)("Entity"), FdoCompareGeom).PntColl

                    ' First direction: vertices of the first-table geometry against its partner,
                    ' on the layers named after ShpName1. The first layer argument receives lines
                    ' to the closest outline point when that point is farther than the tolerance;
                    ' the second receives lines to the nearest vertex when the outline is within
                    ' the tolerance.
                    Dim ErrObjCol1 As DBObjectCollection = drawErrGeom3_compareVertizes(PntColl1, PntColl2, MaxDistVertex, MaxDistPerpendicular, ObjLay1, ObjLay2)
                    If Not (ErrObjCol1 Is Nothing) AndAlso ErrObjCol1.Count > 0 Then
                        For Each pObj As Entity In ErrObjCol1
                            acModelSpace.AppendEntity(pObj)
                            trans.AddNewlyCreatedDBObject(pObj, True)
                        Next
                        RetVal = RetVal + ErrObjCol1.Count
                    End If

                    ' Reverse direction with the collections swapped, so vertices missing on
                    ' either side are found; these lines use the ShpName2 layers.
                    Dim ErrObjCol2 As DBObjectCollection = drawErrGeom3_compareVertizes(PntColl2, PntColl1, MaxDistVertex, MaxDistPerpendicular, ObjLay3, ObjLay4)
                    If Not (ErrObjCol2 Is Nothing) AndAlso ErrObjCol2.Count > 0 Then
                        For Each pObj As Entity In ErrObjCol2
                            acModelSpace.AppendEntity(pObj)
                            trans.AddNewlyCreatedDBObject(pObj, True)
                        Next
                        RetVal = RetVal + ErrObjCol2.Count
                    End If
                End If
            Next
            If RetVal > 0 Then trans.Commit()
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error occured during draw of FdoCompare-Objects (VertexCompare)", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.drawErrGeom3", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If Not (trans Is Nothing) Then
                trans.Dispose()
                trans = Nothing
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns new Line entities, not yet in the database, for each point of PntColl1 that has no
    ''' point of PntColl2 within MaxDistVertex; the caller appends them. An empty PntColl1 gives an
    ''' empty collection. The search polyline is built from PntColl2 only on the first miss, reused
    ''' for later points and disposed before returning.
    ''' </summary>
    Private Shared Function drawErrGeom3_compareVertizes(ByRef PntColl1 As Point3dCollection, ByRef PntColl2 As Point3dCollection, ByVal MaxDistVertex As Double, ByVal MaxDistPerpendicular As Double, ByRef LayID2 As ObjectId, ByRef LayID3 As ObjectId) As DBObjectCollection
        Dim RetVal As DBObjectCollection = New DBObjectCollection
        Dim SearchPoly As Polyline = Nothing
        'Vertex-Punkte aus PntColl1 mit Punkten in PntColl2 vergleichen
        For Each Pnt3DOne As Point3d In PntColl1

            Dim FoundVertex As Boolean = False
            Dim PntNearest As Point3d = New Point3d
            Dim DistNearest As Double = Double.MaxValue
            Dim PntPerpendicular As Point3d = New Point3d
            Dim DistPerpendicular As Double = Double.MaxValue

            ' Stops at the first vertex within MaxDistVertex; until then it tracks the closest
            ' vertex seen, so PntNearest holds the overall nearest vertex only when no match is
            ' found.
            For Each Pnt3DTwo As Point3d In PntColl2

                Dim CurDistance As Double = Pnt3DOne.DistanceTo(Pnt3DTwo)
                If CurDistance <= MaxDistVertex Then
                    'Vertex gefunden
                    FoundVertex = True
                    Exit For
                Else
                    'Naeheren Punkt merken fuer Revalidierung
                    If CurDistance < DistNearest Then
                        PntNearest = Pnt3DTwo
                        DistNearest = CurDistance
                    End If
                End If
            Next

            If FoundVertex = False Then
                ' Vertices are inserted at index 0, so the polyline runs in reverse order of
                ' PntColl2; it traces the same path, which is all GetClosestPointTo needs. It
                ' stays open, but closed rings already end on their first point, so the closing
                ' edge is part of it.
                If SearchPoly Is Nothing Then
                    'Zwischen erstem und letztem Punkt geht es schief, also Polygon erzeugen und damit arbeiten
                    SearchPoly = New Polyline
                    For Each Pnt3DPoly As Point3d In PntColl2
                        SearchPoly.AddVertexAt(0, New Point2d(Pnt3DPoly.X, Pnt3DPoly.Y), 0.0, 0.0, 0.0)
                    Next
                End If
                ' Passing False keeps the segments unextended, so the result lies on the outline
                ' itself.
                PntPerpendicular = SearchPoly.GetClosestPointTo(Pnt3DOne, False)
                DistPerpendicular = Pnt3DOne.DistanceTo(PntPerpendicular)
            End If

            If FoundVertex = False Then
                'Revalidierung des Punktes durch senkrechten Abstand zu
                'Linienstueck (vor und letzter Punkt vom obigen Array)
                If DistPerpendicular <= MaxDistPerpendicular Then
                    Dim line As New Line(Pnt3DOne, PntNearest)
                    'Polyline als Vertex im Shape nicht gefunden
                    line.LayerId = LayID3
                    RetVal.Add(line)

                Else
                    Dim line As New Line(Pnt3DOne, PntPerpendicular)
                    'Polyline als Vertex im Shape nicht gefunden
                    line.LayerId = LayID2
                    RetVal.Add(line)
                End If
            End If
        Next

        If Not (SearchPoly Is Nothing) Then
            SearchPoly.Dispose()
            SearchPoly = Nothing
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the empty table for one shape: three fixed columns, then one column per reader
    ''' property whose upper-cased name appears in RestrictedFieldNameArr. The entries must already
    ''' be upper case for the lookup to succeed, which getShapeCompareDiff ensures. Columns keep the
    ''' property's own spelling, which createRowData and isRowEqual later use as keys. With a
    ''' Nothing or empty array only the fixed columns exist, so the attribute check has nothing to
    ''' compare. Returns Nothing if FtrRdr is Nothing or reading the schema throws.
    ''' </summary>
    Private Shared Function createTableStructure(ByRef FtrRdr As MgFeatureReader, ByVal TableName As String, ByVal RestrictedFieldNameArr As String()) As DataTable
        Dim RetVal As DataTable = Nothing

        If Not (FtrRdr Is Nothing) Then
            Try
                Dim TmpTable As New DataTable(TableName)
                'column for fdocompare geometry definition
                TmpTable.Columns.Add(New DataColumn("Entity", GetType(FdoCompareGeom), ""))
                'column for ShapeName
                TmpTable.Columns.Add(New DataColumn("ShapeName", GetType(String), ""))
                'column for Linked Objects (ShapeCompare) 
                TmpTable.Columns.Add(New DataColumn("FoundRow", GetType(DataRow), ""))

                If Not (RestrictedFieldNameArr Is Nothing) Then
                    If Not (RestrictedFieldNameArr.GetUpperBound(0) < 0) Then
                        For i As Integer = 0 To FtrRdr.GetPropertyCount - 1
                            Dim PropName As String = FtrRdr.GetPropertyName(i)
                            If Array.IndexOf(RestrictedFieldNameArr, PropName.ToUpper) >= 0 Then
                                'Feld wird verarbeitet
                                Select Case FtrRdr.GetPropertyType(PropName)
                                    Case MgPropertyType.Double
                                        TmpTable.Columns.Add(New DataColumn(PropName, GetType(Double), ""))
                                    Case MgPropertyType.Int32
                                        TmpTable.Columns.Add(New DataColumn(PropName, GetType(Integer), ""))
                                    Case MgPropertyType.String
                                        TmpTable.Columns.Add(New DataColumn(PropName, GetType(String), ""))
                                    ' Geometry properties get no column; the geometry travels in
                                    ' Entity instead.
                                    Case MgPropertyType.Geometry
                                    Case Else
                                        'Other Datatypes -> String
                                        TmpTable.Columns.Add(New DataColumn(PropName, GetType(String), ""))
                                End Select

                            End If
                        Next
                    End If
                End If

                RetVal = TmpTable

            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.createTableStructure", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End If


        Return RetVal
    End Function

    ''' <summary>
    ''' Appends one row for the reader's current feature, so it must be called after a successful
    ''' ReadNext and before the next one. The fixed columns get the geometry and shape name,
    ''' FoundRow is cleared, and each attribute column is read by name with the getter matching its
    ''' property type; a null property leaves the cell DBNull. Returns True unless an exception
    ''' occurs, including when the preconditions skip the work.
    ''' </summary>
    Private Shared Function createRowData(ByRef Table As DataTable, ByRef FtrRdr As MgFeatureReader, ByRef Ent As FdoCompareGeom, ByVal ShapeName As String) As Boolean
        Dim retVal As Boolean = True
        If Not (Table Is Nothing) AndAlso Table.Columns.Count > 0 AndAlso Not (Ent Is Nothing) AndAlso Not (FtrRdr Is Nothing) Then

            Try
                'Table in Daten uebertragen
                Dim RwNew As DataRow = Table.NewRow
                For Each pCol As DataColumn In Table.Columns
                    Select Case pCol.ColumnName
                        Case "Entity"
                            RwNew("Entity") = Ent
                        Case "ShapeName"
                            RwNew("ShapeName") = ShapeName
                        Case "FoundRow"
                            ' Clears the link so the row starts unpaired for the matching loop.
                            RwNew("FoundRow") = Nothing
                        Case Else
                            If FtrRdr.IsNull(pCol.ColumnName) = False Then
                                Select Case FtrRdr.GetPropertyType(pCol.ColumnName)
                                    Case MgPropertyType.Double
                                        RwNew(pCol.ColumnName) = FtrRdr.GetDouble(pCol.ColumnName)
                                    Case MgPropertyType.Int32
                                        RwNew(pCol.ColumnName) = FtrRdr.GetInt32(pCol.ColumnName)
                                    Case MgPropertyType.String
                                        RwNew(pCol.ColumnName) = FtrRdr.GetString(pCol.ColumnName)
                                    Case MgPropertyType.Geometry
                                    Case Else
                                        'Other Datatypes -> String
                                        RwNew(pCol.ColumnName) = FtrRdr.GetString(pCol.ColumnName)
                                End Select
                            End If
                    End Select
                Next

                Table.Rows.Add(RwNew)

                retVal = True
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.createRowData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                retVal = False
            End Try
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Compares the attribute columns of Row1's table by name against Row2 and returns False at the
    ''' first difference. Values are compared as text via ToString, so 1 stored as Double and 1
    ''' stored as Integer count as equal. Two DBNull values are equal, a DBNull against a value is
    ''' not. A column missing in Row2's table makes the indexer throw, which is caught and returns
    ''' False, and Nothing for either row also gives False.
    ''' </summary>
    Private Shared Function isRowEqual(ByRef Row1 As DataRow, ByRef Row2 As DataRow) As Boolean
        Dim RetVal As Boolean = True

        If Not (Row1 Is Nothing) AndAlso Not (Row2 Is Nothing) Then
            Try
                For Each pCol As DataColumn In Row1.Table.Columns
                    Select Case pCol.ColumnName
                        Case "Entity"
                            ' handled in sub before
                        Case "ShapeName"
                            ' handled in sub before
                        Case "FoundRow"
                            ' handled in sub before
                        Case Else
                            If IsDBNull(Row1(pCol.ColumnName)) = True AndAlso IsDBNull(Row2(pCol.ColumnName)) = True Then
                                'kein Fehler wenn kein Wert vorhanden ist
                            ElseIf IsDBNull(Row1(pCol.ColumnName)) = True AndAlso IsDBNull(Row2(pCol.ColumnName)) = False Then
                                RetVal = False
                            ElseIf IsDBNull(Row1(pCol.ColumnName)) = False AndAlso IsDBNull(Row2(pCol.ColumnName)) = True Then
                                RetVal = False
                            ElseIf Row1(pCol.ColumnName).ToString <> Row2(pCol.ColumnName).ToString Then
                                RetVal = False
                            End If
                    End Select
                    If Not (RetVal) Then Exit For
                Next

            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.TORTERIOFdoCompare.isRowEqual", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                RetVal = False
            End Try

        Else
            RetVal = False
        End If


        Return RetVal

    End Function

End Class
