Imports System.Xml.Serialization

Namespace OSGeo.MapGuide.Schema.LayerDefinition

    ''' <summary>
    ''' Root LayerDefinition element in no namespace, declared inline like the other root classes of
    ''' this schema. Only a vector layer can be held in Item; it is written as VectorLayerDefinition.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute("LayerDefinition", [Namespace]:="", IsNullable:=False)> _
    Public Class LayerDefinition

        Private itemField As Object

        ''' <summary>
        ''' version has no default, so it is omitted while Nothing.
        ''' </summary>
        Private versionField As String

        ''' <summary>
        ''' A VectorLayerDefinitionType is written as VectorLayerDefinition. Any other runtime type
        ''' makes serialization throw, and Nothing writes no element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("VectorLayerDefinition", GetType(VectorLayerDefinitionType))> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property version() As String
            Get
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                Me.versionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The serializer writes the members in declaration order: ResourceId, FeatureName,
    ''' FeatureNameType, Geometry, then one VectorScaleRange element per range.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class VectorLayerDefinitionType

        Private resourceIdField As String

        Private featureNameField As String

        ''' <summary>
        ''' Not assigned by the callers, so it keeps FeatureClass, the enum's zero member. It has no
        ''' Specified flag and is always written.
        ''' </summary>
        Private featureNameTypeField As FeatureNameFormatType

        Private geometryField As String

        Private vectorScaleRangeField() As VectorScaleRangeType

        Public Property ResourceId() As String
            Get
                Return Me.resourceIdField
            End Get
            Set(ByVal value As String)
                Me.resourceIdField = value
            End Set
        End Property

        Public Property FeatureName() As String
            Get
                Return Me.featureNameField
            End Get
            Set(ByVal value As String)
                Me.featureNameField = value
            End Set
        End Property

        Public Property FeatureNameType() As FeatureNameFormatType
            Get
                Return Me.featureNameTypeField
            End Get
            Set(ByVal value As FeatureNameFormatType)
                Me.featureNameTypeField = value
            End Set
        End Property

        Public Property Geometry() As String
            Get
                Return Me.geometryField
            End Get
            Set(ByVal value As String)
                Me.geometryField = value
            End Set
        End Property

        ''' <summary>
        ''' Each entry becomes its own VectorScaleRange element with no wrapper, in array order.
        ''' Nothing entries are skipped, so an array with an unused last slot writes one range.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("VectorScaleRange")> _
        Public Property VectorScaleRange() As VectorScaleRangeType()
            Get
                Return Me.vectorScaleRangeField
            End Get
            Set(ByVal value As VectorScaleRangeType())
                Me.vectorScaleRangeField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum FeatureNameFormatType

        '''<remarks/>
        FeatureClass
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class VectorScaleRangeType

        Private minScaleField As Double

        Private minScaleFieldSpecified As Boolean

        Private maxScaleField As Double

        Private maxScaleFieldSpecified As Boolean

        Private itemsField() As Object

        ''' <summary>
        ''' MinScale is written only while MinScaleSpecified is True, as in GridScaleRangeType. An
        ''' absent MinScale or MaxScale leaves the range unbounded on that side.
        ''' </summary>
        Public Property MinScale() As Double
            Get
                Return Me.minScaleField
            End Get
            Set(ByVal value As Double)
                Me.minScaleField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MinScaleSpecified() As Boolean
            Get
                Return Me.minScaleFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.minScaleFieldSpecified = value
            End Set
        End Property

        Public Property MaxScale() As Double
            Get
                Return Me.maxScaleField
            End Get
            Set(ByVal value As Double)
                Me.maxScaleField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MaxScaleSpecified() As Boolean
            Get
                Return Me.maxScaleFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.maxScaleFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The runtime type of each entry picks its element: AreaTypeStyleType is written as
        ''' AreaTypeStyle, PointTypeStyleType as PointTypeStyle, and a LineRuleType array as
        ''' LineTypeStyle holding one LineRule element per rule. Reading gives back the same types,
        ''' so a LineTypeStyle entry comes back as LineRuleType(). Nothing entries are skipped, and
        ''' any other type makes serialization throw.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AreaTypeStyle", GetType(AreaTypeStyleType)), _
         System.Xml.Serialization.XmlElementAttribute("LineTypeStyle", GetType(LineRuleType())), _
         System.Xml.Serialization.XmlElementAttribute("PointTypeStyle", GetType(PointTypeStyleType))> _
        Public Property Items() As Object()
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As Object())
                Me.itemsField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaTypeStyleType

        Private areaRuleField() As AreaRuleType

        ''' <summary>
        ''' Each entry becomes its own AreaRule element with no wrapper, in array order. Null writes
        ''' none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AreaRule")> _
        Public Property AreaRule() As AreaRuleType()
            Get
                Return Me.areaRuleField
            End Get
            Set(ByVal value As AreaRuleType())
                Me.areaRuleField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaRuleType

        Private legendLabelField As String

        ''' <summary>
        ''' The filter text is stored and written unchanged. Nothing omits the element.
        ''' </summary>
        Private filterField As String

        Private itemField As AreaSymbolizationFillType

        Public Property LegendLabel() As String
            Get
                Return Me.legendLabelField
            End Get
            Set(ByVal value As String)
                Me.legendLabelField = value
            End Set
        End Property

        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(ByVal value As String)
                Me.filterField = value
            End Set
        End Property

        ''' <summary>
        ''' This is written as AreaSymbolization2D, not Item, in the same way as
        ''' PointRuleType.Item.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AreaSymbolization2D")> _
        Public Property Item() As AreaSymbolizationFillType
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As AreaSymbolizationFillType)
                Me.itemField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Units for StrokeType and SymbolType. The member names are the XML text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum LengthUnitType

        '''<remarks/>
        Centimeters

        '''<remarks/>
        Meters

        '''<remarks/>
        Points

        '''<remarks/>
        Pixels
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum SizeContextType

        '''<remarks/>
        DeviceUnits

        '''<remarks/>
        MappingUnits
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum ShapeType

        '''<remarks/>
        Square
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum UsageContextType

        '''<remarks/>
        Unspecified
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum GeometryContextType

        '''<remarks/>
        Unspecified
    End Enum

    ''' <summary>
    ''' Zero member only, so that a TextSymbolType with an unassigned BackgroundStyle can still be
    ''' written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute()> _
    Public Enum BackgroundStyleType

        '''<remarks/>
        Transparent
    End Enum

    ''' <summary>
    ''' Choice identifier of GridColorType.Item. The member names must equal the element names
    ''' listed on that property. IncludeInSchema False keeps the enum out of any generated schema.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=False)> _
    Public Enum ItemChoiceType

        '''<remarks/>
        Band

        '''<remarks/>
        Bands

        '''<remarks/>
        ExplicitColor
    End Enum

    ''' <summary>
    ''' Base of the entries of SimpleSymbolDefinition.Graphics. It has no members of its own.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Image)), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Path)), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Text))> _
    Public Class GraphicBase
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class Path
        Inherits GraphicBase
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class Text
        Inherits GraphicBase
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointUsage
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class LineUsage
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaUsage
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ParameterDefinition
    End Class

    ''' <summary>
    ''' Adds only the XML type name to LineRuleType, declared in LayerDefinition-v16.4.0.vb. A
    ''' LineRuleType array stored in VectorScaleRangeType.Items names each entry after this type
    ''' name, since XmlArrayItem cannot be combined with the XmlElement list there. With it the
    ''' entries are written and read as LineRule, as inside LineTypeStyleType; without it they
    ''' would be LineRuleType elements.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute("LineRule")> _
    Partial Public Class LineRuleType
    End Class
End Namespace
