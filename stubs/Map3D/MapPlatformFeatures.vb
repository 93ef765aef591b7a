' Stand-in for the host's map platform API (OSGeo.MapGuide features): property values and their
' collections, property and class definitions, feature commands, query options, the feature
' reader and the feature service over shapefile feature sources.

Namespace OSGeo.MapGuide

#Region "Property values"

    ''' <summary>A named value of a feature.</summary>
    Public MustInherit Class MgProperty
        Private ReadOnly pName As String

        Friend Sub New(name As String)
            If String.IsNullOrEmpty(name) Then Throw New MgException("Property name is empty")
            pName = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return pName
            End Get
        End Property

        ''' <summary>The value as a .NET object (geometry: its bytes as MgByteReader).</summary>
        Friend MustOverride ReadOnly Property HostValue As Object
    End Class

    Public Class MgStringProperty
        Inherits MgProperty
        Private ReadOnly pValue As String

        Public Sub New(name As String, value As String)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgDoubleProperty
        Inherits MgProperty
        Private ReadOnly pValue As Double

        Public Sub New(name As String, value As Double)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgSingleProperty
        Inherits MgProperty
        Private ReadOnly pValue As Single

        Public Sub New(name As String, value As Single)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgInt16Property
        Inherits MgProperty
        Private ReadOnly pValue As Short

        Public Sub New(name As String, value As Short)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgInt32Property
        Inherits MgProperty
        Private ReadOnly pValue As Integer

        Public Sub New(name As String, value As Integer)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgInt64Property
        Inherits MgProperty
        Private ReadOnly pValue As Long

        Public Sub New(name As String, value As Long)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgBooleanProperty
        Inherits MgProperty
        Private ReadOnly pValue As Boolean

        Public Sub New(name As String, value As Boolean)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgByteProperty
        Inherits MgProperty
        Private ReadOnly pValue As Byte

        Public Sub New(name As String, value As Byte)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    ''' <summary>A date and time; the last argument is the millisecond part.</summary>
    Public Class MgDateTime
        Private ReadOnly pValue As DateTime

        Public Sub New(year As Short, month As Short, day As Short, hour As Short, minute As Short, second As Short, millisecond As Integer)
            Try
                pValue = New DateTime(year, month, day, hour, minute, second, millisecond)
            Catch ex As ArgumentException
                Throw New MgException("MgDateTime: invalid date/time: " & ex.Message, ex)
            End Try
        End Sub

        Friend ReadOnly Property HostValue As DateTime
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgDateTimeProperty
        Inherits MgProperty
        Private ReadOnly pValue As MgDateTime

        Public Sub New(name As String, value As MgDateTime)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                If pValue Is Nothing Then Return Nothing
                Return pValue.HostValue
            End Get
        End Property
    End Class

    Public Class MgGeometryProperty
        Inherits MgProperty
        Private ReadOnly pValue As MgByteReader

        Public Sub New(name As String, value As MgByteReader)
            MyBase.New(name)
            pValue = value
        End Sub

        Friend Overrides ReadOnly Property HostValue As Object
            Get
                Return pValue
            End Get
        End Property
    End Class

    Public Class MgPropertyCollection
        Friend ReadOnly HostItems As New List(Of MgProperty)

        Public Sub New()
        End Sub

        Public Sub Add(value As MgProperty)
            If value Is Nothing Then Throw New MgException("MgPropertyCollection.Add: property is Nothing")
            HostItems.Add(value)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return HostItems.Count
            End Get
        End Property
    End Class

    ''' <summary>The property values of several features.</summary>
    Public Class MgBatchPropertyCollection
        Friend ReadOnly HostItems As New List(Of MgPropertyCollection)

        Public Sub New()
        End Sub

        Public Sub Add(value As MgPropertyCollection)
            If value Is Nothing Then Throw New MgException("MgBatchPropertyCollection.Add: collection is Nothing")
            HostItems.Add(value)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return HostItems.Count
            End Get
        End Property
    End Class

