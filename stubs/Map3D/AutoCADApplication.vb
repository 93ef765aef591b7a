' Stand-in for the CAD host's application, document, editor and runtime API
' (Autodesk.AutoCAD.ApplicationServices, .EditorInput, .Runtime). The editor prints to standard
' output and reads its answers from standard input, one line per prompt.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Editor As New EditorInput.Editor

        Public ReadOnly Property TransactionManager As DatabaseServices.TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>
        ''' The lock returned here locks nothing and its Dispose does nothing, whereas AutoCAD's
        ''' LockDocument locks the document until the lock is disposed.
        ''' </summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    ''' <summary>
    ''' Version is fixed at 20.1 in this stub, whereas AutoCAD reports the release of the host that
    ''' is running.
    ''' </summary>
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>The host's release number; the plug-in picks its selection call by it.</summary>
        Public Shared ReadOnly Property Version As New Version(20, 1)
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public Class Application
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return ApplicationServices.Application.DocumentManager
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Runtime

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        None = 5000
        OK = 5100
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Class SelectionSet
        Private ReadOnly pIds As ObjectId()

        Private Sub New(ids As ObjectId())
            pIds = ids
        End Sub

        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Return New SelectionSet(CType(ids.Clone, ObjectId()))
        End Function

        Public Function GetObjectIds() As ObjectId()
            Return CType(pIds.Clone, ObjectId())
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return pIds.Length
            End Get
        End Property
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = ""
        Public Property SingleOnly As Boolean
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus = PromptStatus.Cancel
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public Property Value As SelectionSet
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class Editor
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub

        Private Function Ask(message As String) As String
            Console.WriteLine(message)
            Dim answer As String = Console.In.ReadLine()
            If answer Is Nothing Then Return ""
            Return answer.Trim
        End Function

        ''' <summary>Hex handles separated by blanks; an unknown handle or an erased object is not selected.</summary>
        Private Function Pick(message As String) As List(Of ObjectId)
            Dim db As Database = ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            Dim ids As New List(Of ObjectId)
            For Each word As String In Ask(message).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Try
                    Dim id As ObjectId = db.GetObjectId(False, New Handle(Convert.ToInt64(word, 16)), 0)
                    If Not id.Target.IsErased AndAlso TypeOf id.Target Is Entity Then ids.Add(id)
                Catch ex As Exception
                    Console.WriteLine("*Invalid selection: " & word)
                End Try
            Next
            Return ids
        End Function

        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Dim ids As List(Of ObjectId) = Pick(options.MessageForAdding)
            Dim res As New PromptSelectionResult
            If ids.Count > 0 Then
                If options.SingleOnly Then ids = ids.Take(1).ToList
                res.Status = PromptStatus.OK
                res.Value = SelectionSet.FromObjectIds(ids.ToArray)
            End If
            Return res
        End Function

        Public Function GetEntity(message As String) As PromptEntityResult
            Dim ids As List(Of ObjectId) = Pick(message)
            Dim res As New PromptEntityResult
            If ids.Count > 0 Then
                res.Status = PromptStatus.OK
                res.ObjectId = ids(0)
            End If
            Return res
        End Function

        ''' <summary>Reads "x,y" or "x,y,z" with a dot as decimal sign.</summary>
        Public Function GetPoint(message As String) As PromptPointResult
            Dim res As New PromptPointResult
            Dim parts As String() = Ask(message).Split(","c)
            Dim coords As New List(Of Double)
            For Each part As String In parts
                Dim v As Double
                If Not Double.TryParse(part, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return res
                coords.Add(v)
            Next
            If coords.Count < 2 OrElse coords.Count > 3 Then Return res
            res.Status = PromptStatus.OK
            res.Value = New Point3d(coords(0), coords(1), If(coords.Count = 3, coords(2), 0.0))
            Return res
        End Function

        ''' <summary>
        ''' basePoint is ignored and the corner is read as a plain point, unlike AutoCAD, which
        ''' drags a rectangle from basePoint while the user picks the corner.
        ''' </summary>
        Public Function GetCorner(message As String, basePoint As Point3d) As PromptPointResult
            Return GetPoint(message)
        End Function
    End Class

End Namespace
