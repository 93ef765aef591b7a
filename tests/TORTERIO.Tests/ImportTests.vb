Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Gis.Map.Platform
Imports NetTopologySuite.Features
Imports TORTERIO.ObleTia.FdoLinkLoad

''' <summary>LoadShp, XXX_TestFdoLink_01, getLoadedShapes and getShapeGeoms.</summary>
Public Class ImportTests

    ''' <summary>
    ''' The outer square measures 100 by 100 with a 20 by 20 hole: perimeters 400 and 80, areas
    ''' 10000 and 400, net 9600.
    ''' </summary>
    Private Const HolePoly As String = "POLYGON ((0 0, 100 0, 100 100, 0 100, 0 0), (20 20, 20 40, 40 40, 40 20, 20 20))"

    ''' <summary>A shapefile of one feature with fields ID, IDX and NAME.</summary>
    Private Shared Function WriteIdxShp(file As String, wkt As String) As String
        ' IDX is a field beyond ID and NAME, so it shows which fields a field list selects.
        Dim attrs As New AttributesTable From {{"ID", 4}, {"IDX", 9}, {"NAME", "n"}}
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures({New Feature(New NetTopologySuite.IO.WKTReader().Read(wkt), attrs)}, file)
        Return file
    End Function

    Private Shared Function Geoms(shp As String, prefix As String, ooc As Boolean, islands As Boolean, fields As String, importFields As Boolean,
                                  polygonType As Type, Optional filter As Extents3d = Nothing) As DataTable
        Dim table As DataTable = Nothing
        Run("", Sub() table = TORTERIOFdoConn.getShapeGeoms(shp, prefix, ooc, islands, fields, importFields, polygonType, filter))
        Return table
    End Function

    Private Shared Function EntityLines(kind As String) As String()
        ' Matches lines that name an entity of the given type followed by its layer. The trimmed
        ' line starts with the entity's handle.
        Return Screen().Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains(" " & kind & " layer ")).Select(Function(l) l.Trim).ToArray
    End Function

    <Fact>
    Public Sub LoadShp_OpensFlwiAtItsFixedPathUnderDriveC_AsSolidAreaLayer()
        Dim c As String = NewFolder()
        ' The command loads FLWI from a fixed path under drive C, which is mapped to this
        ' temporary folder.
        Dim dir As String = c & "/data_user/Projects/A__Region/Client_00001/Raumplanung/200802/FwpNutzBRes/shpPlay"
        Directory.CreateDirectory(dir)
        WriteShp(dir & "/FLWI.shp", New Object() {"POLYGON ((0 0, 10 0, 10 10, 0 0))", 7, "flwi", 0.5})
        Host.Open({"--drive", "C=" & c})
        Run("", Sub() FdoLinkCommands.LoadShp())
        Dim screen As String = TestData.Screen()
        Assert.Contains("FLWI visible True source Library://FLWI.FeatureSource class Default:FLWI", screen)
        Assert.Contains("MapFeature layer FLWI (0,0,0) (10,10,0) (10,0,0) (0,0,0)", screen)
        Assert.Contains("AreaRule filter """" label """" Fill.ForegroundColor=A0FBAF5A", screen)
        Assert.Equal({"FLWI"}, TORTERIOFdoConn.getLoadedShapes.Cast(Of String))
    End Sub

    <Fact>
    Public Sub XXX_TestFdoLink_01_DrawsPolygonsInsideWindow_HolesOnInseln()
        ' The far feature lies at x 6,000,000 and is expected not to be drawn. The holed polygon
        ' gives an outline plus an island, and the multipolygon gives one outline per part, so
        ' four polylines in all.
        Dim shp As String = WriteShp(Path.Combine(NewFolder(), "widmungen.shp"),
            New Object() {HolePoly, 1, "hole", 1.5},
            New Object() {"MULTIPOLYGON (((200 0, 300 0, 300 50, 200 50, 200 0)), ((400 0, 450 0, 450 50, 400 0)))", 2, "multi", 2.5},
            New Object() {"POLYGON ((6000000 0, 6000100 0, 6000100 100, 6000000 0))", 3, "far", 3.5})
        Host.Open({"--layer", "FLWI_WIDMUNGEN_F.SHP=" & shp})
        Run("", Sub() FdoLinkCommands.XXX_TestFdoLink_01())
        Dim lines As String() = EntityLines("Polyline2d")
        Assert.Equal(4, lines.Length)
        Assert.EndsWith("layer WID_FLWI_WIDMUNGEN_F.SHP (0,0,0) (0,100,0) (100,100,0) (100,0,0) (0,0,0)", lines(0))
        Assert.EndsWith("layer WID_FLWI_WIDMUNGEN_F.SHP_Inseln (20,20,0) (40,20,0) (40,40,0) (20,40,0) (20,20,0)", lines(1))
        Assert.EndsWith("layer WID_FLWI_WIDMUNGEN_F.SHP (200,0,0) (200,50,0) (300,50,0) (300,0,0) (200,0,0)", lines(2))
        Assert.EndsWith("layer WID_FLWI_WIDMUNGEN_F.SHP (400,0,0) (450,50,0) (450,0,0) (400,0,0)", lines(3))
    End Sub

    <Fact>
    Public Sub getLoadedShapes_ListsOnlyVisibleLayers()
        Dim dir As String = NewFolder()
        Host.Open({"--layer", "A=" & WriteShp(dir & "/a.shp", New Object() {"POINT (1 1)", 1, "a", 1.0}),
                   "--layer", "B=" & WriteShp(dir & "/b.shp", New Object() {"POINT (2 2)", 2, "b", 2.0}),
                   "--layer", "C=" & WriteShp(dir & "/c.shp", New Object() {"POINT (3 3)", 3, "c", 3.0})})
        ' Hiding B through the map API leaves A and C, in their order.
        AcMapMap.GetCurrentMap.GetLayers.First(Function(l) l.Name = "B").Visible = False
        Assert.Equal({"A", "C"}, TORTERIOFdoConn.getLoadedShapes.Cast(Of String))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub getShapeGeoms_Polyline2d_RowPerOutline_AndIslandRowsWhenAsked(islands As Boolean)
        Host.Open({"--layer", "POLY=" & WriteShp(Path.Combine(NewFolder(), "poly.shp"), New Object() {HolePoly, 1, "hole", 1.5})})
        Dim t As DataTable = Geoms("poly", "P_", False, islands, "", True, GetType(Polyline2d))
        Assert.Equal("EntHandle EntIsIsland EntLen EntArea EntExtMinX EntExtMinY EntExtMaxX EntExtMaxY ShapeName FeatId ID NAME VALUE",
                     String.Join(" ", t.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName)))
        ' The handle column is skipped because handles vary between runs. The island row comes
        ' before the outline row, and the outline's area is 10000, its full square without the
        ' hole removed.
        Dim rows As String() = t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Skip(1))).ToArray
        Dim outline As String = "False|400|10000|0|0|100|100|poly|1|1|hole|1.5"
        Assert.Equal(If(islands, {"True|80|400|20|20|40|40|poly|1|1|hole|1.5", outline}, {outline}), rows)
        ' Each row's handle names its entity: outline on P_poly, island on P_poly_Inseln.
        Assert.Equal(t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EntHandle")) & " P_poly" & If(CBool(r("EntIsIsland")), "_Inseln", "")).OrderBy(Function(x) x).ToArray,
                     EntityLines("Polyline2d").Select(Function(l) l.Split(" "c)(0) & " " & l.Split(" "c)(3)).OrderBy(Function(x) x).ToArray)
    End Sub

    <Fact>
    Public Sub getShapeGeoms_MPolygon_AreaIsOuterLessHole_NoHelperPolylinesLeft()
        Host.Open({"--layer", "POLY=" & WriteShp(Path.Combine(NewFolder(), "poly.shp"), New Object() {HolePoly, 1, "hole", 1.5})})
        Dim t As DataTable = Geoms("POLY", "M_", False, True, "", False, GetType(MPolygon))
        Assert.Equal(1, t.Rows.Count)
        ' 10000 less the 400 hole gives 9600, and the one MPolygon carries the hole itself.
        Assert.Equal(9600.0, CDbl(t.Rows(0)("EntArea")))
        Assert.False(CBool(t.Rows(0)("EntIsIsland")))
        Assert.Single(EntityLines("MPolygon"))
        ' No Polyline2d and no _Inseln layer remain, so helper polylines and their layers are
        ' removed.
        Assert.Empty(EntityLines("Polyline2d"))
        Assert.DoesNotContain("_Inseln", Screen())
    End Sub

    <Theory>
    <InlineData("LINESTRING (0 0, 3 4, 3 10)", "Polyline2d", "11|")>
    <InlineData("POINT (5 6)", "DBPoint", "|")>
    Public Sub getShapeGeoms_LinesAndPoints_OneEntityAndRowEach(wkt As String, kind As String, lenAndArea As String)
        Host.Open({"--layer", "S=" & WriteShp(Path.Combine(NewFolder(), "s.shp"), New Object() {wkt, 1, "s", 1.0})})
        Dim t As DataTable = Geoms("S", "G_", False, False, "", False, GetType(Polyline2d))
        Assert.Equal(1, t.Rows.Count)
        ' The line's length is 5 + 6 = 11. The area, and for a point both values, are empty, so
        ' they print as "".
        Assert.Equal(lenAndArea, t.Rows(0)("EntLen").ToString & "|" & t.Rows(0)("EntArea").ToString)
        ' The layer is the prefix followed by the shape name.
        Assert.StartsWith(CStr(t.Rows(0)("EntHandle")) & " " & kind & " layer G_S ", Assert.Single(EntityLines(kind)))
    End Sub

    <Theory>
    <InlineData(True, "id;Name", True, "OOCObjectID=-1 OOCDrawFuncID=-1 ID=4 NAME=n")>
    <InlineData(False, "", True, "FeatId=1 ID=4 IDX=9 NAME=n")>
    <InlineData(False, "ID;NAME", False, "")>
    Public Sub getShapeGeoms_ColumnsAfterShapeName_OocAndShapeFields(ooc As Boolean, fields As String, importFields As Boolean, expected As String)
        Host.Open({"--layer", "I=" & WriteIdxShp(Path.Combine(NewFolder(), "i.shp"), "POINT (1 2)")})
        Dim t As DataTable = Geoms("I", "F_", ooc, False, fields, importFields, GetType(Polyline2d))
        Dim row As DataRow = t.Rows(0)
        ' The first nine columns, EntHandle through ShapeName, are skipped. With OOC, the listed
        ' fields are matched regardless of case and FeatId is left out. An empty list imports
        ' every field, and importFields False adds no field columns at all.
        Assert.Equal(expected, String.Join(" ", t.Columns.Cast(Of DataColumn).Skip(9).Select(Function(col) col.ColumnName & "=" & row(col).ToString)))
    End Sub

    <Fact>
    Public Sub getShapeGeoms_ExtentsFilter_KeepsOverlappingPolygons_DropsThoseOutside()
        Host.Open({"--layer", "W=" & WriteShp(Path.Combine(NewFolder(), "w.shp"),
            New Object() {"POLYGON ((10 10, 20 10, 20 20, 10 10))", 1, "in", 1.0},
            New Object() {"POLYGON ((40 40, 60 40, 60 60, 40 40))", 2, "overlap", 2.0},
            New Object() {"POLYGON ((60 60, 70 60, 70 70, 60 60))", 3, "out", 3.0})})
        ' The window runs from 0 to 50. The first triangle lies inside, the second crosses the
        ' window edge and is kept, and the third lies beyond it and is dropped, both from the
        ' table and from the drawing.
        Dim t As DataTable = Geoms("W", "X_", False, False, "NAME", True, GetType(Polyline2d), New Extents3d(New Point3d(0, 0, 0), New Point3d(50, 50, 0)))
        Assert.Equal({"in", "overlap"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NAME"))))
        Assert.Equal(2, EntityLines("Polyline2d").Length)
    End Sub

    <Theory>
    <InlineData(True, "")>
    <InlineData(False, "Fehler bei Zugriff auf FDO_MgLayers")>
    Public Sub getShapeGeoms_LayerNotLoaded_GivesNothing(otherLayerInMap As Boolean, message As String)
        ' With another layer in the map, the missing layer gives Nothing silently. With an empty
        ' map, an access error is printed instead.
        Host.Open(If(otherLayerInMap, {"--layer", "A=" & WriteShp(Path.Combine(NewFolder(), "a.shp"), New Object() {"POINT (1 1)", 1, "a", 1.0})}, {}))
        Dim t As DataTable = New DataTable
        Dim out As String = Run("", Sub() t = TORTERIOFdoConn.getShapeGeoms("NONE", "X_", False, False, "", True, GetType(Polyline2d), Nothing))
        Assert.Null(t)
        Assert.Equal(message, out.Trim)
        Assert.DoesNotContain("X_NONE", Screen())
    End Sub

    <Fact>
    Public Sub getShapeGeoms_UnreadableSource_GivesNothing_AndUndoesTheDrawing()
        Dim shp As String = WriteShp(Path.Combine(NewFolder(), "gone.shp"), New Object() {HolePoly, 1, "hole", 1.5})
        Host.Open({"--layer", "GONE=" & shp})
        ' The file is deleted after the layer is attached, so reading features fails midway. The
        ' asserts expect Nothing and no entities left on X_GONE.
        File.Delete(shp)
        Dim t As DataTable = New DataTable
        Dim out As String = Run("", Sub() t = TORTERIOFdoConn.getShapeGeoms("GONE", "X_", False, True, "", True, GetType(Polyline2d), Nothing))
        Assert.Null(t)
        Assert.StartsWith("Fehler bei Erstellung der Geometrie aus Shape (FDO)", out)
        Assert.DoesNotContain("X_GONE", Screen())
    End Sub
End Class
