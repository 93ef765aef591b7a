' Imports FDO feature classes that are shown as layers of the current AutoCAD Map into the
' drawing, compares two such imports, and rewrites the thematic styling of a map layer.
' getShapeCompareDiff drives the comparison: getShapeCompareOptions collects the dialog settings,
' and getShapeGeoms turns each feature into model-space entities with one DataTable row per
' entity. The raster overload of compareGeom or the vertex overload then draws marker points,
' lines or texts. Each row's EntHandle links back to its entity, so later steps reopen entities by
' handle inside their own transactions instead of holding them. setShapeThematics builds a default
' layer definition, puts in one rule per display-representation item and stores the XML back as
' the layer's resource.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Gis.Map.Platform
Imports TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcMPolygon
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports OSGeo.MapGuide
Imports DataTable = System.Data.DataTable
Imports DataColumn = System.Data.DataColumn
Imports DataRow = System.Data.DataRow

Namespace TORTERIOFdoConn
Public Class TORTERIOFdoConn

    ''' <summary>
    ''' Tolerance shared by two steps: findPolyInTable uses it for the point-in-polygon test during
    ''' the raster comparison, and getShapeGeoms uses it when it turns polylines into MPolygon
    ''' loops. The dialog tolerance does not apply to either step.
    ''' </summary>
    Private Const pTolerance As Double = 0.001
    ''' <summary>
    ''' Unit type given to every point rule that createPointRule builds from a
    ''' display-representation item. It is independent of that item's own Units setting.
    ''' </summary>
    Private Const pUnitType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points

    Public Shared FdoIsActive As Boolean = True

    Public Shared ReadOnly Property FdoConnVersion() As String
        Get
            FdoConnVersion = "003.003"
        End Get
    End Property

    ''' <summary>
    ''' Only forwards to the version-specific helper. The content of the returned collection depends
    ''' entirely on that helper.
    ''' </summary>
    Public Shared Function getLoadedShapes() As Collection
        getLoadedShapes = AcadVersionSpecific.getLoadedShapes
    End Function

    ''' <summary>
    ''' Shows the compare dialog modally and copies its settings into the ByRef arguments. The
    ''' function returns True only when OK was pressed and exactly two files were chosen.
    ''' IDFieldNames and both tolerances are still written whenever OK was pressed, so a caller can
    ''' get them even when the result is False. Raster extents, raster distance, DrawLines and
    ''' CompareType are written only on success.
    ''' </summary>
    Public Shared Function getShapeCompareOptions(ByRef retShapeName1 As String, ByRef retShapeName2 As String, ByRef IDFieldNames As String, ByRef retTolerance As Double, ByRef retToleranceExtents As Double, _
                                                   ByRef retDrawLines As Boolean, ByRef retCompareType As Integer, ByRef retRasterExtents As Extents3d, ByRef retRasterDist As Vector3d) As Boolean
        Dim MyForm As F_FdoCompareOptions = Nothing
        Dim FieldsColl As Collection
        Dim tmpFieldsColl As Collection
        Dim CurName As String

        ' The result starts as False, so both Cancel and an exception report failure.
        getShapeCompareOptions = False
        MyForm = Nothing
        Try
            MyForm = New F_FdoCompareOptions
            MyForm.ShowDialog()

            If MyForm.ButtonPressed_OK = True Then

                ' Files and FieldNames are read before the count check, so the field names are
                ' processed even when the file selection is rejected.
                FieldsColl = MyForm.Files()
                tmpFieldsColl = MyForm.FieldNames

                ' The collection is 1-based, so items 1 and 2 are the first and the second shape.
                ' One file or three files leave the names and the compare options untouched.
                If Not FieldsColl Is Nothing AndAlso FieldsColl.Count = 2 Then
                    retShapeName1 = FieldsColl.Item(1)
                    retShapeName2 = FieldsColl.Item(2)
                    retDrawLines = MyForm.DrawLines
                    retCompareType = MyForm.CompareType
                    retRasterExtents = MyForm.RasterExtents
                    retRasterDist = MyForm.RasterDist
                    getShapeCompareOptions = True
                End If


                ' Joins the chosen field names with a leading separator and then strips the first
                ' character. For example, {"ID","NAME"} becomes ";ID;NAME" and then "ID;NAME". An
                ' empty or missing collection gives "", which the caller treats as no ID fields.
                If Not tmpFieldsColl Is Nothing AndAlso tmpFieldsColl.Count > 0 Then
                    IDFieldNames = ""
                    For Each CurName In tmpFieldsColl
                        IDFieldNames = IDFieldNames & ";" & CurName
                    Next
                    IDFieldNames = Mid(IDFieldNames, 2)
                Else
                    IDFieldNames = ""
                End If

                ' The tolerances are assigned outside the two-file check, so they follow the
                ' dialog even when the result is False.
                retTolerance = MyForm.Tolerance
                retToleranceExtents = MyForm.ToleranceExtents

            End If


        Catch ex As Exception
            ' Errors are logged to the message log without rethrowing. The caller then sees False
            ' and skips the whole comparison.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Abfrage der Shape-Vergleichsoptionen aufgetreten", "TORTERIO.TORTERIOFdoConn.getShapeCompareOptions", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
            getShapeCompareOptions = False
        Finally
            ' Runs on every path, including after an exception, so the dialog never stays
            ' undisposed.
            If Not MyForm Is Nothing Then
                MyForm.Dispose()
                MyForm = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Asks for the compare options and runs the chosen comparison on the current drawing.
    ''' CompareType 0 hands the work to TORTERIOFdoCompare. Any other type first reads both shapes
    ''' into temporary entities and tables, and type 1 then runs the raster comparison. For type 0
    ''' the result only tells whether a map exists and the dialog was confirmed.
    ''' </summary>
    Public Shared Function getShapeCompareDiff() As Boolean
        Dim db As Document = AcadDocument_Current
        Dim ShapeName1 As String
        Dim ShapeName2 As String
        Dim CompareIDFields As String
        Dim CompareIDFieldArr() As String
        Dim Tolerance As Double
        Dim ToleranceExtents As Double
        Dim DrawLines As Boolean
        Dim CompareType As Integer
        Dim MyCurMap As AcMapMap
        Dim Shp1Table As DataTable
        Dim Shp2Table As DataTable
        Dim RasterExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d
        Dim RasterDist As Autodesk.AutoCAD.Geometry.Vector3d
        Dim AcPolyType As Type

        ' Without a current map the result starts as False. The dialog is still shown, and compare
        ' type 0 runs regardless of this value.
        MyCurMap = AcMapMap.GetCurrentMap
        getShapeCompareDiff = (Not MyCurMap Is Nothing)

        'Ausgangsvariablen belegen
        ShapeName1 = ""
        ShapeName2 = ""
        CompareIDFields = ""
        ' An empty array (upper bound -1) instead of Nothing, so the variable always has a defined
        ' value before the dialog fills the options.
        ReDim CompareIDFieldArr(-1)
        Tolerance = 0
        ToleranceExtents = 0
        DrawLines = False
        CompareType = 0


        ' Every local above is passed ByRef, so the dialog writes straight into them. On False
        ' (Cancel or a wrong file count) nothing below runs and the result is False.
        If getShapeCompareOptions(ShapeName1, ShapeName2, CompareIDFields, Tolerance, ToleranceExtents, DrawLines, CompareType, RasterExtents, RasterDist) Then

            ' Both tables start as Nothing, so the cleanup below can tell which import actually
            ' produced a table.
            Shp1Table = Nothing
            Shp2Table = Nothing

            '' Compare Fields konstruieren
            CompareIDFieldArr = IIf(CompareIDFields.Replace(";", "").Trim.Length > 0, CompareIDFields.Split(";"c), Nothing)

            ' The preceding assignment sets CompareIDFieldArr to Nothing when the joined names
            ' contain only separators and blanks, such as "" or " ; ". Otherwise Split keeps every
            ' entry, so "ID;NAME" gives {"ID","NAME"}. Type 0 hands the whole job, with that
            ' array, to the separate object-based compare routine.
            If CompareType = 0 Then  '' Objektbasierter Vergleich
                ' Vergleichs-Routine aufrufen
                Call TORTERIOFdoCompare.getShapeCompareDiff(db, ShapeName1, ShapeName2, CompareIDFieldArr, Tolerance, ToleranceExtents)
            Else

                ' The shapes are imported only when a current map was found. Otherwise the tables
                ' stay Nothing and the steps below skip them.
                If getShapeCompareDiff Then
                    '' Shape fuer Vergleichszwecke einlesen
                    '' Feature Class bestimmen
                    AcPolyType = GetType(Polyline2d)
                    If CompareType = 1 Then AcPolyType = GetType(MPolygon)

                    AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & ShapeName1, True, False, True)
                    ' Both imports use the same prefix, and the layer name is prefix plus shape
                    ' name, so each shape lands on its own layer. Shape attributes are imported
                    ' only when ID fields were given. RasterExtents also acts as the import
                    ' filter, so polygons wholly outside it are not created.
                    Shp1Table = getShapeGeoms(ShapeName1, "TORTERIOShpDiff_", False, False, CompareIDFields, CompareIDFieldArr IsNot Nothing, AcPolyType, RasterExtents)

                    AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & ShapeName2, True, False, True)
                    Shp2Table = getShapeGeoms(ShapeName2, "TORTERIOShpDiff_", False, False, CompareIDFields, CompareIDFieldArr IsNot Nothing, AcPolyType, RasterExtents)

                    ' Both tables must exist and hold at least one row. getShapeGeoms returns
                    ' Nothing when the layer is missing or its transaction failed.
                    getShapeCompareDiff = (Not Shp1Table Is Nothing AndAlso Shp1Table.Rows.Count > 0 AndAlso Not Shp2Table Is Nothing AndAlso Shp2Table.Rows.Count > 0)

                    If Not getShapeCompareDiff Then
                        TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Shapeinformationen", "TORTERIO.TORTERIOFdoConn.getShapeDiff", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                    End If

                End If

                If CompareType = 1 Then
                    '' Datenvergleich
                    If getShapeCompareDiff AndAlso Not compareGeom(db, Shp1Table, Shp2Table, RasterExtents, RasterDist, CompareIDFieldArr) Then
                        TORTERIOMessaging.MessageAdd("Fehler bei Datenvergleich zwischen Shapedaten aufgetreten", "TORTERIO.TORTERIOFdoConn.getShapeCompareDiff", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                        getShapeCompareDiff = False
                    End If

                    ' Removes the imported MPolygons in a separate transaction after the
                    ' comparison, whether or not the comparison succeeded, so only the marker
                    ' entities stay. Tables that are Nothing are skipped.
                    Dim TmpTrMp As Transaction = Nothing
                    Try
                        TmpTrMp = db.TransactionManager.StartTransaction

                        '' temp. MPolygon loeschen
                        If Not Shp1Table Is Nothing Then Call deleteMPoly(TmpTrMp, db.Database, Shp1Table)
                        If Not Shp2Table Is Nothing Then Call deleteMPoly(TmpTrMp, db.Database, Shp2Table)

                        ' Without this commit, disposing the transaction would undo every erase.
                        TmpTrMp.Commit()

                    Catch ex As Exception
                        ' A failure here is logged, but it does not change the function's result.
                        TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Löschen der temporaeren MPolygone", "TORTERIO.TORTERIOFdoConn.getShapeDiff", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                    Finally
                        If Not TmpTrMp Is Nothing Then
                            TmpTrMp.Dispose()
                            TmpTrMp = Nothing
                        End If
                    End Try

                ElseIf CompareType = 0 Then
                    '' Shapes vergleichen
                    If getShapeCompareDiff Then

                        '' Vergleich der Daten ueber Datenbankinformationen
                        AcSendMessage("Vergleichen der Shapeinformationen", True, False, True)
                        Dim AcTrMp As Transaction = Nothing
                        Dim ModSp As BlockTableRecord = Nothing
                        Dim EntVertArr As Point3dCollection
                        Dim Ent As Entity
                        Dim i As Integer
                        Dim j As Integer
                        Dim RowsToDel As Collection
                        Dim Shp1CompareRow As DataRow
                        Dim CompRow As DataRow
                        Dim EraseRow As Boolean
                        Dim CurCompFldText As String
                        Dim DidDelOrg As Boolean
                        Dim CompEnt As Entity
                        Dim CompEntVertArr As Point3dCollection
                        Try
                            ' All erasures, texts and markers of both passes share this single
                            ' transaction, so they are kept or rolled back together.
                            AcTrMp = db.TransactionManager.StartTransaction
                            ModSp = getModelSpace(AcTrMp, db.Database, OpenMode.ForWrite)


                            ' Pass 1 runs only when ID fields exist. For each shape-1 row it
                            ' collects the shape-2 rows whose ID fields all match as text. It then
                            ' tries to pair the row with one of those rows geometrically.
                            If Not CompareIDFieldArr Is Nothing Then
                                ' Pass 1 - Shp1 loopen - erster ConsoleOutput rueckwaerts!
                                For j = Shp1Table.Rows.Count - 1 To 0 Step -1
                                    AcSendMessage(vbCr & "Pass 1: " & j.ToString, False, False, True)
                                    Shp1CompareRow = Shp1Table.Rows(j)
                                    ' The entity is looked up again by the hex handle that
                                    ' createRowData stored. GetStretchPoints then provides the
                                    ' vertex list used for the comparison.
                                    Ent = getObjectByHandle(AcTrMp, db.Database, CStr(Shp1CompareRow.Item("EntHandle")), OpenMode.ForRead)

                                    EntVertArr = New Point3dCollection
                                    Ent.GetStretchPoints(EntVertArr)

                                    '' Liste der gepruften Eintraege fuer Pass 1 bilden 
                                    '' -> diese in Shp2Table nicht mehr pruefen
                                    RowsToDel = New Collection
                                    ' Builds the candidate list: a shape-2 row qualifies when
                                    ' every non-empty ID field has the same ToString value in both
                                    ' rows. Empty field names from the split are ignored, so "ID;"
                                    ' behaves like "ID".
                                    For i = Shp2Table.Rows.Count - 1 To 0 Step -1
                                        CompRow = Shp2Table.Rows(i)

                                        EraseRow = True
                                        For Each CurCompFldText In CompareIDFieldArr
                                            If CurCompFldText.Length > 0 Then
                                                If Shp1CompareRow.Item(CurCompFldText).ToString <> CompRow.Item(CurCompFldText).ToString Then
                                                    EraseRow = False
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        '' gefundenen Eintrag loeschen
                                        If EraseRow Then Call RowsToDel.Add(CompRow)

                                    Next


                                    'Shp2Table rueckwaerts pruefen und in Liste uebertragen - wenn passend, dann loeschen
                                    If RowsToDel.Count = 0 Then
                                    ElseIf RowsToDel.Count > 0 Then
                                        ' With exactly one candidate, compareGeom is asked to draw
                                        ' marker points, and lines as well when DrawLines is set.
                                        ' Both rows are deleted even on a geometric mismatch, but
                                        ' the entities are kept so the markers have context. With
                                        ' several candidates, the first geometric match wins, and
                                        ' both of its entities are erased.
                                        DidDelOrg = False
                                        For i = RowsToDel.Count To 1 Step -1
                                            CompRow = RowsToDel.Item(i)

                                            CompEnt = getObjectByHandle(AcTrMp, db.Database, CStr(CompRow.Item("EntHandle")), OpenMode.ForRead)

                                            CompEntVertArr = New Point3dCollection
                                            CompEnt.GetStretchPoints(CompEntVertArr)

                                            '' Geometrie loeschen
                                            If compareGeom(db.Database, AcTrMp, ModSp, TryCast(Ent, Curve), EntVertArr, Ent.LayerId, TryCast(CompEnt, Curve), CompEntVertArr, CompEnt.LayerId, Tolerance, (RowsToDel.Count = 1), (RowsToDel.Count = 1) And DrawLines) Then
                                                Shp1CompareRow.Delete()
                                                CompRow.Delete()
                                                Ent.UpgradeOpen()
                                                Ent.Erase()
                                                CompEnt.UpgradeOpen()
                                                CompEnt.Erase()
                                                DidDelOrg = True
                                                Exit For
                                            ElseIf RowsToDel.Count = 1 Then
                                                Shp1CompareRow.Delete()
                                                CompRow.Delete()
                                                DidDelOrg = True
                                            End If

                                        Next

                                        ' Fallback when several rows share the ID values and none
                                        ' matched geometrically: the candidate with the closest
                                        ' bounding-box centre and the most similar length is
                                        ' chosen. Points are excluded because the code below casts
                                        ' the entity to Curve.
                                        If Not DidDelOrg AndAlso RowsToDel.Count > 1 AndAlso Not Shp1CompareRow Is Nothing AndAlso Not TypeOf Ent Is DBPoint Then
                                            '' ueber Flaechenumgrenzung versuchen
                                            Dim VertextBB As Extents3d
                                            VertextBB = Ent.GeometricExtents
                                            ' Centre of the axis-aligned bounding box, including
                                            ' Z. It stands in for the object's position.
                                            Dim TestFootPnt As New Point3d((VertextBB.MinPoint.X + VertextBB.MaxPoint.X) / 2, (VertextBB.MinPoint.Y + VertextBB.MaxPoint.Y) / 2, (VertextBB.MinPoint.Z + VertextBB.MaxPoint.Z) / 2)
                                            Dim TmpCurveLen As Double = CurveLength(DirectCast(Ent, Curve))

                                            ' The search starts at Double.MaxValue, so the first
                                            ' candidate that passes the radius test always becomes
                                            ' BestRow.
                                            Dim SearchDist As Double = Double.MaxValue

                                            Dim BestRow As DataRow = Nothing
                                            Dim CloseCompEnt As Entity
                                            Dim CloseCompEntVertArr As Point3dCollection
                                            Dim PntDist As Double
                                            Dim FPntTmp As Point3d
                                            Dim CurCloseRow As DataRow
                                            Dim TmpCompCurveLen As Double
                                            For i = RowsToDel.Count To 1 Step -1
                                                CurCloseRow = RowsToDel.Item(i)

                                                CloseCompEnt = getObjectByHandle(AcTrMp, db.Database, CStr(CurCloseRow.Item("EntHandle")), OpenMode.ForRead)

                                                Dim VertextBBVert As Extents3d = CloseCompEnt.GeometricExtents
                                                FPntTmp = New Point3d((VertextBBVert.MinPoint.X + VertextBBVert.MaxPoint.X) / 2, (VertextBBVert.MinPoint.Y + VertextBBVert.MaxPoint.Y) / 2, (VertextBBVert.MinPoint.Z + VertextBBVert.MaxPoint.Z) / 2)

                                                '' Objekt-Laengenvergleich 
                                                TmpCompCurveLen = CurveLength(DirectCast(CloseCompEnt, Curve))

                                                PntDist = TestFootPnt.DistanceTo(FPntTmp)
                                                ' Only candidates whose centre lies within 100 times
                                                ' Tolerance count. The score is the centre distance
                                                ' plus the absolute length difference. Example with
                                                ' Tolerance 0.01: the radius is 1. A centre 0.4 away
                                                ' with lengths 10.0 and 10.3 scores 0.7 and beats a
                                                ' centre 0.2 away whose length differs by 1.0 (score
                                                ' 1.2).
                                                If PntDist < Tolerance * 100 Then
                                                    PntDist = PntDist + Math.Abs(TmpCurveLen - TmpCompCurveLen)

                                                    If PntDist < SearchDist Then
                                                        BestRow = CurCloseRow
                                                        SearchDist = PntDist
                                                    End If

                                                End If

                                            Next

                                            ' The best candidate is compared with markers always
                                            ' drawn. Both rows are then deleted, and both entities
                                            ' stay in the drawing with their markers.
                                            If Not BestRow Is Nothing Then
                                                CloseCompEnt = getObjectByHandle(AcTrMp, db.Database, CStr(BestRow.Item("EntHandle")), OpenMode.ForRead)

                                                CloseCompEntVertArr = New Point3dCollection
                                                CloseCompEnt.GetStretchPoints(CloseCompEntVertArr)

                                                '' Geometrie loeschen
                                                Call compareGeom(db.Database, AcTrMp, ModSp, TryCast(Ent, Curve), EntVertArr, Ent.LayerId, TryCast(CloseCompEnt, Curve), CloseCompEntVertArr, CloseCompEnt.LayerId, Tolerance, True, DrawLines)
                                                Shp1CompareRow.Delete()
                                                BestRow.Delete()
                                            End If
                                        End If

                                    End If


                                Next
                            End If

                            'Shp1Table rueckwaerts pruefen und in Liste uebertragen  - zweiter ConsoleOutput rueckwaerts!
                            For j = Shp1Table.Rows.Count - 1 To 0 Step -1
                                ' Pass 2 handles every shape-1 row still left, including all rows
                                ' when no ID fields exist. Each is compared geometrically with
                                ' every remaining shape-2 row, without drawing. The first
                                ' geometric match closes both rows.
                                AcSendMessage(vbCr & "Pass 2: " & j.ToString & "          ", False, False, True)
                                Shp1CompareRow = Shp1Table.Rows(j)

                                Ent = getObjectByHandle(AcTrMp, db.Database, CStr(Shp1CompareRow.Item("EntHandle")), OpenMode.ForRead)

                                EntVertArr = New Point3dCollection
                                Ent.GetStretchPoints(EntVertArr)

                                ' Writes the current index to the debug output only. The drawing
                                ' is not affected.
                                Debug.WriteLine(j.ToString())

                                ' Liste der gepruften Eintraege fuer Pass 1 bilden 
                                ' -> diese in Shp2Table nicht mehr pruefen
                                For i = Shp2Table.Rows.Count - 1 To 0 Step -1
                                    CompRow = Shp2Table.Rows(i)
                                    ' Each shape-2 entity is reopened and its vertices are read
                                    ' again for every shape-1 row. The cost therefore grows with
                                    ' the product of the two row counts.
                                    CompEnt = getObjectByHandle(AcTrMp, db.Database, CStr(CompRow.Item("EntHandle")), OpenMode.ForRead)
                                    CompEntVertArr = New Point3dCollection
                                    CompEnt.GetStretchPoints(CompEntVertArr)

                                    '' Geometrie loeschen
                                    If compareGeom(db.Database, AcTrMp, ModSp, TryCast(Ent, Curve), EntVertArr, Ent.LayerId, TryCast(CompEnt, Curve), CompEntVertArr, CompEnt.LayerId, Tolerance, False, False) Then

                                        ' With ID fields, two geometric matches keep their
                                        ' entities, and a text is placed on the shape-1 entity's
                                        ' layer listing every differing field as "value1 =
                                        ' value2". Without ID fields, matching geometry is the
                                        ' only criterion, and both entities are erased.
                                        If CompareIDFieldArr IsNot Nothing AndAlso CompareIDFieldArr.GetUpperBound(0) >= 0 Then
                                            Dim errText As New DBText
                                            Dim errPos As Point3d

                                            If TypeOf Ent Is DBPoint Then
                                                ' A point places the text at its position, and any
                                                ' other entity at its start point. Both casts assume
                                                ' the entity is either a DBPoint or a Curve.
                                                errPos = DirectCast(Ent, DBPoint).Position
                                            Else
                                                errPos = DirectCast(Ent, Curve).StartPoint
                                            End If

                                            errText.Position = errPos
                                            ' Fixed text height in drawing units, independent of
                                            ' the drawing scale.
                                            errText.Height = 50

                                            For Each CurCompFldText In CompareIDFieldArr
                                                ' Unlike in Pass 1, every name in the array is used
                                                ' here without the length check.
                                                If Shp1CompareRow.Item(CurCompFldText).ToString <> CompRow.Item(CurCompFldText).ToString Then
                                                    With errText
                                                        .TextString &= " | " & Shp1CompareRow.Item(CurCompFldText).ToString & " = " & CompRow.Item(CurCompFldText).ToString
                                                    End With
                                                End If
                                            Next

                                            ' An empty text means all ID fields are equal, so
                                            ' nothing is added and the text object is never
                                            ' attached to the database.
                                            If errText.TextString.Length > 0 Then

                                                ' Drops the separator that the first append put in
                                                ' front. For example, " | A = B | C = D" becomes "A
                                                ' = B | C = D".
                                                If errText.TextString.StartsWith(" | ") Then
                                                    errText.TextString = Mid(errText.TextString, 4)
                                                End If

                                                errText.LayerId = Ent.LayerId
                                                ModSp.AppendEntity(errText)
                                                ' Registering the new text with the transaction
                                                ' makes it part of the commit below.
                                                AcTrMp.AddNewlyCreatedDBObject(errText, True)

                                            End If

                                        Else
                                            Ent.UpgradeOpen()
                                            Ent.Erase()
                                            CompEnt.UpgradeOpen()
                                            CompEnt.Erase()
                                        End If

                                        '' gefundenen Eintrag loeschen
                                        Shp1CompareRow.Delete()
                                        CompRow.Delete()
                                        Exit For
                                    End If

                                Next


                            Next

                            AcTrMp.Commit()
                        Catch ex As Exception
                            ' The transaction is disposed without a commit, so every erase and
                            ' every text of both passes is rolled back.
                            TORTERIOMessaging.MessageAdd("Fehler bei Setzen der Relation zwischen Shapedatentabellen", "TORTERIO.TORTERIOFdoConn.getShapeDiff", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                            getShapeCompareDiff = False
                        Finally
                            If Not AcTrMp Is Nothing Then
                                AcTrMp.Dispose()
                                AcTrMp = Nothing
                            End If
                        End Try

                    End If
                End If

            End If

        Else
            getShapeCompareDiff = False
        End If

    End Function

    ''' <summary>
    ''' Samples a regular grid over RasterExtents and, for each point, finds the first polygon of
    ''' each table that contains it. A marker point is drawn where only one table has a polygon, or
    ''' where both have one but the ID fields differ. Points covered by neither table are ignored.
    ''' The result is False only when a MapGuide exception occurs.
    ''' </summary>
    Private Shared Function compareGeom(ByRef AcadDoc As Document, ByRef ShpTable1 As DataTable, ByRef ShpTable2 As DataTable, ByRef RasterExtents As Extents3d, ByRef RasterDist As Vector3d, ByRef CompareFieldArr() As String) As Boolean
        Dim AcTrMp As Transaction = Nothing
        Dim ModSp As BlockTableRecord
        Dim j As Integer
        Dim k As Double
        Dim Lay1ID As ObjectId
        Dim Lay2ID As ObjectId
        Dim LayErrID As ObjectId
        Dim RasterLength As Integer
        Dim GeomRow1 As DataRow
        Dim GeomRow2 As DataRow
        Dim SearchPnt As Point3d
        Dim fldCnt As Integer
        Dim IDFieldStatus As Boolean
        Dim CurCompFldText As String

        compareGeom = True

        Try
            AcTrMp = AcadDoc.TransactionManager.StartTransaction
            ModSp = getModelSpace(AcTrMp, AcadDoc.Database, OpenMode.ForWrite)

            ' Three marker layers. The first table's name marks points missing in shape 1 (Lay1ID
            ' is used when GeomRow1 is Nothing), the second table's name marks points missing in
            ' shape 2, and a third layer holds attribute differences.
            Lay1ID = createLayer(AcTrMp, AcadDoc.Database, "OOCFdoCompare_NoGeom_" & ShpTable1.TableName, 1, -1, 0, "", True, True)
            Lay2ID = createLayer(AcTrMp, AcadDoc.Database, "OOCFdoCompare_NoGeom_" & ShpTable2.TableName, 2, -1, 0, "", True, True)
            LayErrID = createLayer(AcTrMp, AcadDoc.Database, "OOCFdoCompare_DiffData_", 3, -1, 0, "", True, True)


            fldCnt = 0
            j = 0
            ' Expected number of samples, used only in the progress message. Example: X from 0 to
            ' 100 with step 10 gives 11 columns, Y from 0 to 50 with step 10 gives 6 rows, so the
            ' count is 66.
            RasterLength = CInt(((RasterExtents.MaxPoint.X - RasterExtents.MinPoint.X) / RasterDist.X + 1) * ((RasterExtents.MaxPoint.Y - RasterExtents.MinPoint.Y) / RasterDist.Y + 1))

            ' Rows are the outer loop (Y) and columns the inner loop (X). Each sample lies at Z =
            ' 0, and the inside test itself only looks at X and Y.
            For i As Double = RasterExtents.MinPoint.Y To RasterExtents.MaxPoint.Y Step RasterDist.Y
                For k = RasterExtents.MinPoint.X To RasterExtents.MaxPoint.X Step RasterDist.X
                    SearchPnt = New Point3d(k, i, 0)
                    '' Top-Left Entry Find
                    GeomRow1 = findPolyInTable(AcTrMp, AcadDoc.Database, ShpTable1, SearchPnt, pTolerance)
                    GeomRow2 = findPolyInTable(AcTrMp, AcadDoc.Database, ShpTable2, SearchPnt, pTolerance)

                    If Not GeomRow1 Is Nothing AndAlso Not GeomRow2 Is Nothing Then
                        ' Modus 1: Beide aktuellen Shapeinformationen vorhanden
                        ' -> Feldvergleich durchfuehren
                        If Not CompareFieldArr Is Nothing AndAlso CompareFieldArr.GetLength(0) > 0 Then
                            ' Compare Fields abpruefen
                            IDFieldStatus = True
                            ' Same rule as in the vertex comparison: empty names are skipped, and
                            ' the first differing field value is enough to mark the point.
                            For Each CurCompFldText In CompareFieldArr
                                If CurCompFldText.Length > 0 Then
                                    If GeomRow1.Item(CurCompFldText).ToString <> GeomRow2.Item(CurCompFldText).ToString Then
                                        IDFieldStatus = False
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not IDFieldStatus Then
                                drawErrMark(AcTrMp, ModSp, SearchPnt, LayErrID)
                                fldCnt = fldCnt + 1
                            End If
                        End If
                    ElseIf GeomRow1 Is Nothing AndAlso GeomRow2 Is Nothing Then
                        'Modus 2: Keine aktuellen Shapeinformationen vorhanden - keine Aktion
                    ElseIf GeomRow1 Is Nothing Then
                        'Modus 3: In Shape1 nicht vorhanden (- aber in Shape 2)
                        drawErrMark(AcTrMp, ModSp, SearchPnt, Lay1ID)
                        fldCnt = fldCnt + 1
                    ElseIf GeomRow2 Is Nothing Then
                        'Modus 4: In Shape2 nicht vorhanden (- aber in Shape 1)
                        drawErrMark(AcTrMp, ModSp, SearchPnt, Lay2ID)
                        fldCnt = fldCnt + 1
                    End If

                    ' j counts every sample, including those with no polygon in either table, so
                    ' it lines up with RasterLength.
                    j = j + 1
                    ' The leading carriage return lets each progress line overwrite the previous
                    ' one. Printing only every tenth sample keeps the command line from slowing
                    ' the loop.
                    If j Mod 10 = 0 Then
                        AcSendMessage(vbCr & "Vergleich " & j.ToString & " (of " & RasterLength.ToString & "), Err: " & fldCnt.ToString, False, False, True)
                    End If

                Next
            Next

            ' The markers persist only through this commit.
            AcTrMp.Commit()

        Catch ex As Global.OSGeo.MapGuide.MgException
            TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape-abgeleitete Daten während Datenvergleich", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
            compareGeom = False
        Finally
            If Not AcTrMp Is Nothing Then
                AcTrMp.Dispose()
                AcTrMp = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Treats both vertex lists as closed rings. The lists match when their counts are equal and
    ''' greater than one, the ring of list 2 can be rotated to start at list 1's first vertex, and
    ''' every vertex pair lies within Tolerance in either direction of travel. Example: A,B,C,D
    ''' against C,D,A,B gives a start index of 2, the following vertex is B, so the direction is
    ''' forward and all four pairs match. If the lists differ and drawing is requested, every vertex
    ''' without a counterpart gets a marker.
    ''' </summary>
    Private Shared Function compareGeom(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByRef Curve1 As Curve, ByRef PntColl1 As Point3dCollection, ByVal Lay1ID As ObjectId, _
                                         ByRef Curve2 As Curve, ByRef PntColl2 As Point3dCollection, ByVal Lay2ID As ObjectId, ByVal Tolerance As Double, ByVal DrawErrPoints As Boolean, ByVal DrawErrLines As Boolean) As Boolean
        Dim idxRef As Integer                                                   ' Bezugspunkt-Index
        Dim idxComp As Integer                                                  ' Komparanzpunkt-Index
        Dim idxNext As Integer                                                  ' Naechster Vergleichs-Index
        Dim idxLast As Integer                                                  ' Letzter Index - Schleifenende
        Dim idx As Integer                                                      ' Pass1 - Zaehler Schleife
        Dim idxDifLast As Integer                                               ' letzter Vergleichsindex
        Dim RotDir As Integer                                                   ' Rotationsrichtung: -1: reverse / +1: vorwärts, 0: keine
        Dim ErrPnt1 As Point3d
        Dim ErrMarkTmp1 As DBPoint
        Dim CurFootPnt As Point3d
        Dim LineErr As Line
        Dim ErrPnt2 As Point3d
        Dim ErrMarkTmp2 As DBPoint
        Dim CurFootPnt2 As Point3d
        Dim LineErr2 As Line

        compareGeom = False
        Try

            ' Equal counts above one trigger the ring comparison. Unequal counts fail at once.
            ' Equal counts of one compare only the single pair of points.
            If PntColl1.Count > 1 AndAlso PntColl2.Count > 1 AndAlso PntColl1.Count = PntColl2.Count Then
                ' beide Polygone haben mehr als 1 Punkt -> Komplettvergleich
                idxRef = getNearestPointIndex(PntColl2, PntColl1.Item(0), Tolerance, False)

                If idxRef >= 0 Then

                    ' Rotationsrichtung ermitteln

                    ' Reset - Variablen
                    idx = 1
                    idxLast = PntColl1.Count - 1
                    ' Neighbours of the matched start vertex with wrap-around. For 4 points and
                    ' idxRef 3, the next index is 0 and the previous index is 2.
                    idxComp = IIf(idxRef < PntColl2.Count - 1, idxRef + 1, 0)
                    idxNext = IIf(idxRef > 0, idxRef - 1, PntColl2.Count - 1)
                    RotDir = 0

                    ' Whichever neighbour of the start vertex matches list 1's second vertex fixes
                    ' the direction. If neither does, the lists are taken as different and no walk
                    ' happens.
                    If (PntColl1.Item(1).DistanceTo(PntColl2.Item(idxComp)) < Tolerance) Then
                        RotDir = 1
                    ElseIf (PntColl1.Item(1).DistanceTo(PntColl2.Item(idxNext)) < Tolerance) Then
                        RotDir = -1
                    Else
                        RotDir = 0
                        compareGeom = False
                    End If

                    ' Rotationsrichtung vorhanden - Pass 1
                    If RotDir <> 0 Then
                        ' Two in One
                        idxDifLast = PntColl1.Count - 1
                        ' The walk restarts at the matched start vertex, and idx runs over all of
                        ' list 1.
                        idxComp = idxRef

                        compareGeom = True

                        ' Pass 1 durchfuehren
                        For idx = 0 To idxDifLast

                            ' The walk rejects a distance strictly above Tolerance, while the
                            ' direction test above needs a distance strictly below it. A distance
                            ' exactly equal to Tolerance therefore passes the walk but not the
                            ' direction test.
                            If PntColl1.Item(idx).DistanceTo(PntColl2.Item(idxComp)) > Tolerance Then
                                compareGeom = False
                                Exit For
                            End If

                            ' Steps backwards or forwards through list 2 and wraps at either end.
                            ' Equal counts make the list-1 bound valid for list 2 as well.
                            If RotDir = -1 Then
                                idxComp = idxComp - 1
                                If idxComp < 0 Then
                                    idxComp = idxDifLast
                                End If
                            Else
                                idxComp = idxComp + 1
                                If idxComp > idxDifLast Then
                                    idxComp = 0
                                End If
                            End If

                        Next

                    End If
                Else
                    Debug.Print("")
                End If
            ElseIf PntColl1.Count <> PntColl2.Count Then
                ' keine Uebereinstimmung
                compareGeom = False
            Else
                ' Punkteanzahl = 1 - gleicher Startpunkt - trotzdem alle Objekte zeichnen
                If PntColl1.Item(0).DistanceTo(PntColl2.Item(0)) < Tolerance Then compareGeom = True
            End If

            ' Objekt markieren - Liniengeometrie in Layer einfügen
            If Not compareGeom AndAlso (DrawErrPoints OrElse DrawErrLines) Then
                ' Liniengeometrie einfügen
                ' -> alle Vertices in Punktdatei ablegen
                ' -> im Fall von DISTANZ: ' Verbindungslinie zwischen uebereinstimmenden und nicht uebereinstimmenden
                '   Teilelementen einzeichnen ist ermöglichen.

                '' Pass 1
                For Each ErrPnt1 In PntColl1

                    ' gibt es passenden Knoten
                    If getNearestPointIndex(PntColl2, ErrPnt1, Tolerance, False) < 0 Then
                        ' Each vertex of list 1 with no list-2 vertex within Tolerance gets a
                        ' DBPoint on list 1's layer. When lines are requested, a segment is also
                        ' drawn to the nearest point of curve 2, provided that point is farther
                        ' than Tolerance.
                        If DrawErrPoints Then
                            ' Punktgeometrie einfügen
                            ErrMarkTmp1 = New DBPoint(ErrPnt1)
                            ErrMarkTmp1.LayerId = Lay1ID
                            ModSp.AppendEntity(ErrMarkTmp1)
                            TrAct.AddNewlyCreatedDBObject(ErrMarkTmp1, True)
                        End If

                        ' Curve2 is Nothing when the entity is not a Curve, for example a DBPoint.
                        ' In that case only point markers are drawn.
                        If DrawErrLines AndAlso Not Curve2 Is Nothing Then
                            CurFootPnt = Curve2.GetClosestPointTo(ErrPnt1, False)

                            If ErrPnt1.DistanceTo(CurFootPnt) > Tolerance Then
                                ' Verbindungslinie einfügen
                                LineErr = New Line(ErrPnt1, CurFootPnt)
                                LineErr.LayerId = Lay1ID
                                ModSp.AppendEntity(LineErr)
                                TrAct.AddNewlyCreatedDBObject(LineErr, True)
                            End If

                        End If

                    End If
                Next

                '' Pass 2
                For Each ErrPnt2 In PntColl2

                    ' gibt es passenden Knoten
                    If getNearestPointIndex(PntColl1, ErrPnt2, Tolerance, False) < 0 Then
                        ' Mirror of the first marker pass: vertices of list 2 that have no
                        ' counterpart in list 1 are marked on list 2's layer, with lines to curve
                        ' 1.
                        If DrawErrPoints Then
                            ' Punktgeometrie einfügen
                            ErrMarkTmp2 = New DBPoint(ErrPnt2)
                            ErrMarkTmp2.LayerId = Lay2ID
                            ModSp.AppendEntity(ErrMarkTmp2)
                            TrAct.AddNewlyCreatedDBObject(ErrMarkTmp2, True)
                        End If

                        If DrawErrLines AndAlso Not Curve1 Is Nothing Then
                            CurFootPnt2 = Curve1.GetClosestPointTo(ErrPnt2, False)

                            If ErrPnt2.DistanceTo(CurFootPnt2) > Tolerance Then
                                ' Verbindungslinie einfügen
                                LineErr2 = New Line(ErrPnt2, CurFootPnt2)
                                LineErr2.LayerId = Lay2ID
                                ModSp.AppendEntity(LineErr2)
                                TrAct.AddNewlyCreatedDBObject(LineErr2, True)
                            End If

                        End If

                    End If

                Next


            End If

        Catch ex As Exception
            ' Errors are only logged. The result keeps whatever value it had, and any markers
            ' already added stay in the caller's transaction.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Geometrievergleich", "TORTERIO.TORTERIOFdoConn.compareGeom", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try


    End Function

    ''' <summary>
    ''' Returns the index of a point matching Pnt, or -1. A direct hit through Contains and IndexOf
    ''' is tried first. Otherwise a linear scan accepts distances up to and including Tolerance. If
    ''' SearchForNearestPoint is False, the first acceptable point is returned. If it is True, the
    ''' nearest one is returned. Every call in this class passes False.
    ''' </summary>
    Private Shared Function getNearestPointIndex(ByRef PntColl As Point3dCollection, Pnt As Point3d, Tolerance As Double, ByVal SearchForNearestPoint As Boolean) As Integer
        Dim idx As Integer
        Dim idxFound As Integer
        Dim OldDist As Double
        Dim NewDist As Double
        Dim PntItem As Point3d

        getNearestPointIndex = -1

        If PntColl.Contains(Pnt) Then
            ' Punktindex finden 
            getNearestPointIndex = PntColl.IndexOf(Pnt)
        Else
            ' Punkt nicht direkt gefunden -> search in Tolerance Radius nach nearest Point
            idx = 0
            idxFound = -1
            OldDist = Double.MaxValue

            For Each PntItem In PntColl

                NewDist = PntItem.DistanceTo(Pnt)

                ' OldDist only matters when searching for the nearest point. In first-hit mode the
                ' loop exits on the first point within Tolerance.
                If NewDist <= Tolerance AndAlso NewDist < OldDist Then
                    OldDist = NewDist
                    idxFound = idx

                    If Not SearchForNearestPoint Then Exit For
                End If

                idx = idx + 1
            Next

            getNearestPointIndex = idxFound

        End If
    End Function

    ''' <summary>
    ''' Returns the first row, in table order, whose polygon contains Pnt, so overlapping polygons
    ''' resolve to the earlier row. The bounding-box columns filter cheaply first. Only rows that
    ''' pass are tested with isPointInside, which requires each row's entity to be an MPolygon.
    ''' </summary>
    Private Shared Function findPolyInTable(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByRef Table As DataTable, Pnt As Point3d, Tolerance As Double) As DataRow
        Dim curEntRow As DataRow
        Dim MyMPolySQL As MPolygon


        findPolyInTable = Nothing

        ' Tabelleneigenschaften checken
        ' Schema festlegen
        ' Eigenschaften ent: um AcadEntity Property erweitern
        If Not Table.Columns.Contains("Ent") Then Table.Columns.Add(New DataColumn("Ent", GetType(MPolygon)))

        For Each curEntRow In Table.Rows
            If Pnt.X >= CDbl(curEntRow.Item("EntExtMinX")) AndAlso Pnt.Y >= CDbl(curEntRow.Item("EntExtMinY")) AndAlso Pnt.X <= CDbl(curEntRow.Item("EntExtMaxX")) AndAlso Pnt.Y <= CDbl(curEntRow.Item("EntExtMaxY")) Then

                MyMPolySQL = Nothing
                ' DBNull marks an entity that has not been loaded yet. It is opened through the
                ' caller's transaction and kept in the row, so later samples skip the lookup by
                ' handle.
                If curEntRow.Item("Ent").GetType.Equals(GetType(DBNull)) Then
                    ' Ent noch nicht angelegt - anlegen.
                    MyMPolySQL = getObjectByHandle(TrAct, AcadDocDB, curEntRow.Item("EntHandle").ToString, OpenMode.ForRead)
                    curEntRow.Item("Ent") = MyMPolySQL
                Else
                    MyMPolySQL = curEntRow.Item("Ent")
                End If

                If isPointInside(MyMPolySQL, Pnt, Tolerance) Then
                    findPolyInTable = curEntRow
                    Exit For
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Adds one DBPoint at Pnt on the given layer. Registering it with the transaction means it is
    ''' saved only if the caller commits.
    ''' </summary>
    Private Shared Sub drawErrMark(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef Pnt As Point3d, ByRef LayID As ObjectId)
        Dim MyPoint As DBPoint
        MyPoint = New DBPoint(Pnt)

        MyPoint.LayerId = LayID
        Space.AppendEntity(MyPoint)
        TrAct.AddNewlyCreatedDBObject(MyPoint, True)

    End Sub
    ''' <summary>
    ''' Erases the entity of each row, opened for write by its handle. A row whose entity cannot be
    ''' opened, cast to MPolygon or erased is passed over silently, so a partly cleaned table never
    ''' stops the loop.
    ''' </summary>
    Private Shared Sub deleteMPoly(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByRef ShpTable As DataTable)
        Dim EntRow As DataRow
        Dim curEnt As MPolygon

        For Each EntRow In ShpTable.Rows
            Try
                curEnt = getObjectByHandle(TrAct, AcadDocDB, EntRow.Item("EntHandle").ToString, OpenMode.ForWrite)
                curEnt.Erase()
                curEnt.Dispose()
            Catch ex As Exception
                ' Silent, as bereits vorhanden
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Returns the property names of the layer's feature class, each stored under its own name as
    ''' the key. The collection is empty when the layer is not found and Nothing when the feature
    ''' query fails.
    ''' </summary>
    Friend Shared Function getShpDataFieldNames(ByVal ShpName As String) As Collection
        getShpDataFieldNames = New Collection
        ' Shape-Layer-Id holen - wenn leer, dann Fehler aufgetreten

        Dim ShpLayer As Global.OSGeo.MapGuide.MgLayerBase

        ' A missing layer skips everything below, and the empty collection from above is returned.
        ShpLayer = AcadVersionSpecific.getShpLayer(ShpName)

        If Not ShpLayer Is Nothing Then
            Dim FeatSvc As Global.OSGeo.MapGuide.MgFeatureService
            Dim FeatSet As Global.OSGeo.MapGuide.MgFeatureReader
            Dim dCnt As Integer
            Dim FeatClass As String
            Dim FeatQryOpt As Global.OSGeo.MapGuide.MgFeatureQueryOptions
            Dim LayerResID As Global.OSGeo.MapGuide.MgResourceIdentifier
            Try
                LayerResID = New Global.OSGeo.MapGuide.MgResourceIdentifier(ShpLayer.GetFeatureSourceId)
                FeatClass = ShpLayer.GetFeatureClassName

                FeatSvc = AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.FeatureService)


                FeatQryOpt = New Global.OSGeo.MapGuide.MgFeatureQueryOptions
                ' Selects features without a filter, but only to read the reader's property list.
                ' No feature is read, and the reader is closed right away.
                FeatSet = FeatSvc.SelectFeatures(LayerResID, FeatClass, FeatQryOpt)

                If Not FeatSet Is Nothing Then
                    Try
                        For dCnt = 0 To FeatSet.GetPropertyCount - 1
                            ' A duplicate name would make Add throw on its key. The inner handler
                            ' logs that and keeps the names collected so far.
                            getShpDataFieldNames.Add(FeatSet.GetPropertyName(dCnt), FeatSet.GetPropertyName(dCnt))
                        Next
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                    End Try
                    FeatSet.Close()
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Analyse der Shape-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                getShpDataFieldNames = Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads every feature of the named map layer and builds one entity per feature on the layer
    ''' prefix plus ShpName, each with a matching DataTable row. Polygons become closed Polyline2d
    ''' entities (optionally with island polylines as separate rows) or MPolygon entities with
    ''' islands as loops. Only polygons are checked against ExtentsFilter. Line strings become
    ''' Polyline2d entities and points become DBPoint entities. The table is returned only after a
    ''' successful commit, otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function getShapeGeoms(ByVal ShpName As String, ByVal ShapeLayerPrefix As String, ByVal createOOCFields As Boolean, ByVal createIslandGeom As Boolean, ByVal RestrictedFieldNames As String, ByVal ImportShpFields As Boolean, ByVal PolygonCreateType As Type, _
                                          ByVal ExtentsFilter As Autodesk.AutoCAD.DatabaseServices.Extents3d) As DataTable
        Dim db As Document
        Dim cMap As AcMapMap
        Dim ShpLayer As Global.OSGeo.MapGuide.MgLayerBase
        Dim LayerResID As Global.OSGeo.MapGuide.MgResourceIdentifier
        Dim FeatClass As String
        Dim LayerAvailable As Boolean
        Dim ModSp As BlockTableRecord
        Dim tmpTrMp As Transaction
        Dim AgfRdr As Global.OSGeo.MapGuide.MgAgfReaderWriter
        Dim FeatSvc As Global.OSGeo.MapGuide.MgFeatureService
        Dim FeatSet As Global.OSGeo.MapGuide.MgFeatureReader
        Dim NewLay As ObjectId
        Dim LayIslandGeom As ObjectId
        Dim QryOpt As Global.OSGeo.MapGuide.MgFeatureQueryOptions
        Dim DataTbl As DataTable
        Dim Polys As Global.OSGeo.MapGuide.MgCoordinateIterator
        Dim MgGeom As Global.OSGeo.MapGuide.MgGeometry
        Dim MyGeomBuf As Global.OSGeo.MapGuide.MgByteReader
        Dim MyAcadPoly As Polyline2d
        Dim AcadEnt As Entity
        Dim ExtStatus As Boolean
        Dim BBExt As Extents3d
        Dim MyAcadMPoly As MPolygon
        Dim pCnt As Integer
        Dim MyAcadPoly2 As Polyline2d
        Dim tmpAcadEnt As Entity

        Try


            cMap = AcMapMap.GetCurrentMap
            LayerResID = Nothing
            LayerAvailable = Not cMap Is Nothing

            ' Bedingungsabfrage
            FeatClass = ""
            ' Shape-Layer-Id holen - wenn leer, dann Fehler aufgetreten
            ShpLayer = AcadVersionSpecific.getShpLayer(ShpName)
            ' Only the layer lookup decides availability from here on.
            LayerAvailable = Not ShpLayer Is Nothing

            If LayerAvailable Then
                LayerResID = New Global.OSGeo.MapGuide.MgResourceIdentifier(ShpLayer.GetFeatureSourceId)
                FeatClass = ShpLayer.GetFeatureClassName
                ShpLayer = ShpLayer
            End If

            db = AcadDocument_Current

            tmpTrMp = Nothing
            ModSp = Nothing

            If LayerAvailable Then
                Try

                    tmpTrMp = db.TransactionManager.StartTransaction
                    ModSp = getModelSpace(tmpTrMp, db.Database, OpenMode.ForWrite)
                    ' The layer is created or reused in the same transaction, so it disappears
                    ' along with the entities if the import fails.
                    NewLay = createLayer(tmpTrMp, db.Database, ShapeLayerPrefix & ShpName, 7, -1, 0, "", True, True)

                    LayIslandGeom = ObjectId.Null
                    FeatSvc = AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.FeatureService)
                    QryOpt = New Global.OSGeo.MapGuide.MgFeatureQueryOptions
                    ' No filter is set, so every feature of the class is read, and ExtentsFilter
                    ' is applied afterwards per polygon.
                    FeatSet = FeatSvc.SelectFeatures(LayerResID, FeatClass, QryOpt)

                    ' The columns come from the reader's schema before the first ReadNext.
                    ' Attribute columns exist only when ImportShpFields is set.
                    DataTbl = createTableStructure(FeatSet, ShapeLayerPrefix & ShpName, createOOCFields, RestrictedFieldNames, ImportShpFields)
                    AgfRdr = New Global.OSGeo.MapGuide.MgAgfReaderWriter
                    Do While FeatSet.ReadNext


                        ' The default geometry property arrives as AGF bytes, which
                        ' MgAgfReaderWriter decodes into an MgGeometry.
                        MyGeomBuf = FeatSet.GetGeometry(FeatSet.GetClassDefinition.DefaultGeometryPropertyName)
                        MgGeom = AgfRdr.Read(MyGeomBuf)
                        Polys = Nothing

                        Select Case MgGeom.GeometryType
                            Case Global.OSGeo.MapGuide.MgGeometryType.Polygon
                                Polys = DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPolygon).ExteriorRing.Coordinates
                                AcadEnt = Nothing

                                ' The exterior ring is always created first as a closed Polyline2d
                                ' in model space. A ring with fewer than three coordinates yields
                                ' Nothing and the feature is skipped.
                                MyAcadPoly = createPolyFromFdo(Polys, True, tmpTrMp, ModSp, NewLay)

                                If Not MyAcadPoly Is Nothing Then
                                    ExtStatus = False

                                    ' An ExtentsFilter equal to a freshly built Extents3d means no
                                    ' filter. Otherwise a polygon is dropped only when its
                                    ' bounding box lies wholly outside the filter. Example: filter
                                    ' X 0..100 and polygon X 120..150 gives MinX 120 > 100, so it
                                    ' is dropped. A polygon at X 90..150 is kept.
                                    If Not (ExtentsFilter.MinPoint = New Extents3d().MinPoint AndAlso ExtentsFilter.MaxPoint = New Extents3d().MaxPoint) Then
                                        tmpAcadEnt = MyAcadPoly
                                        BBExt = getAcadOrigExtents3D(tmpAcadEnt)
                                        If BBExt.MaxPoint.X < ExtentsFilter.MinPoint.X Then
                                            ExtStatus = True
                                        ElseIf BBExt.MaxPoint.Y < ExtentsFilter.MinPoint.Y Then
                                            ExtStatus = True
                                        ElseIf BBExt.MinPoint.X > ExtentsFilter.MaxPoint.X Then
                                            ExtStatus = True
                                        ElseIf BBExt.MinPoint.Y > ExtentsFilter.MaxPoint.Y Then
                                            ExtStatus = True
                                        End If
                                    End If

                                    If Not ExtStatus Then
                                        ' Entity anlegen - konfigurierbar....
                                        Select Case PolygonCreateType.Name

                                            ' The branch is chosen by comparing type names, not by
                                            ' comparing the types themselves.
                                            Case GetType(Polyline2d).Name
                                                AcadEnt = MyAcadPoly

                                                ' Interiors bearbeiten, falls gewuenscht
                                                If createIslandGeom Then
                                                    ' Each interior ring becomes its own closed
                                                    ' Polyline2d on a separate island layer, which is
                                                    ' created on the first island. It gets its own row
                                                    ' flagged as an island, carrying the current
                                                    ' feature's attributes. If an island cannot be
                                                    ' built, the remaining islands of this polygon are
                                                    ' skipped.
                                                    For pCnt = 0 To DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPolygon).InteriorRingCount - 1
                                                        If Not LayIslandGeom.IsValid Then
                                                            ' Island-Layer anlegen
                                                            LayIslandGeom = createLayer(tmpTrMp, db.Database, ShapeLayerPrefix & ShpName & "_Inseln", 7, -1, 0, "", True, True)
                                                        End If
                                                        Polys = DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRing(pCnt).Coordinates
                                                        ' Island-Geometrie einfügen
                                                        MyAcadPoly2 = createPolyFromFdo(Polys, True, tmpTrMp, ModSp, LayIslandGeom)

                                                        ' Island-Geometrie versenden 
                                                        If Not MyAcadPoly2 Is Nothing Then
                                                            ' Island schreiben
                                                            createRowData(DataTbl, FeatSet, MyAcadPoly2, ShpName, True)
                                                            MyAcadPoly2 = Nothing
                                                        Else
                                                            ' Irgendein Fehler beim Erstellen des Island Polygons - Abbruch
                                                            Exit For
                                                        End If

                                                    Next
                                                End If

                                                AcadEnt = MyAcadPoly


                                            Case GetType(MPolygon).Name
                                                ' The exterior polyline serves only as the source of
                                                ' the outer loop and is erased, because only the
                                                ' MPolygon is kept. Island loops are added the same
                                                ' way and are not flagged as islands in the table.
                                                MyAcadMPoly = New MPolygon
                                                ' Hauptumgrenzung einfügen
                                                MyAcadMPoly.AppendLoopFromBoundary(MyAcadPoly, False, pTolerance)
                                                ' Polyline2d abraeumen - nicht im Modell speichern
                                                MyAcadPoly.Erase()
                                                MyAcadPoly.Dispose()
                                                ' Alle Island-Polygone aus Shape-Geom einlesen
                                                For pCnt = 0 To DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPolygon).InteriorRingCount - 1
                                                    Polys = DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPolygon).GetInteriorRing(pCnt).Coordinates
                                                    ' Island-Geometrie einfügen
                                                    MyAcadPoly2 = createPolyFromFdo(Polys, True, tmpTrMp, ModSp, NewLay)

                                                    ' Island-Geometrie versenden 
                                                    If Not MyAcadPoly2 Is Nothing Then
                                                        ' Island an MPolygon anhängen
                                                        MyAcadMPoly.AppendLoopFromBoundary(MyAcadPoly2, False, pTolerance)
                                                        ' Polyline2d abraeumen - nicht im Modell speichern
                                                        MyAcadPoly2.Erase()
                                                        MyAcadPoly2.Dispose()
                                                    End If

                                                Next

                                                ' An MPolygon with zero area is never added to model
                                                ' space and gets no row, so that feature is missing
                                                ' from the table.
                                                If Not MyAcadMPoly Is Nothing AndAlso MyAcadMPoly.Area <> 0 Then
                                                    ' MPolygon in Modell eintragen und aufzeichnen
                                                    MyAcadMPoly.LayerId = NewLay
                                                    ModSp.AppendEntity(MyAcadMPoly)
                                                    tmpTrMp.AddNewlyCreatedDBObject(MyAcadMPoly, True)
                                                    AcadEnt = MyAcadMPoly
                                                End If

                                            Case Else
                                                TORTERIOMessaging.MessageAdd("Unknown datatype for import ('" & PolygonCreateType.Name & "')", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)

                                        End Select


                                        ' AcadEnt is still Nothing here for an unknown type or a
                                        ' zero-area MPolygon, so no row is written for those.
                                        If Not AcadEnt Is Nothing Then
                                            ' Eintrag in Datenblatt 
                                            createRowData(DataTbl, FeatSet, AcadEnt, ShpName, False)
                                            AcadEnt = Nothing
                                        End If
                                    Else
                                        Debug.Print("FDO-Geom filtered out")
                                    End If
                                Else
                                    Debug.Print("Fehler bei Ableitung von FDO- zu AutoCAD-Geometrie")
                                End If

                            Case Global.OSGeo.MapGuide.MgGeometryType.LineString
                                Polys = DirectCast(MgGeom, Global.OSGeo.MapGuide.MgLineString).GetCoordinates
                                ' The geometry's own IsClosed flag decides the closing. An open
                                ' line needs at least two coordinates and a closed one at least
                                ' three.
                                AcadEnt = createPolyFromFdo(Polys, DirectCast(MgGeom, Global.OSGeo.MapGuide.MgLineString).IsClosed, tmpTrMp, ModSp, NewLay)

                                If Not AcadEnt Is Nothing Then
                                    ' Eintrag in Datenblatt 
                                    createRowData(DataTbl, FeatSet, AcadEnt, ShpName, False)
                                    AcadEnt = Nothing
                                End If


                            Case Global.OSGeo.MapGuide.MgGeometryType.Point
                                Dim tmpMgCo As Global.OSGeo.MapGuide.MgCoordinate = DirectCast(MgGeom, Global.OSGeo.MapGuide.MgPoint).Coordinate
                                ' The point's Z is dropped, as it is for every imported
                                ' coordinate.
                                AcadEnt = createPointFromFdo(tmpMgCo, tmpTrMp, ModSp, NewLay)
                                If Not AcadEnt Is Nothing Then
                                    ' Eintrag in Datenblatt 
                                    createRowData(DataTbl, FeatSet, AcadEnt, ShpName, False)
                                    AcadEnt = Nothing
                                End If
                            Case Else
                                ' Any other geometry type, including the multi-geometry types, is
                                ' logged once per feature and skipped. The loop then continues
                                ' with the next feature.
                                TORTERIOMessaging.MessageAdd("Übernahme FDO-Geometrietyp '" & MgGeom.GeometryType.ToString & "' nicht implementiert", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)

                        End Select

                    Loop
                    FeatSet.Close()


                    ' Entities and layers become permanent only here, after every feature has been
                    ' read.
                    tmpTrMp.Commit()
                    getShapeGeoms = DataTbl

                Catch ex As Exception
                    ' The transaction is disposed without a commit, so every entity and layer
                    ' created in this call is discarded and the result stays Nothing.
                    TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der Geometrie aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                    LayerAvailable = False
                Finally
                    If Not tmpTrMp Is Nothing Then
                        tmpTrMp.Dispose()
                        tmpTrMp = Nothing
                    End If
                End Try

            End If

        Catch ex As MgException
            ' The outer handler catches only MapGuide exceptions, such as errors from the layer
            ' lookup.
            TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Builds the table schema: the fixed columns that every later step relies on (handle, island
    ''' flag, length, area, extents, shape name), the two OOC columns when requested, and shape
    ''' attribute columns when ImportShpFields is set. Returns Nothing when the reader is Nothing or
    ''' when adding a column throws.
    ''' </summary>
    Private Shared Function createTableStructure(ByRef FtrRdr As Global.OSGeo.MapGuide.MgFeatureReader, ByVal TableName As String, ByVal createOOCFields As Boolean, ByVal RestrictedFieldNames As String, ByVal ImportShpFields As Boolean) As DataTable
        Dim DataTblTmp As DataTable
        Dim ImportFieldNames As String
        Dim OneFieldName As String
        Dim PnCnt As Integer

        createTableStructure = Nothing

        If Not FtrRdr Is Nothing Then
            Try
                DataTblTmp = New DataTable(TableName)

                ' The empty expression argument makes each column an ordinary stored column, not a
                ' computed one.
                DataTblTmp.Columns.Add(New DataColumn("EntHandle", GetType(String), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntIsIsland", GetType(Boolean), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntLen", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntArea", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntExtMinX", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntExtMinY", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntExtMaxX", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("EntExtMaxY", GetType(Double), ""))
                DataTblTmp.Columns.Add(New DataColumn("ShapeName", GetType(String), ""))

                If createOOCFields Then
                    DataTblTmp.Columns.Add(New DataColumn("OOCObjectID", GetType(Integer), ""))
                    DataTblTmp.Columns.Add(New DataColumn("OOCDrawFuncID", GetType(Integer), ""))
                End If

                If ImportShpFields Then
                    ' The allowed names are wrapped in separators and upper-cased so that a
                    ' whole-name search can be used. Example: "ID;Name" becomes ";ID;NAME;". The
                    ' property "name" then matches ";NAME;", and "ID2" does not, because ";ID2;"
                    ' is absent. An empty list imports every property.
                    ImportFieldNames = CStr(IIf(RestrictedFieldNames Is Nothing OrElse RestrictedFieldNames.Trim.Length = 0, "", ";" & RestrictedFieldNames & ";")).ToUpper

                    For PnCnt = 0 To FtrRdr.GetPropertyCount - 1

                        OneFieldName = FtrRdr.GetPropertyName(PnCnt)

                        If ImportFieldNames = "" OrElse ImportFieldNames.IndexOf(";" & OneFieldName.ToUpper & ";") >= 0 Then

                            ' Double, Int32 and String keep their types, geometry gets no column,
                            ' and every other property type is stored as a String column. A
                            ' property named like a fixed column makes Add throw, so the whole
                            ' table is Nothing.
                            Select Case FtrRdr.GetPropertyType(OneFieldName)

                                Case Global.OSGeo.MapGuide.MgPropertyType.Double
                                    DataTblTmp.Columns.Add(New DataColumn(OneFieldName, GetType(Double), ""))

                                Case Global.OSGeo.MapGuide.MgPropertyType.Int32
                                    DataTblTmp.Columns.Add(New DataColumn(OneFieldName, GetType(Integer), ""))

                                Case Global.OSGeo.MapGuide.MgPropertyType.String
                                    DataTblTmp.Columns.Add(New DataColumn(OneFieldName, GetType(String), ""))

                                Case Global.OSGeo.MapGuide.MgPropertyType.Geometry
                                    ' Geometrie nicht als Datenspalte importieren

                                Case Else
                                    DataTblTmp.Columns.Add(New DataColumn(OneFieldName, GetType(String), ""))

                            End Select
                        End If

                    Next

                End If

                createTableStructure = DataTblTmp

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.createTableStructure", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Adds one row for Ent and fills it by walking the table's columns, so the schema alone
    ''' decides what is written. Attribute values come from the feature the reader is currently on,
    ''' so this must be called before the next ReadNext. On failure the error is logged and no row
    ''' is added.
    ''' </summary>
    Private Shared Function createRowData(ByRef Table As DataTable, ByRef FtrRdr As Global.OSGeo.MapGuide.MgFeatureReader, ByRef Ent As Entity, ByVal ShapeName As String, ByVal IsIsland As Boolean) As Boolean
        Dim DataRowTmp As DataRow
        Dim EntCurve As Curve
        Dim MyMPoly As MPolygon
        Dim EntBB As Extents3d
        Dim col As DataColumn
        Dim colName As String

        createRowData = True

        If Not Table Is Nothing AndAlso Table.Columns.Count > 0 AndAlso Not Ent Is Nothing AndAlso Not FtrRdr Is Nothing Then
            Try
                DataRowTmp = Table.NewRow

                EntCurve = TryCast(Ent, Curve)
                MyMPoly = TryCast(Ent, MPolygon)

                EntBB = getAcadOrigExtents3D(Ent)

                For Each col In Table.Columns
                    colName = col.ColumnName

                    Select Case colName

                        Case "EntHandle"
                            ' Stores the handle as uppercase hex without padding, so a handle
                            ' value of 255 becomes "FF". Every later lookup by handle reads this
                            ' string.
                            DataRowTmp.Item("EntHandle") = Hex(Ent.Handle.Value)

                        Case "EntIsIsland"
                            DataRowTmp.Item("EntIsIsland") = IsIsland

                        Case "EntLen"
                            If Not EntCurve Is Nothing Then
                                ' The length is the curve distance at its end parameter. Points
                                ' and MPolygon entities leave the column DBNull.
                                DataRowTmp.Item("EntLen") = EntCurve.GetDistanceAtParameter(EntCurve.EndParam)
                            End If

                        Case "EntArea"
                            ' Only closed curves get an area. An MPolygon's area is stored as an
                            ' absolute value, so the loop direction does not change it.
                            If Not EntCurve Is Nothing AndAlso EntCurve.Closed Then
                                DataRowTmp.Item("EntArea") = EntCurve.Area
                            End If
                            If Not MyMPoly Is Nothing Then
                                DataRowTmp.Item("EntArea") = Math.Abs(MyMPoly.Area)
                            End If

                        Case "EntExtMinX"
                            DataRowTmp.Item("EntExtMinX") = EntBB.MinPoint.X
                        Case "EntExtMinY"
                            DataRowTmp.Item("EntExtMinY") = EntBB.MinPoint.Y

                        Case "EntExtMaxX"
                            DataRowTmp.Item("EntExtMaxX") = EntBB.MaxPoint.X

                        Case "EntExtMaxY"
                            DataRowTmp.Item("EntExtMaxY") = EntBB.MaxPoint.Y
                        Case "ShapeName"
                            DataRowTmp.Item("ShapeName") = ShapeName
                        Case "OOCObjectID"
                            ' The OOC columns always start at -1.
                            DataRowTmp.Item("OOCObjectID") = (-1)
                        Case "OOCDrawFuncID"
                            DataRowTmp.Item("OOCDrawFuncID") = (-1)
                        Case Else
                            ' A null attribute leaves the cell DBNull. Non-null values are read
                            ' with the getter that matches the column's property type, and unknown
                            ' types are read as strings, as createTableStructure laid them out.
                            If Not FtrRdr.IsNull(col.ColumnName) Then
                                Select Case FtrRdr.GetPropertyType(col.ColumnName)

                                    Case Global.OSGeo.MapGuide.MgPropertyType.Double
                                        DataRowTmp.Item(col.ColumnName) = FtrRdr.GetDouble(col.ColumnName)

                                    Case Global.OSGeo.MapGuide.MgPropertyType.Int32
                                        DataRowTmp.Item(col.ColumnName) = FtrRdr.GetInt32(col.ColumnName)

                                    Case Global.OSGeo.MapGuide.MgPropertyType.String
                                        DataRowTmp.Item(col.ColumnName) = FtrRdr.GetString(col.ColumnName)

                                    Case Global.OSGeo.MapGuide.MgPropertyType.Geometry
                                        ' Geometrie nicht als Datenspalte importieren

                                    Case Else
                                        DataRowTmp.Item(col.ColumnName) = FtrRdr.GetString(col.ColumnName)

                                End Select
                            End If

                    End Select

                Next


                Table.Rows.Add(DataRowTmp)

                createRowData = True

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.createRowData", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
            End Try
        End If

    End Function


    ''' <summary>
    ''' Builds the point and then attaches it to Space on LayerID inside TrAct. A failure is logged
    ''' and returns Nothing, leaving nothing in the database.
    ''' </summary>
    Private Shared Function createPointFromFdo(ByRef MgGeom As Global.OSGeo.MapGuide.MgCoordinate, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef LayerID As ObjectId) As Entity
        createPointFromFdo = Nothing

        Dim AcPoint As DBPoint

        Try
            AcPoint = createPointFromFdo(MgGeom)

            If Not AcPoint Is Nothing Then
                AcPoint.LayerId = LayerID
                Space.AppendEntity(AcPoint)
                TrAct.AddNewlyCreatedDBObject(AcPoint, True)
                createPointFromFdo = AcPoint
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPointFromFdo", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Creates an unattached DBPoint at (X, Y, 0). Adding it to the database is up to the caller.
    ''' </summary>
    Public Shared Function createPointFromFdo(ByRef MgGeom As Global.OSGeo.MapGuide.MgCoordinate) As DBPoint
        createPointFromFdo = Nothing

        Dim AcPoint As DBPoint
        Dim AcPnt As Point3d

        Try
            ' PointGeometrie einfaches Handling
            AcPnt = New Point3d(MgGeom.X, MgGeom.Y, 0)
            AcPoint = New DBPoint(AcPnt)

            If Not AcPoint Is Nothing Then
                createPointFromFdo = AcPoint
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPointFromFdo", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try

    End Function


    ''' <summary>
    ''' Like the point wrapper: builds the polyline and then appends it to Space on LayerID within
    ''' TrAct. It returns Nothing when too few coordinates exist or an error occurs.
    ''' </summary>
    Private Shared Function createPolyFromFdo(ByRef MgCoordIt As Global.OSGeo.MapGuide.MgCoordinateIterator, ByVal Closed As Boolean, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef LayerID As ObjectId) As Polyline2d
        createPolyFromFdo = Nothing

        Dim AcPoly2d As Polyline2d

        Try
            AcPoly2d = createPolyFromFdo(MgCoordIt, Closed)

            If Not AcPoly2d Is Nothing Then
                AcPoly2d.LayerId = LayerID
                Space.AppendEntity(AcPoly2d)
                TrAct.AddNewlyCreatedDBObject(AcPoly2d, True)
                createPolyFromFdo = AcPoly2d
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Builds an unattached Polyline2d of straight segments (bulge 0 per vertex) at Z = 0. A closed
    ''' line needs more than two coordinates and an open line more than one, otherwise the result is
    ''' Nothing.
    ''' </summary>
    Public Shared Function createPolyFromFdo(ByRef MgCoordIt As Global.OSGeo.MapGuide.MgCoordinateIterator, ByVal Closed As Boolean) As Polyline2d
        createPolyFromFdo = Nothing

        Dim AcPnts As Point3dCollection
        Dim BulgeColl As DoubleCollection
        Dim CoordIt As Global.OSGeo.MapGuide.MgCoordinate
        Dim tmpDB2d As Polyline2d

        Try
            AcPnts = New Point3dCollection
            BulgeColl = New DoubleCollection

            ' Resetting first means an iterator that has already been walked still yields all of
            ' its coordinates.
            MgCoordIt.Reset()

            Do While MgCoordIt.MoveNext
                Try
                    ' A coordinate that throws is logged and skipped, and the polyline is built
                    ' from the remaining ones.
                    CoordIt = MgCoordIt.GetCurrent()
                    AcPnts.Add(New Point3d(CoordIt.X, CoordIt.Y, 0))
                    BulgeColl.Add(0)
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
                End Try
            Loop

            If (Closed AndAlso AcPnts.Count > 2) OrElse (Not Closed AndAlso AcPnts.Count > 1) Then
                ' neue Polyline erstellen
                tmpDB2d = New Polyline2d(Poly2dType.SimplePoly, AcPnts, 0, Closed, 0, 0, BulgeColl)
                If Not tmpDB2d Is Nothing Then
                    createPolyFromFdo = tmpDB2d
                End If
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Restyles the named map layer. It generates a default layer definition for the layer's
    ''' feature class and replaces its rules with one rule per display-representation item whose
    ''' filter is not empty. An optional fallback rule can be added. The result is stored as the
    ''' layer's definition resource and the layer is refreshed. A missing layer is logged but still
    ''' returns True. Any exception returns False without a message.
    ''' </summary>
    Public Shared Function setShapeThematics(ByVal ShapeName As String, ByRef ThematicColl As Collection) As Boolean
        Dim cMap As AcMapMap
        Dim cLayers As Global.OSGeo.MapGuide.MgLayerCollection
        Dim ShapeLay As Global.OSGeo.MapGuide.MgLayerBase
        Dim ShapeLayTmp As Global.OSGeo.MapGuide.MgLayerBase
        Dim ShapeLayDefContent As String
        Dim AcShapes As Global.OSGeo.MapGuide.MgFeatureService
        Dim CurLyrRes As Global.OSGeo.MapGuide.MgResourceIdentifier
        Dim FdoClassName() As String
        Dim FdoClass As Global.OSGeo.MapGuide.MgClassDefinition
        Dim FdoClassGeomName As String
        Dim FdoClassColl As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection
        Dim FdoPropDef As Global.OSGeo.MapGuide.MgGeometricPropertyDefinition
        Dim MgRessSvc As Global.OSGeo.MapGuide.MgResourceService
        Dim xSer As XmlSerializer
        Dim ShpObj As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition
        Dim ScaleRuleObj() As Object
        Dim AreatypestyleType As Type
        Dim VectorScaleRange As VectorLayerDefinitionType
        Dim AreaTS As AreaTypeStyleType
        Dim VecSRange As VectorScaleRangeType
        Dim AreaArr() As AreaRuleType
        Dim DispRepItem As TORTERIOFdoConn.TORTERIOFdoDispRep
        Dim MyFillType As FillType
        Dim MyStrokeType As StrokeType
        Dim ByteSrc As Global.OSGeo.MapGuide.MgByteSource
        Dim MyBytes() As Byte
        Dim xSer1 As XmlSerializer
        Dim LineArr() As LineRuleType
        Dim PointArr() As PointRuleType
        Dim PointDispRepItem As TORTERIOFdoConn.TORTERIOFdoDispRep
        Dim PointFillType As FillType
        Dim PointStrokeType As StrokeType
        Dim PointRuleArr() As Object
        Dim PointTS As PointTypeStyleType
        Dim PointScaleRange As VectorScaleRangeType
        Dim ByteSrcPnt As Global.OSGeo.MapGuide.MgByteSource
        Dim MyBytesPnt() As Byte
        Dim xSer2 As XmlSerializer

        setShapeThematics = True

        Try
            cMap = AcMapMap.GetCurrentMap()

            ' Pruefen, ob Shape-Layer vorhanden ist
            ShapeLay = Nothing
            If Not cMap Is Nothing AndAlso Not cMap.GetLayers Is Nothing Then
                cLayers = cMap.GetLayers

                If Not cLayers Is Nothing AndAlso cLayers.Count > 0 Then
                    For Each ShapeLayTmp In cLayers
                        ' Layer names are compared case-insensitively, and the first match wins.
                        If ShapeLayTmp.Name.ToUpper = ShapeName.ToUpper Then
                            ShapeLay = ShapeLayTmp
                            Exit For
                        End If
                    Next
                End If

            End If
            If Not ShapeLay Is Nothing Then

                MgRessSvc = TryCast(AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.ResourceService), Global.OSGeo.MapGuide.MgResourceService)
                AcShapes = TryCast(AcMapServiceFactory.GetService(Global.OSGeo.MapGuide.MgServiceType.FeatureService), Global.OSGeo.MapGuide.MgFeatureService)

                ' --- LayerClassDefinition atlesen
                ' --- FDO-Bezug ermitteln
                FdoClassName = ShapeLay.FeatureClassName.Split(":"c)
                ' --- AcFeatureSource als ResourceIdentifier einrecihten
                CurLyrRes = New Global.OSGeo.MapGuide.MgResourceIdentifier(ShapeLay.FeatureSourceId)
                FdoClass = AcShapes.GetClassDefinition(CurLyrRes, FdoClassName(0), FdoClassName(1))
                FdoClassGeomName = FdoClass.DefaultGeometryPropertyName
                'Ausgabe-Verfahren zur Abfrage der Geometrie untersuchen..
                FdoClassColl = FdoClass.GetProperties
                ' --- Geometry-Properties setzen
                FdoPropDef = TryCast(FdoClassColl.GetItem(FdoClassGeomName), Global.OSGeo.MapGuide.MgGeometricPropertyDefinition)

                ' The stored definition content is not read. A fresh default definition is
                ' generated from the feature source, class, geometry property and geometry types,
                ' so any earlier styling is replaced.
                ShapeLayDefContent = createLayerDefinitionXml(ShapeLay.LayerDefinition.ToString, CurLyrRes, FdoClassName(0), FdoClassName(1), FdoClassGeomName, FdoPropDef.GeometryTypes)

                xSer = New XmlSerializer(GetType(TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition))
                ShpObj = TryCast(xSer.Deserialize(New StringReader(ShapeLayDefContent)), TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition)

                If TypeOf ShpObj.Item Is VectorLayerDefinitionType Then
                    VectorScaleRange = TryCast(ShpObj.Item, VectorLayerDefinitionType)
                    ScaleRuleObj = VectorScaleRange.VectorScaleRange(0).Items
                    ' The type of the first item in the first scale range selects the area, line
                    ' or point branch. Any other type leaves the layer unchanged.
                    AreatypestyleType = ScaleRuleObj(0).GetType()

                    If AreatypestyleType.Name = GetType(AreaTypeStyleType).Name Then
                        'Um alle Filter erweitern
                        ReDim AreaArr(-1)
                        For Each DispRepItem In ThematicColl
                            ' Items whose filter resolves to empty text are left out. ThematicColl
                            ' must hold only TORTERIOFdoDispRep items, because For Each casts each
                            ' one.
                            If DispRepItem.getFilterString(FdoClassColl).Trim.Length > 0 Then
                                ReDim Preserve AreaArr(AreaArr.GetUpperBound(0) + 1)
                                ' Each item's filter is resolved against the class properties, so
                                ' the placeholders in it take on the real property spelling.
                                AreaArr(AreaArr.GetUpperBound(0)) = DirectCast(createAreaRule(DispRepItem, FdoClassColl), AreaRuleType)
                            End If
                        Next

                        ' The extra rule has an empty filter and a fixed fill and stroke. In a
                        ' MapGuide layer definition that rule acts as the fallback for features
                        ' that no earlier rule matches.
                        If AssignEmptyDispRep Then

                            ReDim Preserve AreaArr(AreaArr.GetUpperBound(0) + 1)

                            MyFillType = AcadVersionSpecific.createFillType("FFFF0000", "FF000000", "Solid")
                            MyStrokeType = AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", LengthUnitType.Points)

                            AreaArr(AreaArr.GetUpperBound(0)) = AcadVersionSpecific.createAreaRule(MyFillType, MyStrokeType, "", "")
                        End If

                        AreaTS = New AreaTypeStyleType
                        AreaTS.AreaRule = AreaArr

                        VecSRange = New VectorScaleRangeType
                        VecSRange.Items = New AreaTypeStyleType() {AreaTS}

                        ' Replaces the whole list of scale ranges with one new range whose scale
                        ' limits are left unset.
                        VectorScaleRange.VectorScaleRange = New VectorScaleRangeType() {VecSRange}


                        Using stW As New StringWriter
                            xSer1 = New XmlSerializer(ShpObj.GetType)
                            ' The XML declaration is omitted because StringWriter would announce
                            ' UTF-16, while the bytes sent below are UTF-8.
                            xSer1.Serialize(System.Xml.XmlWriter.Create(stW, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ShpObj)

                            MyBytes = StringToBytes(stW.ToString())
                            ByteSrc = New Global.OSGeo.MapGuide.MgByteSource(MyBytes, MyBytes.Length)

                            ' Overwrites the resource that the layer's definition points to, and
                            ' ForceRefresh makes the map redraw with the new rules.
                            MgRessSvc.SetResource(ShapeLay.LayerDefinition, ByteSrc.GetReader, Nothing)
                            ShapeLay.ForceRefresh()
                        End Using

                    ElseIf AreatypestyleType.Name = GetType(LineRuleType()).Name Then
                        ReDim LineArr(-1)
                        For Each DispRepItem In ThematicColl
                            If DispRepItem.getFilterString(FdoClassColl).Trim.Length > 0 Then
                                ReDim Preserve LineArr(LineArr.GetUpperBound(0) + 1)
                                LineArr(LineArr.GetUpperBound(0)) = DirectCast(createLineRule(DispRepItem, FdoClassColl), LineRuleType)
                            End If
                        Next

                        If AssignEmptyDispRep Then

                            ReDim Preserve LineArr(LineArr.GetUpperBound(0) + 1)

                            MyStrokeType = AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", LengthUnitType.Points)

                            LineArr(LineArr.GetUpperBound(0)) = AcadVersionSpecific.createLineRule(MyStrokeType, "", "")
                        End If

                        ' The line branch keeps the existing scale range and its limits, and only
                        ' replaces its items with one array that holds all line rules.
                        VectorScaleRange.VectorScaleRange(0).Items = New LineRuleType()() {LineArr}

                        Using stW As New StringWriter
                            xSer1 = New XmlSerializer(ShpObj.GetType)
                            xSer1.Serialize(System.Xml.XmlWriter.Create(stW, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ShpObj)
                            MyBytes = StringToBytes(stW.ToString())
                            ByteSrc = New Global.OSGeo.MapGuide.MgByteSource(MyBytes, MyBytes.Length)
                            MgRessSvc.SetResource(ShapeLay.LayerDefinition, ByteSrc.GetReader, Nothing)
                            ShapeLay.ForceRefresh()
                        End Using

                    ElseIf AreatypestyleType.Name = GetType(PointTypeStyleType).Name Then
                        ReDim PointArr(-1)

                        For Each PointDispRepItem In ThematicColl
                            If PointDispRepItem.getFilterString(FdoClassColl).Trim.Length > 0 Then
                                ReDim Preserve PointArr(PointArr.GetUpperBound(0) + 1)
                                PointArr(PointArr.GetUpperBound(0)) = createPointRule(PointDispRepItem, FdoClassColl)
                            End If
                        Next

                        If AssignEmptyDispRep Then

                            ReDim Preserve PointArr(PointArr.GetUpperBound(0) + 1)

                            PointFillType = AcadVersionSpecific.createFillType("FFFF0000", "FF000000", "Solid")
                            PointStrokeType = AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", LengthUnitType.Points)

                            PointArr(PointArr.GetUpperBound(0)) = AcadVersionSpecific.createPointRule(PointFillType, PointStrokeType, "", "", LengthUnitType.Points)
                        End If

                        ' The point branch writes only when at least one rule exists. Its new
                        ' scale range runs from 0 to Double.MaxValue, so the rules apply at every
                        ' scale.
                        If PointArr IsNot Nothing AndAlso PointArr.GetUpperBound(0) >= 0 Then

                            PointTS = New PointTypeStyleType
                            PointTS.DisplayAsText = False
                            PointTS.AllowOverpost = False
                            PointTS.PointRule = PointArr

                            PointScaleRange = New VectorScaleRangeType
                            ReDim PointRuleArr(0)
                            PointRuleArr(0) = PointTS
                            PointScaleRange.Items = PointRuleArr
                            PointScaleRange.MinScale = 0
                            PointScaleRange.MaxScale = Double.MaxValue
                            VectorScaleRange.VectorScaleRange = {PointScaleRange}


                            Using stWPnt As New StringWriter
                                xSer2 = New XmlSerializer(ShpObj.GetType)
                                xSer2.Serialize(System.Xml.XmlWriter.Create(stWPnt, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ShpObj)

                                MyBytesPnt = StringToBytes(stWPnt.ToString())
                                ByteSrcPnt = New Global.OSGeo.MapGuide.MgByteSource(MyBytesPnt, MyBytesPnt.Length)
                                MgRessSvc.SetResource(ShapeLay.LayerDefinition, ByteSrcPnt.GetReader, Nothing)
                                ShapeLay.ForceRefresh()
                            End Using

                        End If
                    End If

                End If
            Else
                TORTERIOMessaging.MessageAdd("Fehler bei Zuweisen der Thematik-Eigenschaften zu Shape '" & ShapeName & "' (Shape-Layer nicht gefunden)", "TORTERIO.TORTERIOFdoConn.setShapeThematics", Nothing, TORTERIOMessaging.MsgTypes.ErrAll, False, Nothing)
            End If


        Catch ex As Exception
            ' The exception is swallowed without logging, so only the False result reports the
            ' failure.
            setShapeThematics = False
        End Try

    End Function

    ''' <summary>
    ''' Serializes the generated default layer definition object to an XML string, which the caller
    ''' then parses back into an object to edit.
    ''' </summary>
    Private Shared Function createLayerDefinitionXml(ByVal layerDefName As String, ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String, ByVal geometryName As String, ByVal geometricType As Integer) As String
        Dim result As String = ""
        Dim ShpObj As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition

        ShpObj = createLayerDefinitionObject(layerDefName, featureSourceId, schemaName, className, geometryName, geometricType)

        Using stW As StringWriter = New StringWriter()
            Dim xSer As XmlSerializer = New XmlSerializer(ShpObj.GetType)
            xSer.Serialize(stW, ShpObj)
            result = stW.ToString()
        End Using

        Return result
    End Function

    Private Shared Function createLayerDefinitionObject(ByVal LayerDefName As String, ByVal FeatureSourceId As Global.OSGeo.MapGuide.MgResourceIdentifier, ByVal SchemaName As String, ByVal ClassName As String, ByVal GeometryName As String, ByVal GeometricType As Integer) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition
        ' The default style comes from the version-specific helper for the given geometry types,
        ' with a fixed colour string.
        Dim ShapeLD As VectorLayerDefinitionType = AcadVersionSpecific.makeDefaultStyle(GeometricType, New Global.OSGeo.MapGuide.MgColor("88444444"))
        ' --- AcFeatureSource als ResourceIdentifier einrecihten
        ShapeLD.ResourceId = FeatureSourceId.ToString
        ' The feature name is written back in the same "schema:class" form that the caller split
        ' apart.
        ShapeLD.FeatureName = SchemaName & ":" & ClassName
        ShapeLD.Geometry = GeometryName

        Dim tmpLayerDef As New TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LayerDefinition()
        tmpLayerDef.Item = ShapeLD
        tmpLayerDef.version = "1.0.0"

        createLayerDefinitionObject = tmpLayerDef
    End Function

    ''' <summary>
    ''' .NET strings are UTF-16, so the text is encoded as Unicode and then converted to UTF-8.
    ''' Example: "Abc" becomes 6 UTF-16 bytes and then 3 UTF-8 bytes, the form that the resource
    ''' service receives.
    ''' </summary>
    Private Shared Function StringToBytes(ByVal buffer As String) As Byte()
        Dim utf16_buff As Byte() = Encoding.Unicode.GetBytes(buffer)
        Return Encoding.Convert(Encoding.Unicode, Encoding.UTF8, utf16_buff)
    End Function

    ''' <summary>
    ''' An area rule combines the item's fill and stroke with its resolved filter, and the
    ''' description becomes the rule's label text.
    ''' </summary>
    Private Shared Function createAreaRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection) As Object
        Dim MyFillType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        Dim MyStrokeType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType

        MyFillType = createFillType(DispRepProps)
        MyStrokeType = createStrokeType(DispRepProps)

        createAreaRule = AcadVersionSpecific.createAreaRule(MyFillType, MyStrokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription)

    End Function


    ''' <summary>
    ''' Like the area rule, but it passes the class-wide point unit instead of the item's own unit.
    ''' </summary>
    Private Shared Function createPointRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.PointRuleType
        Dim MyFillType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        Dim MyStrokeType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType

        MyFillType = createFillType(DispRepProps)
        MyStrokeType = createStrokeType(DispRepProps)

        createPointRule = AcadVersionSpecific.createPointRule(MyFillType, MyStrokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription, pUnitType)

    End Function

    ''' <summary>
    ''' A line rule needs only the stroke, together with the resolved filter and the description.
    ''' </summary>
    Private Shared Function createLineRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection) As Object
        Dim MyStrokeType As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType

        MyStrokeType = createStrokeType(DispRepProps)

        createLineRule = AcadVersionSpecific.createLineRule(MyStrokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription)

    End Function

    ''' <summary>
    ''' Converts the item's integer colour, line type, weight and unit into the strings and enum
    ''' that the helper expects.
    ''' </summary>
    Private Shared Function createStrokeType(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.StrokeType
        createStrokeType = AcadVersionSpecific.createStrokeType(DispRepProps.getLineColor, DispRepProps.getLineType, DispRepProps.getLineWeight, DispRepProps.getUnits)

    End Function


    ''' <summary>
    ''' Only the fill colours and the hatch name are used. The line settings go into the stroke.
    ''' </summary>
    Private Shared Function createFillType(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep) As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.FillType
        createFillType = AcadVersionSpecific.createFillType(DispRepProps.getAreaForeGroundColor, DispRepProps.getAreaBackGroundColor, DispRepProps.getAreaHatchType)
    End Function

    ''' <summary>
    ''' Only forwards to the version-specific helper, including the prompt and single-entity flag.
    ''' </summary>
    Public Shared Function getFdoSelection(ByRef AcadDocED As Editor, ByVal MsgStr As String, ByVal SingleEntOnly As Boolean) As Object
        getFdoSelection = AcadVersionSpecific.getFdoSelection(AcadDocED, MsgStr, SingleEntOnly)
    End Function

    ''' <summary>
    ''' Only forwards to the version-specific helper.
    ''' </summary>
    Public Shared Function convertFdoGeomToAcadGeom(ByRef FdoSelSet As Object, ByVal GeomType As Integer, ByVal Tolerance As Double) As DBObjectCollection
        convertFdoGeomToAcadGeom = AcadVersionSpecific.convertFdoGeomToAcadGeom(FdoSelSet, GeomType, Tolerance)
    End Function

    ''' <summary>
    ''' Only forwards to the version-specific helper.
    ''' </summary>
    Public Shared Function convertFdoPolygonToAcadPolylines(ByRef TORTERIOFdoSelSet As Object, ByVal Tolerance As Double) As Collection
        convertFdoPolygonToAcadPolylines = AcadVersionSpecific.convertFdoPolygonToAcadPolylines(TORTERIOFdoSelSet, Tolerance)
    End Function

    ''' <summary>
    ''' Only forwards to the version-specific helper. AddOOCFields defaults to False.
    ''' </summary>
    Public Shared Function getFdoStructure(ByRef AcadDoc As Document, ByVal ShpName As String, Optional AddOOCFields As Boolean = False) As DataTable
        getFdoStructure = AcadVersionSpecific.getFdoStructure(AcadDoc, ShpName, AddOOCFields)
    End Function

    ''' <summary>
    ''' Only forwards the table to the version-specific helper.
    ''' </summary>
    Public Shared Function writeEntsToFDO(ByRef Table As DataTable) As Boolean
        writeEntsToFDO = AcadVersionSpecific.writeEntsToFDO(Table)
    End Function

#Region "Thematikmanagement"

    ''' <summary>
    ''' When True, every thematic update in setShapeThematics appends a fallback rule with an empty
    ''' filter and fixed styling after the item rules.
    ''' </summary>
    Public Shared AssignEmptyDispRep As Boolean = False

    ''' <summary>
    ''' One thematic class: a filter with optional &lt;&lt;PROPERTY&gt;&gt; placeholders, colours as
    ''' integers, hatch, line type, line weight, units and a description. Its Friend getters turn
    ''' these into the text and enum values the rule helpers need.
    ''' </summary>
    Public Class TORTERIOFdoDispRep
        Public FilterStr As String = ""
        ''' <summary>
        ''' Cache for the resolved filter. Once it holds non-empty text, later changes to FilterStr
        ''' and calls with other property sets return the cached value.
        ''' </summary>
        Private pEvaluatedFilterStr As String = ""
        Public AreaForeGroundColor As Integer = 0
        Public AreaBackGroundColor As Integer = 0
        Public AreaHatchType As String = "Solid"
        Public LineColor As Integer = 0
        Public LineType As String = "Solid"
        Public LineWeight As Double = 0.002
        Public Units As String = "Meters"
        Public DescrStr As String = ""


        ''' <summary>
        ''' Resolves the filter once and caches it. Each &lt;&lt;NAME&gt;&gt; placeholder is
        ''' replaced case-insensitively with the property's exact spelling. Example:
        ''' "&lt;&lt;landuse&gt;&gt; = 'A'" with the property LandUse gives "LandUse = 'A'".
        ''' Placeholders with no matching property are left as they are. An empty FilterStr returns
        ''' "" and is evaluated again on the next call.
        ''' </summary>
        Friend Function getFilterString(ByRef PropertyDefs As Global.OSGeo.MapGuide.MgPropertyDefinitionCollection) As String

            If pEvaluatedFilterStr.Length > 0 Then
                Return pEvaluatedFilterStr

            ElseIf FilterStr.Length > 0 AndAlso FilterStr.IndexOf("<<") >= 0 Then
                ' Filter mit Platzhaltern--> Filter aufbereiten
                ' --- Platzhalter auswerten....
                Dim DevFiltStr As String = FilterStr
                Dim MgProp As Global.OSGeo.MapGuide.MgPropertyDefinition

                For Each MgProp In PropertyDefs
                    ' The search runs on upper-cased copies, and the Replace call with
                    ' CompareMethod.Text handles every case variant of the placeholder.
                    If DevFiltStr.ToUpper.IndexOf("<<" & MgProp.Name.ToUpper & ">>") >= 0 Then
                        DevFiltStr = Replace(DevFiltStr, "<<" & MgProp.Name.ToUpper & ">>", MgProp.Name, 1, -1, CompareMethod.Text)
                    End If
                Next

                pEvaluatedFilterStr = DevFiltStr

                Return pEvaluatedFilterStr

            Else
                pEvaluatedFilterStr = FilterStr
                Return FilterStr

            End If
        End Function

        Friend Function getAreaForeGroundColor() As String
            ' Hex gives uppercase digits without padding: 255 becomes "FF", and a negative value
            ' gives eight digits in two's complement, so -16776961 becomes "FF0000FF".
            getAreaForeGroundColor = Hex(AreaForeGroundColor)
        End Function

        Friend Function getAreaBackGroundColor() As String
            getAreaBackGroundColor = Hex(AreaBackGroundColor)
        End Function

        Friend Function getAreaHatchType() As String
            ' Any spelling of "solid" is normalised to "Solid", and other hatch names pass through
            ' unchanged.
            If AreaHatchType.ToUpper = "SOLID" Then
                getAreaHatchType = "Solid"
            Else
                getAreaHatchType = AreaHatchType
            End If
        End Function

        Friend Function getLineColor() As String
            getLineColor = Hex(LineColor)
        End Function

        Friend Function getLineType() As String
            getLineType = "Solid"

            ' "Solid", "Continuous" and "Ausgezogen", in any case, all map to "Solid". Other line
            ' type names pass through unchanged.
            If LineType.ToUpper = "SOLID" OrElse LineType.ToUpper = "CONTINUOUS" OrElse LineType.ToUpper = "AUSGEZOGEN" Then
                getLineType = "Solid"
            Else
                getLineType = LineType
            End If

        End Function

        Friend Function getLineWeight() As String
            ' ToString follows the current culture, so a decimal comma is replaced: 0.002 printed
            ' as "0,002" becomes "0.002".
            getLineWeight = LineWeight.ToString.Replace(",", ".")
        End Function

        Friend Function getUnits() As TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType
            ' Unit text is matched in upper case. Unrecognised text, including the default
            ' "Meters", falls through to Meters.
            Dim tmpUnit As String = Units.ToUpper
            If tmpUnit = "METER" Then
                getUnits = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Meters
            ElseIf tmpUnit = "CENTIMETER" OrElse tmpUnit = "ZENTIMETER" Then
                getUnits = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Centimeters
            ElseIf tmpUnit = "MILLIMETER" Then
                getUnits = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points
            ElseIf tmpUnit = "POINT" OrElse tmpUnit = "POINTS" OrElse tmpUnit = "PUNKT" Then
                getUnits = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points
            Else
                getUnits = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Meters
            End If
        End Function

        Friend Function getDescription() As String
            getDescription = DescrStr
        End Function

    End Class

#End Region

End Class
End Namespace
