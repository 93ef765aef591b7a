Namespace OSGeo.MapGuide.Schema.FeatureSource

    'FeatureSource.vb Klasse erzeugt aus xml und Sampel
    'LayerDefinition.vb Klasse erzeugt aus xsd

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlRootAttribute("FeatureSource", [Namespace]:="", IsNullable:=False)>
    Public Class FeatureSourceType

        ''' <summary>
        ''' Root FeatureSource element in no namespace. The arrays below are written as repeated
        ''' sibling elements without a wrapper, and Nothing writes none.
        ''' </summary>
        Private providerField As String

        ''' <summary>
        ''' Starts as Nothing. Both Nothing and a zero-length array write no Parameter elements, so
        ''' the written XML cannot tell the two cases apart.
        ''' </summary>
        Private parameterField() As NameValuePairType

        ''' <summary>
        ''' Each SpatialContextType entry writes one element with its Name and CoordinateSystem
        ''' children. Nothing here checks that names are unique, so two entries with the same Name
        ''' are both written.
        ''' </summary>
        Private supplementalSpatialContextInfoField() As SpatialContextType

        ''' <summary>
        ''' Held as plain text. The serializer escapes characters such as &lt; and &amp; when
        ''' writing, so an embedded XML document is stored as escaped text inside
        ''' ConfigurationDocument, not as child elements.
        ''' </summary>
        Private configurationDocumentField As String

        ''' <summary>
        ''' Nothing omits the LongTransaction element. An empty string writes an empty element that
        ''' reads back as an empty string, so the two states stay distinct through a round trip.
        ''' </summary>
        Private longTransactionField As String

        ''' <summary>
        ''' Stores the caller's array as given. Each FeatureSourceTypeExtension entry is serialized
        ''' on its own, and two entries may share a Name because nothing here compares them.
        ''' </summary>
        Private extensionField() As FeatureSourceTypeExtension

        ''' <summary>
        ''' version is an attribute with no default, so it is omitted while Nothing.
        ''' </summary>
        Private versionField As String

        ''' <summary>
        ''' There is no XmlElement attribute, so the element is named Provider after the property.
        ''' Renaming the property renames the element, and documents written earlier would no longer
        ''' fill it on read.
        ''' </summary>
        Public Property Provider() As String
            Get
                Return Me.providerField
            End Get
            Set(ByVal value As String)
                Me.providerField = value
            End Set
        End Property

        ''' <summary>
        ''' Each entry becomes one Parameter element, in array order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Parameter")>
        Public Property Parameter() As NameValuePairType()
            Get
                ' Returns the stored array itself rather than a copy. Changing an entry through
                ' the returned reference changes this object and what is written next.
                Return Me.parameterField
            End Get
            Set(ByVal value As NameValuePairType())
                ' Keeps the caller's array reference, so later edits the caller makes to that
                ' array also appear here.
                Me.parameterField = value
            End Set
        End Property

        ''' <summary>
        ''' Same unwrapped form: one SupplementalSpatialContextInfo element per entry.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("SupplementalSpatialContextInfo")>
        Public Property SupplementalSpatialContextInfo() As SpatialContextType()
            Get
                Return Me.supplementalSpatialContextInfoField
            End Get
            Set(ByVal value As SpatialContextType())
                Me.supplementalSpatialContextInfoField = value
            End Set
        End Property

        ''' <summary>
        ''' The element name ConfigurationDocument comes from the property name, and reading
        ''' restores the unescaped text.
        ''' </summary>
        Public Property ConfigurationDocument() As String
            Get
                Return Me.configurationDocumentField
            End Get
            Set(ByVal value As String)
                Me.configurationDocumentField = value
            End Set
        End Property

        Public Property LongTransaction() As String
            Get
                Return Me.longTransactionField
            End Get
            Set(ByVal value As String)
                Me.longTransactionField = value
            End Set
        End Property

        ''' <summary>
        ''' One Extension element per entry, each with its own calculated properties and relates.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Extension")>
        Public Property Extension() As FeatureSourceTypeExtension()
            Get
                ' Same reference behaviour as Parameter: the returned array is the stored one.
                Return Me.extensionField
            End Get
            Set(ByVal value As FeatureSourceTypeExtension())
                Me.extensionField = value
            End Set
        End Property

        ''' <summary>
        ''' With no name given, the attribute takes the property's name exactly, so the lowercase
        ''' spelling version is what appears in the XML and what reading matches.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property version() As String
            Get
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                ' Any string is accepted, and no format check happens here.
                Me.versionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Name and Value are written as child elements, not attributes. A Nothing member omits its
    ''' element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class NameValuePairType

        ''' <summary>
        ''' Nothing checks that Name is non-empty or unique across the Parameter array, so duplicate
        ''' names are written as given.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Value is free text. Numbers or booleans must be turned into strings before assignment,
        ''' and no conversion happens on read.
        ''' </summary>
        Private valueField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs a feature class property with an attribute class property within one relate.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class RelatePropertyType

        ''' <summary>
        ''' Both properties are free text. Nothing here verifies that either one names an existing
        ''' property in the feature or attribute class.
        ''' </summary>
        Private featureClassPropertyField As String

        Private attributeClassPropertyField As String

        Public Property FeatureClassProperty() As String
            Get
                Return Me.featureClassPropertyField
            End Get
            Set(ByVal value As String)
                Me.featureClassPropertyField = value
            End Set
        End Property

        Public Property AttributeClassProperty() As String
            Get
                Return Me.attributeClassPropertyField
            End Get
            Set(ByVal value As String)
                Me.attributeClassPropertyField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Relate to the class AttributeClass in the resource ResourceId. RelateProperty entries repeat
    ''' without a wrapper.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class AttributeRelateType

        ''' <summary>
        ''' Nothing and an empty array both write no RelateProperty elements.
        ''' </summary>
        Private relatePropertyField() As RelatePropertyType

        Private attributeClassField As String

        ''' <summary>
        ''' Stored as text, with no check that it names an existing resource.
        ''' </summary>
        Private resourceIdField As String

        Private nameField As String

        ''' <summary>
        ''' Each entry becomes one RelateProperty element in array order, so the order of pairs in
        ''' the array is their order in the output.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("RelateProperty")>
        Public Property RelateProperty() As RelatePropertyType()
            Get
                Return Me.relatePropertyField
            End Get
            Set(ByVal value As RelatePropertyType())
                Me.relatePropertyField = value
            End Set
        End Property

        Public Property AttributeClass() As String
            Get
                Return Me.attributeClassField
            End Get
            Set(ByVal value As String)
                Me.attributeClassField = value
            End Set
        End Property

        Public Property ResourceId() As String
            Get
                Return Me.resourceIdField
            End Get
            Set(ByVal value As String)
                Me.resourceIdField = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Name and expression are stored as plain text and are not parsed here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class CalculatedPropertyType

        ''' <summary>
        ''' Written as its own child element. Nothing checks that it differs from other calculated
        ''' properties in the same extension.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Expression text is escaped on write and unescaped on read, so operators such as &lt;
        ''' survive the round trip unchanged.
        ''' </summary>
        Private expressionField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property Expression() As String
            Get
                Return Me.expressionField
            End Get
            Set(ByVal value As String)
                Me.expressionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Coordinate system text for the named spatial context.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class SpatialContextType

        Private nameField As String

        ''' <summary>
        ''' Kept verbatim with no parse step, so a malformed definition is only noticed by whatever
        ''' code reads it later.
        ''' </summary>
        Private coordinateSystemField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property CoordinateSystem() As String
            Get
                Return Me.coordinateSystemField
            End Get
            Set(ByVal value As String)
                Me.coordinateSystemField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Anonymous type nested in FeatureSource. CalculatedProperty and AttributeRelate repeat as
    ''' unwrapped elements, while Name and FeatureClass are single elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class FeatureSourceTypeExtension

        ''' <summary>
        ''' Nothing and an empty array both write no CalculatedProperty elements for this extension.
        ''' </summary>
        Private calculatedPropertyField() As CalculatedPropertyType

        ''' <summary>
        ''' Stores the array reference as given. Each AttributeRelateType entry carries its own
        ''' RelateProperty pairs.
        ''' </summary>
        Private attributeRelateField() As AttributeRelateType

        Private nameField As String

        ''' <summary>
        ''' FeatureClass is plain text, stored and written unchanged with no lookup against any
        ''' schema.
        ''' </summary>
        Private featureClassField As String

        <System.Xml.Serialization.XmlElementAttribute("CalculatedProperty")>
        Public Property CalculatedProperty() As CalculatedPropertyType()
            Get
                Return Me.calculatedPropertyField
            End Get
            Set(ByVal value As CalculatedPropertyType())
                Me.calculatedPropertyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("AttributeRelate")>
        Public Property AttributeRelate() As AttributeRelateType()
            Get
                Return Me.attributeRelateField
            End Get
            Set(ByVal value As AttributeRelateType())
                Me.attributeRelateField = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property FeatureClass() As String
            Get
                Return Me.featureClassField
            End Get
            Set(ByVal value As String)
                Me.featureClassField = value
            End Set
        End Property
    End Class

End Namespace
