Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>getFdoStructure + writeEntsToFDO write table rows as new features.</summary>
Public Class ExportTests

    ''' <summary>Writes a one-feature shapefile and attaches it as map layer EXPORT.</summary>
    Private Shared Function Attach(oldWkt As String) As String
        ' The existing feature has ID 1, NAME "alt" and VALUE 1.5. The path is returned so the
        ' test can read the file back.
        Dim shp As String = WriteShp(Path.Combine(NewFolder(), "export.shp"), {oldWkt, 1, "alt", 1.5})
        Host.Open({"--layer", "EXPORT=" & shp})
        Return shp
    End Function

    Private Shared Function Structure_(name As String) As DataTable
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' `True` adds the OOC columns, among them DBEnt and DBIslandEnts, which `AddRow` fills.
        ' Layer names are looked up regardless of case, as the calls with "export" and "Export"
        ' show.
        Return TORTERIOFdoConn.getFdoStructure(doc, name, True)
    End Function

    Private Shared Function PLine(closed As Boolean, ParamArray xy As Double()) As Polyline
        Dim pl As New Polyline
        For i As Integer = 0 To xy.Length - 1 Step 2
            ' `i \ 2` appends each x,y pair in order. Zero bulge and widths give straight
            ' segments.
            pl.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        pl.Closed = closed
        Return pl
    End Function

    Private Shared Function AddRow(table As DataTable, ent As Entity, id As Integer, Optional islands As DBObjectCollection = Nothing) As DataRow
        Dim row As DataRow = table.NewRow
        ' For id 7 this gives NAME "neu7" and VALUE 7.25.
        row("ID") = id : row("NAME") = "neu" & id : row("VALUE") = id + 0.25
        row("DBEnt") = ent
        ' Islands are closed polylines that become holes of the written polygon.
        If islands IsNot Nothing Then row("DBIslandEnts") = islands
        table.Rows.Add(row)
        Return row
    End Function

    Private Shared Function Single_(g As NetTopologySuite.Geometries.Geometry) As NetTopologySuite.Geometries.Geometry
        ' A geometry read back as a one-part collection is unwrapped so its WKT can be compared
        ' with single-geometry text.
        Return If(g.NumGeometries = 1, g.GetGeometryN(0), g)
    End Function

    ' Test files are written with Z; compare X and Y.
    Private Shared Function Wkt(g As NetTopologySuite.Geometries.Geometry) As String
        ' Dimension 2 leaves Z out of the text.
        Return New NetTopologySuite.IO.WKTWriter(2).Write(Single_(g))
    End Function

    ' The outline and the island are both drawn counterclockwise; the file must hold the outline
    ' clockwise and the island counterclockwise (shapefile rule), each from its own start vertex.
    <Theory>
    <InlineData("POINT (1 1)", "POINT", "POINT (5 6)")>
    <InlineData("LINESTRING (0 0, 1 1)", "LINE", "LINESTRING (5 6, 7 8, 9 6)")>
    <InlineData("POLYGON ((0 0, 0 1, 1 1, 1 0, 0 0))", "AREA", "POLYGON ((0 10, 10 10, 10 0, 0 0, 0 10), (2 2, 4 2, 4 4, 2 4, 2 2))")>
    Public Sub WriteEntsToFDO_AppendsRowsAsNewFeaturesAfterTheOldOnes(oldWkt As String, kind As String, newWkt As String)
        Dim shp As String = Attach(oldWkt)
        Dim table As DataTable = Structure_("export")
        Select Case kind
            ' The point has Z 3, yet the check on Z below expects it to be written as NaN or 0.
            Case "POINT" : AddRow(table, New DBPoint(New Point3d(5, 6, 3)), 7)
            Case "LINE" : AddRow(table, PLine(False, 5, 6, 7, 8, 9, 6), 7)
            Case "AREA" : AddRow(table, PLine(True, 0, 0, 10, 0, 10, 10, 0, 10), 7, New DBObjectCollection From {PLine(True, 2, 2, 4, 2, 4, 4, 2, 4)})
        End Select

        Assert.True(TORTERIOFdoConn.writeEntsToFDO(table))

        Dim features As NetTopologySuite.Features.Feature() = ReadShp(shp)
        ' The old feature keeps first place and the new one is appended after it.
        Assert.Equal(2, features.Length)
        Assert.Equal(oldWkt, Wkt(features(0).Geometry))
        Assert.Equal(1, CInt(features(0).Attributes("ID")))
        Dim g As NetTopologySuite.Geometries.Geometry = Single_(features(1).Geometry)
        Assert.Equal(newWkt, Wkt(g))
        Assert.All(g.Coordinates, Sub(c) Assert.True(Double.IsNaN(c.Z) OrElse c.Z = 0.0, "Z " & c.Z))
        Assert.Equal({7, "neu7", 7.25}, {CInt(features(1).Attributes("ID")), features(1).Attributes("NAME"), CDbl(features(1).Attributes("VALUE"))})
        If kind = "AREA" Then
            Dim poly As NetTopologySuite.Geometries.Polygon = DirectCast(g, NetTopologySuite.Geometries.Polygon)
            Assert.False(poly.Shell.IsCCW)
            Assert.True(poly.Holes(0).IsCCW)
            ' The outer square of 100 less the island of 4 gives 96.
            Assert.Equal(100.0 - 4.0, poly.Area)
        End If
    End Sub

    <Theory>
    <InlineData(False, "FeatId:Int32 ID:Int32 NAME:String VALUE:Double")>
    <InlineData(True, "FeatId:Int32 ID:Int32 NAME:String VALUE:Double OOCExternalID:Int64 OOCDrawFuncID:Int64 DBEnt:Entity DBIslandEnts:DBObjectCollection AnnoPosX:Double AnnoPosY:Double AnnoRotRad:Double")>
    Public Sub GetFdoStructure_FieldsWithoutGeometry_PlusOOCColumnsWhenAsked(addOOC As Boolean, columns As String)
        Attach("POINT (1 1)")
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' The table keeps the name as passed, "Export", although the layer is EXPORT. It has
        ' FeatId but no geometry column.
        Dim table As DataTable = TORTERIOFdoConn.getFdoStructure(doc, "Export", addOOC)
        Assert.Equal("Export", table.TableName)
        Assert.Equal(columns, String.Join(" ", table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName & ":" & c.DataType.Name)))
    End Sub

    <Fact>
    Public Sub WriteEntsToFDO_WrongEntityType_SkipsThatRow_ReturnsFalse_WritesTheOthers()
        Dim shp As String = Attach("LINESTRING (0 0, 1 1)")
        Dim table As DataTable = Structure_("EXPORT")
        ' A point row into a line layer is skipped. The call then reports False but still writes
        ' the line row after it.
        AddRow(table, New DBPoint(New Point3d(5, 6, 0)), 7)
        AddRow(table, PLine(False, 1, 2, 3, 4), 8)

        Assert.False(TORTERIOFdoConn.writeEntsToFDO(table))

        Dim features As NetTopologySuite.Features.Feature() = ReadShp(shp)
        Assert.Equal({1, 8}, features.Select(Function(f) CInt(f.Attributes("ID"))))
        Assert.Equal("LINESTRING (1 2, 3 4)", Wkt(features(1).Geometry))
    End Sub

    <Fact>
    Public Sub WriteEntsToFDO_ClosedPolylineIntoLineLayer_IsWrittenAsClosedLine()
        Dim shp As String = Attach("LINESTRING (0 0, 1 1)")
        Dim table As DataTable = Structure_("EXPORT")
        AddRow(table, PLine(True, 1, 2, 3, 4, 5, 2), 8)

        Assert.True(TORTERIOFdoConn.writeEntsToFDO(table))

        ' The closed flag repeats the first vertex at the end of the line.
        Assert.Equal("LINESTRING (1 2, 3 4, 5 2, 1 2)", Wkt(ReadShp(shp)(1).Geometry))
    End Sub

    <Fact>
    Public Sub WriteEntsToFDO_DecimalUnderCommaCulture_KeepsItsValue()
        Dim shp As String = Attach("POINT (1 1)")
        Dim table As DataTable = Structure_("EXPORT")
        AddRow(table, New DBPoint(New Point3d(5, 6, 0)), 7)
        Dim oldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' A culture whose decimal separator is a comma would corrupt 7.25 if the value were
        ' written as culture-formatted text. The `Finally` restores the culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(TORTERIOFdoConn.writeEntsToFDO(table))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        End Try

        Assert.Equal(7.25, CDbl(ReadShp(shp)(1).Attributes("VALUE")))
    End Sub

    <Fact>
    Public Sub WriteEntsToFDO_ReadOnlyAndEmptyCells_LeftOutOfTheInsert()
        Dim shp As String = Attach("POINT (1 1)")
        Dim table As DataTable = Structure_("EXPORT")
        Dim row As DataRow = AddRow(table, New DBPoint(New Point3d(5, 6, 0)), 7)
        ' FeatId is set although the file assigns its own, and the write must still succeed. The
        ' empty VALUE cell must come back as an empty attribute.
        row("FeatId") = 99
        row("VALUE") = DBNull.Value

        Assert.True(TORTERIOFdoConn.writeEntsToFDO(table))

        Dim added As NetTopologySuite.Features.Feature = ReadShp(shp)(1)
        Assert.Equal({"7", "neu7", ""}, {"ID", "NAME", "VALUE"}.Select(Function(n) Convert.ToString(added.Attributes(n))))
    End Sub

    <Fact>
    Public Sub UnknownLayer_NoStructure_AndWritingLeavesTheFileAsItWas()
        Dim shp As String = Attach("POINT (1 1)")
        ' An unknown layer name gives Nothing instead of a table.
        Assert.Null(Structure_("NOPE"))
        Dim table As DataTable = Structure_("EXPORT")
        AddRow(table, New DBPoint(New Point3d(5, 6, 0)), 7)
        ' The rows come from the EXPORT structure, but the table name picks the target layer, so
        ' nothing may be written to EXPORT.
        table.TableName = "NOPE"
        Dim before As Byte() = File.ReadAllBytes(shp)

        TORTERIOFdoConn.writeEntsToFDO(table)

        Assert.Equal(before, File.ReadAllBytes(shp))
        Assert.Single(ReadShp(shp))
    End Sub
End Class
