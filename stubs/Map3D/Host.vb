' Stand-in for the CAD host program: opens one document with an empty drawing and a current map,
' attaches shapefiles as map layers, loads the plug-in, runs typed commands from standard input
' and at the end prints the drawing and the map.
'   mono Map3D.exe <plugin.dll> [--layer NAME=file.shp]... [--drive C=folder]
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Module Host

    Private ReadOnly pDrives As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("usage: Map3D.exe <plugin.dll> [--layer NAME=file.shp]... [--drive C=folder]")
            Return 2
        End If
        Open(args.Skip(1).ToArray)
        Dim apps As List(Of Autodesk.AutoCAD.Runtime.IExtensionApplication) = LoadPlugin(args(0))
        Dim line As String = Console.In.ReadLine()
        While line IsNot Nothing
            If line.Trim <> "" Then RunCommand(args(0), line.Trim)
            line = Console.In.ReadLine()
        End While
        For Each app As Autodesk.AutoCAD.Runtime.IExtensionApplication In apps
            app.Terminate()
        Next
        Console.WriteLine()
        Console.Write(Describe())
        Return 0
    End Function

    ''' <summary>Opens a new document with an empty drawing and map, as the host does at its start.</summary>
    Public Sub Open(options As String())
        pDrives.Clear()
        Dim layers As New List(Of String())
        For i As Integer = 0 To options.Length - 2 Step 2
            Dim pair As String() = options(i + 1).Split({"="c}, 2)
            If pair.Length <> 2 Then Throw New ArgumentException("NAME=value expected: " & options(i + 1))
            Select Case options(i).ToLowerInvariant
                Case "--layer" : layers.Add(pair)
                Case "--drive" : pDrives(pair(0).TrimEnd(":"c)) = pair(1)
                Case Else : Throw New ArgumentException("unknown option " & options(i))
            End Select
        Next
        Application.DocumentManager.MdiActiveDocument = New Document
        Autodesk.Gis.Map.Platform.AcMapMap.HostReset()
        For Each pair As String() In layers
            Autodesk.Gis.Map.Platform.AcMapMap.HostAttachShapefile(pair(0), IO.Path.GetFullPath(pair(1)))
        Next
    End Sub

    ''' <summary>Creates every IExtensionApplication of the plug-in and calls Initialize.</summary>
    Public Function LoadPlugin(path As String) As List(Of Autodesk.AutoCAD.Runtime.IExtensionApplication)
        Dim apps As New List(Of Autodesk.AutoCAD.Runtime.IExtensionApplication)
        For Each t As Type In Assembly.LoadFrom(path).GetTypes
            If Not t.IsAbstract AndAlso GetType(Autodesk.AutoCAD.Runtime.IExtensionApplication).IsAssignableFrom(t) Then
                Dim app As Autodesk.AutoCAD.Runtime.IExtensionApplication = CType(Activator.CreateInstance(t), Autodesk.AutoCAD.Runtime.IExtensionApplication)
                app.Initialize()
                apps.Add(app)
            End If
        Next
        Return apps
    End Function

    Private Sub RunCommand(path As String, name As String)
        For Each t As Type In Assembly.LoadFrom(path).GetTypes
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)
                Dim attr As Autodesk.AutoCAD.Runtime.CommandMethodAttribute = m.GetCustomAttribute(Of Autodesk.AutoCAD.Runtime.CommandMethodAttribute)()
                If attr IsNot Nothing AndAlso String.Equals(attr.GlobalName, name, StringComparison.OrdinalIgnoreCase) Then
                    Console.WriteLine("Command: " & attr.GlobalName)
                    Try
                        ' A new instance is created each time a non-static command runs, so
                        ' instance fields do not persist between commands; AutoCAD keeps one
                        ' instance per document for non-static command methods.
                        m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(t)), Nothing)
                    Catch ex As TargetInvocationException
                        Console.WriteLine("; error: " & ex.InnerException.Message)
                    End Try
                    Return
                End If
            Next
        Next
        Console.WriteLine("Unknown command """ & name & """.  Press F1 for help.")
    End Sub

    ''' <summary>The host's screen: the drawing's layers and entities, then the map's layers.</summary>
    Public Function Describe() As String
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim sb As New Text.StringBuilder
        sb.AppendLine("Drawing layers:")
        For Each rec As LayerTableRecord In db.HostLayerTable.HostRecords.Where(Function(r) Not r.IsErased)
            sb.AppendLine("  " & rec.Name & " color " & rec.Color.ColorIndex)
        Next
        sb.AppendLine("Drawing entities:")
        For Each ent As Entity In db.HostModelSpace.HostEntities.Where(Function(e) Not e.IsErased)
            sb.AppendLine("  " & Hex(ent.Handle.Value) & " " & ent.HostTypeName & " layer " & ent.Layer & " " &
                          String.Join(" ", ent.HostPoints.Select(Function(p) p.ToString)))
        Next
        sb.AppendLine("Map layers:")
        sb.Append(Autodesk.Gis.Map.Platform.AcMapMap.HostDescribe())
        Return sb.ToString
    End Function

    ''' <summary>A path of the plug-in's on this machine: a drive letter goes to its --drive folder, "\" is a separator.</summary>
    Friend Function ResolvePath(path As String) As String
        If path Is Nothing Then Return Nothing
        If path.Length >= 2 AndAlso path(1) = ":"c AndAlso pDrives.ContainsKey(path.Substring(0, 1)) Then
            path = pDrives(path.Substring(0, 1)) & "/" & path.Substring(2).TrimStart("\"c, "/"c)
        End If
        Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>Shoelace area: positive when the points run counterclockwise.</summary>
    Friend Function SignedArea(points As List(Of Point3d)) As Double
        Dim sum As Double = 0.0
        For i As Integer = 0 To points.Count - 1
            Dim a As Point3d = points(i), b As Point3d = points((i + 1) Mod points.Count)
            sum += a.X * b.Y - b.X * a.Y
        Next
        Return sum / 2.0
    End Function

    Friend Function PointInRing(ring As List(Of Point3d), p As Point3d) As Boolean
        Dim inside As Boolean = False
        Dim j As Integer = ring.Count - 1
        For i As Integer = 0 To ring.Count - 1
            If (ring(i).Y > p.Y) <> (ring(j).Y > p.Y) AndAlso
               p.X < (ring(j).X - ring(i).X) * (p.Y - ring(i).Y) / (ring(j).Y - ring(i).Y) + ring(i).X Then inside = Not inside
            j = i
        Next
        Return inside
    End Function

End Module
