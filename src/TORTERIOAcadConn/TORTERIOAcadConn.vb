Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace TORTERIOAcadConn
    ''' <summary>
    ''' Verbindung zur laufenden AutoCAD-Sitzung: aktuelles Dokument, Editor und Befehlszeile.
    ''' </summary>
    Public Class TORTERIOAcConn
        Private Shared pConnected As Boolean = False

        ''' <summary>
        ''' Verbindet mit der AutoCAD-Sitzung; False, wenn kein Dokument geöffnet ist.
        ''' </summary>
        Public Shared Function AcConnect() As Boolean
            Try
                pConnected = Not Application.DocumentManager.MdiActiveDocument Is Nothing
            Catch ex As Exception
                pConnected = False
            End Try
            Return pConnected
        End Function

        Public Shared Sub AcDisConnect()
            pConnected = False
        End Sub

        Public Shared ReadOnly Property AcadDocument_Current As Document
            Get
                Return Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        Public Shared ReadOnly Property AcadDocEditor_Current As Editor
            Get
                Return AcadDocument_Current.Editor
            End Get
        End Property

        ''' <summary>
        ''' Version der AutoCAD-Anwendung als Zahl, z.B. 19.1.
        ''' </summary>
        Public Shared ReadOnly Property AcadApp_VersionDouble As Double
            Get
                Return Val(Application.Version.Major & "." & Application.Version.Minor)
            End Get
        End Property

        ''' <summary>
        ''' Schreibt Msg auf die Befehlszeile des aktuellen Dokuments, mit NewLine danach ein
        ''' Zeilenumbruch. Ohne Verbindung geht die Meldung auf die Konsole.
        ''' </summary>
        Public Shared Sub AcSendMessage(ByVal Msg As String, ByVal NewLine As Boolean, ByVal ShowPrompt As Boolean, ByVal Refresh As Boolean)
            If NewLine Then Msg &= vbNewLine
            If pConnected AndAlso Not AcadDocument_Current Is Nothing Then
                AcadDocEditor_Current.WriteMessage(Msg)
            Else
                Console.Write(Msg)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Hilfsfunktionen für die AutoCAD-Datenbank.
    ''' </summary>
    Public Class TORTERIOAcTools

        Public Shared Function getModelSpace(ByRef TrAct As Transaction, ByRef AcadDB As Database, ByVal Mode As OpenMode) As BlockTableRecord
            Dim BlkTbl As BlockTable = TrAct.GetObject(AcadDB.BlockTableId, OpenMode.ForRead)
            Return TrAct.GetObject(BlkTbl(BlockTableRecord.ModelSpace), Mode)
        End Function

        ''' <summary>
        ''' Öffnet das Objekt mit dem Handle HandleHex (hexadezimal); Nothing, wenn es keines gibt.
        ''' </summary>
        Public Shared Function getObjectByHandle(ByRef TrAct As Transaction, ByRef AcadDB As Database, ByVal HandleHex As String, ByVal Mode As OpenMode) As DBObject
            Try
                Dim ObjId As ObjectId = AcadDB.GetObjectId(False, New Handle(Convert.ToInt64(HandleHex, 16)), 0)
                Return TrAct.GetObject(ObjId, Mode)
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Objekt mit Handle '" & HandleHex & "' nicht gefunden", "TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByHandle", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gibt die ObjectId des Layers LayerName zurück; ein fehlender Layer wird mit der Farbe
        ''' ColorIndex angelegt, ein vorhandener bleibt wie er ist.
        ''' </summary>
        Public Shared Function createLayer(ByRef TrAct As Transaction, ByRef AcadDB As Database, ByVal LayerName As String, ByVal ColorIndex As Short,
                                           ByVal LineWeight As Integer, ByVal LineTypeScale As Double, ByVal LineTypeName As String,
                                           ByVal IsOn As Boolean, ByVal IsPlottable As Boolean, Optional ByVal Transparency As Integer = 0) As ObjectId
            Dim LayTbl As LayerTable = TrAct.GetObject(AcadDB.LayerTableId, OpenMode.ForRead)
            If LayTbl.Has(LayerName) Then Return LayTbl(LayerName)

            Dim LayRec As New LayerTableRecord
            LayRec.Name = LayerName
            LayRec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, ColorIndex)
            LayTbl.UpgradeOpen()
            Dim LayId As ObjectId = LayTbl.Add(LayRec)
            TrAct.AddNewlyCreatedDBObject(LayRec, True)
            Return LayId
        End Function

        Public Shared Function CurveLength(ByVal AcadCurve As Curve) As Double
            Return AcadCurve.GetDistanceAtParameter(AcadCurve.EndParam)
        End Function

        Public Shared Function getAcadOrigExtents3D(ByVal Ent As Entity) As Extents3d
            Return Ent.GeometricExtents
        End Function

        ''' <summary>
        ''' Lässt ein Fenster mit zwei Punkten zeigen und legt sie in der gezeigten Reihenfolge in
        ''' WindowPoints ab; False bei Abbruch.
        ''' </summary>
        Public Shared Function getWindow(ByRef AcadEditor As Editor, ByVal Prompt1 As String, ByVal Prompt2 As String, ByRef WindowPoints As Point3dCollection) As Boolean
            Dim Res1 As PromptPointResult = AcadEditor.GetPoint(Prompt1)
            If Res1.Status <> PromptStatus.OK Then Return False
            Dim Res2 As PromptPointResult = AcadEditor.GetCorner(Prompt2, Res1.Value)
            If Res2.Status <> PromptStatus.OK Then Return False
            WindowPoints.Add(Res1.Value)
            WindowPoints.Add(Res2.Value)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Lagetests für MPolygone.
    ''' </summary>
    Public Class TORTERIOAcMPolygon
        ''' <summary>
        ''' True, wenn Pnt in der Fläche liegt (in einer ungeraden Zahl von Schleifen, also in der
        ''' Außenschleife und in keinem Loch) oder höchstens Tolerance von einem Rand entfernt.
        ''' </summary>
        Public Shared Function isPointInside(ByVal MPoly As MPolygon, ByVal Pnt As Point3d, ByVal Tolerance As Double) As Boolean
            Dim LoopCount As Integer = 0
            For i As Integer = 0 To MPoly.NumMPolygonLoops - 1
                Dim Verts As List(Of BulgeVertex) = MPoly.GetMPolygonLoopAt(i).ToList
                Dim Inside As Boolean = False
                For j As Integer = 0 To Verts.Count - 1
                    Dim A As Point2d = Verts(j).Vertex
                    Dim B As Point2d = Verts((j + 1) Mod Verts.Count).Vertex
                    Dim Edge As New Line(New Point3d(A.X, A.Y, 0.0), New Point3d(B.X, B.Y, 0.0))
                    If Edge.GetClosestPointTo(New Point3d(Pnt.X, Pnt.Y, 0.0), False).DistanceTo(New Point3d(Pnt.X, Pnt.Y, 0.0)) <= Tolerance Then Return True
                    If (A.Y > Pnt.Y) <> (B.Y > Pnt.Y) AndAlso Pnt.X < (B.X - A.X) * (Pnt.Y - A.Y) / (B.Y - A.Y) + A.X Then Inside = Not Inside
                Next
                If Inside Then LoopCount += 1
            Next
            Return LoopCount Mod 2 = 1
        End Function
    End Class

    ''' <summary>
    ''' Flächenberechnung für Kurven.
    ''' </summary>
    Public Class MPolygon_TORTERIO
        ''' <summary>
        ''' Vorzeichenbehaftete Fläche der Stützpunkte: positiv gegen den Uhrzeigersinn, negativ im
        ''' Uhrzeigersinn.
        ''' </summary>
        Public Shared Function getArea(ByVal AcadCurve As Curve) As Double
            Dim Pnts As New Point3dCollection
            AcadCurve.GetStretchPoints(Pnts)
            Dim Sum As Double = 0.0
            For i As Integer = 0 To Pnts.Count - 1
                Dim P1 As Point3d = Pnts(i)
                Dim P2 As Point3d = Pnts((i + 1) Mod Pnts.Count)
                Sum += P1.X * P2.Y - P2.X * P1.Y
            Next
            Return Sum / 2.0
        End Function
    End Class
End Namespace
