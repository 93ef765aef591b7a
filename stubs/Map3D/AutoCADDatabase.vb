' Stand-in for the CAD host's drawing database (Autodesk.AutoCAD.DatabaseServices): handles,
' ObjectIds, transactions that commit or undo, model space, layers and the entity types the
' plug-in uses. Curves are straight segments between their vertices.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum Poly2dType
        SimplePoly = 0
        FitCurvePoly = 1
        QuadSplinePoly = 2
        CubicSplinePoly = 3
    End Enum

    Public Structure Handle
        Public ReadOnly Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub
    End Structure

    Public Structure ObjectId
        Private ReadOnly pTarget As DBObject

        Friend Sub New(target As DBObject)
            pTarget = target
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId(Nothing)
            End Get
        End Property

        Friend ReadOnly Property Target As DBObject
            Get
                Return pTarget
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return pTarget Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return pTarget IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                If pTarget Is Nothing Then Return New Handle(0)
                Return pTarget.Handle
            End Get
        End Property

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.pTarget Is b.pTarget
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Class ObjectIdCollection
        Inherits Collections.ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class DBObjectCollection
        Inherits Collections.ObjectModel.Collection(Of DBObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure Extents3d
        Public ReadOnly MinPoint As Point3d
        Public ReadOnly MaxPoint As Point3d

        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min
            MaxPoint = max
        End Sub

        Friend Shared Function FromPoints(points As IEnumerable(Of Point3d)) As Extents3d
            If Not points.Any Then Throw New InvalidOperationException("eInvalidExtents")
            Return New Extents3d(New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z)),
                                 New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z)))
        End Function
    End Structure

    Public Class DBObject
        Implements IDisposable

        Private pDatabase As Database
        Private pHandle As Handle
        Private pErased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If pDatabase Is Nothing Then Return ObjectId.Null
                Return New ObjectId(Me)
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return pHandle
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return pDatabase
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return pErased
            End Get
        End Property

        Friend Sub HostAttach(db As Database, handle As Long)
            pDatabase = db
            pHandle = New Handle(handle)
        End Sub

        Friend Sub HostSetErased(value As Boolean)
            pErased = value
        End Sub

        ''' <summary>
        ''' UpgradeOpen does nothing in this stub, and GetObject ignores the open mode, so an object
        ''' opened ForRead can still be changed here; AutoCAD throws eNotOpenForWrite when an object
        ''' opened for read is modified without UpgradeOpen.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub [Erase]()
            If pDatabase Is Nothing Then Throw New InvalidOperationException("eNotInDatabase")
            pDatabase.HostErase(ObjectId)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject

        Private pLayer As String = "0"

        Public Property Layer As String
            Get
                Return pLayer
            End Get
            Set(value As String)
                pLayer = value
            End Set
        End Property

        Public Property LayerId As ObjectId
            Get
                If Database Is Nothing Then Return ObjectId.Null
                Return Database.HostLayerTable.HostFind(pLayer)
            End Get
            Set(value As ObjectId)
                pLayer = DirectCast(value.Target, LayerTableRecord).Name
            End Set
        End Property

        Friend Overridable ReadOnly Property HostTypeName As String
            Get
                Return [GetType]().Name
            End Get
        End Property

        Friend Overridable Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d)
        End Function

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.FromPoints(HostPoints())
            End Get
        End Property

        Public Sub GetStretchPoints(points As Point3dCollection)
            For Each p As Point3d In HostPoints()
                points.Add(p)
            Next
        End Sub
    End Class

    ''' <summary>A curve of straight segments through its vertices; parameter i is vertex i.</summary>
    Public MustInherit Class Curve
        Inherits Entity

        Public Overridable Property Closed As Boolean

        Private Function Segments() As List(Of Point3d)
            Dim pts As List(Of Point3d) = HostPoints()
            If Closed AndAlso pts.Count > 0 Then pts.Add(pts(0))
            Return pts
        End Function

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return HostPoints()(0)
            End Get
        End Property

        ''' <summary>
        ''' The stub numbers parameters by vertex, so a Line runs from 0 to 1, whereas AutoCAD
        ''' measures a Line's parameter in drawing units, so its EndParam equals the line's length.
        ''' </summary>
        Public ReadOnly Property EndParam As Double
            Get
                Return Segments.Count - 1
            End Get
        End Property

        Public Function GetDistanceAtParameter(param As Double) As Double
            Dim pts As List(Of Point3d) = Segments()
            Dim dist As Double = 0.0
            For i As Integer = 1 To pts.Count - 1
                If param <= i - 1 Then Exit For
                Dim part As Double = Math.Min(1.0, param - (i - 1))
                dist += pts(i - 1).DistanceTo(pts(i)) * part
            Next
            Return dist
        End Function

        ''' <summary>
        ''' The extend argument is ignored and the search stays on the drawn segments; AutoCAD
        ''' extends the curve beyond its ends when extend is True.
        ''' </summary>
        Public Function GetClosestPointTo(point As Point3d, extend As Boolean) As Point3d
            Dim pts As List(Of Point3d) = Segments()
            Dim best As Point3d = pts(0)
            For i As Integer = 1 To pts.Count - 1
                Dim a As Point3d = pts(i - 1), b As Point3d = pts(i)
                Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y, dz As Double = b.Z - a.Z
                Dim len2 As Double = dx * dx + dy * dy + dz * dz
                Dim t As Double = 0.0
                If len2 > 0 Then t = Math.Max(0.0, Math.Min(1.0, ((point.X - a.X) * dx + (point.Y - a.Y) * dy + (point.Z - a.Z) * dz) / len2))
                Dim c As New Point3d(a.X + t * dx, a.Y + t * dy, a.Z + t * dz)
                If c.DistanceTo(point) < best.DistanceTo(point) Then best = c
            Next
            Return best
        End Function

        ''' <summary>Enclosed area of a closed curve, always positive.</summary>
        Public ReadOnly Property Area As Double
            Get
                If Not Closed Then Return 0.0
                Return Math.Abs(Host.SignedArea(HostPoints()))
            End Get
        End Property
    End Class

    Public Class Line
        Inherits Curve

        Private ReadOnly pStart As Point3d, pEnd As Point3d

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            pStart = startPoint
            pEnd = endPoint
        End Sub

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {pStart, pEnd}
        End Function
    End Class

    Public Class Polyline
        Inherits Curve

        Private ReadOnly pVertices As New List(Of Point2d)

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return pVertices.Count
            End Get
        End Property

        ''' <summary>
        ''' Bulge and widths are ignored and only the point is kept, so arcs become straight
        ''' segments in lengths, areas and closest points; AutoCAD stores the bulge and widths per
        ''' vertex.
        ''' </summary>
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            pVertices.Insert(index, pt)
        End Sub

        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return pVertices(index)
        End Function

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return pVertices.Select(Function(p) New Point3d(p.X, p.Y, 0.0)).ToList
        End Function
    End Class

    Public Class Polyline2d
        Inherits Curve

        Private ReadOnly pVertices As List(Of Point3d)

        ''' <summary>
        ''' The polyline type, widths and bulges are ignored, so a spline- or fit-type Polyline2d
        ''' stays a plain chain of straight segments at the given elevation, unlike AutoCAD, which
        ''' keeps the type and the bulges.
        ''' </summary>
        Public Sub New(type As Poly2dType, vertices As Point3dCollection, elevation As Double, closed As Boolean,
                       startWidth As Double, endWidth As Double, bulges As DoubleCollection)
            pVertices = vertices.Select(Function(p) New Point3d(p.X, p.Y, elevation)).ToList
            Me.Closed = closed
        End Sub

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d)(pVertices)
        End Function
    End Class

    Public Class DBPoint
        Inherits Entity

        Public Sub New(position As Point3d)
            Me.Position = position
        End Sub

        Public Property Position As Point3d

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {Position}
        End Function
    End Class

    Public Class DBText
        Inherits Entity

        Public Property Position As Point3d
        Public Property Height As Double
        Public Property TextString As String = ""

        Friend Overrides ReadOnly Property HostTypeName As String
            Get
                Return "DBText """ & TextString & """"
            End Get
        End Property

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {Position}
        End Function
    End Class

    Public Structure BulgeVertex
        Public ReadOnly Vertex As Point2d
        Public ReadOnly Bulge As Double

        Public Sub New(vertex As Point2d, bulge As Double)
            Me.Vertex = vertex
            Me.Bulge = bulge
        End Sub
    End Structure

    Public Class MPolygonLoop
        Inherits Collections.ObjectModel.Collection(Of BulgeVertex)
    End Class

    ''' <summary>An area of loops: every loop that lies inside an odd number of others is a hole.</summary>
    Public Class MPolygon
        Inherits Entity

        Private ReadOnly pLoops As New List(Of MPolygonLoop)

        ''' <summary>
        ''' The excludeCrossing argument is ignored, and every vertex gets bulge 0 even when the
        ''' boundary has arcs; AutoCAD's MPolygon keeps the boundary's bulges.
        ''' </summary>
        Public Sub AppendLoopFromBoundary(boundary As Curve, excludeCrossing As Boolean, tolerance As Double)
            Dim newLoop As New MPolygonLoop
            Dim pts As List(Of Point3d) = boundary.HostPoints()
            ' A ring that repeats its first vertex at the end is stored once.
            If pts.Count > 1 AndAlso pts(0).DistanceTo(pts(pts.Count - 1)) <= tolerance Then pts.RemoveAt(pts.Count - 1)
            For Each p As Point3d In pts
                newLoop.Add(New BulgeVertex(New Point2d(p.X, p.Y), 0.0))
            Next
            pLoops.Add(newLoop)
        End Sub

        Public ReadOnly Property NumMPolygonLoops As Integer
            Get
                Return pLoops.Count
            End Get
        End Property

        Public Function GetMPolygonLoopAt(index As Integer) As MPolygonLoop
            Return pLoops(index)
        End Function

        Private Shared Function LoopPoints(l As MPolygonLoop) As List(Of Point3d)
            Return l.Select(Function(v) New Point3d(v.Vertex.X, v.Vertex.Y, 0.0)).ToList
        End Function

        Public ReadOnly Property Area As Double
            Get
                Dim sum As Double = 0.0
                For Each l As MPolygonLoop In pLoops
                    Dim depth As Integer = pLoops.Where(Function(o) o IsNot l AndAlso Host.PointInRing(LoopPoints(o), LoopPoints(l)(0))).Count
                    Dim a As Double = Math.Abs(Host.SignedArea(LoopPoints(l)))
                    sum += If(depth Mod 2 = 0, a, -a)
                Next
                Return sum
            End Get
        End Property

        Friend Overrides Function HostPoints() As List(Of Point3d)
            Return pLoops.SelectMany(Function(l) LoopPoints(l)).ToList
        End Function
    End Class

    Public Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Const ModelSpace As String = "*Model_Space"
        Friend ReadOnly HostEntities As New List(Of Entity)

        Public Function AppendEntity(ent As Entity) As ObjectId
            Database.HostAdd(ent)
            HostEntities.Add(ent)
            Return ent.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return HostEntities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId).ToList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SymbolTable
        Inherits DBObject
        Friend ReadOnly HostRecords As New List(Of SymbolTableRecord)

        Friend Function HostFind(name As String) As ObjectId
            Dim rec As SymbolTableRecord = HostRecords.FirstOrDefault(Function(r) Not r.IsErased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
            If rec Is Nothing Then Return ObjectId.Null
            Return rec.ObjectId
        End Function

        Public Function Has(name As String) As Boolean
            Return Not HostFind(name).IsNull
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim id As ObjectId = HostFind(name)
                If id.IsNull Then Throw New KeyNotFoundException("eKeyNotFound: " & name)
                Return id
            End Get
        End Property

        Public Function Add(record As SymbolTableRecord) As ObjectId
            If Has(record.Name) Then Throw New InvalidOperationException("eDuplicateRecordName: " & record.Name)
            Database.HostAdd(record)
            HostRecords.Add(record)
            Return record.ObjectId
        End Function
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class Transaction
        Implements IDisposable

        Private ReadOnly pManager As TransactionManager
        Private pDone As Boolean
        Friend ReadOnly HostAdded As New List(Of DBObject)
        Friend ReadOnly HostErased As New List(Of DBObject)

        Friend Sub New(manager As TransactionManager)
            pManager = manager
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If id.IsNull Then Throw New ArgumentException("eNullObjectId")
            If id.Target.IsErased Then Throw New InvalidOperationException("eWasErased")
            Return id.Target
        End Function

        ''' <summary>
        ''' The add argument is ignored and the stub only checks that the object is already in a
        ''' database; AutoCAD registers the object with the transaction so that it is closed on
        ''' commit or dropped on abort.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If obj.Database Is Nothing Then Throw New InvalidOperationException("eNotInDatabase")
        End Sub

        Public Sub Commit()
            pDone = True
            pManager.HostEnd(Me)
        End Sub

        ''' <summary>Without Commit, what this transaction added is taken out and what it erased comes back.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If pDone Then Return
            pDone = True
            For Each o As DBObject In HostAdded
                o.HostSetErased(True)
            Next
            For Each o As DBObject In HostErased
                o.HostSetErased(False)
            Next
            pManager.HostEnd(Me)
        End Sub
    End Class

    Public Class TransactionManager
        Private ReadOnly pOpen As New List(Of Transaction)

        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction(Me)
            pOpen.Add(tr)
            Return tr
        End Function

        Friend ReadOnly Property HostTop As Transaction
            Get
                If pOpen.Count = 0 Then Return Nothing
                Return pOpen(pOpen.Count - 1)
            End Get
        End Property

        Friend Sub HostEnd(tr As Transaction)
            pOpen.Remove(tr)
        End Sub
    End Class

    Public Class Database
        Private pNextHandle As Long = &H20
        Private ReadOnly pObjects As New Dictionary(Of Long, DBObject)
        Private ReadOnly pManager As New TransactionManager
        Friend ReadOnly HostLayerTable As New LayerTable
        Friend ReadOnly HostBlockTable As New BlockTable
        Friend ReadOnly HostModelSpace As New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace}

        Public Sub New()
            HostAdd(HostLayerTable)
            HostAdd(HostBlockTable)
            HostLayerTable.Add(New LayerTableRecord With {.Name = "0"})
            HostBlockTable.Add(HostModelSpace)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return pManager
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return HostLayerTable.ObjectId
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return HostBlockTable.ObjectId
            End Get
        End Property

        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, reserved As Integer) As ObjectId
            Dim obj As DBObject = Nothing
            If Not pObjects.TryGetValue(objHandle.Value, obj) Then Throw New KeyNotFoundException("eUnknownHandle")
            Return obj.ObjectId
        End Function

        ''' <summary>Gives the object a handle; an open transaction takes it out again if it is not committed.</summary>
        Friend Sub HostAdd(obj As DBObject)
            If obj.Database IsNot Nothing Then Throw New InvalidOperationException("eAlreadyInDb")
            obj.HostAttach(Me, pNextHandle)
            pObjects(pNextHandle) = obj
            pNextHandle += 1
            If pManager.HostTop IsNot Nothing Then pManager.HostTop.HostAdded.Add(obj)
        End Sub

        Friend Function HostAppend(ent As Entity) As ObjectId
            Return HostModelSpace.AppendEntity(ent)
        End Function

        Friend Sub HostErase(id As ObjectId)
            Dim obj As DBObject = id.Target
            If obj.IsErased Then Throw New InvalidOperationException("eWasErased")
            obj.HostSetErased(True)
            If pManager.HostTop IsNot Nothing Then pManager.HostTop.HostErased.Add(obj)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Colors

    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByAci = 195
    End Enum

    Public Class Color
        Public ReadOnly Property ColorIndex As Short

        ''' <summary>
        ''' The method argument is ignored and only the index is stored, so ByLayer and ByBlock
        ''' colours report whatever index is passed; AutoCAD's Color keeps the colour method, and
        ''' ByLayer reports index 256.
        ''' </summary>
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color With {._ColorIndex = index}
        End Function
    End Class

End Namespace
