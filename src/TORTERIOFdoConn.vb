Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Gis.Map.Platform
Imports Autodesk.Gis.Map.Platform.Interop
Imports System.Xml.Serialization
Imports OSGeo.MapGuide
Imports LayerDefinition = TORTERIO.OSGeo.MapGuide.Schema.LayerDefinition
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.ObleTia

''' <summary>
''' Every method of the outer class is Shared, so callers never create an instance; the only mutable
''' state is the two public shared flags, and a change to either affects every caller in the
''' process.
''' </summary>
Public Class TORTERIOFdoConn
    ''' <summary>
    ''' Returns a constant string that nothing here computes or reads; the comment block inside has
    ''' no effect on the result.
    ''' </summary>
    Public Shared ReadOnly Property FdoConnVersion As String
        Get
            'Verursacht durch FDO-Umstellung (Shp-Layer)
            'Historie
            '==================================
            '003.003    Shape-Diff
            '003.002    Neue Shape-Import-Logik/-Daten-Auswertung u. -Eintragungen
            '003.001    Thematiken mit Defaultskalierung Min/Max; Neue Filterung für FDO-Geom-Extents
            '003.000    Umstellung auf FDO-Verarbeitung
            '==================================
            Return "003.003"
        End Get
    End Property

    ''' <summary>
    ''' Shared switch that starts as True; because it is a public shared field, any caller that
    ''' changes it changes it for all code in the process.
    ''' </summary>
    Public Shared FdoIsActive As Boolean = True

    ''' <summary>
    ''' Forwards directly to AcadVersionSpecific; the contents and key scheme of the returned
    ''' collection are decided there.
    ''' </summary>
    Public Shared Function getLoadedShapes() As Collection
        Return AcadVersionSpecific.getLoadedShapes()
    End Function

    ''' <summary>
    ''' Shows the compare dialog modally and copies its choices into the ByRef arguments. Returns
    ''' True only when OK was pressed and the dialog delivered exactly two file names. Arguments the
    ''' code does not reach keep the caller's values: with any other file count, the shape names,
    ''' draw flag, compare type and raster settings stay untouched, while IDFieldNames and both
    ''' tolerances are still written whenever OK was pressed.
    ''' </summary>
    Public Shared Function getShapeCompareOptions(ByRef retShapeName1 As String, ByRef retShapeName2 As String, ByRef IDFieldNames As String, ByRef retTolerance As Double, ByRef retToleranceExtents As Double, ByRef retDrawLines As Boolean, ByRef retCompareType As Integer, ByRef retRasterExtents As Extents3d, ByRef retRasterDist As Vector3d) As Boolean
        Dim retVal As Boolean = False
        Dim FOptDlg As F_FdoCompareOptions = Nothing
        Try
            FOptDlg = New F_FdoCompareOptions
            FOptDlg.ShowDialog()
            If FOptDlg.ButtonPressed_OK = True Then
                Dim ShpNameColl As Collection = FOptDlg.Files
                If Not ShpNameColl Is Nothing Then
                    ' A comparison needs exactly one pair; any other count leaves retVal False,
                    ' and getShapeCompareDiff then stops before loading anything.
                    If ShpNameColl.Count = 2 Then
                        retShapeName1 = ShpNameColl.Item(1)
                        retShapeName2 = ShpNameColl.Item(2)
                        retDrawLines = FOptDlg.DrawLines
                        retCompareType = FOptDlg.CompareType
                        retRasterExtents = FOptDlg.RasterExtents
                        retRasterDist = FOptDlg.RasterDist
                        retVal = True
                    End If
                End If
                ' Joins the chosen ID field names with semicolons. For fields A and B the loop
                ' yields ";A;B", and Mid from position 2 drops the leading separator to give
                ' "A;B". An empty or missing collection gives an empty string, which
                ' getShapeCompareDiff treats as no ID fields at all.
                Dim IDFieldColl As Collection = FOptDlg.FieldNames
                If Not IDFieldColl Is Nothing Then
                    If IDFieldColl.Count > 0 Then
                        IDFieldNames = ""
                        For Each IDFieldName As String In IDFieldColl
                            IDFieldNames &= ";" & IDFieldName
                        Next
                        IDFieldNames = Mid(IDFieldNames, 2)
                    Else
                        IDFieldNames = ""
                    End If
                Else
                    IDFieldNames = ""
                End If

                ' Both tolerances are taken whenever OK was pressed, even if the file check above
                ' failed.
                retTolerance = FOptDlg.Tolerance
                retToleranceExtents = FOptDlg.ToleranceExtents
            End If
        Catch ex As Exception
            ' Any exception from the dialog is logged and turned into False, so callers only see
            ' the Boolean.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Abfrage der Shape-Vergleichsoptionen aufgetreten", "TORTERIO.TORTERIOFdoConn.getShapeCompareOptions", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            retVal = False
        Finally
            ' The dialog is disposed on every path, including after an exception, because the
            ' Finally block runs in all cases.
            If Not FOptDlg Is Nothing Then
                FOptDlg.Dispose()
                FOptDlg = Nothing
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Runs one shape comparison from the dialog to the result and returns True when it finished
    ''' without a reported failure. The outcome is the drawing itself, meaning marks left in model
    ''' space on dedicated layers, not a returned data set. retVal starts as whether a current map
    ''' exists, and only the drawing-object path below checks that value.
    ''' </summary>
    Public Shared Function getShapeCompareDiff() As Boolean
        Dim AcadDoc As Document = TORTERIOAcConn.AcadDocument_Current
        Dim AcMap As AcMapMap = AcMapMap.GetCurrentMap
        Dim retVal As Boolean = Not AcMap Is Nothing
        Dim Shp1Name As String = ""
        Dim Shp2Name As String = ""
        Dim IDFieldName As String = ""
        Dim IDFieldNameSplit() As String = {}
        Dim Tolerance As Double = 0.0R
        Dim ToleranceExtents As Double = 0.0R
        Dim CompareDrawLines As Boolean = False
        Dim CompType As Integer = 0
        Dim RasterExtents As Extents3d
        Dim RasterDist As Vector3d
        ' If the dialog is cancelled or does not deliver exactly two files, the function ends here
        ' with False.
        If getShapeCompareOptions(Shp1Name, Shp2Name, IDFieldName, Tolerance, ToleranceExtents, CompareDrawLines, CompType, RasterExtents, RasterDist) = True Then
            Dim ShpTable1 As DataTable = Nothing
            Dim ShpTable2 As DataTable = Nothing
            ' Turns the semicolon list into an array for field-by-field comparison. "A;B" gives
            ' {"A","B"}, while "" or ";;" reduce to nothing once the separators are removed and
            ' yield Nothing. Nothing switches off both the attribute comparison and the attribute
            ' import below.
            If IDFieldName.Replace(";", "").Trim.Length > 0 Then
                IDFieldNameSplit = IDFieldName.Split(";")
            Else
                IDFieldNameSplit = Nothing
            End If
            ' CompType 0 compares the shapes in TORTERIOFdoCompare; every other value goes through
            ' the drawing-object path below.
            If CompType = 0 Then
                ' Durchführung mit Shapes als Struktur selbst
                TORTERIOFdoCompare.getShapeCompareDiff(AcadDoc, Shp1Name, Shp2Name, IDFieldNameSplit, Tolerance, ToleranceExtents)
            Else
                If retVal = True Then
                    ' Compare type 1 loads the shapes as MPolygons, which findPolyInTable needs
                    ' for its point-in-area test; every other type loads them as Polyline2d.
                    Dim AcPolyType As Type
                    AcPolyType = GetType(Polyline2d)
                    If CompType = 1 Then
                        AcPolyType = GetType(MPolygon)
                    End If
                    'Shapes als MPoly-Objekt anzeigen
                    TORTERIOAcConn.AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & Shp1Name, True, False, True)
                    ' Both shapes get the same layer prefix, so each lands on a layer named after
                    ' the prefix plus its own shape name. Attribute columns are imported only when
                    ' ID fields were chosen, and RestrictedFieldNames limits them to exactly those
                    ' fields. The raster extents double as a spatial filter, so polygons wholly
                    ' outside the sampled area are not built at all.
                    ShpTable1 = getShapeGeoms(Shp1Name, "TORTERIOShpDiff_", False, False, IDFieldName, (Not IDFieldNameSplit Is Nothing), AcPolyType, RasterExtents)
                    TORTERIOAcConn.AcSendMessage(vbNewLine & "Einlesen der Shapeinformationen aus " & Shp2Name, True, False, True)
                    ShpTable2 = getShapeGeoms(Shp2Name, "TORTERIOShpDiff_", False, False, IDFieldName, (Not IDFieldNameSplit Is Nothing), AcPolyType, RasterExtents)
                    ' An empty table counts as a failure just like a missing one, because the grid
                    ' comparison would have nothing to find at any sample point.
                    retVal = Not ShpTable1 Is Nothing AndAlso
                    ShpTable1.Rows.Count > 0 AndAlso
                    Not ShpTable2 Is Nothing AndAlso
                    ShpTable2.Rows.Count > 0
                    If retVal = False Then
                        TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Shapeinformationen", "TORTERIO.TORTERIOFdoConn.getShapeDiff", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End If
                End If
                If CompType = 1 Then
                    ' Durchführung mit Shapes als Gemometrie
                    If retVal = True AndAlso compareGeom(AcadDoc, ShpTable1, ShpTable2, RasterExtents, RasterDist, IDFieldNameSplit) = False Then
                        TORTERIOMessaging.MessageAdd("Fehler bei Datenvergleich zwischen Shapedaten aufgetreten", "TORTERIO.TORTERIOFdoConn.getShapeCompareDiff", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        retVal = False
                    End If

                    'MPolys wieder löschen
                    Dim TrAct As Transaction = Nothing
                    Try
                        ' The temporary MPolygons are erased in a fresh transaction whether or not
                        ' the comparison succeeded. The marks drawn by compareGeom were already
                        ' committed in that method's own transaction, so they stay in the drawing.
                        TrAct = AcadDoc.TransactionManager.StartTransaction
                        ' Each table is checked on its own, so when only the first load produced a
                        ' table its entities are still removed.
                        If Not ShpTable1 Is Nothing Then
                            deleteMPoly(TrAct, AcadDoc.Database, ShpTable1)
                        End If
                        If Not ShpTable2 Is Nothing Then
                            deleteMPoly(TrAct, AcadDoc.Database, ShpTable2)
                        End If
                        TrAct.Commit()
                    Catch ex As Exception
                        ' A failure while erasing is only logged; retVal keeps the comparison
                        ' result and the uncommitted transaction is disposed, leaving the
                        ' MPolygons in place.
                        TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Löschen der temporaeren MPolygone", "TORTERIO.TORTERIOFdoConn.getShapeDiff", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    Finally
                        If Not TrAct Is Nothing Then
                            TrAct.Dispose()
                            TrAct = Nothing
                        End If
                    End Try

                ElseIf CompType = 0 Then
                    'Durchführung mit Shapes als Struktur selbst
                    If retVal = True Then
                        TORTERIOAcConn.AcSendMessage("Vergleichen der Shapeinformationen", True, False, True)
                        Dim TrAct As Transaction = Nothing

                        Dim ModSp As BlockTableRecord = Nothing
                        Try
                            TrAct = AcadDoc.TransactionManager.StartTransaction
                            ModSp = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                            If Not IDFieldNameSplit Is Nothing Then

                                For ShpTable1i As Integer = ShpTable1.Rows.Count - 1 To 0 Step -1
                                    TORTERIOAcConn.AcSendMessage(vbCr & "Pass 1: " & ShpTable1i.ToString, False, False, True)
                                    Dim ShpTable1Row As DataRow = ShpTable1.Rows.Item(ShpTable1i)
                                    Dim AcadEnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(ShpTable1Row("EntHandle")), OpenMode.ForRead)
                                    Dim AcadEntStrtPnts As New Point3dCollection
                                    AcadEnt.GetStretchPoints(AcadEntStrtPnts)
                                    Dim CandidateRows As New Collection
                                    For ShpTable2i As Integer = ShpTable2.Rows.Count - 1 To 0 Step -1
                                        Dim ShpTable2Row As DataRow = ShpTable2.Rows.Item(ShpTable2i)
                                        Dim CandidateRowOK As Boolean = True
                                        For Each IDFieldNameStr As String In IDFieldNameSplit
                                            If IDFieldNameStr.Length > 0 Then
                                                If ShpTable1Row.Item(IDFieldNameStr).ToString = ShpTable2Row.Item(IDFieldNameStr).ToString Then
                                                Else
                                                    CandidateRowOK = False
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If CandidateRowOK = True Then
                                            CandidateRows.Add(ShpTable2Row)
                                        End If
                                    Next
                                    If CandidateRows.Count = 0 Then
                                        Continue For
                                    ElseIf CandidateRows.Count > 0 Then
                                        Dim CloseDeleted As Boolean = False
                                        For CandidateRowsi As Integer = CandidateRows.Count To 1 Step -1
                                            Dim CandidateRow As DataRow = CandidateRows.Item(CandidateRowsi)
                                            Dim AcadEntCnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(CandidateRow("EntHandle")), OpenMode.ForRead)
                                            Dim AcadEntCntStrtPnts As New Point3dCollection
                                            AcadEntCnt.GetStretchPoints(AcadEntCntStrtPnts)
                                            If compareGeom(AcadDoc.Database, TrAct, ModSp, TryCast(AcadEnt, Curve), AcadEntStrtPnts, AcadEnt.LayerId, TryCast(AcadEntCnt, Curve), AcadEntCntStrtPnts, AcadEntCnt.LayerId, Tolerance, CandidateRows.Count = 1, CandidateRows.Count = 1 And CompareDrawLines = True) = True Then
                                                ShpTable1Row.Delete()
                                                CandidateRow.Delete()
                                                AcadEnt.UpgradeOpen()
                                                AcadEnt.Erase()
                                                AcadEntCnt.UpgradeOpen()
                                                AcadEntCnt.Erase()
                                                CloseDeleted = True
                                                Exit For
                                            ElseIf CandidateRows.Count = 1 Then
                                                ShpTable1Row.Delete()
                                                CandidateRow.Delete()
                                                CloseDeleted = True
                                            End If
                                        Next

                                        If CloseDeleted = False AndAlso CandidateRows.Count > 1 AndAlso Not ShpTable1Row Is Nothing AndAlso Not TypeOf AcadEnt Is DBPoint Then
                                            ' Keine Gleichheit festgestellt, es steht aber noch eine Mehrzahl an Kandidaten zur Verfügung
                                            ' => Findung des nächsten im Flächenschwerpunkt befindlichen Kandidaten
                                            Dim EntGeomExt1 As Extents3d = AcadEnt.GeometricExtents
                                            Dim EntGeomExt1CntPnt As New Point3d((EntGeomExt1.MinPoint.X + EntGeomExt1.MaxPoint.X) / 2, (EntGeomExt1.MinPoint.Y + EntGeomExt1.MaxPoint.Y) / 2, (EntGeomExt1.MinPoint.Z + EntGeomExt1.MaxPoint.Z) / 2)
                                            Dim AcadEntCrv As Curve = AcadEnt
                                            Dim AcadEntCrvLength As Double = TORTERIOAcTools.CurveLength(AcadEntCrv)
                                            Dim LastClosestDist As Double = Double.MaxValue
                                            Dim CandidatesToCompare As DataRow = Nothing
                                            For CandidateRowsi As Integer = CandidateRows.Count To 1 Step -1
                                                Dim CandidateRow As DataRow = CandidateRows.Item(CandidateRowsi)
                                                Dim AcadEntCnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(CandidateRow("EntHandle")), OpenMode.ForRead)
                                                Dim EntGeomExtCntp As Extents3d = AcadEntCnt.GeometricExtents
                                                Dim EntGeomExtCntCnt As New Point3d((EntGeomExtCntp.MinPoint.X + EntGeomExtCntp.MaxPoint.X) / 2, (EntGeomExtCntp.MinPoint.Y + EntGeomExtCntp.MaxPoint.Y) / 2, (EntGeomExtCntp.MinPoint.Z + EntGeomExtCntp.MaxPoint.Z) / 2)
                                                Dim AcadEntCntCrv As Curve = AcadEntCnt
                                                Dim AcadEntCntCrvLength As Double = TORTERIOAcTools.CurveLength(AcadEntCntCrv)
                                                Dim AktClosestDist As Double = EntGeomExt1CntPnt.DistanceTo(EntGeomExtCntCnt)
                                                If AktClosestDist < Tolerance * 100 Then
                                                    AktClosestDist = AktClosestDist + Math.Abs(AcadEntCrvLength - AcadEntCntCrvLength)
                                                    If AktClosestDist < LastClosestDist Then
                                                        CandidatesToCompare = CandidateRow
                                                        LastClosestDist = AktClosestDist
                                                    End If
                                                End If
                                            Next
                                            If Not CandidatesToCompare Is Nothing Then
                                                Dim AcadEntCnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(CandidatesToCompare("EntHandle")), OpenMode.ForRead)
                                                Dim AcadEntCntStrtPnts As New Point3dCollection
                                                AcadEntCnt.GetStretchPoints(AcadEntCntStrtPnts)
                                                compareGeom(AcadDoc.Database, TrAct, ModSp, AcadEntCrv, AcadEntStrtPnts, AcadEnt.LayerId, TryCast(AcadEntCnt, Curve), AcadEntCntStrtPnts, AcadEntCnt.LayerId, Tolerance, True, CompareDrawLines)
                                                ShpTable1Row.Delete()
                                                CandidatesToCompare.Delete()
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            For ShpTable1i As Integer = ShpTable1.Rows.Count - 1 To 0 Step -1
                                TORTERIOAcConn.AcSendMessage(vbCr & "Pass 2: " & ShpTable1i.ToString & Space(10), False, False, True)
                                Dim ShpTable1Row As DataRow = ShpTable1.Rows.Item(ShpTable1i)
                                Dim AcadEnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(ShpTable1Row("EntHandle")), OpenMode.ForRead)
                                Dim AcadEntStrtPnts As New Point3dCollection
                                AcadEnt.GetStretchPoints(AcadEntStrtPnts)

                                System.Diagnostics.Debug.WriteLine(ShpTable1i.ToString)
                                For ShpTable2i As Integer = ShpTable2.Rows.Count - 1 To 0 Step -1
                                    Dim ShpTable2Row As DataRow = ShpTable2.Rows.Item(ShpTable2i)
                                    Dim AcadEntCnt As Entity = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, CStr(ShpTable2Row("EntHandle")), OpenMode.ForRead)
                                    Dim AcadEntCntStrtPnts As New Point3dCollection
                                    AcadEntCnt.GetStretchPoints(AcadEntCntStrtPnts)
                                    If compareGeom(AcadDoc.Database, TrAct, ModSp, TryCast(AcadEnt, Curve), AcadEntStrtPnts, AcadEnt.LayerId, TryCast(AcadEntCnt, Curve), AcadEntCntStrtPnts, AcadEntCnt.LayerId, Tolerance, False, False) = True Then
                                        If IDFieldNameSplit Is Nothing = False AndAlso IDFieldNameSplit.GetUpperBound(0) >= 0 Then
                                            Dim ChangedText As New DBText
                                            Dim ChangedTextPosition As Point3d
                                            If TypeOf AcadEnt Is DBPoint Then
                                                ChangedTextPosition = DirectCast(AcadEnt, DBPoint).Position
                                            Else
                                                ChangedTextPosition = DirectCast(AcadEnt, Curve).StartPoint
                                            End If
                                            ChangedText.Position = ChangedTextPosition
                                            ChangedText.Height = 50.0R
                                            For Each ShpFieldName As String In IDFieldNameSplit
                                                If ShpTable1Row(ShpFieldName).ToString <> ShpTable2Row(ShpFieldName).ToString Then
                                                    ChangedText.TextString &= " | " & ShpTable1Row(ShpFieldName).ToString & " = " & ShpTable2Row(ShpFieldName).ToString
                                                End If
                                            Next
                                            If ChangedText.TextString.Length > 0 Then
                                                If ChangedText.TextString.StartsWith(" | ") = True Then
                                                    ChangedText.TextString = Mid(ChangedText.TextString, 4)
                                                End If
                                                ChangedText.LayerId = AcadEnt.LayerId
                                                ModSp.AppendEntity(ChangedText)
                                                TrAct.AddNewlyCreatedDBObject(ChangedText, True)
                                            End If
                                        Else
                                            AcadEnt.UpgradeOpen()
                                            AcadEnt.Erase()
                                            AcadEntCnt.UpgradeOpen()
                                            AcadEntCnt.Erase()
                                        End If
                                        ShpTable1Row.Delete()
                                        ShpTable2Row.Delete()
                                        Exit For
                                    End If
                                Next
                            Next
                            TrAct.Commit()
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Fehler bei Setzen der Relation zwischen Shapedatentabellen", "TORTERIO.TORTERIOFdoConn.getShapeDiff", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            retVal = False
                        Finally
                            If Not TrAct Is Nothing Then
                                TrAct.Dispose()
                                TrAct = Nothing
                            End If
                        End Try
                    End If
                End If
            End If
        Else
            ' Reached when the option dialog returned False, so nothing was loaded or drawn.
            retVal = False
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Fixed tolerance for the raster point-in-polygon test and for the loop boundaries of
    ''' MPolygons built during import. It is independent of the tolerance the user chooses in the
    ''' dialog.
    ''' </summary>
    Private Const pTolerance As Double = 0.001
    Private Const pUnitType As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType = OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points
    ''' <summary>
    ''' Shared switch read by setShapeThematics. When True, each generated rule list gets one extra
    ''' rule, with an empty filter and fixed stroke settings (plus fill settings for area and point
    ''' layers), appended after the user's rules.
    ''' </summary>
    Public Shared AssignEmptyDispRep As Boolean = False

    ''' <summary>
    ''' Compares two MPolygon tables by sampling a regular grid over RasterExtents with spacing
    ''' RasterDist, all in one transaction that is committed at the end. At each grid point it looks
    ''' up the polygon covering that point in each table. If both have one, the listed ID fields are
    ''' compared as text; a mismatch, or a point covered by only one table, gets a DBPoint mark on
    ''' the matching layer. Points covered by neither table are counted but not marked. Returns
    ''' False only when a MapGuide exception ends the run.
    ''' </summary>
    Private Shared Function compareGeom(ByRef AcadDoc As Document,
                                 ByRef ShpTable1 As DataTable,
                                 ByRef ShpTable2 As DataTable,
                                 ByRef RasterExtents As Extents3d,
                                 ByRef RasterDist As Vector3d, ByRef CompareFieldArr As String()) As Boolean
        Dim retBool As Boolean = True
        Dim TrAct As Transaction = Nothing
        Try
            TrAct = AcadDoc.TransactionManager.StartTransaction
            Dim ModSp As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            ' Marks go onto three layers per run: one per dataset for samples it does not cover,
            ' named after its table, and one shared layer for attribute differences. For a table
            ' named TORTERIOShpDiff_A the first layer is OOCFdoCompare_NoGeom_TORTERIOShpDiff_A.
            Dim ShapeNoGeomID1 As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "OOCFdoCompare_NoGeom_" & ShpTable1.TableName, 1, -1, 0.0, "", True, True, 0)
            Dim ShapeNoGeomID2 As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "OOCFdoCompare_NoGeom_" & ShpTable2.TableName, 2, -1, 0.0, "", True, True, 0)
            Dim ShapeDiffDataID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "OOCFdoCompare_DiffData_", 3, -1, 0.0, "", True, True, 0)
            Dim CompErrGeom As Integer = 0
            Dim CompCount As Integer = 0
            ' Expected number of samples, used only for the progress text. Extents from (0,0) to
            ' (100,50) with spacing (10,10) give (100/10+1)*(50/10+1) = 11*6 = 66. CInt rounds the
            ' product, so when the spacing does not divide the extents evenly the figure can
            ' differ from the samples actually taken.
            Dim msgcmp As Integer = CInt(((RasterExtents.MaxPoint.X - RasterExtents.MinPoint.X) / RasterDist.X + 1) * ((RasterExtents.MaxPoint.Y - RasterExtents.MinPoint.Y) / RasterDist.Y + 1))
            ' Rows run from bottom to top and each row from left to right. Because the loop
            ' variable is a Double, the maximum is sampled only when repeated steps land on it
            ' exactly.
            For ziel_yi As Double = RasterExtents.MinPoint.Y To RasterExtents.MaxPoint.Y Step RasterDist.Y
                For ziel_xi As Double = RasterExtents.MinPoint.X To RasterExtents.MaxPoint.X Step RasterDist.X
                    ' Sample points lie at Z = 0, the same elevation at which the import builds
                    ' all geometry.
                    Dim SearchPnt As New Point3d(ziel_xi, ziel_yi, 0.0)

                    ' Each lookup returns the first row, in table order, whose stored extents and
                    ' MPolygon contain the point within pTolerance. Where polygons overlap, the
                    ' earlier row therefore wins.
                    Dim row1 As DataRow = findPolyInTable(TrAct, AcadDoc.Database, ShpTable1, SearchPnt, pTolerance)
                    Dim row2 As DataRow = findPolyInTable(TrAct, AcadDoc.Database, ShpTable2, SearchPnt, pTolerance)
                    If Not row1 Is Nothing AndAlso Not row2 Is Nothing Then
                        ' Flächen im Schnittpunkt enthalten, jetzt Vergleich der Werte
                        If Not CompareFieldArr Is Nothing AndAlso CompareFieldArr.GetLength(0) > 0 Then
                            Dim CompRes As Boolean = True
                            ' Values are compared through ToString, empty names in the array are
                            ' skipped, and the first mismatching field ends the loop.
                            For Each CompareFld As String In CompareFieldArr
                                If CompareFld.Length > 0 Then
                                    If row1.Item(CompareFld).ToString = row2.Item(CompareFld).ToString Then
                                    Else
                                        CompRes = False
                                        Exit For
                                    End If
                                End If
                            Next
                            If CompRes = False Then
                                drawErrMark(TrAct, ModSp, SearchPnt, ShapeDiffDataID)
                                CompErrGeom += 1
                            End If
                        End If
                    ElseIf row1 Is Nothing AndAlso row2 Is Nothing Then
                        ' Beide Shapes Außerhalb
                    ElseIf row1 Is Nothing Then
                        ' Keine Fläche aus Shape 1 am Rasterpunkt
                        drawErrMark(TrAct, ModSp, SearchPnt, ShapeNoGeomID1)
                        CompErrGeom += 1
                    ElseIf row2 Is Nothing Then
                        ' Keine Fläche aus Shape 2 am Rasterpunkt
                        drawErrMark(TrAct, ModSp, SearchPnt, ShapeNoGeomID2)
                        CompErrGeom += 1
                    End If
                    CompCount += 1
                    ' Progress is reported every tenth sample, prefixed with vbCr so each update
                    ' starts at the beginning of the line.
                    If CompCount Mod 10 = 0 Then
                        TORTERIOAcConn.AcSendMessage(vbCr & "Vergleich " & CompCount.ToString & " (of " & msgcmp.ToString & "), Err: " & CompErrGeom.ToString, False, False, True)
                    End If
                Next
            Next
            ' The commit comes only after the whole grid has been sampled. An MgException during
            ' sampling disposes the transaction uncommitted, so no marks from that run remain.
            TrAct.Commit()
        Catch ex As MgException
            TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape-abgeleitete Daten während Datenvergleich", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            retBool = False
        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try
        Return retBool
    End Function
    ''' <summary>
    ''' Decides whether two entities have the same vertices, given as their stretch points, within
    ''' Tolerance. The second entity may start at a different vertex and may run in the opposite
    ''' direction. Both lists must be the same length; with more than one point they are walked
    ''' cyclically, and with one point each (as from a DBPoint) only that point is compared. When
    ''' they differ and drawing is requested, error points and connector lines are added in ModSp on
    ''' the two entities' layers. Exceptions are logged, never rethrown.
    ''' </summary>
    Private Shared Function compareGeom(ByRef AcadDocDB As Database,
                                 ByRef TrAct As Transaction,
                                 ByRef ModSp As BlockTableRecord,
                                 ByRef Curve1 As Curve, ByRef PntColl1 As Point3dCollection, ByVal Lay1ID As ObjectId,
                                 ByRef Curve2 As Curve, ByRef PntColl2 As Point3dCollection, ByVal Lay2ID As ObjectId,
                                 Tolerance As Double, DrawErrPoints As Boolean, DrawErrLines As Boolean) As Boolean
        Dim retBool As Boolean = False
        Try
            Dim ClosestIndex_Tgt As Integer
            If PntColl1.Count > 1 AndAlso PntColl2.Count > 1 AndAlso PntColl1.Count = PntColl2.Count Then
                ' Finds the first target vertex within Tolerance of the source's first vertex.
                ' SearchForNearestPoint is False, so an earlier vertex within tolerance wins over
                ' a closer later one; no such vertex means no match.
                ClosestIndex_Tgt = getNearestPointIndex(PntColl2, PntColl1.Item(0), Tolerance, False)
                If ClosestIndex_Tgt >= 0 Then
                    Dim Vgl_CntUp As Integer = 1
                    Dim Vgl_CntDo As Integer = PntColl1.Count - 1
                    ' These are the anchor's neighbours on either side, wrapping around the list
                    ' ends. With 4 points and the anchor at index 3 the next neighbour is 0; with
                    ' the anchor at 0 the previous neighbour is 3.
                    Dim Vgl_CntTgtStartInc As Integer = IIf(ClosestIndex_Tgt < PntColl2.Count - 1, ClosestIndex_Tgt + 1, 0)
                    Dim Vgl_CntTgtStartDec As Integer = IIf(ClosestIndex_Tgt > 0, ClosestIndex_Tgt - 1, PntColl2.Count - 1)
                    Dim Vgl_CntTgtStartMode As Integer = 0
                    ' The source's second vertex fixes the walking direction. If it matches the
                    ' next target neighbour the direction is the same (1); if it matches the
                    ' previous one it is reversed (-1). If it matches neither within Tolerance,
                    ' the shapes count as different.
                    If PntColl1.Item(1).DistanceTo(PntColl2.Item(Vgl_CntTgtStartInc)) < Tolerance Then
                        Vgl_CntTgtStartMode = 1
                    ElseIf PntColl1.Item(1).DistanceTo(PntColl2.Item(Vgl_CntTgtStartDec)) < Tolerance Then
                        Vgl_CntTgtStartMode = -1
                    Else
                        Vgl_CntTgtStartMode = 0
                        retBool = False
                    End If
                    If Vgl_CntTgtStartMode <> 0 Then
                        Dim PntCollCnt_Src As Integer = PntColl1.Count - 1
                        Dim PntCollCnt_Tgt As Integer = ClosestIndex_Tgt
                        retBool = True
                        ' Example: source A,B,C,D and target C,B,A,D. A matches target index 2 and
                        ' B matches index 1, the previous neighbour, so the mode is -1. The walk
                        ' then checks A against 2, B against 1 and C against 0, wraps to 3 and
                        ' checks D, and returns True. The wrap uses the source's last index, which
                        ' equals the target's because the counts were checked equal.
                        For i As Integer = 0 To PntCollCnt_Src
                            ' A vertex farther than Tolerance from its counterpart ends the walk
                            ' with False; exactly Tolerance still passes.
                            If PntColl1.Item(i).DistanceTo(PntColl2.Item(PntCollCnt_Tgt)) <= Tolerance Then
                            Else
                                retBool = False
                                Exit For
                            End If
                            If Vgl_CntTgtStartMode = -1 Then
                                PntCollCnt_Tgt -= 1
                                If PntCollCnt_Tgt < 0 Then
                                    PntCollCnt_Tgt = PntCollCnt_Src
                                End If
                            Else
                                PntCollCnt_Tgt += 1
                                If PntCollCnt_Tgt > PntCollCnt_Src Then
                                    PntCollCnt_Tgt = 0
                                End If
                            End If
                        Next
                    End If
                Else
                    Debug.Print("")
                End If
            ElseIf PntColl1.Count <> PntColl2.Count Then
                retBool = False
            Else
                ' Reached only when both counts are equal and at most one. Single-point entities
                ' match when their points are closer than Tolerance.
                If PntColl1.Item(0).DistanceTo(PntColl2.Item(0)) < Tolerance Then
                    retBool = True
                End If
            End If
            ' Error drawing is skipped for matches and when both flags are False. Calls that only
            ' probe for equality therefore add nothing to the drawing.
            If retBool = False AndAlso (DrawErrPoints OrElse DrawErrLines) Then
                ' Every source vertex with no target vertex within Tolerance is an error. It is
                ' drawn as a DBPoint on the source entity's layer. When lines are requested and
                ' the target is a curve, a Line is also drawn to the nearest point on that curve,
                ' but only if that point is farther away than Tolerance.
                For Each AcadEntStrtPnt As Point3d In PntColl1
                    Dim AcadEntStrtPnt_FND_Ind As Integer = getNearestPointIndex(PntColl2, AcadEntStrtPnt, Tolerance, False)
                    If AcadEntStrtPnt_FND_Ind < 0 Then
                        ' Punkt in Objekt 1 vorhanden, aber nicht in Objekt 2
                        If DrawErrPoints = True Then
                            Dim ErrDBPoint1 As New DBPoint(AcadEntStrtPnt)
                            ErrDBPoint1.LayerId = Lay1ID
                            ModSp.AppendEntity(ErrDBPoint1)
                            TrAct.AddNewlyCreatedDBObject(ErrDBPoint1, True)
                        End If
                        If DrawErrLines = True AndAlso Not Curve2 Is Nothing Then
                            Dim NearestPointOnMainCurve2 As Point3d
                            NearestPointOnMainCurve2 = Curve2.GetClosestPointTo(AcadEntStrtPnt, False)
                            If AcadEntStrtPnt.DistanceTo(NearestPointOnMainCurve2) > Tolerance Then
                                Dim ErrDBLine1 As New Line(AcadEntStrtPnt, NearestPointOnMainCurve2)
                                ErrDBLine1.LayerId = Lay1ID
                                ModSp.AppendEntity(ErrDBLine1)
                                TrAct.AddNewlyCreatedDBObject(ErrDBLine1, True)
                            End If
                        End If
                    End If
                Next
                ' Same check in the other direction, so vertices found only in the second entity
                ' are marked on its layer and linked to the first curve.
                For Each AcadEntStrtPnt As Point3d In PntColl2
                    Dim AcadEntStrtPnt_FND_Ind As Integer = getNearestPointIndex(PntColl1, AcadEntStrtPnt, Tolerance, False)
                    If AcadEntStrtPnt_FND_Ind < 0 Then
                        ' Punkt in Objekt 2 vorhanden, aber nicht in Objekt 1
                        If DrawErrPoints = True Then
                            Dim ErrDBPoint2 As New DBPoint(AcadEntStrtPnt)
                            ErrDBPoint2.LayerId = Lay2ID
                            ModSp.AppendEntity(ErrDBPoint2)
                            TrAct.AddNewlyCreatedDBObject(ErrDBPoint2, True)
                        End If
                        If DrawErrLines = True AndAlso Not Curve1 Is Nothing Then
                            Dim NearestPointOnMainCurve1 As Point3d
                            NearestPointOnMainCurve1 = Curve1.GetClosestPointTo(AcadEntStrtPnt, False)
                            If AcadEntStrtPnt.DistanceTo(NearestPointOnMainCurve1) > Tolerance Then
                                Dim ErrDBLine2 As New Line(AcadEntStrtPnt, NearestPointOnMainCurve1)
                                ErrDBLine2.LayerId = Lay2ID
                                ModSp.AppendEntity(ErrDBLine2)
                                TrAct.AddNewlyCreatedDBObject(ErrDBLine2, True)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Geometrievergleich", "TORTERIO.TORTERIOFdoConn.compareGeom", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retBool
    End Function
    ''' <summary>
    ''' Returns the index of a point in PntColl that lies within Tolerance of Pnt, or -1 when none
    ''' does. An exact match found by Contains returns its IndexOf directly. Otherwise the points
    ''' are scanned in order: with SearchForNearestPoint False the scan stops at the first point
    ''' within Tolerance, with True it keeps the closest one. Example with distances 0.4 then 0.1
    ''' and Tolerance 0.5: index 0 in the first mode, index 1 in the second.
    ''' </summary>
    Private Shared Function getNearestPointIndex(ByRef PntColl As Point3dCollection, ByVal Pnt As Point3d, ByVal Tolerance As Double, ByVal SearchForNearestPoint As Boolean) As Integer
        Dim retInt As Integer = -1
        If PntColl.Contains(Pnt) Then
            retInt = PntColl.IndexOf(Pnt)
        Else
            ' w tracks the position because For Each over the collection supplies no index.
            Dim w As Integer = 0
            Dim ClosestListInt As Integer = -1
            Dim NearestDist As Double = Double.MaxValue
            For Each AcadEntStrtPnt As Point3d In PntColl
                Dim PntDist As Double = AcadEntStrtPnt.DistanceTo(Pnt)
                ' A distance exactly equal to Tolerance still counts as a hit.
                If PntDist <= Tolerance Then
                    If PntDist < NearestDist Then
                        NearestDist = PntDist
                        ClosestListInt = w
                        If SearchForNearestPoint = False Then
                            Exit For
                        End If
                    End If
                End If
                w += 1
            Next
            retInt = ClosestListInt
        End If
        Return retInt

    End Function
    ''' <summary>
    ''' Returns the first row of Table whose MPolygon contains Pnt within Tolerance, or Nothing.
    ''' Rows are first screened by the extents stored at import, so only polygons whose bounding box
    ''' holds the point are opened. Each opened MPolygon is cached in an "Ent" column, so later grid
    ''' samples reuse it. These objects belong to TrAct and are only usable while that transaction
    ''' is open.
    ''' </summary>
    Private Shared Function findPolyInTable(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByRef Table As DataTable, ByVal Pnt As Point3d, ByVal Tolerance As Double) As DataRow
        Dim retValue As DataRow = Nothing
        ' The cache column is added on the first lookup, so the table gains a column as a side
        ' effect of searching it.
        If Not Table.Columns.Contains("Ent") Then
            Table.Columns.Add(New DataColumn("Ent", GetType(MPolygon)))
        End If
        ' Find MPolygon containing point
        Dim foundRow As Boolean = False
        For Each ShpFoundRow As DataRow In Table.Rows
            ' Bounding-box test first, with points on the box edges counting as inside; a point
            ' outside the box skips the costlier geometric test.
            If Pnt.X >= CDbl(ShpFoundRow("EntExtMinX")) AndAlso Pnt.Y >= CDbl(ShpFoundRow("EntExtMinY")) Then
                If Pnt.X <= CDbl(ShpFoundRow("EntExtMaxX")) AndAlso Pnt.Y <= CDbl(ShpFoundRow("EntExtMaxY")) Then
                    Dim AcadEntMPoly As MPolygon = Nothing
                    ' An empty cache cell holds DBNull. The entity is then opened for read by its
                    ' hex handle and stored in the cell for later calls.
                    If ShpFoundRow("Ent").GetType.Equals(GetType(DBNull)) Then
                        AcadEntMPoly = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDocDB, ShpFoundRow("EntHandle").ToString, OpenMode.ForRead)
                        ShpFoundRow("Ent") = AcadEntMPoly
                    Else
                        AcadEntMPoly = ShpFoundRow("Ent")
                    End If
                    ' Rows are scanned in table order and the first hit ends the search.
                    If TORTERIOAcMPolygon.isPointInside(AcadEntMPoly, Pnt, Tolerance) = True Then
                        retValue = ShpFoundRow
                        Exit For
                    End If
                End If
            End If
        Next
        Return retValue
    End Function
    ''' <summary>
    ''' Adds one DBPoint at Pnt on layer LayID to Space and registers it with TrAct, so it is saved
    ''' only when the caller commits.
    ''' </summary>
    Private Shared Sub drawErrMark(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef Pnt As Point3d, ByRef LayID As ObjectId)
        Dim errLoc1 As New DBPoint(Pnt)
        errLoc1.LayerId = LayID
        Space.AppendEntity(errLoc1)
        TrAct.AddNewlyCreatedDBObject(errLoc1, True)
    End Sub


    ''' <summary>
    ''' Erases every entity whose handle is stored in the table's EntHandle column, opening each for
    ''' write in the caller's transaction. Each entity is cast to MPolygon. A failure at any step
    ''' for one row is swallowed without a message and the loop moves on to the next row, so one bad
    ''' row does not stop the rest.
    ''' </summary>
    Private Shared Sub deleteMPoly(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByRef ShpTable As DataTable)
        For Each MPolyRow As DataRow In ShpTable.Rows
            Try
                Dim MPoly As MPolygon = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDocDB, MPolyRow("EntHandle").ToString, OpenMode.ForWrite)
                MPoly.Erase()
                MPoly.Dispose()
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns the property names of the shape's feature class, each stored under its own name as
    ''' key, so callers can test membership by key. The names come from the feature reader's
    ''' metadata; no feature is read. An unknown shape name gives an empty collection and an error
    ''' during the query gives Nothing. An error while collecting names is logged, and the names
    ''' gathered up to that point are kept.
    ''' </summary>
    Friend Shared Function getShpDataFieldNames(ByVal ShpName As String) As Collection
        Dim retColl As New Collection
        Dim ShpLayer As MgLayerBase = AcadVersionSpecific.getShpLayer(ShpName)
        If Not ShpLayer Is Nothing Then
            Try
                Dim ResId As New MgResourceIdentifier(ShpLayer.GetFeatureSourceId())
                Dim FtrClassName As String = ShpLayer.GetFeatureClassName()
                Dim FtrService As MgFeatureService = DirectCast(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                Dim qryOpts As New MgFeatureQueryOptions
                Dim featureReader As MgFeatureReader = FtrService.SelectFeatures(ResId, FtrClassName, qryOpts)
                If Not featureReader Is Nothing Then
                    Try
                        For FtrRdrProp As Integer = 0 To featureReader.GetPropertyCount - 1
                            retColl.Add(featureReader.GetPropertyName(FtrRdrProp), featureReader.GetPropertyName(FtrRdrProp))
                        Next
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Try
                    featureReader.Close()
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Analyse der Shape-Datenstruktur", "TORTERIO.TORTERIOFdoConn.getShpDataFieldNames", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                retColl = Nothing
            End Try
        End If
        Return retColl
    End Function
    ''' <summary>
    ''' Builds drawing entities for the features of the named shape layer and returns a DataTable
    ''' with one row per created entity, or Nothing. The table and the target layer are both named
    ''' ShapeLayerPrefix plus ShpName. Polygons follow PolygonCreateType and ExtentsFilter; line
    ''' strings and points are imported without the filter. Per-feature errors are logged and
    ''' skipped. An exception that reaches the outer handler disposes the transaction uncommitted,
    ''' so nothing from the run stays in the drawing.
    ''' </summary>
    Public Shared Function getShapeGeoms(ByVal ShpName As String, ByVal ShapeLayerPrefix As String,
                                  ByVal createOOCFields As Boolean, ByVal createIslandGeom As Boolean,
                                  ByVal RestrictedFieldNames As String, ByVal ImportShpFields As Boolean,
                                  ByVal PolygonCreateType As Type, ByVal ExtentsFilter As Extents3d) As DataTable
        Dim retTable As DataTable = Nothing
        Try

            Dim AcMap As AcMapMap = AcMapMap.GetCurrentMap
            Dim ResId As MgResourceIdentifier = Nothing
            Dim retVal As Boolean = Not AcMap Is Nothing
            Dim FeatureClassName As String = ""
            Dim ShpLayer As MgLayerBase = AcadVersionSpecific.getShpLayer(ShpName)
            ' Without a matching layer nothing is built and the function returns Nothing.
            retVal = Not ShpLayer Is Nothing
            If retVal = True Then
                ResId = New MgResourceIdentifier(ShpLayer.GetFeatureSourceId())
                FeatureClassName = ShpLayer.GetFeatureClassName()
                ShpLayer = ShpLayer
            End If
            Dim AcadDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim TrAct As Transaction = Nothing
            Dim ModSp As BlockTableRecord = Nothing
            If retVal Then
                Try
                    TrAct = AcadDoc.TransactionManager.StartTransaction
                    ModSp = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    ' One layer per import holds all exterior rings, lines and points. The islands
                    ' layer is created only when an interior ring first needs it, and
                    ' ShapeGeomIslandsID is passed ByRef so later polygons reuse the same layer.
                    Dim ShapeGeomID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, ShapeLayerPrefix & ShpName, 7, -1, 0.0, "", True, True, 0)
                    Dim ShapeGeomIslandsID As ObjectId = ObjectId.Null
                    Dim FtrService As MgFeatureService = DirectCast(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                    Dim qryOpts As New MgFeatureQueryOptions
                    ' Empty query options select every feature of the class with all its
                    ' properties.
                    Dim featureReader As MgFeatureReader = FtrService.SelectFeatures(ResId, FeatureClassName, qryOpts)
                    ' The table layout comes from the reader's property metadata before the first
                    ' ReadNext, so the columns are fixed even when the shape has no features.
                    Dim ShpTable As DataTable = createTableStructure(featureReader, ShapeLayerPrefix & ShpName, createOOCFields, RestrictedFieldNames, ImportShpFields)
                    Dim AgfRw As New MgAgfReaderWriter
                    While (featureReader.ReadNext())
                        Dim geom As MgGeometry = Nothing
                        Try
                            ' Geometry arrives as an AGF byte stream from the class's default
                            ' geometry property and is parsed into an MgGeometry. A feature whose
                            ' geometry cannot be read is logged and produces no entity.
                            Dim AGF As MgByteReader = featureReader.GetGeometry(featureReader.GetClassDefinition.DefaultGeometryPropertyName)
                            geom = AgfRw.Read(AGF)
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung eines Geometrieelements aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        End Try
                        If Not geom Is Nothing Then
                            Dim coordinateIterator As MgCoordinateIterator = Nothing
                            Select Case geom.GeometryType
                                ' Each member of a multipolygon is handled as its own polygon, so
                                ' one feature can yield several rows that share the same attribute
                                ' values.
                                Case MgGeometryType.MultiPolygon
                                    Dim multiPolygon As MgMultiPolygon = DirectCast(geom, MgMultiPolygon)
                                    Dim Polygons As Integer = multiPolygon.Count
                                    If Polygons > 0 Then
                                        For PolyIndex As Integer = 0 To Polygons - 1
                                            Dim polygon As MgPolygon = multiPolygon.GetPolygon(PolyIndex)
                                            getShapeGeoms_evalFdoPolygon(polygon, featureReader, ShpTable, ShpName, ShapeLayerPrefix, TrAct, ModSp, createIslandGeom, ShapeGeomID, ShapeGeomIslandsID, PolygonCreateType, ExtentsFilter)
                                        Next
                                    End If
                                Case MgGeometryType.Polygon
                                    getShapeGeoms_evalFdoPolygon(geom, featureReader, ShpTable, ShpName, ShapeLayerPrefix, TrAct, ModSp, createIslandGeom, ShapeGeomID, ShapeGeomIslandsID, PolygonCreateType, ExtentsFilter)
                                Case MgGeometryType.LineString
                                    ' Line strings keep their own open or closed state and are not
                                    ' checked against ExtentsFilter.
                                    coordinateIterator = (DirectCast(geom, MgLineString)).GetCoordinates()
                                    Dim AcadPoly As Entity = createPolyFromFdo(coordinateIterator, (DirectCast(geom, MgLineString)).IsClosed(), TrAct, ModSp, ShapeGeomID)
                                    If Not AcadPoly Is Nothing Then
                                        createRowData(ShpTable, featureReader, AcadPoly, ShpName, False)
                                        AcadPoly = Nothing
                                    End If
                                Case MgGeometryType.Point
                                    ' Points become DBPoints at Z = 0 on the import layer.
                                    Dim pnt As MgCoordinate = CType(geom, MgPoint).Coordinate
                                    Dim dbpoint As Entity = createPointFromFdo(pnt, TrAct, ModSp, ShapeGeomID)
                                    If Not dbpoint Is Nothing Then
                                        createRowData(ShpTable, featureReader, dbpoint, ShpName, False)
                                        dbpoint = Nothing
                                    End If
                                Case Else
                                    ' Any other geometry type is reported and produces neither an
                                    ' entity nor a row.
                                    TORTERIOMessaging.MessageAdd("Übernahme FDO-Geometrietyp '" & geom.GeometryType.ToString & "' nicht implementiert", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Select
                        End If
                    End While
                    featureReader.Close()
                    TrAct.Commit()
                    ' The table is handed back only after the commit succeeded, so a returned
                    ' table always refers to entities that exist in the drawing.
                    retTable = ShpTable
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der Geometrie aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    retVal = False
                Finally
                    If Not TrAct Is Nothing Then
                        TrAct.Dispose()
                        TrAct = Nothing
                    End If
                End Try
            End If
        Catch ex As MgException
            TORTERIOMessaging.MessageAdd("unbekannter Fehler bei Zugriff auf Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retTable
    End Function

    ''' <summary>
    ''' Turns one FDO polygon into a drawing entity and a table row. The exterior ring is always
    ''' built first as a closed Polyline2d and is dropped again when its extents lie wholly outside
    ''' ExtentsFilter. Depending on PolygonCreateType, it is either kept with optional separate
    ''' island polylines, or merged with the interior rings into one MPolygon whose temporary
    ''' boundary polylines are erased. Returns False only when an exception was caught and logged.
    ''' </summary>
    Private Shared Function getShapeGeoms_evalFdoPolygon(ByRef Geom As MgGeometry, ByVal FtrRdr As MgFeatureReader, ByRef DestTable As DataTable, _
                                                        ByVal ShpName As String, ByVal ShapeLayerPrefix As String, _
                                                        ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal createIslandGeom As Boolean, _
                                                        ByRef LayerGeomID As ObjectId, ByRef LayerGeomIslandsID As ObjectId, _
                                                        ByVal PolygonCreateType As Type, ByVal ExtentsFilter As Extents3d) As Boolean
        ' analyse polygons and interiours
        Dim retVal As Boolean = True
        Try
            Dim coordinateIterator As MgCoordinateIterator = DirectCast(Geom, MgPolygon).ExteriorRing.Coordinates
            Dim AcadPoly As Entity = Nothing

            ' An exterior ring with fewer than three coordinates gives Nothing, and the polygon is
            ' skipped without a row.
            Dim AcadPoly2d As Polyline2d = createPolyFromFdo(coordinateIterator, True, TrAct, ModSp, LayerGeomID)
            If Not AcadPoly2d Is Nothing Then
                Dim ExtendsNotInside As Boolean = False
                ' A filter equal to a freshly constructed Extents3d means no filter was set, so
                ' every polygon passes.
                If Not (ExtentsFilter.MinPoint = (New Extents3d).MinPoint AndAlso
                    ExtentsFilter.MaxPoint = (New Extents3d).MaxPoint) Then
                    ' Only complete separation excludes a polygon; partial overlap keeps it. With
                    ' filter (0,0)-(100,100), extents (90,90)-(150,150) pass, while
                    ' (120,0)-(130,10) fail because their MinX of 120 exceeds the filter's MaxX of
                    ' 100.
                    Dim AcadPoly2dExt As Extents3d = TORTERIOAcTools.getAcadOrigExtents3D(AcadPoly2d)
                    If AcadPoly2dExt.MaxPoint.X < ExtentsFilter.MinPoint.X Then
                        ExtendsNotInside = True
                    ElseIf AcadPoly2dExt.MaxPoint.Y < ExtentsFilter.MinPoint.Y Then
                        ExtendsNotInside = True
                    ElseIf AcadPoly2dExt.MinPoint.X > ExtentsFilter.MaxPoint.X Then
                        ExtendsNotInside = True
                    ElseIf AcadPoly2dExt.MinPoint.Y > ExtentsFilter.MaxPoint.Y Then
                        ExtendsNotInside = True
                    End If
                End If
                If ExtendsNotInside = False Then
                    ' The branch is chosen by comparing the type's Name, not the Type object.
                    Select Case PolygonCreateType.Name
                        Case GetType(Polyline2d).Name
                            AcadPoly = AcadPoly2d
                            ' Each interior ring becomes its own closed polyline on the islands
                            ' layer, with EntIsIsland set to True. Its row is added before the
                            ' exterior ring's row, and the first ring that cannot be built stops
                            ' the remaining rings of this polygon.
                            If createIslandGeom Then
                                For PolyInteriorRingCnt As Integer = 0 To DirectCast(Geom, MgPolygon).InteriorRingCount - 1
                                    If Not LayerGeomIslandsID.IsValid Then
                                        LayerGeomIslandsID = TORTERIOAcTools.createLayer(TrAct, ModSp.Database, ShapeLayerPrefix & ShpName & "_Inseln", 7, -1, 0.0, "", True, True, 0)
                                    End If
                                    coordinateIterator = DirectCast(Geom, MgPolygon).GetInteriorRing(PolyInteriorRingCnt).Coordinates
                                    AcadPoly = createPolyFromFdo(coordinateIterator, True, TrAct, ModSp, LayerGeomIslandsID)
                                    If Not AcadPoly Is Nothing Then
                                        createRowData(DestTable, FtrRdr, AcadPoly, ShpName, True)
                                        AcadPoly = Nothing
                                    Else
                                        Exit For
                                    End If
                                Next
                            End If
                            ' AcadPoly was reused for the islands, so it is reset to the exterior
                            ' polyline for the row written below.
                            AcadPoly = AcadPoly2d
                        Case GetType(MPolygon).Name
                            Dim AcadMPoly As New MPolygon
                            ' The exterior polyline serves only as the source of the MPolygon's
                            ' outer loop. It is already in the database, so it is erased and
                            ' disposed once its loop has been appended.
                            AcadMPoly.AppendLoopFromBoundary(AcadPoly2d, False, pTolerance)
                            AcadPoly2d.Erase()
                            AcadPoly2d.Dispose()
                            For PolyInteriorRingCnt As Integer = 0 To DirectCast(Geom, MgPolygon).InteriorRingCount - 1
                                coordinateIterator = DirectCast(Geom, MgPolygon).GetInteriorRing(PolyInteriorRingCnt).Coordinates
                                ' Interior rings are built as temporary polylines on the same
                                ' layer and become further MPolygon loops. AppendLoopFromBoundary
                                ' uses pTolerance, not the dialog's tolerance.
                                Dim AcadPoly2d_Hole As Polyline2d = createPolyFromFdo(coordinateIterator, True, TrAct, ModSp, LayerGeomID)
                                If Not AcadPoly2d_Hole Is Nothing Then
                                    AcadMPoly.AppendLoopFromBoundary(AcadPoly2d_Hole, False, pTolerance)
                                    AcadPoly2d_Hole.Erase()
                                    AcadPoly2d_Hole.Dispose()
                                End If
                            Next
                            ' Evtl. MPoly Erstellung
                            If Not AcadMPoly Is Nothing AndAlso AcadMPoly.Area <> 0.0R Then
                                AcadMPoly.LayerId = LayerGeomID
                                ModSp.AppendEntity(AcadMPoly)
                                TrAct.AddNewlyCreatedDBObject(AcadMPoly, True)
                                AcadPoly = AcadMPoly
                            End If
                        Case Else
                            TORTERIOMessaging.MessageAdd("Unknown datatype for import ('" & PolygonCreateType.Name & "')", "TORTERIO.TORTERIOFdoConn.getShapeGeoms", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Select
                    ' One row is written for the exterior polyline or MPolygon; when no entity was
                    ' chosen, no row is written.
                    If Not AcadPoly Is Nothing Then
                        createRowData(DestTable, FtrRdr, AcadPoly, ShpName, False)
                        AcadPoly = Nothing
                    End If
                Else
                    Debug.Print("FDO-Geom filtered out")
                    ' A filtered polygon's polyline was already appended to model space, so it
                    ' must be erased rather than simply dropped.
                    AcadPoly2d.Erase()
                End If
            Else
                Debug.Print("Fehler bei Ableitung von FDO- zu AutoCAD-Geometrie")
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung eines Geometrieelements aus Shape (FDO)", "TORTERIO.TORTERIOFdoConn.getShapeGeoms_evalFdoPolygon", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Creates an empty DataTable named TableName. Its fixed columns hold each entity's handle,
    ''' island flag, length, area, extents and shape name, plus two integer OOC columns when
    ''' createOOCFields is set. When ImportShpFields is set, one column per reader property is
    ''' added, filtered by RestrictedFieldNames. Returns Nothing for a missing reader or on error.
    ''' </summary>
    Private Shared Function createTableStructure(ByRef FtrRdr As MgFeatureReader, _
                                                 ByVal TableName As String, ByVal createOOCFields As Boolean, _
                                                 ByVal RestrictedFieldNames As String, ByVal ImportShpFields As Boolean) As DataTable
        Dim retTable As DataTable = Nothing
        If Not FtrRdr Is Nothing Then
            Try
                Dim TableBase As New DataTable(TableName)
                ' The third DataColumn argument is an expression; an empty string makes these
                ' ordinary stored columns rather than computed ones.
                TableBase.Columns.Add(New DataColumn("EntHandle", GetType(String), ""))                           ' Acad-Entity 
                TableBase.Columns.Add(New DataColumn("EntIsIsland", GetType(Boolean), ""))                        ' Acad-Entity-Insel (Fläche)
                TableBase.Columns.Add(New DataColumn("EntLen", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("EntArea", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("EntExtMinX", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("EntExtMinY", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("EntExtMaxX", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("EntExtMaxY", GetType(Double), ""))
                TableBase.Columns.Add(New DataColumn("ShapeName", GetType(String), ""))                           ' Shape-String Importeigenschaft
                If createOOCFields Then
                    TableBase.Columns.Add(New DataColumn("OOCObjectID", GetType(Integer), ""))                    ' oOrgCadSys-Objekt-ID
                    TableBase.Columns.Add(New DataColumn("OOCDrawFuncID", GetType(Integer), ""))                  ' oOrgCadSys-Zeichenfunktions-ID
                End If
                If ImportShpFields Then
                    ' The restriction list is wrapped in semicolons and uppercased so that each
                    ' name matches exactly and without regard to case. "Name;ID" becomes
                    ' ";NAME;ID;", which accepts a property "id" via ";ID;" but rejects "IDX". An
                    ' empty or blank list imports every property.
                    Dim RestrFieldNames As String = CStr(IIf(RestrictedFieldNames Is Nothing OrElse RestrictedFieldNames.Trim.Length = 0, "", ";" & RestrictedFieldNames & ";")).ToUpper
                    For PropRdrInd As Integer = 0 To FtrRdr.GetPropertyCount - 1
                        Dim propName As String = FtrRdr.GetPropertyName(PropRdrInd)
                        If RestrFieldNames = "" OrElse RestrFieldNames.IndexOf(";" & propName.ToUpper & ";") >= 0 Then

                            ' Int16 properties get Double columns and unlisted types get String
                            ' columns; the geometry property gets no column at all.
                            Select Case FtrRdr.GetPropertyType(propName)
                                Case MgPropertyType.Double
                                    TableBase.Columns.Add(New DataColumn(propName, GetType(Double), ""))
                                Case MgPropertyType.Int16
                                    TableBase.Columns.Add(New DataColumn(propName, GetType(Double), ""))
                                Case MgPropertyType.Int32
                                    TableBase.Columns.Add(New DataColumn(propName, GetType(Integer), ""))
                                Case MgPropertyType.String
                                    TableBase.Columns.Add(New DataColumn(propName, GetType(String), ""))
                                Case MgPropertyType.Geometry
                                Case Else
                                    TableBase.Columns.Add(New DataColumn(propName, GetType(String), ""))
                            End Select
                        End If
                    Next
                End If
                retTable = TableBase
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Ableitung der FDO-Datenstruktur", "TORTERIO.TORTERIOFdoConn.createTableStructure", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End If
        Return retTable
    End Function
    ''' <summary>
    ''' Appends one row for Ent, filling each column by name. The fixed columns come from the entity
    ''' itself and every other column from the reader's current feature, so FtrRdr must still be
    ''' positioned on the feature that produced Ent. Nothing is added when the table has no columns
    ''' or any argument is missing.
    ''' </summary>
    Private Shared Function createRowData(ByRef Table As DataTable, ByRef FtrRdr As MgFeatureReader, ByRef Ent As Entity, ByVal ShapeName As String, ByVal IsIsland As Boolean) As Boolean
        Dim retBool As Boolean = True
        If Not Table Is Nothing AndAlso Table.Columns.Count > 0 AndAlso Not Ent Is Nothing AndAlso Not FtrRdr Is Nothing Then

            Dim NextRow As DataRow
            Try
                NextRow = Table.NewRow
                Dim AcCurve As Curve = TryCast(Ent, Curve)
                Dim AcMPoly As MPolygon = TryCast(Ent, MPolygon)
                Dim AcadEntGeomOrigExt As Extents3d = TORTERIOAcTools.getAcadOrigExtents3D(Ent)
                For Each cDCol As DataColumn In Table.Columns
                    Select Case cDCol.ColumnName
                        Case "EntHandle"
                            ' The handle is stored as hexadecimal text, the form later passed to
                            ' getObjectByHandle; a handle value of 255 is stored as "FF".
                            NextRow("EntHandle") = Hex(Ent.Handle.Value)
                        Case "EntIsIsland"
                            NextRow("EntIsIsland") = IsIsland
                        Case "EntLen"
                            If Not AcCurve Is Nothing Then
                                ' Length is measured along the curve up to its end parameter;
                                ' entities that are not curves leave the cell empty.
                                NextRow("EntLen") = AcCurve.GetDistanceAtParameter(AcCurve.EndParam)
                            End If
                        Case "EntArea"
                            ' Area is filled only for closed curves and for MPolygons, whose area
                            ' is stored as an absolute value. Open curves and points leave the
                            ' cell empty.
                            If Not AcCurve Is Nothing AndAlso AcCurve.Closed = True Then
                                NextRow("EntArea") = AcCurve.Area
                            End If
                            If Not AcMPoly Is Nothing Then
                                NextRow("EntArea") = Math.Abs(AcMPoly.Area)
                            End If

                        Case "EntExtMinX"
                            NextRow("EntExtMinX") = AcadEntGeomOrigExt.MinPoint.X
                        Case "EntExtMinY"
                            NextRow("EntExtMinY") = AcadEntGeomOrigExt.MinPoint.Y
                        Case "EntExtMaxX"
                            NextRow("EntExtMaxX") = AcadEntGeomOrigExt.MaxPoint.X
                        Case "EntExtMaxY"
                            NextRow("EntExtMaxY") = AcadEntGeomOrigExt.MaxPoint.Y
                        Case "ShapeName"
                            NextRow("ShapeName") = ShapeName
                        Case "OOCObjectID"
                            ' New rows start with -1 in both OOC columns.
                            NextRow("OOCObjectID") = -1
                        Case "OOCDrawFuncID"
                            NextRow("OOCDrawFuncID") = -1
                        Case Else
                            ' Null attributes leave the cell empty. Otherwise the value is read
                            ' with the accessor for its FDO type, mirroring the column types
                            ' chosen in createTableStructure.
                            If FtrRdr.IsNull(cDCol.ColumnName) = False Then
                                Select Case FtrRdr.GetPropertyType(cDCol.ColumnName)
                                    Case MgPropertyType.Double
                                        NextRow.Item(cDCol.ColumnName) = FtrRdr.GetDouble(cDCol.ColumnName)
                                    Case MgPropertyType.Int16
                                        NextRow.Item(cDCol.ColumnName) = FtrRdr.GetDouble(cDCol.ColumnName)
                                    Case MgPropertyType.Int32
                                        NextRow.Item(cDCol.ColumnName) = FtrRdr.GetInt32(cDCol.ColumnName)
                                    Case MgPropertyType.String
                                        NextRow.Item(cDCol.ColumnName) = FtrRdr.GetString(cDCol.ColumnName)
                                    Case MgPropertyType.Geometry
                                    Case Else
                                        NextRow.Item(cDCol.ColumnName) = FtrRdr.GetString(cDCol.ColumnName)
                                End Select
                            End If
                    End Select

                Next
                Table.Rows.Add(NextRow)
                retBool = True
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler in Datenauswertung", "TORTERIO.TORTERIOFdoConn.createRowData", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Erstellung eines DBPoint-Objekts aus FDO-Geometrie
    ''' heraus
    ''' </summary>
    ''' <param name="MgGeom">Geometrie des FDO-Objekts</param>
    ''' <returns>DBPoint-Objekt oder Nothing bei Fehler</returns>
    ''' <remarks></remarks>
    Private Shared Function createPointFromFdo(ByRef MgGeom As MgCoordinate, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef LayerID As ObjectId) As Entity
        Dim retDBPoint As Entity = Nothing
        Try
            Dim ent As DBPoint = createPointFromFdo(MgGeom)
            If Not ent Is Nothing Then
                ent.LayerId = LayerID
                Space.AppendEntity(ent)
                TrAct.AddNewlyCreatedDBObject(ent, True)
                retDBPoint = ent
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPointFromFdo", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retDBPoint
    End Function
    ''' <summary>
    ''' Creates a DBPoint at the coordinate's X and Y with Z = 0 that is not yet in any database;
    ''' the caller has to add it to one or dispose it.
    ''' </summary>
    Public Shared Function createPointFromFdo(ByRef MgGeom As MgCoordinate) As DBPoint
        Dim retDBPoint As DBPoint = Nothing
        Try
            Dim ent As New DBPoint(New Point3d(MgGeom.X, MgGeom.Y, 0.0))
            If Not ent Is Nothing Then
                retDBPoint = ent
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPointFromFdo", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retDBPoint
    End Function

    ''' <summary>
    ''' Erstellung eines Polyline-Objektes aus FDO-Geometrie
    ''' heraus
    ''' </summary>
    ''' <param name="MgCoordIt">Geometrie des FDO-Objekts</param>
    ''' <returns>Polyline2d-Objekt oder Nothing bei Fehler</returns>
    ''' <remarks></remarks>
    Private Shared Function createPolyFromFdo(ByRef MgCoordIt As MgCoordinateIterator, ByVal Closed As Boolean, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef LayerID As ObjectId) As Polyline2d
        Dim retPoly2d As Polyline2d = Nothing
        Try
            Dim ent As Polyline2d = createPolyFromFdo(MgCoordIt, Closed)
            If Not ent Is Nothing Then
                ent.LayerId = LayerID
                Space.AppendEntity(ent)
                TrAct.AddNewlyCreatedDBObject(ent, True)
                retPoly2d = ent
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retPoly2d
    End Function
    ''' <summary>
    ''' Reads the whole iterator from its start, because Reset is called first, into vertices at Z =
    ''' 0, each with zero bulge. A closed ring needs at least three coordinates and an open line at
    ''' least two; fewer give Nothing. A coordinate that fails to read is logged and skipped, so the
    ''' polyline can have fewer vertices than the source.
    ''' </summary>
    Public Shared Function createPolyFromFdo(ByRef MgCoordIt As MgCoordinateIterator, ByVal Closed As Boolean) As Polyline2d
        Dim retPoly2d As Polyline2d = Nothing
        Try
            Dim pColl As New Point3dCollection
            Dim dColl As New DoubleCollection
            MgCoordIt.Reset()
            While MgCoordIt.MoveNext
                Try
                    Dim curCoordinate As MgCoordinate = MgCoordIt.GetCurrent
                    pColl.Add(New Point3d(curCoordinate.X, curCoordinate.Y, 0.0))
                    dColl.Add(0.0)
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            End While

            If (Closed AndAlso pColl.Count > 2) OrElse (Closed = False AndAlso pColl.Count > 1) Then
                ' Elevation and both widths are 0, and every bulge is 0, so all segments are
                ' straight.
                Dim ent As New Polyline2d(Poly2dType.SimplePoly, pColl, 0.0, Closed, 0.0, 0.0, dColl)
                If Not ent Is Nothing Then
                    retPoly2d = ent
                End If
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der AutoCAD-Geometrie aus Shape-Informationen (FDO)", "TORTERIO.TORTERIOFdoConn.createPolyFromFdo", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retPoly2d
    End Function
    ''' <summary>
    ''' Replaces the symbolization of the map layer named ShapeName (matched without regard to case)
    ''' with one rule per TORTERIOFdoDispRep in ThematicColl whose evaluated filter is not blank. It
    ''' does not edit the layer's current definition. Instead it builds a default definition for the
    ''' layer's feature source, class and geometry type, and deserializes it into schema objects. It
    ''' then swaps in area, line or point rules, serializes the result back, stores it as the
    ''' layer's resource and refreshes the layer. Any exception makes it return False without a
    ''' message.
    ''' </summary>
    Public Shared Function setShapeThematics(ByVal ShapeName As String, ByRef ThematicColl As Collection) As Boolean
        Dim retBool As Boolean = True
        Try
            Dim acMap As AcMapMap = AcMapMap.GetCurrentMap
            Dim acLayer As MgLayerBase = Nothing
            If Not acMap Is Nothing AndAlso
                Not acMap.GetLayers Is Nothing Then
                Dim acLayers As MgLayerCollection = acMap.GetLayers
                If Not acLayers Is Nothing AndAlso acLayers.Count > 0 Then
                    For Each checkLayer As MgLayerBase In acLayers
                        If checkLayer.Name.ToUpper = ShapeName.ToUpper Then
                            acLayer = checkLayer
                            Exit For
                        End If
                    Next
                End If
            End If
            If Not acLayer Is Nothing Then
                Dim resSvc As MgResourceService = TryCast(AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)
                Dim ftSvc As MgFeatureService = TryCast(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
                ' FeatureClassName has the form schema:class, and the two parts address the class
                ' definition. A name without a colon fails at index 1 and ends in the catch with
                ' False.
                Dim ftrCls As String() = acLayer.FeatureClassName.Split(CChar(":"))
                Dim ftrSrcId As New MgResourceIdentifier(acLayer.FeatureSourceId)
                Dim clsDef As MgClassDefinition = ftSvc.GetClassDefinition(ftrSrcId, ftrCls(0), ftrCls(1))
                Dim geomName As String = clsDef.DefaultGeometryPropertyName
                Dim propDefs As MgPropertyDefinitionCollection = clsDef.GetProperties
                Dim geomProp As MgGeometricPropertyDefinition = TryCast(propDefs.GetItem(geomName), MgGeometricPropertyDefinition)
                ' The XML round trip yields a LayerDefinition object whose first scale range holds
                ' the default style that makeDefaultStyle chose for the geometry types. That
                ' style's type decides the branch below.
                Dim xmlStr As String = createLayerDefinitionXml(acLayer.LayerDefinition.ToString, ftrSrcId, ftrCls(0), ftrCls(1), geomName, geomProp.GeometryTypes)
                Dim ldObj As LayerDefinition.LayerDefinition = TryCast((New XmlSerializer(GetType(LayerDefinition.LayerDefinition))).Deserialize(New IO.StringReader(xmlStr)), LayerDefinition.LayerDefinition)
                If TypeOf ldObj.Item Is LayerDefinition.VectorLayerDefinitionType Then
                    Dim LayerType As LayerDefinition.VectorLayerDefinitionType = TryCast(ldObj.Item, LayerDefinition.VectorLayerDefinitionType)
                    Dim SystStyle As Object() = LayerType.VectorScaleRange(0).Items
                    Dim checkType As Type = SystStyle(0).GetType
                    If checkType.Name = GetType(LayerDefinition.AreaTypeStyleType).Name Then
                        're-definition der Symbologie-Festlegung
                        Dim colAreaRules(-1) As LayerDefinition.AreaRuleType
                        ' Rules keep the order of ThematicColl, and entries whose filter evaluates
                        ' to blank are skipped.
                        For Each addRule As TORTERIOFdoConn.TORTERIOFdoDispRep In ThematicColl
                            If addRule.getFilterString(propDefs).Trim.Length > 0 Then
                                ' ReDim Preserve grows the array by one per rule; the array starts
                                ' empty, with an upper bound of -1.
                                ReDim Preserve colAreaRules(colAreaRules.GetUpperBound(0) + 1)
                                colAreaRules(colAreaRules.GetUpperBound(0)) = createAreaRule(addRule, propDefs)
                            End If
                        Next
                        'Default-Füllung abweisen
                        If AssignEmptyDispRep Then
                            ReDim Preserve colAreaRules(colAreaRules.GetUpperBound(0) + 1)
                            Dim fillType As LayerDefinition.FillType = ObleTia.AcadVersionSpecific.createFillType("FFFF0000", "FF000000", "Solid")
                            Dim strokeType As LayerDefinition.StrokeType = ObleTia.AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
                            colAreaRules(colAreaRules.GetUpperBound(0)) = ObleTia.AcadVersionSpecific.createAreaRule(fillType, strokeType, "", "")
                        End If
                        ' The area branch replaces the whole scale-range list with a single new
                        ' range that carries only the new area style.
                        Dim tSt As LayerDefinition.AreaTypeStyleType = New LayerDefinition.AreaTypeStyleType()
                        tSt.AreaRule = colAreaRules
                        Dim tSR As LayerDefinition.VectorScaleRangeType = New LayerDefinition.VectorScaleRangeType()
                        tSR.Items = New LayerDefinition.AreaTypeStyleType() {tSt}
                        LayerType.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(0) {}
                        LayerType.VectorScaleRange.SetValue(tSR, 0)
                        Using strWrt As New IO.StringWriter()
                            Dim newS As New XmlSerializer(ldObj.GetType)
                            ' The XML declaration is left out. StringWriter reports UTF-16, and a
                            ' declaration naming that encoding would contradict the UTF-8 bytes
                            ' produced by StringToBytes.
                            newS.Serialize(System.Xml.XmlWriter.Create(strWrt, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ldObj)
                            Dim bytes As Byte() = StringToBytes(strWrt.ToString())
                            Dim bldSrc As New MgByteSource(bytes, bytes.Length)
                            resSvc.SetResource(acLayer.LayerDefinition, bldSrc.GetReader, Nothing)
                            acLayer.ForceRefresh()
                        End Using
                    ElseIf checkType.Name = GetType(LayerDefinition.LineRuleType()).Name Then
                        're-definition der Symbologie-Festlegung
                        Dim colLineRules(-1) As LayerDefinition.LineRuleType
                        For Each addRule As TORTERIOFdoConn.TORTERIOFdoDispRep In ThematicColl
                            If addRule.getFilterString(propDefs).Trim.Length > 0 Then
                                ReDim Preserve colLineRules(colLineRules.GetUpperBound(0) + 1)
                                colLineRules(colLineRules.GetUpperBound(0)) = createLineRule(addRule, propDefs)
                            End If
                        Next
                        'Default-Füllung abweisen
                        If AssignEmptyDispRep Then
                            ReDim Preserve colLineRules(colLineRules.GetUpperBound(0) + 1)
                            Dim strokeType As LayerDefinition.StrokeType = ObleTia.AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
                            colLineRules(colLineRules.GetUpperBound(0)) = ObleTia.AcadVersionSpecific.createLineRule(strokeType, "", "")
                        End If
                        ' Unlike the area and point branches, the existing first scale range is
                        ' kept and only its items are replaced, with a one-element array whose
                        ' single element is the rule array.
                        LayerType.VectorScaleRange(0).Items = New LayerDefinition.LineRuleType(0)() {}
                        LayerType.VectorScaleRange(0).Items.SetValue(colLineRules, 0)
                        Using strWrt As New IO.StringWriter()
                            Dim newS As New XmlSerializer(ldObj.GetType)
                            newS.Serialize(System.Xml.XmlWriter.Create(strWrt, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ldObj)
                            Dim bytes As Byte() = StringToBytes(strWrt.ToString())
                            Dim bldSrc As New MgByteSource(bytes, bytes.Length)
                            resSvc.SetResource(acLayer.LayerDefinition, bldSrc.GetReader, Nothing)
                            acLayer.ForceRefresh()
                        End Using
                    ElseIf checkType.Name = GetType(LayerDefinition.PointTypeStyleType).Name Then
                        're-definition der Symbologie-Festlegung
                        Dim colPointRules(-1) As LayerDefinition.PointRuleType
                        For Each addRule As TORTERIOFdoConn.TORTERIOFdoDispRep In ThematicColl
                            If addRule.getFilterString(propDefs).Trim.Length > 0 Then
                                ReDim Preserve colPointRules(colPointRules.GetUpperBound(0) + 1)
                                colPointRules(colPointRules.GetUpperBound(0)) = createPointRule(addRule, propDefs)
                            End If
                        Next
                        'Default-Füllung abweisen
                        If AssignEmptyDispRep Then
                            ReDim Preserve colPointRules(colPointRules.GetUpperBound(0) + 1)
                            Dim fillType As LayerDefinition.FillType = ObleTia.AcadVersionSpecific.createFillType("FFFF0000", "FF000000", "Solid")
                            Dim strokeType As LayerDefinition.StrokeType = ObleTia.AcadVersionSpecific.createStrokeType("FF000000", "Solid", "0.0", OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
                            colPointRules(colPointRules.GetUpperBound(0)) = ObleTia.AcadVersionSpecific.createPointRule(fillType, strokeType, "", "", OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
                        End If
                        ' An empty rule list leaves the point layer's resource unchanged.
                        If Not colPointRules Is Nothing AndAlso
                            colPointRules.GetUpperBound(0) >= 0 Then
                            Dim pointStyle As LayerDefinition.PointTypeStyleType = New LayerDefinition.PointTypeStyleType()
                            pointStyle.DisplayAsText = False
                            pointStyle.AllowOverpost = False
                            pointStyle.PointRule = colPointRules
                            Dim scaleRange As LayerDefinition.VectorScaleRangeType = New LayerDefinition.VectorScaleRangeType()
                            scaleRange.Items = New Object() {pointStyle}
                            ' The new point range spans every scale, from 0 to Double.MaxValue.
                            scaleRange.MinScale = 0.0
                            scaleRange.MaxScale = Double.MaxValue
                            LayerType.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(0) {}
                            LayerType.VectorScaleRange.SetValue(scaleRange, 0)
                            Using strWrt As New IO.StringWriter()
                                Dim newS As New XmlSerializer(ldObj.GetType)
                                newS.Serialize(System.Xml.XmlWriter.Create(strWrt, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}), ldObj)
                                Dim bytes As Byte() = StringToBytes(strWrt.ToString())
                                Dim bldSrc As New MgByteSource(bytes, bytes.Length)
                                resSvc.SetResource(acLayer.LayerDefinition, bldSrc.GetReader, Nothing)
                                acLayer.ForceRefresh()
                            End Using
                        End If
                    End If
                End If
            Else
                TORTERIOMessaging.MessageAdd("Fehler bei Zuweisen der Thematik-Eigenschaften zu Shape '" & ShapeName & "' (Shape-Layer nicht gefunden)", "TORTERIO.TORTERIOFdoConn.setShapeThematics", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If


        Catch ex As Exception
            retBool = False
        End Try

        Return retBool
    End Function
    ''' <summary>
    ''' Serializes a freshly built default layer definition to XML text. setShapeThematics parses
    ''' this text back with the same serializer type, so the two have to stay compatible.
    ''' </summary>
    Private Shared Function createLayerDefinitionXml(ByVal layerDefName As String, ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String, ByVal geometryName As String, ByVal geometricType As Integer) As String
        Dim xmlStr As String = ""
        Dim ldObj As LayerDefinition.LayerDefinition = createLayerDefinitionObject(layerDefName, featureSourceId, schemaName, className, geometryName, geometricType)
        Using strWrt As New IO.StringWriter()
            Dim newS As New XmlSerializer(ldObj.GetType)
            newS.Serialize(strWrt, ldObj)
            xmlStr = strWrt.ToString
        End Using
        Return xmlStr
    End Function
    ''' <summary>
    ''' Builds a vector layer definition with the default style for GeometricType. It points the
    ''' definition at the feature source, at the class as "schema:class" and at the geometry
    ''' property; the style color and the version string are fixed.
    ''' </summary>
    Private Shared Function createLayerDefinitionObject(ByVal LayerDefName As String,
                                                        ByVal FeatureSourceId As MgResourceIdentifier,
                                                        ByVal SchemaName As String,
                                                        ByVal ClassName As String,
                                                        ByVal GeometryName As String,
                                                        ByVal GeometricType As Integer) As LayerDefinition.LayerDefinition
        Dim newVectLayDef As LayerDefinition.VectorLayerDefinitionType = AcadVersionSpecific.makeDefaultStyle(GeometricType, New MgColor("88444444"))
        newVectLayDef.ResourceId = FeatureSourceId.ToString
        newVectLayDef.FeatureName = SchemaName & ":" & ClassName
        newVectLayDef.Geometry = GeometryName

        Dim retLayDef As New LayerDefinition.LayerDefinition
        retLayDef.Item = newVectLayDef
        retLayDef.version = "1.0.0"

        Return retLayDef
    End Function
    ''' <summary>
    ''' Returns the UTF-8 bytes of the string. .NET strings are UTF-16 inside, so getting Unicode
    ''' bytes and converting them to UTF8 gives the same result as encoding to UTF-8 directly. An
    ''' umlaut such as ä becomes two bytes.
    ''' </summary>
    Private Shared Function StringToBytes(ByVal buffer As String) As Byte()
        Dim b As Byte() = System.Text.Encoding.Unicode.GetBytes(buffer)
        Return System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, b)
    End Function
    ''' <summary>
    ''' Asks the user to pick one object and returns the attribute values of the FDO feature behind
    ''' it, keyed by property name. Only the first layer of the map selection is read. Geometry is
    ''' left out, Blob and unknown types are read as strings, and unknown types are also reported. A
    ''' cancelled prompt, a pick that is not an FDO object, or an error gives an empty or partly
    ''' filled dictionary, never Nothing.
    ''' </summary>
    Public Shared Function getFdoFeatureData(ByRef AcadDoc As Document, ByVal RequestMsg As String) As Dictionary(Of String, Object)
        Dim retValue As New Dictionary(Of String, Object)
        Dim MsgIDLast As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Try
            Dim AcadMap As AcMapMap = AcMapMap.GetCurrentMap
            Dim AcGetLayers As MgLayerCollection = AcadMap.GetLayers
            Dim selectionSet As SelectionSet = Nothing
            Dim mgsel As MgSelectionBase = Nothing
            Dim mgLayer As MgLayerBase = Nothing
            Dim selopts As New PromptSelectionOptions
            selopts.MessageForAdding = RequestMsg
            ' SingleOnly ends the prompt after the first pick.
            selopts.SingleOnly = True
            Dim res As PromptSelectionResult = AcadDoc.Editor.GetSelection(selopts)
            If (res.Status = PromptStatus.OK) Then
                selectionSet = res.Value
                mgsel = AcMapFeatureEntityService.GetSelection(selectionSet)
                Try
                    ' The loop only takes the first layer. An exception while enumerating is
                    ' reported as a pick that is not an FDO object, and nothing is read.
                    For Each MgLayer1 As MgLayerBase In mgsel.GetLayers
                        mgLayer = MgLayer1
                        Exit For
                    Next
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Selektiertes Element kein (gültiges) FDO-Objekt.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    mgLayer = Nothing
                End Try
            End If
            If Not mgLayer Is Nothing Then
                Dim IdReader As MgFeatureReader = mgsel.GetSelectedFeatures(mgLayer, mgLayer.FeatureClassName, False)
                Try
                    ' The property count is read once and reused for every feature; properties are
                    ' addressed by index rather than by name.
                    Dim ColumnCnt As Integer = IdReader.GetPropertyCount
                    While IdReader.ReadNext
                        For ColumnInd As Integer = 0 To ColumnCnt - 1
                            Dim PropCurType As Integer = IdReader.GetPropertyType(ColumnInd)
                            Dim Value As Object = Nothing
                            Select Case PropCurType
                                Case MgPropertyType.Int32
                                    Value = IdReader.GetInt32(ColumnInd)
                                Case MgPropertyType.Double
                                    Value = IdReader.GetDouble(ColumnInd)
                                Case MgPropertyType.String
                                    Value = IdReader.GetString(ColumnInd)
                                Case MgPropertyType.Blob
                                    Value = IdReader.GetString(ColumnInd)
                                Case MgPropertyType.Geometry
                                    Value = Nothing
                                Case Else
                                    TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung Datentyp = " & PropCurType.ToString & " (wird ersatzweise als Text übernommen)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                    Value = IdReader.GetString(ColumnInd)
                            End Select
                            ' Values left as Nothing, such as geometry, are not added to the
                            ' dictionary.
                            If Not Value Is Nothing Then
                                retValue.Add(IdReader.GetPropertyName(ColumnInd), Value)
                            End If
                        Next
                    End While
                    IdReader.Close()
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung Daten", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            Else
                ' Keine Selektion, RETURN
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        Return retValue
    End Function
    ''' <summary>
    ''' Holds the display settings for one thematic rule: a filter that can contain
    ''' &lt;&lt;field&gt;&gt; placeholders, integer colors that are rendered as hex, hatch and line
    ''' type names, a line weight with its unit, and a description. The get functions turn these
    ''' into the strings and enum values that the rule builders below expect.
    ''' </summary>
    Public Class TORTERIOFdoDispRep
        Public FilterStr As String = ""
        ''' <summary>
        ''' Cache of the filter after placeholder replacement. Once it is non-empty it is returned
        ''' as it is, so later changes to FilterStr or a different property list have no effect.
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
        ''' Replaces each &lt;&lt;NAME&gt;&gt; placeholder, matched without regard to case, with the
        ''' property's actual name from PropertyDefs. With a property named Flaeche,
        ''' "&lt;&lt;FLAECHE&gt;&gt; &gt; 10" becomes "Flaeche &gt; 10". Placeholders that name no
        ''' property stay in the text. A filter without "&lt;&lt;" is cached unchanged, and an empty
        ''' one is evaluated again on each call.
        ''' </summary>
        Friend Function getFilterString(ByRef PropertyDefs As MgPropertyDefinitionCollection) As String
            If pEvaluatedFilterStr.Length > 0 Then
            ElseIf FilterStr.Length > 0 AndAlso
            (Not FilterStr.IndexOf("<<") < 0) Then
                Dim retFilterStr As String = FilterStr
                For Each PropertyDef As MgPropertyDefinition In PropertyDefs
                    If retFilterStr.ToUpper.IndexOf("<<" & PropertyDef.Name.ToUpper & ">>") >= 0 Then
                        retFilterStr = Replace(retFilterStr, "<<" & PropertyDef.Name.ToUpper & ">>", PropertyDef.Name, 1, -1, CompareMethod.Text)
                    End If
                Next
                pEvaluatedFilterStr = retFilterStr
            Else
                pEvaluatedFilterStr = FilterStr
            End If
            Return pEvaluatedFilterStr
        End Function
        Friend Function getAreaForeGroundColor() As String
            ' Hex of a negative Integer yields all eight digits, while small values are not
            ' padded: 255 gives "FF" and the value &HFF00FF00 gives "FF00FF00".
            Return Hex(AreaForeGroundColor)
        End Function
        Friend Function getAreaBackGroundColor() As String
            Return Hex(AreaBackGroundColor)
        End Function
        Friend Function getAreaHatchType() As String
            ' "solid" in any letter case becomes "Solid"; every other name passes through
            ' unchanged.
            If AreaHatchType.ToUpper = "SOLID" Then
                Return "Solid"
            End If
            Return AreaHatchType
        End Function
        Friend Function getLineColor() As String
            Return Hex(LineColor)
        End Function
        Friend Function getLineType() As String
            ' Solid, Continuous and Ausgezogen, in any letter case, all become "Solid".
            If LineType.ToUpper = "SOLID" OrElse LineType.ToUpper = "CONTINUOUS" OrElse LineType.ToUpper = "AUSGEZOGEN" Then
                Return "Solid"
            End If
            Return LineType
        End Function
        Friend Function getLineWeight() As String
            ' A decimal comma from the current culture is turned into a point. Under a German
            ' culture 0.002 formats as "0,002" and is returned as "0.002".
            Return (LineWeight.ToString).Replace(",", ".")
        End Function
        Friend Function getUnits() As OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType
            ' Matching works on the uppercased text, and anything not listed falls back to Meters.
            ' The default "Meters" becomes METERS, matches no case and also ends as Meters;
            ' MILLIMETER and the point spellings all give Points.
            Select Case Units.ToUpper
                Case "METER"
                    Return OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Meters
                Case "CENTIMETER", "ZENTIMETER"
                    Return OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Centimeters
                Case "MILLIMETER"
                    Return OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points
                Case "POINT", "POINTS", "PUNKT"
                    Return OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points
                Case Else
            End Select
            Return OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Meters
        End Function
        Friend Function getDescription() As String
            Return DescrStr
        End Function
    End Class
    ''' <summary>
    ''' Combines the fill and stroke built from the entry with its evaluated filter and description
    ''' into one area rule via AcadVersionSpecific.
    ''' </summary>
    Private Shared Function createAreaRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As MgPropertyDefinitionCollection) As Object
        Dim fillType As LayerDefinition.FillType = createFillType(DispRepProps)
        Dim strokeType As LayerDefinition.StrokeType = createStrokeType(DispRepProps)
        Return AcadVersionSpecific.createAreaRule(fillType, strokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription)
    End Function
    ''' <summary>
    ''' Built like an area rule, but with an extra unit argument that is fixed to Points whatever
    ''' the entry's Units say.
    ''' </summary>
    Private Shared Function createPointRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As MgPropertyDefinitionCollection) As LayerDefinition.PointRuleType
        Dim fillType As LayerDefinition.FillType = createFillType(DispRepProps)
        Dim strokeType As LayerDefinition.StrokeType = createStrokeType(DispRepProps)
        Return AcadVersionSpecific.createPointRule(fillType, strokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription, OSGeo.MapGuide.Schema.LayerDefinition.LengthUnitType.Points)
    End Function
    ''' <summary>
    ''' Line rules need only a stroke, so the entry's fill settings are ignored.
    ''' </summary>
    Private Shared Function createLineRule(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep, ByRef PropertyDefs As MgPropertyDefinitionCollection) As Object
        Dim strokeType As LayerDefinition.StrokeType = createStrokeType(DispRepProps)
        Return AcadVersionSpecific.createLineRule(strokeType, DispRepProps.getFilterString(PropertyDefs), DispRepProps.getDescription)
    End Function
    ''' <summary>
    ''' Passes the color as hex text, the normalized line type, the weight with a decimal point and
    ''' the unit enum, in that order.
    ''' </summary>
    Private Shared Function createStrokeType(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep) As LayerDefinition.StrokeType
        Return AcadVersionSpecific.createStrokeType(DispRepProps.getLineColor(),
                                                       DispRepProps.getLineType(),
                                                       DispRepProps.getLineWeight(),
                                                       DispRepProps.getUnits)
    End Function
    ''' <summary>
    ''' Passes both colors as hex text together with the normalized hatch name.
    ''' </summary>
    Private Shared Function createFillType(ByRef DispRepProps As TORTERIOFdoConn.TORTERIOFdoDispRep) As LayerDefinition.FillType
        Return AcadVersionSpecific.createFillType(DispRepProps.getAreaForeGroundColor,
                                                         DispRepProps.getAreaBackGroundColor,
                                                         DispRepProps.getAreaHatchType)
    End Function
    ''' <summary>
    ''' Forwards directly to AcadVersionSpecific; the type of the returned object is decided there.
    ''' </summary>
    Public Shared Function getFdoSelection(ByRef AcadDocED As Editor, ByVal MsgStr As String, ByVal SingleEntOnly As Boolean) As Object
        Return AcadVersionSpecific.getFdoSelection(AcadDocED, MsgStr, SingleEntOnly)
    End Function
    ''' <summary>
    ''' Forwards directly to AcadVersionSpecific, including the GeomType selector and the tolerance.
    ''' </summary>
    Public Shared Function convertFdoGeomToAcadGeom(ByRef FdoSelSet As Object, ByVal GeomType As Integer, ByVal Tolerance As Double) As DBObjectCollection
        Return AcadVersionSpecific.convertFdoGeomToAcadGeom(FdoSelSet, GeomType, Tolerance)
    End Function
    Public Shared Function convertFdoPolygonToAcadPolylines(ByRef TORTERIOFdoSelSet As Object, ByVal Tolerance As Double) As Collection
        Return AcadVersionSpecific.convertFdoPolygonToAcadPolylines(TORTERIOFdoSelSet, Tolerance)
    End Function
    ''' <summary>
    ''' Forwards directly to AcadVersionSpecific; AddOOCFields defaults to False.
    ''' </summary>
    Public Shared Function getFdoStructure(ByRef AcadDoc As Document, ByVal ShpName As String, Optional ByVal AddOOCFields As Boolean = False) As DataTable
        Return AcadVersionSpecific.getFdoStructure(AcadDoc, ShpName, AddOOCFields)
    End Function

    ''' <summary>
    ''' Forwards directly to AcadVersionSpecific and returns its result unchanged.
    ''' </summary>
    Public Shared Function writeEntsToFDO(ByRef Table As DataTable) As Boolean
        Return AcadVersionSpecific.writeEntsToFDO(Table)
    End Function
End Class
