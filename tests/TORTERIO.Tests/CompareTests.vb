Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>The compare options dialog, the vector and the raster comparison. The dialog is answered by
''' a timer on the test's (the UI) thread that works the controls of the open form.</summary>
Public Class CompareTests

    ''' <summary>Runs body with input on the console; each timer tick does the next step on the top open form (the
    ''' dialog, or a message box over it). Forms still open after the last step are closed.</summary>
    Private Shared Function Drive(input As String, body As Action, ParamArray steps As Action(Of Form)()) As String
        ' Counts only ticks that found an open form, so steps wait for the dialog to appear; step
        ' number `done` runs the step at index `done - 1`.
        Dim done As Integer = 0
        ' A Windows Forms timer ticks on the thread that created it. It therefore fires only while
        ' that thread pumps messages, which here happens inside the modal dialog that `body`
        ' opens. Each tick comes about every 50 ms.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' The last entry of `OpenForms` is the form opened most
                                   ' recently, so a message box shown over the dialog receives the
                                   ' next step instead of the dialog.
                                   Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault
                                   If top Is Nothing Then Return
                                   ' `done` keeps growing after the last step, so every later tick
                                   ' closes the top form until none is left. A test that leaves a
                                   ' form open therefore still ends.
                                   done += 1
                                   ' BeginInvoke lets the tick end first: a modal box opened by a step gets later ticks.
                                   If done <= steps.Length Then top.BeginInvoke(steps(done - 1), top) Else top.Close()
                               End Sub
        timer.Start()
        Try
            Return Run(input, body)
        Finally
            ' Disposing in `Finally` stops the ticks even when `Run` throws, so no later test's
            ' forms are driven by this timer.
            timer.Dispose()
        End Try
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        ' Searching with `True` also finds controls nested inside tab pages. A missing name fails
        ' at `(0)`, and a control of another type fails at `DirectCast`, so a renamed control
        ' stops the test at that step.
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Check(f As Form, list As String, ParamArray names As String())
        Dim lst As CheckedListBox = Ctl(Of CheckedListBox)(f, list)
        For Each n As String In names
            ' An item that is not in the list gives index -1, and `SetItemChecked` then throws.
            ' Checking a shape can change the ID field list, as the first options test shows.
            lst.SetItemChecked(lst.Items.IndexOf(n), True)
        Next
    End Sub

    Private Shared Function Items(f As Form, list As String) As String()
        Return Ctl(Of CheckedListBox)(f, list).Items.Cast(Of String).ToArray
    End Function

    Private Shared Sub Click(f As Form, button As String)
        Ctl(Of Button)(f, button).PerformClick()
    End Sub

    ''' <summary>The dialog answered: shapes and ID fields checked, text boxes typed (name, text, ...), tab chosen, OK.</summary>
    Private Shared Function Answer(shapes As String(), fields As String(), tab As Integer, ParamArray texts As String()) As Action(Of Form)
        ' Shapes are checked before fields because the ID field list depends on which shapes are
        ' checked. The tab index becomes the returned comparison type: 0 is used for the vector
        ' tests and 1 for the raster tests.
        Return Sub(f)
                   Check(f, "LST_FilesToHandle", shapes)
                   Check(f, "LST_IDFieldNames", fields)
                   ' `texts` holds pairs of control name and value, so its length must be even.
                   For i As Integer = 0 To texts.Length - 1 Step 2
                       Ctl(Of TextBox)(f, texts(i)).Text = texts(i + 1)
                   Next
                   Ctl(Of TabControl)(f, "TAB_CompareOptions").SelectedIndex = tab
                   Click(f, "CMD_OK")
               End Sub
    End Function

    ''' <summary>The drawing's entities on layers starting with layer, as "Type layer Name points", without handles.</summary>
    Private Shared Function Marks(Optional layer As String = "") As String()
        ' Keeps indented entity lines on layers whose name starts with `layer` and drops map
        ' features. Splitting once at the first space removes the handle, for example `  1A
        ' DBPoint layer X (1,5,0)` becomes `DBPoint layer X (1,5,0)`. With the default empty
        ' prefix, every ` layer ` line is kept.
        Return Screen().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(l) l.StartsWith("  ") AndAlso l.Contains(" layer " & layer) AndAlso Not l.Contains(" MapFeature ")).
            Select(Function(l) l.Trim.Split({" "c}, 2)(1)).ToArray
    End Function

    Private Shared Function OpenTwo(rows1 As Object()(), rows2 As Object()()) As String
        Dim dir As String = NewFolder()
        ' Attaches the two files as map layers S1 and S2. The folder is returned so a test can
        ' damage the files later.
        Host.Open({"--layer", "S1=" & WriteShp(Path.Combine(dir, "s1.shp"), rows1), "--layer", "S2=" & WriteShp(Path.Combine(dir, "s2.shp"), rows2)})
        Return dir
    End Function

    Private Const Square As String = "POLYGON((0 0,10 0,10 10,0 10,0 0))"

    ' ---- getShapeCompareOptions ----

    <Fact>
    Public Sub Options_TwoShapesOK_ReturnsTypedAndPickedValues()
        Dim dir As String = NewFolder()
        Dim shpB As String = Path.Combine(dir, "b.shp")
        ' B gets the fields ID, NAME and AREA while A has ID, NAME and VALUE. The field list for
        ' both checked shapes can then be seen to be their common fields, ID and NAME.
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures({New NetTopologySuite.Features.Feature(New NetTopologySuite.IO.WKTReader().Read(Square),
            New NetTopologySuite.Features.AttributesTable From {{"ID", 1}, {"NAME", "a"}, {"AREA", 2.5}})}, shpB)
        Host.Open({"--layer", "A=" & WriteShp(Path.Combine(dir, "a.shp"), {Square, 1, "a", 1.0}), "--layer", "B=" & shpB})
        Dim shapes As String() = {}, fieldsA As String() = {}, fieldsAB As String() = {}, boxType As String = "", openAfterBox As Boolean
        Dim s1 As String = "", s2 As String = "", ids As String = "", tol, tolExt As Double, lines As Boolean, cmpType As Integer, ext As Extents3d, dist As Vector3d
        Dim ok As Boolean
        ' The two input lines answer the point prompts raised by the extents button in the third
        ' step. The asserts expect them back as MinPoint (5,8) and MaxPoint (10,20).
        Dim out As String = Drive("10,20" & vbLf & "5,8" & vbLf,
            Sub() ok = TORTERIOFdoConn.getShapeCompareOptions(s1, s2, ids, tol, tolExt, lines, cmpType, ext, dist),
            Sub(f)
                shapes = Items(f, "LST_FilesToHandle")
                ' Checking only A and pressing OK makes the dialog show a message box, which the
                ' second step dismisses.
                Check(f, "LST_FilesToHandle", "A")
                fieldsA = Items(f, "LST_IDFieldNames")
                Click(f, "CMD_OK")
            End Sub,
            Sub(box)
                boxType = box.GetType.Name
                ' Presses the box's first button, which closes the box and returns to the dialog.
                box.Controls.OfType(Of Button).First.PerformClick()
            End Sub,
            Sub(f)
                ' Shows that the dialog stays open after the box and can still be answered.
                openAfterBox = f.Visible
                Check(f, "LST_FilesToHandle", "B")
                fieldsAB = Items(f, "LST_IDFieldNames")
                Check(f, "LST_IDFieldNames", "ID", "NAME")
                ' The tolerance is typed with a decimal comma and comes back as 0.5.
                Ctl(Of TextBox)(f, "TXT_GeomTolerance").Text = "0,5"
                Ctl(Of TabControl)(f, "TAB_CompareOptions").SelectedIndex = 1
                ' This button prompts on the console for the window corners and consumes the two
                ' input lines.
                Click(f, "TXT_CompareRaster_ExtentsShow")
                Click(f, "CMD_OK")
            End Sub)

        Assert.Equal({"A", "B"}, shapes)
        ' FeatId is filtered out so the assert holds whether or not the list offers it.
        Assert.Equal({"ID", "NAME", "VALUE"}, fieldsA.Where(Function(n) n <> "FeatId"))
        Assert.Equal({"ID", "NAME"}, fieldsAB.Where(Function(n) n <> "FeatId"))
        Assert.Equal("MessageBoxForm", boxType)
        Assert.True(openAfterBox)
        Assert.Contains("Fenster zeigen Punkt (links-unten)", out)
        Assert.True(ok)
        Assert.Equal({"A", "B", "ID;NAME"}, {s1, s2, ids})
        Assert.Equal(0.5, tol)
        Assert.Equal(1, cmpType)
        Assert.Equal(New Point3d(5, 8, 0), ext.MinPoint)
        Assert.Equal(New Point3d(10, 20, 0), ext.MaxPoint)
    End Sub

    <Fact>
    Public Sub Options_CheckAllUncheckAllThenCancel_ReturnsFalseAndKeepsArguments()
        OpenTwo({New Object() {Square, 1, "a", 1.0}}, {New Object() {Square, 1, "a", 1.0}})
        ' These start non-empty, and `ok` below starts as True, so the asserts prove that the step
        ' overwrote them.
        Dim fieldsAll As String() = {}, fieldsNone As String() = {"-"}
        Dim s1 As String = "keep", s2 As String = "", ids As String = "", tol As Double = 7, tolExt As Double, lines As Boolean, cmpType As Integer, ext As Extents3d, dist As Vector3d
        Dim ok As Boolean = True
        Drive("", Sub() ok = TORTERIOFdoConn.getShapeCompareOptions(s1, s2, ids, tol, tolExt, lines, cmpType, ext, dist),
            Sub(f)
                Click(f, "CMD_CheckAll")
                fieldsAll = Items(f, "LST_IDFieldNames")
                Click(f, "CMD_UncheckAll")
                fieldsNone = Items(f, "LST_IDFieldNames")
                Click(f, "CMD_Cancel")
            End Sub)
        Assert.Contains("NAME", fieldsAll)
        Assert.DoesNotContain("Geometry", fieldsAll)
        Assert.Empty(fieldsNone)
        Assert.False(ok)
        ' Cancel returns False and leaves the ByRef arguments as they were passed in.
        Assert.Equal({"keep", "7"}, {s1, tol.ToString})
    End Sub

    <Fact>
    Public Sub Options_NumberBoxes_TakeDigitsBackspaceAndOneComma()
        OpenTwo({New Object() {Square, 1, "a", 1.0}}, {New Object() {Square, 1, "a", 1.0}})
        Dim taken As String = ""
        ' `OnKeyPress` is protected, so reflection is used to raise the box's KeyPress handlers as
        ' if a key were typed.
        Dim onKeyPress As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Drive("", Sub() TORTERIOFdoConn.getShapeCompareOptions("", "", "", 0, 0, False, 0, Nothing, Nothing),
            Sub(f)
                Dim box As TextBox = Ctl(Of TextBox)(f, "TXT_CompareRaster_DistX")
                ' Each case is "text in box|key pressed". A key the handler does not mark as
                ' handled counts as accepted. The expected result is: 7 taken, a first comma
                ' taken, a second comma refused, a letter and a minus refused, and backspace
                ' taken.
                For Each key As String In {"12|7", "12|,", "1,2|,", "12|a", "12|-", "12|" & vbBack}
                    box.Text = key.Split("|"c)(0)
                    Dim e As New KeyPressEventArgs(key.Split("|"c)(1)(0))
                    onKeyPress.Invoke(box, {e})
                    If Not e.Handled Then taken &= e.KeyChar
                Next
                Click(f, "CMD_Cancel")
            End Sub)
        Assert.Equal("7," & vbBack, taken)
    End Sub

    ' ---- getShapeCompareDiff, vector ----

    <Fact>
    Public Sub Vector_MarksUnmatchedOtherNameAndMovedVertex_NotEqualOnes()
        ' S1 feature 1 has no twin, and feature 3 matches its twin but differs in NAME. Feature
        ' 2's vertex (10,10) moves to (11,11) in S2, and feature 4 is identical. That gives four
        ' marks: one unmatched, one attribute, two vertex.
        OpenTwo({New Object() {"POLYGON((100 100,110 100,110 110,100 110,100 100))", 1, "only", 0.0},
                 New Object() {Square, 2, "moved", 0.0},
                 New Object() {"POLYGON((20 0,30 0,30 10,20 10,20 0))", 3, "n1", 0.0},
                 New Object() {"POLYGON((40 0,50 0,50 10,40 10,40 0))", 4, "eq", 0.0}},
                {New Object() {"POLYGON((40 0,50 0,50 10,40 10,40 0))", 4, "eq", 0.0},
                 New Object() {"POLYGON((20 0,30 0,30 10,20 10,20 0))", 3, "n2", 0.0},
                 New Object() {"POLYGON((0 0,10 0,11 11,0 10,0 0))", 2, "moved", 0.0}})
        Dim ok As Boolean
        Dim out As String = Drive("", Sub() ok = TORTERIOFdoConn.getShapeCompareDiff(),
                                  Answer({"S1", "S2"}, {"ID", "NAME"}, 0, "TXT_GeomTolerance", "0,5", "TXT_GeomToleranceExtents", "2"))
        Assert.True(ok)
        Assert.Contains("(100,100,0)", Assert.Single(Marks("FdoCompareErr_GeomErr_S1")))
        Assert.Contains("(20,0,0)", Assert.Single(Marks("FdoCompareErr_AttribErr")))
        Dim vertexLines As String() = Marks("FdoCompareErr_VertexErr_")
        Assert.Equal(2, vertexLines.Length)
        Assert.Contains("Line layer FdoCompareErr_VertexErr_S1_GrTol (10,10,0)", vertexLines(0))
        ' S2's mark runs from its moved vertex to the position the vertex has in S1.
        Assert.Equal("Line layer FdoCompareErr_VertexErr_S2_GrTol (11,11,0) (10,10,0)", vertexLines(1))
        ' The identical feature 4 gets no mark, so the four marks above are all there is.
        Assert.Equal(4, Marks().Length)
        Assert.Contains("Geoms in 'S1' not found in 'S2': 1", out)
    End Sub

    <Theory>
    <InlineData("POINT(0 0)", "POINT(100 100)", "DBPoint layer FdoCompareErr_GeomErr_S1 (100,100,0)")>
    <InlineData("LINESTRING(0 0,10 0)", "LINESTRING(100 100,110 100)", "Polyline layer FdoCompareErr_GeomErr_S1 (100,100,0) (110,100,0)")>
    Public Sub Vector_PointsAndLines_UnmatchedDrawnAsTheirType(common As String, onlyFirst As String, expected As String)
        ' Only the second feature of S1 lacks a twin, so exactly one mark appears, drawn as the
        ' entity type that suits its geometry.
        OpenTwo({New Object() {common, 1, "a", 0.0}, New Object() {onlyFirst, 2, "b", 0.0}}, {New Object() {common, 1, "a", 0.0}})
        Drive("", Sub() TORTERIOFdoConn.getShapeCompareDiff(), Answer({"S1", "S2"}, {"ID"}, 0, "TXT_GeomTolerance", "0,5", "TXT_GeomToleranceExtents", "1"))
        Assert.Equal({expected}, Marks())
    End Sub

    ''' <summary>The pairing score adds the distance of the extents' centres: the first feature of S1 is nearer by
    ''' corners alone to the twin of the second (0.6 against 0.65) but nearer by all three to the other (0.675 against
    ''' 0.9), so each twin is paired and no attributes differ.</summary>
    <Fact>
    Public Sub Vector_PairingCountsCentreDistance()
        Const Shifted As String = "POLYGON((0.3 0,10.3 0,10.3 10,0.3 10,0.3 0))"
        ' The `0.35`–`9.7` polygon differs from the square, so vertex marks may appear. None may
        ' involve `Shifted`, which shows it was paired with its exact twin.
        OpenTwo({New Object() {Square, 1, "a", 0.0}, New Object() {Shifted, 2, "b", 0.0}},
                {New Object() {Shifted, 2, "b", 0.0}, New Object() {"POLYGON((0.35 0,9.7 0,9.7 10,0.35 10,0.35 0))", 1, "a", 0.0}})
        Drive("", Sub() TORTERIOFdoConn.getShapeCompareDiff(), Answer({"S1", "S2"}, {"ID"}, 0, "TXT_GeomTolerance", "0,1", "TXT_GeomToleranceExtents", "1"))
        Assert.Empty(Marks("FdoCompareErr_AttribErr"))
        Assert.DoesNotContain(Marks("FdoCompareErr_VertexErr_"), Function(l) l.Contains("(10.3,"))
    End Sub

    ' ---- getShapeCompareDiff, raster ----

    <Fact>
    Public Sub Raster_MarksSamplesCoveredOnceOrWithOtherId_AndRemovesMPolygons()
        ' S1 covers x 0–10 with ID 1. S2 covers x 4–8 with ID 1 and x 8–12 with ID 2. MinX 15 and
        ' MaxX 1 are given reversed, and the asserts expect samples at x = 1, 3, …, 15 on y = 5.
        OpenTwo({New Object() {Square, 1, "a", 0.0}},
                {New Object() {"POLYGON((4 0,8 0,8 10,4 10,4 0))", 1, "a", 0.0}, New Object() {"POLYGON((8 0,12 0,12 10,8 10,8 0))", 2, "a", 0.0}})
        Dim ok As Boolean
        Drive("", Sub() ok = TORTERIOFdoConn.getShapeCompareDiff(),
              Answer({"S1", "S2"}, {"ID"}, 1, "TXT_CompareRaster_ExtentsMinX", "15", "TXT_CompareRaster_ExtentsMaxX", "1",
                     "TXT_CompareRaster_ExtentsMinY", "5", "TXT_CompareRaster_ExtentsMaxY", "5", "TXT_CompareRaster_DistX", "2", "TXT_CompareRaster_DistY", "1"))
        Assert.True(ok)
        ' Samples at x 1 and 3 lie only in S1 and x 11 only in S2, so each is marked on the layer
        ' named after the shape that lacks it. x 9 has ID 1 against ID 2, so it is marked as
        ' different data. x 5 and 7 agree, and x 13 and 15 are covered by neither, so none of
        ' these is marked. No MPolygon line remains.
        Assert.Equal({"DBPoint layer OOCFdoCompare_NoGeom_TORTERIOShpDiff_S2 (1,5,0)", "DBPoint layer OOCFdoCompare_NoGeom_TORTERIOShpDiff_S2 (3,5,0)",
                      "DBPoint layer OOCFdoCompare_DiffData_ (9,5,0)", "DBPoint layer OOCFdoCompare_NoGeom_TORTERIOShpDiff_S1 (11,5,0)"}, Marks())
    End Sub

    <Fact>
    Public Sub Raster_OneShapeUnreadable_ReportedAndFalse_MPolygonsRemoved()
        Dim dir As String = OpenTwo({New Object() {Square, 1, "a", 0.0}}, {New Object() {Square, 1, "a", 0.0}})
        Dim ok As Boolean = True
        Dim out As String = Drive("", Sub() ok = TORTERIOFdoConn.getShapeCompareDiff(),
            Sub(f)
                Check(f, "LST_FilesToHandle", "S1", "S2")
                ' The attribute file is deleted after the shapes are checked in the open dialog,
                ' so the failure happens when the comparison reads the shapes.
                File.Delete(Path.Combine(dir, "s2.dbf"))
                ' Shapes are already checked, so `Answer` gets empty lists and only fills the
                ' raster boxes and presses OK.
                Answer({}, {}, 1, "TXT_CompareRaster_ExtentsMinX", "0", "TXT_CompareRaster_ExtentsMaxX", "10",
                       "TXT_CompareRaster_ExtentsMinY", "5", "TXT_CompareRaster_ExtentsMaxY", "5", "TXT_CompareRaster_DistX", "5", "TXT_CompareRaster_DistY", "1")(f)
            End Sub)
        Assert.False(ok)
        Assert.Contains("Fehler beim Einlesen der Shapeinformationen", out)
        ' A failed read leaves no marks and no temporary MPolygons behind.
        Assert.Empty(Marks())
    End Sub

    ''' <summary>A sample in a hole is not covered; one on the outline (here the right edge, where the crossing count
    ''' says outside) is covered within the tolerance.</summary>
    <Fact>
    Public Sub Raster_SampleInHoleIsUncovered_OnOutlineIsCovered()
        ' Samples fall at x = 0, 5 and 10 on y = 5. Only x 5, inside S1's hole, lacks S1 coverage,
        ' while S2's larger square covers all three.
        OpenTwo({New Object() {"POLYGON((0 0,10 0,10 10,0 10,0 0),(4 4,6 4,6 6,4 6,4 4))", 1, "a", 0.0}}, {New Object() {"POLYGON((0 0,12 0,12 10,0 10,0 0))", 1, "a", 0.0}})
        Drive("", Sub() TORTERIOFdoConn.getShapeCompareDiff(),
              Answer({"S1", "S2"}, {"ID"}, 1, "TXT_CompareRaster_ExtentsMinX", "0", "TXT_CompareRaster_ExtentsMaxX", "10",
                     "TXT_CompareRaster_ExtentsMinY", "5", "TXT_CompareRaster_ExtentsMaxY", "5", "TXT_CompareRaster_DistX", "5", "TXT_CompareRaster_DistY", "1"))
        Assert.Equal({"DBPoint layer OOCFdoCompare_NoGeom_TORTERIOShpDiff_S1 (5,5,0)"}, Marks())
    End Sub

End Class
