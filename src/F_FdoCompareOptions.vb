' Dialog that collects options for comparing two loaded shape files: which files to compare, which
' shared attribute fields identify records, geometry tolerances, a raster window with step
' distances, and a comparison type taken from the selected tab. Checking or unchecking a file
' rebuilds the list of candidate ID fields from the attribute names that all checked files have in
' common. OK hides the form only when exactly two files are checked, so the caller reads the
' result properties on the hidden instance afterwards. Numeric text boxes accept a comma as the
' decimal mark, and the getters convert it to a dot before parsing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class F_FdoCompareOptions

    ''' <summary>
    ''' Set only by the OK and Cancel handlers or the property setter; the caller checks it after
    ''' the form is hidden to tell a confirmed dialog from a cancelled one.
    ''' </summary>
    Private pButtonPressedOK As Boolean = False
    ''' <summary>
    ''' Mirrors the selected tab index, so the active tab page is the comparison type returned to
    ''' the caller.
    ''' </summary>
    Private pCompareType As Integer = 0

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim avCol As Collection
        avCol = ObleTia.AcadVersionSpecific.getLoadedShapes
        For i As Integer = 1 To avCol.Count
            LST_FilesToHandle.Items.Add(avCol.Item(i))
        Next

        ' Restores the tab that matches the stored comparison type, which starts at 0.
        TAB_CompareOptions.SelectedIndex = pCompareType

    End Sub

    Public Property ButtonPressed_OK() As Boolean
        Get
            Return pButtonPressedOK
        End Get
        Set(ByVal value As Boolean)
            pButtonPressedOK = value
        End Set
    End Property

    Public ReadOnly Property Files() As Collection
        Get
            Dim ret As New Collection
            Dim fil As String
            For Each fil In LST_FilesToHandle.CheckedItems
                ret.Add(fil)
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property FieldNames() As Collection
        Get
            Dim ret As New Collection
            Dim fil As String
            For Each fil In LST_IDFieldNames.CheckedItems
                ret.Add(fil)
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property Tolerance() As Double
        Get
            ' Val parses with a dot as decimal separator, stops at the first invalid character and
            ' yields 0 for empty text, so "1,5" becomes "1.5" and returns 1.5.
            Return Val(TXT_GeomTolerance.Text.Replace(",", "."))
        End Get
    End Property

    Public ReadOnly Property ToleranceExtents() As Double
        Get
            Return Val(TXT_GeomToleranceExtents.Text.Replace(",", "."))
        End Get
    End Property

    Public ReadOnly Property DrawLines() As Boolean
        Get
            Return CHK_DrawLines.Checked
        End Get
    End Property

    Public ReadOnly Property CompareType() As Integer
        Get
            Return pCompareType
        End Get
    End Property

    Public ReadOnly Property RasterExtents() As Extents3d
        Get
            Dim Xfrom As Double = Val(TXT_CompareRaster_ExtentsMinX.Text.Replace(",", "."))
            Dim Yfrom As Double = Val(TXT_CompareRaster_ExtentsMinY.Text.Replace(",", "."))
            Dim Xto As Double = Val(TXT_CompareRaster_ExtentsMaxX.Text.Replace(",", "."))
            Dim Yto As Double = Val(TXT_CompareRaster_ExtentsMaxY.Text.Replace(",", "."))
            ' Swaps the corners so the extents are always ordered min to max whatever order the
            ' points were typed or picked in; for example MinX 10 and MaxX 5 give an X range of 5
            ' to 10.
            If Xfrom > Xto Then
                Dim buff As Double = Xfrom
                Xfrom = Xto
                Xto = buff
            End If
            If Yfrom > Yto Then
                Dim buff As Double = Yfrom
                Yfrom = Yto
                Yto = buff
            End If
            ' The raster window is flat, so both corners get Z = 0.
            Dim ret As New Extents3d(New Point3d(Xfrom, Yfrom, 0), New Point3d(Xto, Yto, 0))
            Return ret
        End Get
    End Property

    Public ReadOnly Property RasterDist() As Vector3d
        Get
            Dim Xfrom As Double = Val(TXT_CompareRaster_DistX.Text.Replace(",", "."))
            Dim Yfrom As Double = Val(TXT_CompareRaster_DistY.Text.Replace(",", "."))
            ' Step distances of the raster in X and Y; Z stays 0.
            Dim ret As New Vector3d(Xfrom, Yfrom, 0)
            Return ret
        End Get
    End Property

    Private Sub CMD_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_Cancel.Click
        pButtonPressedOK = False
    End Sub

    Private Sub CMD_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_OK.Click
        ' The comparison needs exactly two files; any other count keeps the dialog open and shows
        ' the count in a message.
        If LST_FilesToHandle.CheckedItems.Count = 2 Then
            pButtonPressedOK = True
            Me.Hide()
        Else
            MsgBox("Es sind " & LST_FilesToHandle.CheckedItems.Count.ToString & " ausgewählt, es können aber nur 2 Shapedateien verglichen werden")
        End If
    End Sub

    Private Sub LST_FilesToHandle_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles LST_FilesToHandle.ItemCheck
        ' ItemCheck fires before the new state is applied, so CheckedIndices still holds the old
        ' state; the clicked item is therefore judged by e.NewValue and all others by
        ' CheckedIndices.
        LST_IDFieldNames.Items.Clear()
        Dim ListOfHeaderinfo(-1) As Collection
        Dim ListOfHeaderinfoCount As Integer = 0
        For i As Integer = 0 To LST_FilesToHandle.Items.Count - 1
            If e.Index = i Then
                If e.NewValue = CheckState.Checked Then
                    ReDim Preserve ListOfHeaderinfo(ListOfHeaderinfoCount)
                    ' Collects the attribute field names of every file that will be checked once
                    ' this change completes.
                    ListOfHeaderinfo(ListOfHeaderinfoCount) = ObleTia.AcadVersionSpecific.getShpDataFieldNames(LST_FilesToHandle.Items.Item(i).ToString)
                    ListOfHeaderinfoCount += 1
                End If
            Else
                If LST_FilesToHandle.CheckedIndices.Contains(i) Then
                    ReDim Preserve ListOfHeaderinfo(ListOfHeaderinfoCount)
                    ListOfHeaderinfo(ListOfHeaderinfoCount) = ObleTia.AcadVersionSpecific.getShpDataFieldNames(LST_FilesToHandle.Items.Item(i).ToString)
                    ListOfHeaderinfoCount += 1
                End If
            End If
        Next
        ' With no checked file the array bound is -1 and the field list stays empty.
        If Not ListOfHeaderinfo.GetUpperBound(0) < 0 Then
            ' Keeps each field of the first checked file that is found by Contains in every other
            ' checked file's collection; for files with fields {ID, Name, Geometry} and {ID,
            ' Geometry} only ID is listed, and with a single file all its fields are listed.
            For i As Integer = 1 To ListOfHeaderinfo(0).Count
                Dim tmpField As String = ListOfHeaderinfo(0).Item(i)
                Dim tmpGuiltyYepp As Boolean = True
                For x As Integer = 1 To ListOfHeaderinfo.GetUpperBound(0)
                    If Not ListOfHeaderinfo(x).Contains(tmpField) Then
                        tmpGuiltyYepp = False
                    End If
                Next
                If tmpGuiltyYepp Then
                    ' The geometry column is never offered as an ID field.
                    If Not tmpField = "Geometry" Then LST_IDFieldNames.Items.Add(tmpField)
                End If
            Next
        End If
    End Sub

    Private Sub CMD_CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_CheckAll.Click
        ' SetItemChecked raises ItemCheck, so checking all files rebuilds the ID field list as
        ' items are changed.
        CheckAll(LST_FilesToHandle, True)
    End Sub

    Private Sub CMD_UncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_UncheckAll.Click
        CheckAll(LST_FilesToHandle, False)
    End Sub

    Private Sub CMD_CheckAll2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_CheckAll2.Click
        CheckAll(LST_IDFieldNames, True)
    End Sub

    Private Sub CMD_UncheckAll2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_UncheckAll2.Click
        CheckAll(LST_IDFieldNames, False)
    End Sub

    Private Sub CheckAll(ByRef LstControl As CheckedListBox, ByVal Check As Boolean)
        If LstControl.Items.Count > 0 Then
            For i As Integer = 0 To LstControl.Items.Count - 1
                LstControl.SetItemChecked(i, Check)
            Next
        End If
    End Sub

    Private Sub CheckDouble_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_GeomTolerance.KeyPress, TXT_GeomToleranceExtents.KeyPress, TXT_CompareRaster_DistY.KeyPress, TXT_CompareRaster_DistX.KeyPress, TXT_CompareRaster_ExtentsMinY.KeyPress, TXT_CompareRaster_ExtentsMinX.KeyPress, TXT_CompareRaster_ExtentsMaxY.KeyPress, TXT_CompareRaster_ExtentsMaxX.KeyPress
        ' Only digits, the comma and backspace get through; any other key, including a minus sign
        ' or a dot, is swallowed.
        If Not ("0123456789," & vbBack).IndexOf(e.KeyChar) < 0 Then
            If e.KeyChar = "," Then
                ' A second comma is rejected so the text holds at most one decimal mark.
                If Not CType(sender, TextBox).Text.IndexOf(",") < 0 Then
                    e.Handled = True
                End If
            End If
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TAB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TAB_CompareOptions.SelectedIndexChanged
        pCompareType = TAB_CompareOptions.SelectedIndex
    End Sub

    Private Sub TXT_CompareRaster_ExtentsShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_CompareRaster_ExtentsShow.Click
        Dim curEditor As Autodesk.AutoCAD.EditorInput.Editor = TORTERIOAcadConn.TORTERIOAcConn.AcadDocEditor_Current
        Dim tmpWind As New Autodesk.AutoCAD.Geometry.Point3dCollection
        ' Lets the user pick two corner points in the current drawing; the text boxes are filled
        ' only when the pick succeeds.
        If TORTERIOAcadConn.TORTERIOAcTools.getWindow(curEditor, "Fenster zeigen Punkt (links-unten): ", "Fenster zeigen Punkt (rechts-oben)", tmpWind) Then
            ' Format follows the current culture, so the decimal mark may be a comma, which the
            ' getters turn into a dot before parsing.
            TXT_CompareRaster_ExtentsMinX.Text = Format(tmpWind(0).X, "0.00")
            TXT_CompareRaster_ExtentsMinY.Text = Format(tmpWind(0).Y, "0.00")
            TXT_CompareRaster_ExtentsMaxX.Text = Format(tmpWind(1).X, "0.00")
            TXT_CompareRaster_ExtentsMaxY.Text = Format(tmpWind(1).Y, "0.00")
        End If
    End Sub

End Class