#End Region

#Region "Definitions"

    Public MustInherit Class MgPropertyDefinition
        Private ReadOnly pName As String

        Friend Sub New(name As String)
            pName = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return pName
            End Get
        End Property

        ''' <summary>MgFeaturePropertyType.DataProperty or .GeometricProperty.</summary>
        Public MustOverride ReadOnly Property PropertyType As Integer
    End Class

    Public Class MgDataPropertyDefinition
        Inherits MgPropertyDefinition

        Private ReadOnly pDataType As Integer
        Private ReadOnly pReadOnly As Boolean
        Private ReadOnly pNullable As Boolean

        Friend Sub New(name As String, dataType As Integer, isReadOnly As Boolean, isNullable As Boolean)
            MyBase.New(name)
            pDataType = dataType
            pReadOnly = isReadOnly
            pNullable = isNullable
        End Sub

        Public Overrides ReadOnly Property PropertyType As Integer
            Get
                Return MgFeaturePropertyType.DataProperty
            End Get
        End Property

        ''' <summary>One of the MgPropertyType codes.</summary>
        Public ReadOnly Property DataType As Integer
            Get
                Return pDataType
            End Get
        End Property

        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return pReadOnly
            End Get
        End Property

        Public ReadOnly Property Nullable As Boolean
            Get
                Return pNullable
            End Get
        End Property
    End Class

    Public Class MgGeometricPropertyDefinition
        Inherits MgPropertyDefinition

        Private ReadOnly pGeometryTypes As Integer

        Friend Sub New(name As String, geometryTypes As Integer)
            MyBase.New(name)
            pGeometryTypes = geometryTypes
        End Sub

        Public Overrides ReadOnly Property PropertyType As Integer
            Get
                Return MgFeaturePropertyType.GeometricProperty
            End Get
        End Property

        ''' <summary>Bit set of MgFeatureGeometricType values.</summary>
        Public ReadOnly Property GeometryTypes As Integer
            Get
                Return pGeometryTypes
            End Get
        End Property
    End Class

    Public Class MgPropertyDefinitionCollection
        Implements IEnumerable(Of MgPropertyDefinition)

        Friend ReadOnly HostItems As New List(Of MgPropertyDefinition)

        Friend Sub New()
        End Sub

        ''' <summary>The definition with this name (exact name first, then ignoring case).</summary>
        Public Function GetItem(name As String) As MgPropertyDefinition
            Dim def As MgPropertyDefinition = HostFind(name)
            If def Is Nothing Then Throw New MgException("Property '" & name & "' not found")
            Return def
        End Function

        Friend Function HostFind(name As String) As MgPropertyDefinition
            If name Is Nothing Then Return Nothing
            Dim def As MgPropertyDefinition = HostItems.FirstOrDefault(Function(d) d.Name = name)
            If def Is Nothing Then def = HostItems.FirstOrDefault(Function(d) String.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase))
            Return def
        End Function

        Public Function GetEnumerator() As IEnumerator(Of MgPropertyDefinition) Implements IEnumerable(Of MgPropertyDefinition).GetEnumerator
            Return HostItems.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return HostItems.GetEnumerator
        End Function
    End Class

    Public Class MgClassDefinition
        Private ReadOnly pName As String
        Private ReadOnly pProperties As New MgPropertyDefinitionCollection
        Private pDefaultGeometry As String = ""

        Friend Sub New(name As String)
            pName = name
        End Sub

        Friend ReadOnly Property HostName As String
            Get
                Return pName
            End Get
        End Property

        Friend Sub HostAdd(def As MgPropertyDefinition)
            pProperties.HostItems.Add(def)
            If TypeOf def Is MgGeometricPropertyDefinition AndAlso pDefaultGeometry = "" Then pDefaultGeometry = def.Name
        End Sub

        Public Function GetProperties() As MgPropertyDefinitionCollection
            Return pProperties
        End Function

        Public ReadOnly Property DefaultGeometryPropertyName As String
            Get
                Return pDefaultGeometry
            End Get
        End Property
    End Class

