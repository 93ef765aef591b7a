Imports NetTopologySuite.Features

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Small shapefiles made at run time, and the host stand-in set up as the host has it.</summary>
Public Module TestData

    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "torterio-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Writes a shapefile with fields ID, NAME, VALUE: one row per (WKT, id, name, value).</summary>
    Public Function WriteShp(file As String, ParamArray rows As Object()()) As String
        Dim reader As New NetTopologySuite.IO.WKTReader
        Dim features As New List(Of IFeature)
        For Each row As Object() In rows
            Dim attrs As New AttributesTable
            attrs.Add("ID", row(1))
            attrs.Add("NAME", row(2))
            attrs.Add("VALUE", row(3))
            features.Add(New Feature(reader.Read(CStr(row(0))), attrs))
        Next
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, file)
        Return file
    End Function

    Public Function ReadShp(file As String) As Feature()
        Return NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(file)
    End Function

    ''' <summary>Runs action with input as the answers to the prompts and returns what it printed.</summary>
    Public Function Run(input As String, action As Action) As String
        Dim oldOut As TextWriter = Console.Out, oldIn As TextReader = Console.In
        Dim out As New StringWriter
        Console.SetOut(out)
        Console.SetIn(New StringReader(input))
        Try
            action()
        Finally
            Console.SetOut(oldOut)
            Console.SetIn(oldIn)
        End Try
        Return out.ToString
    End Function

    ''' <summary>The host's print of the drawing and the map.</summary>
    Public Function Screen() As String
        Return Host.Describe()
    End Function
End Module
