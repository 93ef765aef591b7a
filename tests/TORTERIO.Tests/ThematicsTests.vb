''' <summary>
''' Checks that setShapeThematics turns a collection of display rules into the layer style the host
''' prints. Filter placeholders like &lt;&lt;name&gt;&gt; arrive as upper-case field names, and line
''' style, thickness and colour land on the stroke of the layer's geometry type. With
''' AssignEmptyDispRep set, a rule with an empty filter is written after the filtered ones. An
''' unknown layer is reported without changing the map, and a Nothing rule collection returns False.
''' Each test opens its own host with a one-feature shapefile layer and reads the rules back from
''' the host print.
''' </summary>
Public Class ThematicsTests

    ''' <summary>
    ''' The same colour is used for area fill and line, so the stroke colour checks can use one
    ''' value.
    ''' </summary>
    Private Shared Function DispRep(filter As String, colour As Integer) As TORTERIOFdoConn.TORTERIOFdoDispRep
        Return New TORTERIOFdoConn.TORTERIOFdoDispRep With {.FilterStr = filter, .AreaForeGroundColor = colour, .LineColor = colour, .LineType = "Continuous", .LineWeight = 0.5}
    End Function

    Private Shared Function Rules(ParamArray items As TORTERIOFdoConn.TORTERIOFdoDispRep()) As Collection
        Dim coll As New Collection
        For Each item As TORTERIOFdoConn.TORTERIOFdoDispRep In items
            coll.Add(item)
        Next
        Return coll
    End Function

    ''' <summary>The host's print of the layer's rules, one line each.</summary>
    Private Shared Function RuleLines() As String()
        ' Only rule lines contain ` filter "`, which separates them from the feature and layer
        ' lines of the print.
        Return Screen().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim).Where(Function(l) l.Contains(" filter """)).ToArray
    End Function

    <Theory>
    <InlineData("POLYGON((0 0,4 0,4 4,0 0))", "AreaRule", "Stroke")>
    <InlineData("LINESTRING(0 0,4 4)", "LineRule", "LineSymbolization2D")>
    <InlineData("POINT(1 1)", "PointRule", "Edge")>
    Public Sub SetShapeThematics_WritesFilteredRulesThenDefaultRule(wkt As String, ruleName As String, stroke As String)
        Host.Open({"--layer", "THEMA=" & WriteShp(Path.Combine(NewFolder(), "thema.shp"), {wkt, 1, "A", 1.0})})
        Dim oldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under German culture 0.5 would format as "0,5" by default, so the Thickness=0.5 check
        ' shows the output does not depend on culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' AssignEmptyDispRep is shared state, and Finally restores it so later tests see the
        ' default False.
        TORTERIOFdoConn.AssignEmptyDispRep = True
        Try
            ' The empty-filter rule comes second in the input but is expected last in the output.
            Assert.True(TORTERIOFdoConn.setShapeThematics("thema", Rules(DispRep("<<name>> = 'A'", &HFF0000), DispRep("", &HFF), DispRep("<<id>> > 2", &HFF00))))
        Finally
            TORTERIOFdoConn.AssignEmptyDispRep = False
            Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        End Try
        Dim lines As String() = RuleLines()
        Assert.Equal(3, lines.Length)
        ' The placeholder <<name>> has become the field name NAME in the written filter.
        Assert.StartsWith(ruleName & " filter ""NAME = 'A'""", lines(0))
        Assert.Contains(stroke & ".LineStyle=Solid " & stroke & ".Thickness=0.5 " & stroke & ".Color=FF0000", lines(0))
        Assert.StartsWith(ruleName & " filter ""ID > 2""", lines(1))
        ' &HFF00 prints without leading zeros as FF00, just as &HFF0000 prints FF0000.
        Assert.Contains(stroke & ".Color=FF00", lines(1))
        Assert.StartsWith(ruleName & " filter """" ", lines(2))
    End Sub

    <Fact>
    Public Sub SetShapeThematics_SinglePointRule_IsWritten()
        Host.Open({"--layer", "PT=" & WriteShp(Path.Combine(NewFolder(), "pt.shp"), {"POINT(1 1)", 1, "A", 1.0})})
        ' With AssignEmptyDispRep left False and one filtered rule, exactly one rule line is
        ' expected.
        Assert.True(TORTERIOFdoConn.setShapeThematics("PT", Rules(DispRep("<<name>> = 'A'", &HFF0000))))
        Dim lines As String() = RuleLines()
        Assert.Single(lines)
        Assert.StartsWith("PointRule filter ""NAME = 'A'""", lines(0))
    End Sub

    <Fact>
    Public Sub SetShapeThematics_UnknownLayer_IsReported()
        Host.Open({"--layer", "AREA=" & WriteShp(Path.Combine(NewFolder(), "area.shp"), {"POLYGON((0 0,4 0,4 4,0 0))", 1, "A", 1.0})})
        Dim before As String = Screen()
        Dim ok As Boolean
        Dim out As String = Run("", Sub() ok = TORTERIOFdoConn.setShapeThematics("NOSUCH", Rules(DispRep("<<name>> = 'A'", &HFF0000))))
        ' An unknown layer still returns True; it is only reported in the printed output.
        Assert.True(ok)
        Assert.Contains("Shape 'NOSUCH' (Shape-Layer nicht gefunden)", out)
        ' Comparing the whole print before and after shows that nothing in the map changed.
        Assert.Equal(before, Screen())
    End Sub

    <Fact>
    Public Sub SetShapeThematics_Failure_ReturnsFalse()
        Host.Open({"--layer", "AREA=" & WriteShp(Path.Combine(NewFolder(), "area.shp"), {"POLYGON((0 0,4 0,4 4,0 0))", 1, "A", 1.0})})
        ' A Nothing rule collection makes setShapeThematics return False.
        Assert.False(TORTERIOFdoConn.setShapeThematics("AREA", Nothing))
    End Sub
End Class