#End Region

#Region "Commands and options"

    ''' <summary>
    ''' Only an insert command derives from this in this stub; MapGuide also provides update and
    ''' delete feature commands.
    ''' </summary>
    Public MustInherit Class MgFeatureCommand
    End Class

    ''' <summary>Inserts one feature per property collection of the batch into the class.</summary>
    Public Class MgInsertFeatures
        Inherits MgFeatureCommand

        Friend ReadOnly HostClassName As String
        Friend ReadOnly HostValues As MgBatchPropertyCollection

        Public Sub New(featureClassName As String, propertyValues As MgBatchPropertyCollection)
            If String.IsNullOrEmpty(featureClassName) Then Throw New MgException("MgInsertFeatures: class name is empty")
            If propertyValues Is Nothing Then Throw New MgException("MgInsertFeatures: property values are Nothing")
            HostClassName = featureClassName
            HostValues = propertyValues
        End Sub
    End Class

    Public Class MgFeatureCommandCollection
        Friend ReadOnly HostItems As New List(Of MgFeatureCommand)

        Public Sub New()
        End Sub

        Public Sub Add(value As MgFeatureCommand)
            If value Is Nothing Then Throw New MgException("MgFeatureCommandCollection.Add: command is Nothing")
            HostItems.Add(value)
        End Sub
    End Class

    ''' <summary>Options of a query; without filters every feature is selected.</summary>
    Public Class MgFeatureQueryOptions
        ''' <summary>
        ''' This stub's query options hold no filter, spatial filter or property list, while the
        ''' MapGuide MgFeatureQueryOptions has setters for these that narrow a selection.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class

#End Region

#Region "Reader and service"

    ''' <summary>Reads features one after the other: ReadNext before the first value.</summary>
    Public Class MgFeatureReader
        Private ReadOnly pClass As MgClassDefinition
        Private ReadOnly pFeatures As List(Of ShpFeature)
        Private pIndex As Integer = -1
        Private pClosed As Boolean

        Friend Sub New(classDef As MgClassDefinition, features As List(Of ShpFeature))
            pClass = classDef
            pFeatures = features
        End Sub

        Public Function ReadNext() As Boolean
            If pClosed Then Throw New MgException("MgFeatureReader: reader is closed")
            If pIndex < pFeatures.Count Then pIndex += 1
            Return pIndex < pFeatures.Count
        End Function

        Public Sub Close()
            pClosed = True
        End Sub

        Public Function GetClassDefinition() As MgClassDefinition
            Return pClass
        End Function

        Public Function GetPropertyCount() As Integer
            Return pClass.GetProperties.HostItems.Count
        End Function

        Public Function GetPropertyName(index As Integer) As String
            Return DefAt(index).Name
        End Function

        Public Function GetPropertyType(propertyName As String) As Integer
            Return TypeOf_(DefOf(propertyName))
        End Function

        Public Function GetPropertyType(index As Integer) As Integer
            Return TypeOf_(DefAt(index))
        End Function

        Public Function IsNull(propertyName As String) As Boolean
            Return ValueOf(DefOf(propertyName)) Is Nothing
        End Function

        ''' <summary>A String value; values of other data types are given as invariant text.</summary>
        Public Function GetString(propertyName As String) As String
            Return AsString(DefOf(propertyName))
        End Function

        Public Function GetString(index As Integer) As String
            Return AsString(DefAt(index))
        End Function

        ''' <summary>A Double value; other numeric types are widened.</summary>
        Public Function GetDouble(propertyName As String) As Double
            Return AsDouble(DefOf(propertyName))
        End Function

        Public Function GetDouble(index As Integer) As Double
            Return AsDouble(DefAt(index))
        End Function

        ''' <summary>An Int32 value; Byte and Int16 are widened, Int64 only when it fits.</summary>
        Public Function GetInt32(propertyName As String) As Integer
            Return AsInt32(DefOf(propertyName))
        End Function

        Public Function GetInt32(index As Integer) As Integer
            Return AsInt32(DefAt(index))
        End Function

        ''' <summary>The geometry as AGF bytes (read them with MgAgfReaderWriter).</summary>
        Public Function GetGeometry(propertyName As String) As MgByteReader
            Return AsGeometry(DefOf(propertyName))
        End Function

        ' --- helpers ---

        Private Function DefAt(index As Integer) As MgPropertyDefinition
            Dim items As List(Of MgPropertyDefinition) = pClass.GetProperties.HostItems
            If index < 0 OrElse index >= items.Count Then Throw New MgException("Property index " & index & " out of range")
            Return items(index)
        End Function

        Private Function DefOf(propertyName As String) As MgPropertyDefinition
            Dim def As MgPropertyDefinition = pClass.GetProperties.HostFind(propertyName)
            If def Is Nothing Then Throw New MgException("Property '" & propertyName & "' not found in class " & pClass.HostName)
            Return def
        End Function

        Private Shared Function TypeOf_(def As MgPropertyDefinition) As Integer
            If TypeOf def Is MgGeometricPropertyDefinition Then Return MgPropertyType.Geometry
            Return DirectCast(def, MgDataPropertyDefinition).DataType
        End Function

        Private Function Current() As ShpFeature
            If pClosed Then Throw New MgException("MgFeatureReader: reader is closed")
            If pIndex < 0 OrElse pIndex >= pFeatures.Count Then Throw New MgException("MgFeatureReader: no current feature (call ReadNext)")
            Return pFeatures(pIndex)
        End Function

        Private Function ValueOf(def As MgPropertyDefinition) As Object
            Dim f As ShpFeature = Current()
            If TypeOf def Is MgGeometricPropertyDefinition Then Return f.Geometry
            If def.Name = ShpFeature.IdentityName Then Return f.FeatId
            Dim v As Object = Nothing
            f.Values.TryGetValue(def.Name, v)
            Return v
        End Function

        Private Function NotNull(def As MgPropertyDefinition) As Object
            Dim v As Object = ValueOf(def)
            If v Is Nothing Then Throw New MgException("Property '" & def.Name & "' is null")
            Return v
        End Function

        Private Function AsString(def As MgPropertyDefinition) As String
            If TypeOf def Is MgGeometricPropertyDefinition Then Throw New MgException("Property '" & def.Name & "' is a geometry, not a string")
            Dim v As Object = NotNull(def)
            If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Function AsDouble(def As MgPropertyDefinition) As Double
            Dim v As Object = NotNull(def)
            Select Case TypeOf_(def)
                Case MgPropertyType.Double, MgPropertyType.Single, MgPropertyType.Int16, MgPropertyType.Int32, MgPropertyType.Int64, MgPropertyType.Byte
                    Return Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)
                Case Else
                    Throw New MgException("Property '" & def.Name & "' is not numeric")
            End Select
        End Function

        Private Function AsInt32(def As MgPropertyDefinition) As Integer
            Dim v As Object = NotNull(def)
            Select Case TypeOf_(def)
                Case MgPropertyType.Int32, MgPropertyType.Int16, MgPropertyType.Byte
                    Return Convert.ToInt32(v, Globalization.CultureInfo.InvariantCulture)
                Case MgPropertyType.Int64
                    Dim l As Long = Convert.ToInt64(v, Globalization.CultureInfo.InvariantCulture)
                    If l < Integer.MinValue OrElse l > Integer.MaxValue Then Throw New MgException("Property '" & def.Name & "': value " & l & " does not fit Int32")
                    Return CInt(l)
                Case Else
                    Throw New MgException("Property '" & def.Name & "' is not an integer")
            End Select
        End Function

        Private Function AsGeometry(def As MgPropertyDefinition) As MgByteReader
            If Not TypeOf def Is MgGeometricPropertyDefinition Then Throw New MgException("Property '" & def.Name & "' is not a geometry")
            Dim g As NetTopologySuite.Geometries.Geometry = DirectCast(NotNull(def), NetTopologySuite.Geometries.Geometry)
            Return New MgByteReader(MgAgfReaderWriter.HostToBytes(g))
        End Function
    End Class

    ''' <summary>Reads schemas, classes and features of shapefile feature sources.</summary>
    Public Class MgFeatureService
        Inherits MgService

        Friend Sub New()
        End Sub

        ''' <summary>The one schema of a shapefile source.</summary>
        Public Function GetSchemas(resource As MgResourceIdentifier) As MgStringCollection
            ' Each service call here reopens the source through ShpSource, so only shapefile
            ' feature sources can be read, whereas the MapGuide feature service serves sources of
            ' any FDO provider.
            Dim src As ShpSource = ShpSource.Open(resource)
            Return New MgStringCollection({src.SchemaName})
        End Function

        ''' <summary>One class per shapefile of the source (names without the schema).</summary>
        Public Function GetClasses(resource As MgResourceIdentifier, schemaName As String) As MgStringCollection
            Dim src As ShpSource = ShpSource.Open(resource)
            If Not String.IsNullOrEmpty(schemaName) AndAlso Not String.Equals(schemaName, src.SchemaName, StringComparison.OrdinalIgnoreCase) Then
                Throw New MgException("Schema '" & schemaName & "' not found in " & resource.ToString)
            End If
            Return New MgStringCollection(src.Files.Select(Function(f) f.ClassName))
        End Function

        Public Function GetClassDefinition(resource As MgResourceIdentifier, schemaName As String, className As String) As MgClassDefinition
            Dim src As ShpSource = ShpSource.Open(resource)
            If Not String.IsNullOrEmpty(schemaName) AndAlso Not String.Equals(schemaName, src.SchemaName, StringComparison.OrdinalIgnoreCase) Then
                Throw New MgException("Schema '" & schemaName & "' not found in " & resource.ToString)
            End If
            Return ShpData.Read(src.FindClass(className), False).ClassDef
        End Function

        ''' <summary>All features of the class ("Schema:Class" or "Class").</summary>
        Public Function SelectFeatures(resource As MgResourceIdentifier, className As String, options As MgFeatureQueryOptions) As MgFeatureReader
            ' The options argument is ignored here and every feature of the class is returned,
            ' unlike MapGuide, which applies the filter and property selection given in the
            ' options.
            Dim src As ShpSource = ShpSource.Open(resource)
            Dim data As ShpData = ShpData.Read(src.FindClass(className), True)
            Return New MgFeatureReader(data.ClassDef, data.Features)
        End Function

        ''' <summary>The features whose identity is in the list, in file order.</summary>
        Friend Function HostSelectByIds(featureSourceId As String, className As String, featIds As ICollection(Of Integer)) As MgFeatureReader
            Dim src As ShpSource = ShpSource.Open(New MgResourceIdentifier(featureSourceId))
            Dim data As ShpData = ShpData.Read(src.FindClass(className), True)
            Return New MgFeatureReader(data.ClassDef, data.Features.Where(Function(f) featIds.Contains(f.FeatId)).ToList)
        End Function

        Friend Function HostReadAll(featureSourceId As String, className As String) As ShpData
            Dim src As ShpSource = ShpSource.Open(New MgResourceIdentifier(featureSourceId))
            Return ShpData.Read(src.FindClass(className), True)
        End Function

        Friend Sub HostAppend(featureSourceId As String, className As String, features As List(Of ShpFeature))
            Dim src As ShpSource = ShpSource.Open(New MgResourceIdentifier(featureSourceId))
            ShpData.Append(src.FindClass(className), features)
        End Sub
    End Class

#End Region

End Namespace
