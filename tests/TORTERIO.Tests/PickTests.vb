Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>The user picks feature entities of map layers by their handles.</summary>
Public Class PickTests

    ''' <summary>Host with layers PTS (point), LIN (line), POL (polygon with a hole starting at 0,0; multipolygon).</summary>
    Private Shared Sub OpenMap()
        ' Each map gets a new temporary folder, so the shapefiles written by earlier tests never
        ' collide with these.
        Dim dir As String = NewFolder()
        ' Each row is WKT, ID, NAME, VALUE; the first polygon has area 100 minus a 2×2 hole, and
        ' the multipolygon has a 10×10 part with a 3×3 hole plus a 5×5 part.
        Host.Open({"--layer", "PTS=" & WriteShp(Path.Combine(dir, "pts.shp"), {"POINT (1 2)", 1, "a", 1.5}, {"POINT (3 4)", 2, "b", 2.5}),
                   "--layer", "LIN=" & WriteShp(Path.Combine(dir, "lin.shp"), {"LINESTRING (0 0, 5 5, 9 0)", 3, "c", 3.5}),
                   "--layer", "POL=" & WriteShp(Path.Combine(dir, "pol.shp"),
                        {"POLYGON ((0 0, 10 0, 10 10, 0 10, 0 0), (2 2, 4 2, 4 4, 2 4, 2 2))", 4, "d", 4.5},
                        {"MULTIPOLYGON (((20 0, 30 0, 30 10, 20 10, 20 0), (22 2, 25 2, 25 5, 22 5, 22 2)), ((40 0, 45 0, 45 5, 40 5, 40 0)))", 5, "e", 5.5})})
    End Sub

    ''' <summary>Handles of the layer's feature entities from the host's print, in feature order.</summary>
    Private Shared Function Picks(layer As String) As String()
        ' Feature lines in the host print start with the entity handle, so after trimming the
        ' indentation the first space-separated token is the handle.
        Return Screen().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains(" MapFeature layer " & layer & " ")).Select(Function(l) l.Trim.Split(" "c)(0)).ToArray
    End Function

    Private Shared Function Pick(answer As String, singleEnt As Boolean) As Object
        Dim sel As Object = Nothing
        ' The answer plus a line feed becomes the console input that answers the selection prompt,
        ' with singleEnt passed straight through.
        Run(answer & vbLf, Sub() sel = TORTERIOFdoConn.getFdoSelection(Application.DocumentManager.MdiActiveDocument.Editor, "Select features:", singleEnt))
        Return sel
    End Function

    Private Shared Function Shapes(ents As IEnumerable) As String
        ' Curves and MPolygons are shown with their area and other entities by type name; for
        ' example, the closed 10×10 outline prints as "Curve100" and the open line as "Curve0".
        Return String.Join(" ", ents.Cast(Of Entity).Select(Function(e) If(TypeOf e Is MPolygon, "MPolygon" & CType(e, MPolygon).Area,
                                                                       If(TypeOf e Is Curve, "Curve" & CType(e, Curve).Area, e.GetType.Name))))
    End Function

    <Fact>
    Public Sub getFdoFeatureData_PickedFeature_ValuesComeBackByName()
        OpenMap()
        Dim data As Dictionary(Of String, Object) = Nothing
        ' The second point's handle is typed, so its attributes come back keyed by field name,
        ' without the geometry column.
        Run(Picks("PTS")(1) & vbLf, Sub() data = TORTERIOFdoConn.getFdoFeatureData(Application.DocumentManager.MdiActiveDocument, "Pick a feature:"))
        Assert.Equal(2, data("ID"))
        Assert.Equal("b", data("NAME"))
        Assert.Equal(2.5, data("VALUE"))
        Assert.False(data.ContainsKey("Geometry"))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub getFdoFeatureData_NothingPickedOrNoFeature_EmptyResult(pickOtherEntity As Boolean)
        OpenMap()
        Dim answer As String = ""
        ' A plain DBPoint is added at the same spot as a map point; it is an entity but not a map
        ' feature.
        If pickOtherEntity Then
            Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim pt As New DBPoint(New Autodesk.AutoCAD.Geometry.Point3d(1, 2, 0))
                ' The handle is typed in hex, the same way the host prints feature handles.
                answer = Hex(TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForWrite).AppendEntity(pt).Handle.Value)
                tr.AddNewlyCreatedDBObject(pt, True)
                tr.Commit()
            End Using
        End If
        Dim data As Dictionary(Of String, Object) = Nothing
        ' An empty answer means nothing is picked; both cases must yield an empty dictionary
        ' rather than Nothing.
        Run(answer & vbLf, Sub() data = TORTERIOFdoConn.getFdoFeatureData(Application.DocumentManager.MdiActiveDocument, "Pick a feature:"))
        Assert.Empty(data)
    End Sub

    ''' <summary>
    ''' For one point, one line and the holed polygon: 0 keeps every geometry; 1 keeps only the
    ''' point; 2 keeps linework, namely the open line (area 0), the outer ring (100) and the hole
    ''' (4); 3 keeps only the polygon as one MPolygon of area 100 − 4 = 96.
    ''' </summary>
    <Theory>
    <InlineData(0, "DBPoint Curve0 Curve100 Curve4")>
    <InlineData(1, "DBPoint")>
    <InlineData(2, "Curve0 Curve100 Curve4")>
    <InlineData(3, "MPolygon96")>
    Public Sub convertFdoGeomToAcadGeom_PickedFeaturesBecomeEntities_ByGeomType(geomType As Integer, expected As String)
        OpenMap()
        ' One feature of each layer is picked in a single answer, separated by spaces.
        Dim sel As Object = Pick(Picks("PTS")(0) & " " & Picks("LIN")(0) & " " & Picks("POL")(0), False)
        Assert.Equal(expected, Shapes(TORTERIOFdoConn.convertFdoGeomToAcadGeom(sel, geomType, 0.001)))
    End Sub

    <Theory>
    <InlineData(True, 1)>
    <InlineData(False, 2)>
    Public Sub getFdoSelection_SingleEntOnly_TakesOnePick_ElseAll(singleEnt As Boolean, expected As Integer)
        OpenMap()
        ' Both point handles are typed in one answer; singleEnt keeps only the first, otherwise
        ' both points survive the point filter.
        Dim sel As Object = Pick(String.Join(" ", Picks("PTS")), singleEnt)
        Assert.Equal(expected, TORTERIOFdoConn.convertFdoGeomToAcadGeom(sel, 1, 0.001).Count)
        ' An empty answer returns Nothing instead of an empty selection.
        Assert.Null(Pick("", singleEnt))
    End Sub

    <Fact>
    Public Sub convertFdoPolygonToAcadPolylines_PolygonsBecomeOutlinesAndIslands_PartByPart()
        OpenMap()
        ' The point and line are picked too, to show that only polygons contribute outlines or
        ' islands.
        Dim sel As Object = Pick(Picks("PTS")(0) & " " & Picks("LIN")(0) & " " & String.Join(" ", Picks("POL")), False)
        Dim result As Collection = TORTERIOFdoConn.convertFdoPolygonToAcadPolylines(sel, 0.001)
        ' Outlines come part by part: 100 for the first polygon, 100 and 25 for the two
        ' multipolygon parts; islands are the holes, 4 (2×2) and 9 (3×3).
        Assert.Equal("Curve100 Curve100 Curve25", Shapes(result(1)))
        Assert.Equal("Curve4 Curve9", Shapes(result(2)))
        ' Even with Nothing as the selection, the result still holds two entries.
        Assert.Equal(2, TORTERIOFdoConn.convertFdoPolygonToAcadPolylines(Nothing, 0.001).Count)
    End Sub
End Class
