' Holds the symbol, stroke, fill, raster-colour and style-rule parts of a layer definition as
' plain classes that XmlSerializer maps to and from XML elements; there is no logic beyond storing
' values. Data flows downward through nested properties: a type style such as PointTypeStyleType
' or CompositeTypeStyle owns an array of rules. Each rule carries a filter, a legend label and a
' symbolization, which in turn holds a symbol, stroke, fill or symbol instance. Where one slot
' accepts several element kinds, an Object or base-typed Item property with several XmlElement
' attributes works both ways: the runtime type chooses the element name on write, and the element
' name chooses the type on read. Optional value-type members are paired with XmlIgnore'd Specified
' flags, and defaulted members pair a constructor assignment with a matching DefaultValue so
' default values are left out of the output.
Imports System.Xml.Serialization

Namespace OSGeo.MapGuide.Schema.LayerDefinition

    ''' <summary>
    ''' Inline symbol reference with an unnamed schema type; AnonymousType:=True tells XmlSerializer
    ''' this type has no schema type name of its own to refer to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class W2DSymbolTypeW2DSymbol

        ''' <summary>
        ''' Typed Object, so XmlSerializer writes whatever is stored with an xsi:type attribute
        ''' naming its runtime type; a String stored here becomes an element typed xsd:string.
        ''' Nothing in the class restricts what may be stored.
        ''' </summary>
        Private resourceIdField As Object

        ''' <summary>
        ''' Same Object typing as ResourceId; either member may be left Nothing, and XmlSerializer
        ''' then writes no element for it.
        ''' </summary>
        Private libraryItemNameField As Object

        Public Property ResourceId() As Object
            Get
                Return Me.resourceIdField
            End Get
            Set(ByVal value As Object)
                Me.resourceIdField = value
            End Set
        End Property

        Public Property LibraryItemName() As Object
            Get
                Return Me.libraryItemNameField
            End Get
            Set(ByVal value As Object)
                Me.libraryItemNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Point symbol drawn from a font character; its three style Booleans are optional, and each is
    ''' written only when its Specified flag is set.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FontSymbolType
        Inherits SymbolType

        Private fontNameField As String

        ''' <summary>
        ''' Kept as a String rather than a Char, so the text is written verbatim and may hold more
        ''' than one character; nothing here checks its length.
        ''' </summary>
        Private characterField As String

        ''' <summary>
        ''' A Boolean cannot be Nothing, so whether Bold appears in the XML is decided by
        ''' boldFieldSpecified, not by this value.
        ''' </summary>
        Private boldField As Boolean

        Private boldFieldSpecified As Boolean

        Private italicField As Boolean

        Private italicFieldSpecified As Boolean

        Private underlinedField As Boolean

        Private underlinedFieldSpecified As Boolean

        Private foregroundColorField As String

        Private extendedData1Field As ExtendedDataType

        Public Property FontName() As String
            Get
                Return Me.fontNameField
            End Get
            Set(ByVal value As String)
                Me.fontNameField = value
            End Set
        End Property

        Public Property Character() As String
            Get
                Return Me.characterField
            End Get
            Set(ByVal value As String)
                Me.characterField = value
            End Set
        End Property

        Public Property Bold() As Boolean
            Get
                Return Me.boldField
            End Get
            Set(ByVal value As Boolean)
                Me.boldField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer's Specified convention applies here. When False, Bold is left out of the
        ''' output even if it is True: Bold = True with BoldSpecified = False writes no Bold
        ''' element. When reading, the serializer sets this True if a Bold element was present.
        ''' Setting Bold alone does not touch this flag.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property BoldSpecified() As Boolean
            Get
                Return Me.boldFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.boldFieldSpecified = value
            End Set
        End Property

        Public Property Italic() As Boolean
            Get
                Return Me.italicField
            End Get
            Set(ByVal value As Boolean)
                Me.italicField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as BoldSpecified, applied to Italic; code that changes Italic must also set
        ''' this to True for the change to reach the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ItalicSpecified() As Boolean
            Get
                Return Me.italicFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.italicFieldSpecified = value
            End Set
        End Property

        Public Property Underlined() As Boolean
            Get
                Return Me.underlinedField
            End Get
            Set(ByVal value As Boolean)
                Me.underlinedField = value
            End Set
        End Property

        ''' <summary>
        ''' Same pairing for Underlined. After reading XML with no Underlined element, this stays
        ''' False and Underlined stays False, so only this flag tells "absent" from "false".
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property UnderlinedSpecified() As Boolean
            Get
                Return Me.underlinedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.underlinedFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Colour is kept as raw text; no colour format is parsed or checked in this class.
        ''' </summary>
        Public Property ForegroundColor() As String
            Get
                Return Me.foregroundColorField
            End Get
            Set(ByVal value As String)
                Me.foregroundColorField = value
            End Set
        End Property

        ''' <summary>
        ''' ExtendedDataType is not interpreted here; the object is only carried through
        ''' serialization under the element name ExtendedData1, and Nothing writes no element.
        ''' </summary>
        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Point symbol whose image is held in one Item slot, as either embedded bytes or a reference
    ''' object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ImageSymbolType
        Inherits SymbolType

        ''' <summary>
        ''' Holds either a Byte() or an ImageSymbolTypeImage; any other type has no element name
        ''' mapped to it, so XmlSerializer cannot write it.
        ''' </summary>
        Private itemField As Object

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' The runtime type picks the element. A Byte() is written as Content in hexBinary form,
        ''' two hex digits per byte, so the bytes 0x1F, 0xA0 become the text 1FA0. An
        ''' ImageSymbolTypeImage is written as Image. Reading reverses this, choosing the type from
        ''' the element name.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Content", GetType(Byte()), DataType:="hexBinary"), _
         System.Xml.Serialization.XmlElementAttribute("Image", GetType(ImageSymbolTypeImage))> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unnamed inline type for the Image choice of ImageSymbolType.Item. It has the same two
    ''' Object-typed members as W2DSymbolTypeW2DSymbol, but the classes share no base type, so one
    ''' cannot be assigned where the other is declared.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class ImageSymbolTypeImage

        ''' <summary>
        ''' Object typing again: a String stored here is written with an xsi:type attribute, as in
        ''' W2DSymbolTypeW2DSymbol.
        ''' </summary>
        Private resourceIdField As Object

        Private libraryItemNameField As Object

        Public Property ResourceId() As Object
            Get
                Return Me.resourceIdField
            End Get
            Set(ByVal value As Object)
                Me.resourceIdField = value
            End Set
        End Property

        Public Property LibraryItemName() As Object
            Get
                Return Me.libraryItemNameField
            End Get
            Set(ByVal value As Object)
                Me.libraryItemNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Point symbol built from a shape with an optional interior fill and outline edge, reusing
    ''' FillType and StrokeType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MarkSymbolType
        Inherits SymbolType

        Private shapeField As ShapeType

        ''' <summary>
        ''' Reference-typed members such as FillType and StrokeType need no Specified flag; Nothing
        ''' simply means the element is not written.
        ''' </summary>
        Private fillField As FillType

        ''' <summary>
        ''' The outline stroke is written under the element name Edge, not Stroke, because
        ''' XmlSerializer names the element after the property here.
        ''' </summary>
        Private edgeField As StrokeType

        Private extendedData1Field As ExtendedDataType

        Public Property Shape() As ShapeType
            Get
                Return Me.shapeField
            End Get
            Set(ByVal value As ShapeType)
                Me.shapeField = value
            End Set
        End Property

        Public Property Fill() As FillType
            Get
                Return Me.fillField
            End Get
            Set(ByVal value As FillType)
                Me.fillField = value
            End Set
        End Property

        Public Property Edge() As StrokeType
            Get
                Return Me.edgeField
            End Get
            Set(ByVal value As StrokeType)
                Me.edgeField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Fill description shared by MarkSymbolType.Fill and AreaSymbolizationFillType.Fill. Pattern
    ''' and colours are kept as text, so their format is whatever the caller stores.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FillType

        Private fillPatternField As String

        Private foregroundColorField As String

        Private backgroundColorField As String

        Private extendedData1Field As ExtendedDataType

        Public Property FillPattern() As String
            Get
                Return Me.fillPatternField
            End Get
            Set(ByVal value As String)
                Me.fillPatternField = value
            End Set
        End Property

        Public Property ForegroundColor() As String
            Get
                Return Me.foregroundColorField
            End Get
            Set(ByVal value As String)
                Me.foregroundColorField = value
            End Set
        End Property

        Public Property BackgroundColor() As String
            Get
                Return Me.backgroundColorField
            End Get
            Set(ByVal value As String)
                Me.backgroundColorField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Line style, thickness, colour and sizing, used as MarkSymbolType.Edge, as
    ''' AreaSymbolizationFillType.Stroke and for each LineSymbolization2D of LineRuleType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class StrokeType

        Private lineStyleField As String

        ''' <summary>
        ''' Thickness is text rather than a number, so it is not parsed here; the Unit and
        ''' SizeContext stored beside it are kept with it but not applied by this class.
        ''' </summary>
        Private thicknessField As String

        Private colorField As String

        Private unitField As LengthUnitType

        ''' <summary>
        ''' SizeContextType is an enum, since SymbolInstance uses one of its values as a
        ''' DefaultValue argument. Here it has no DefaultValue or Specified flag, so it is always
        ''' written, holding the enum's zero value when never set.
        ''' </summary>
        Private sizeContextField As SizeContextType

        Private extendedData1Field As ExtendedDataType

        Public Property LineStyle() As String
            Get
                Return Me.lineStyleField
            End Get
            Set(ByVal value As String)
                Me.lineStyleField = value
            End Set
        End Property

        Public Property Thickness() As String
            Get
                Return Me.thicknessField
            End Get
            Set(ByVal value As String)
                Me.thicknessField = value
            End Set
        End Property

        Public Property Color() As String
            Get
                Return Me.colorField
            End Get
            Set(ByVal value As String)
                Me.colorField = value
            End Set
        End Property

        Public Property Unit() As LengthUnitType
            Get
                Return Me.unitField
            End Get
            Set(ByVal value As LengthUnitType)
                Me.unitField = value
            End Set
        End Property

        Public Property SizeContext() As SizeContextType
            Get
                Return Me.sizeContextField
            End Get
            Set(ByVal value As SizeContextType)
                Me.sizeContextField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Colour source for a raster grid: one of three alternatives in a single Item slot, namely a
    ''' band name, a set of red, green and blue bands, or an explicit colour.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorType

        ''' <summary>
        ''' Holds a String for either Band or ExplicitColor, or a GridColorBandsType for Bands;
        ''' which String case applies cannot be told from the value and is recorded in
        ''' itemElementNameField.
        ''' </summary>
        Private itemField As Object

        ''' <summary>
        ''' Must agree with itemField; this pair is the only thing that separates the two String
        ''' alternatives.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Band and ExplicitColor both map to String, so the runtime type cannot choose the element
        ''' name; XmlChoiceIdentifier makes XmlSerializer take the name from ItemElementName
        ''' instead. To write an explicit colour, set Item to the colour text and ItemElementName to
        ''' ItemChoiceType's ExplicitColor value. If ItemElementName is left at Band, the same text
        ''' is written as a Band element. A choice that does not fit the stored type, such as Band
        ''' with a GridColorBandsType, is rejected on write.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Band", GetType(String)), _
         System.Xml.Serialization.XmlElementAttribute("Bands", GetType(GridColorBandsType)), _
         System.Xml.Serialization.XmlElementAttribute("ExplicitColor", GetType(String)), _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this out of the XML as its own element; on read, the serializer fills it
        ''' from the element name it found, so it names the element that produced Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ItemElementName() As ItemChoiceType
            Get
                Return Me.itemElementNameField
            End Get
            Set(ByVal value As ItemChoiceType)
                Me.itemElementNameField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Assigns one source band to each output channel through three separate ChannelBandType
    ''' objects; any of them may be Nothing and is then not written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorBandsType

        Private redBandField As ChannelBandType

        Private greenBandField As ChannelBandType

        Private blueBandField As ChannelBandType

        Public Property RedBand() As ChannelBandType
            Get
                Return Me.redBandField
            End Get
            Set(ByVal value As ChannelBandType)
                Me.redBandField = value
            End Set
        End Property

        Public Property GreenBand() As ChannelBandType
            Get
                Return Me.greenBandField
            End Get
            Set(ByVal value As ChannelBandType)
                Me.greenBandField = value
            End Set
        End Property

        Public Property BlueBand() As ChannelBandType
            Get
                Return Me.blueBandField
            End Get
            Set(ByVal value As ChannelBandType)
                Me.blueBandField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One colour channel: the source band name, plus optional low and high limits on the band
    ''' values and on the resulting channel value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ChannelBandType

        ''' <summary>
        ''' The band name is a reference type, so Nothing means it is omitted, unlike the numeric
        ''' limits below, which need Specified flags.
        ''' </summary>
        Private bandField As String

        ''' <summary>
        ''' Double limit written only when LowBandSpecified is True, so a limit of 0.0 can be told
        ''' apart from no limit at all.
        ''' </summary>
        Private lowBandField As Double

        Private lowBandFieldSpecified As Boolean

        Private highBandField As Double

        Private highBandFieldSpecified As Boolean

        ''' <summary>
        ''' Byte restricts the channel limit to 0 through 255; a larger value such as 300 cannot be
        ''' stored, and reading 300 from XML fails to convert.
        ''' </summary>
        Private lowChannelField As Byte

        Private lowChannelFieldSpecified As Boolean

        Private highChannelField As Byte

        Private highChannelFieldSpecified As Boolean

        Private extendedData1Field As ExtendedDataType

        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(ByVal value As String)
                Me.bandField = value
            End Set
        End Property

        Public Property LowBand() As Double
            Get
                Return Me.lowBandField
            End Get
            Set(ByVal value As Double)
                Me.lowBandField = value
            End Set
        End Property

        ''' <summary>
        ''' Controls writing of LowBand: LowBand = 12.5 with LowBandSpecified = False writes no
        ''' LowBand element, and reading that XML back leaves LowBand at 0.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property LowBandSpecified() As Boolean
            Get
                Return Me.lowBandFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.lowBandFieldSpecified = value
            End Set
        End Property

        Public Property HighBand() As Double
            Get
                Return Me.highBandField
            End Get
            Set(ByVal value As Double)
                Me.highBandField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule for HighBand; nothing here checks that LowBand is below HighBand when both are
        ''' specified.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property HighBandSpecified() As Boolean
            Get
                Return Me.highBandFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.highBandFieldSpecified = value
            End Set
        End Property

        Public Property LowChannel() As Byte
            Get
                Return Me.lowChannelField
            End Get
            Set(ByVal value As Byte)
                Me.lowChannelField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule for LowChannel; a LowChannel of 0 is written only if this flag is True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property LowChannelSpecified() As Boolean
            Get
                Return Me.lowChannelFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.lowChannelFieldSpecified = value
            End Set
        End Property

        Public Property HighChannel() As Byte
            Get
                Return Me.highChannelField
            End Get
            Set(ByVal value As Byte)
                Me.highChannelField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule for HighChannel. Each of the four limits has its own flag, so any combination
        ''' of them may be present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property HighChannelSpecified() As Boolean
            Get
                Return Me.highChannelFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.highChannelFieldSpecified = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Legend text for an override: a description and a category format string, both stored exactly
    ''' as given.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ThemeLabel

        Private descriptionField As String

        Private categoryFormatField As String

        Private extendedData1Field As ExtendedDataType

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        Public Property CategoryFormat() As String
            Get
                Return Me.categoryFormatField
            End Get
            Set(ByVal value As String)
                Me.categoryFormatField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One parameter override: the target symbol name, the parameter identifier and the replacement
    ''' value, plus an optional theme label.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class Override

        ''' <summary>
        ''' The symbol is named by text only; nothing here checks that the name matches any symbol
        ''' definition.
        ''' </summary>
        Private symbolNameField As String

        Private parameterIdentifierField As String

        ''' <summary>
        ''' The replacement value is kept as text; no conversion or check against the parameter
        ''' happens in this class.
        ''' </summary>
        Private parameterValueField As String

        Private themeLabelField As ThemeLabel

        Private extendedData1Field As ExtendedDataType

        Public Property SymbolName() As String
            Get
                Return Me.symbolNameField
            End Get
            Set(ByVal value As String)
                Me.symbolNameField = value
            End Set
        End Property

        Public Property ParameterIdentifier() As String
            Get
                Return Me.parameterIdentifierField
            End Get
            Set(ByVal value As String)
                Me.parameterIdentifierField = value
            End Set
        End Property

        Public Property ParameterValue() As String
            Get
                Return Me.parameterValueField
            End Get
            Set(ByVal value As String)
                Me.parameterValueField = value
            End Set
        End Property

        ''' <summary>
        ''' The property shares its name with the ThemeLabel class; it is written as a ThemeLabel
        ''' element and omitted when Nothing.
        ''' </summary>
        Public Property ThemeLabel() As ThemeLabel
            Get
                Return Me.themeLabelField
            End Get
            Set(ByVal value As ThemeLabel)
                Me.themeLabelField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Container for any number of Override entries, attached to a SymbolInstance through its
    ''' ParameterOverrides property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ParameterOverrides

        Private overrideField() As [Override]

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' XmlElement on an array makes each entry a repeated Override sibling directly inside
        ''' ParameterOverrides, with no wrapping element; three entries give three Override elements
        ''' in array order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Override")> _
        Public Property [Override]() As [Override]()
            Get
                Return Me.overrideField
            End Get
            Set(ByVal value As [Override]())
                Me.overrideField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Places one symbol definition inside a composite symbolization and sets how it is scaled,
    ''' offset, drawn and excluded; most settings start at a default and are written only when they
    ''' differ from it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class SymbolInstance

        ''' <summary>
        ''' Holds the symbol itself: an inline CompoundSymbolDefinition or SimpleSymbolDefinition,
        ''' or a String resource reference.
        ''' </summary>
        Private itemField As Object

        Private parameterOverridesField As ParameterOverrides

        ''' <summary>
        ''' Scale, offsets, flags and rendering pass are all strings, not numbers or Booleans, so
        ''' any text can be stored and nothing here parses or validates it.
        ''' </summary>
        Private scaleXField As String

        Private scaleYField As String

        Private insertionOffsetXField As String

        Private insertionOffsetYField As String

        Private sizeContextField As SizeContextType

        Private drawLastField As String

        Private checkExclusionRegionField As String

        Private addToExclusionRegionField As String

        Private positioningAlgorithmField As String

        Private renderingPassField As String

        Private usageContextField As UsageContextType

        Private geometryContextField As GeometryContextType

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Sets each defaulted member to the same value as its DefaultValue attribute. Keeping the
        ''' two in step means a new instance writes none of these elements, and a member whose
        ''' element is missing from the XML keeps this constructor value, which equals the declared
        ''' default.
        ''' </summary>
        Public Sub New()
            Me.scaleXField = "1.0"
            Me.scaleYField = "1.0"
            Me.insertionOffsetXField = "0.0"
            Me.insertionOffsetYField = "0.0"
            Me.sizeContextField = SizeContextType.DeviceUnits
            Me.drawLastField = "false"
            Me.checkExclusionRegionField = "false"
            Me.addToExclusionRegionField = "false"
            ' Must match the "0" on RenderingPass. If this line said "1" while the attribute still
            ' said "0", a new instance would write RenderingPass as 1. An instance set to "0"
            ' would write nothing and then read back as "1".
            Me.renderingPassField = "0"
            Me.usageContextField = UsageContextType.Unspecified
            Me.geometryContextField = GeometryContextType.Unspecified
        End Sub

        ''' <summary>
        ''' The three alternatives have distinct types, so unlike GridColorType.Item the runtime
        ''' type alone picks the element name and no choice identifier is needed: a String becomes
        ''' ResourceId, and each definition class becomes its own element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("CompoundSymbolDefinition", GetType(CompoundSymbolDefinition)), _
         System.Xml.Serialization.XmlElementAttribute("ResourceId", GetType(String)), _
         System.Xml.Serialization.XmlElementAttribute("SimpleSymbolDefinition", GetType(SimpleSymbolDefinition))> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing writes no ParameterOverrides element; a ParameterOverrides object whose Override
        ''' array is Nothing still writes an empty ParameterOverrides element.
        ''' </summary>
        Public Property ParameterOverrides() As ParameterOverrides
            Get
                Return Me.parameterOverridesField
            End Get
            Set(ByVal value As ParameterOverrides)
                Me.parameterOverridesField = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue compares the exact string: "1.0" is omitted, but "1" or "1.00" is written
        ''' even though it means the same scale, because the comparison is textual.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("1.0")> _
        Public Property ScaleX() As String
            Get
                Return Me.scaleXField
            End Get
            Set(ByVal value As String)
                Me.scaleXField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("1.0")> _
        Public Property ScaleY() As String
            Get
                Return Me.scaleYField
            End Get
            Set(ByVal value As String)
                Me.scaleYField = value
            End Set
        End Property

        ''' <summary>
        ''' Same textual default rule with "0.0", so an offset stored as "0" is still written.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("0.0")> _
        Public Property InsertionOffsetX() As String
            Get
                Return Me.insertionOffsetXField
            End Get
            Set(ByVal value As String)
                Me.insertionOffsetXField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("0.0")> _
        Public Property InsertionOffsetY() As String
            Get
                Return Me.insertionOffsetYField
            End Get
            Set(ByVal value As String)
                Me.insertionOffsetYField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer omits the element when the value equals DeviceUnits; because the
        ''' constructor sets the same value, an absent element reads back as DeviceUnits.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(SizeContextType.DeviceUnits)> _
        Public Property SizeContext() As SizeContextType
            Get
                Return Me.sizeContextField
            End Get
            Set(ByVal value As SizeContextType)
                Me.sizeContextField = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean-like text with the default "false"; the comparison is case-sensitive, so "False"
        ''' is written while "false" is omitted.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("false")> _
        Public Property DrawLast() As String
            Get
                Return Me.drawLastField
            End Get
            Set(ByVal value As String)
                Me.drawLastField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("false")> _
        Public Property CheckExclusionRegion() As String
            Get
                Return Me.checkExclusionRegionField
            End Get
            Set(ByVal value As String)
                Me.checkExclusionRegionField = value
            End Set
        End Property

        ''' <summary>
        ''' Same default rule as DrawLast and CheckExclusionRegion; the exclusion settings are
        ''' independent, and nothing here relates them.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("false")> _
        Public Property AddToExclusionRegion() As String
            Get
                Return Me.addToExclusionRegionField
            End Get
            Set(ByVal value As String)
                Me.addToExclusionRegionField = value
            End Set
        End Property

        ''' <summary>
        ''' The only string setting in this class with no constructor value and no DefaultValue. It
        ''' stays Nothing until set and is omitted while Nothing; any other text, even an empty
        ''' string, is written.
        ''' </summary>
        Public Property PositioningAlgorithm() As String
            Get
                Return Me.positioningAlgorithmField
            End Get
            Set(ByVal value As String)
                Me.positioningAlgorithmField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("0")> _
        Public Property RenderingPass() As String
            Get
                Return Me.renderingPassField
            End Get
            Set(ByVal value As String)
                Me.renderingPassField = value
            End Set
        End Property

        ''' <summary>
        ''' Unspecified is both the constructor value and the declared default, so it is left out of
        ''' the output; any other value is written.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(UsageContextType.Unspecified)> _
        Public Property UsageContext() As UsageContextType
            Get
                Return Me.usageContextField
            End Get
            Set(ByVal value As UsageContextType)
                Me.usageContextField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute(GeometryContextType.Unspecified)> _
        Public Property GeometryContext() As GeometryContextType
            Get
                Return Me.geometryContextField
            End Get
            Set(ByVal value As GeometryContextType)
                Me.geometryContextField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Symbol definition made of several SimpleSymbol entries, inheriting Name and Description from
    ''' SymbolDefinitionBase.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class CompoundSymbolDefinition
        Inherits SymbolDefinitionBase

        Private simpleSymbolField() As SimpleSymbol

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Each entry is written as a repeated SimpleSymbol element in array order, with no
        ''' wrapper; a Nothing or empty array produces no SimpleSymbol elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("SimpleSymbol")> _
        Public Property SimpleSymbol() As SimpleSymbol()
            Get
                Return Me.simpleSymbolField
            End Get
            Set(ByVal value As SimpleSymbol())
                Me.simpleSymbolField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One part of a compound symbol: a String resource reference or an inline
    ''' SimpleSymbolDefinition, plus the rendering pass it belongs to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class SimpleSymbol

        Private itemField As Object

        Private renderingPassField As String

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Starts at "0" to match the DefaultValue on RenderingPass, so a new SimpleSymbol writes
        ''' no RenderingPass element.
        ''' </summary>
        Public Sub New()
            Me.renderingPassField = "0"
        End Sub

        ''' <summary>
        ''' Distinct types choose the element: a String is written as ResourceId and a
        ''' SimpleSymbolDefinition under its own name. A CompoundSymbolDefinition has no element
        ''' here, so it cannot be written through this slot.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ResourceId", GetType(String)), _
         System.Xml.Serialization.XmlElementAttribute("SimpleSymbolDefinition", GetType(SimpleSymbolDefinition))> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("0")> _
        Public Property RenderingPass() As String
            Get
                Return Me.renderingPassField
            End Get
            Set(ByVal value As String)
                Me.renderingPassField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Shared Name and Description for both symbol definition kinds. XmlInclude registers the two
    ''' derived classes with XmlSerializer, so a member declared as this base type can hold either
    ''' and is written with an xsi:type naming the actual class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(CompoundSymbolDefinition)), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SimpleSymbolDefinition))> _
    Public Class SymbolDefinitionBase

        ''' <summary>
        ''' Name and Description are plain strings; nothing here checks that Name is set or unique.
        ''' </summary>
        Private nameField As String

        Private descriptionField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The symbol instances used by one CompositeRule, written as repeated SymbolInstance elements
    ''' in array order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class CompositeSymbolization

        Private symbolInstanceField() As SymbolInstance

        Private extendedData1Field As ExtendedDataType

        <System.Xml.Serialization.XmlElementAttribute("SymbolInstance")> _
        Public Property SymbolInstance() As SymbolInstance()
            Get
                Return Me.symbolInstanceField
            End Get
            Set(ByVal value As SymbolInstance())
                Me.symbolInstanceField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs a filter string and a legend label with a CompositeSymbolization; the filter is plain
    ''' text, and nothing in this class evaluates it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class CompositeRule

        Private legendLabelField As String

        Private filterField As String

        Private compositeSymbolizationField As CompositeSymbolization

        Private extendedData1Field As ExtendedDataType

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

        Public Property CompositeSymbolization() As CompositeSymbolization
            Get
                Return Me.compositeSymbolizationField
            End Get
            Set(ByVal value As CompositeSymbolization)
                Me.compositeSymbolizationField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Top of the composite path: rules, each with a CompositeSymbolization, each holding
    ''' SymbolInstance entries.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class CompositeTypeStyle

        Private compositeRuleField() As CompositeRule

        Private showInLegendField As Boolean

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' ShowInLegend starts True to match its DefaultValue, so only False is written and an
        ''' absent element reads back as True.
        ''' </summary>
        Public Sub New()
            Me.showInLegendField = True
        End Sub

        <System.Xml.Serialization.XmlElementAttribute("CompositeRule")> _
        Public Property CompositeRule() As CompositeRule()
            Get
                Return Me.compositeRuleField
            End Get
            Set(ByVal value As CompositeRule())
                Me.compositeRuleField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute(True)> _
        Public Property ShowInLegend() As Boolean
            Get
                Return Me.showInLegendField
            End Get
            Set(ByVal value As Boolean)
                Me.showInLegendField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Empty base class. Through XmlInclude it lets XmlSerializer accept an
    ''' AreaSymbolizationFillType wherever this base type is declared, writing an xsi:type that
    ''' names the derived class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AreaSymbolizationFillType))> _
    Public Class AreaSymbolizationType
    End Class

    ''' <summary>
    ''' Area style as an interior FillType and a boundary StrokeType; either may be Nothing and is
    ''' then not written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaSymbolizationFillType
        Inherits AreaSymbolizationType

        Private fillField As FillType

        Private strokeField As StrokeType

        Private extendedData1Field As ExtendedDataType

        Public Property Fill() As FillType
            Get
                Return Me.fillField
            End Get
            Set(ByVal value As FillType)
                Me.fillField = value
            End Set
        End Property

        Public Property Stroke() As StrokeType
            Get
                Return Me.strokeField
            End Get
            Set(ByVal value As StrokeType)
                Me.strokeField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Line style rule: a filter, a legend label, an optional text label and any number of strokes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class LineRuleType

        Private legendLabelField As String

        ''' <summary>
        ''' The filter is stored as text and not evaluated here; Nothing writes no Filter element.
        ''' </summary>
        Private filterField As String

        Private labelField As TextSymbolType

        ''' <summary>
        ''' An array, so one rule can carry several strokes; their array order is kept when written
        ''' and read.
        ''' </summary>
        Private itemsField() As StrokeType

        Private extendedData1Field As ExtendedDataType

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

        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set(ByVal value As TextSymbolType)
                Me.labelField = value
            End Set
        End Property

        ''' <summary>
        ''' The property is named Items, but each entry is written as a repeated LineSymbolization2D
        ''' element without a wrapper; renaming the property leaves the XML unchanged, while
        ''' changing this attribute does not.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("LineSymbolization2D")> _
        Public Property Items() As StrokeType()
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As StrokeType())
                Me.itemsField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class LineTypeStyleType

        Private lineRuleField() As LineRuleType

        Private showInLegendField As Boolean

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Only ShowInLegend needs a start value, True, matching its DefaultValue so that only
        ''' False is written.
        ''' </summary>
        Public Sub New()
            Me.showInLegendField = True
        End Sub

        <System.Xml.Serialization.XmlElementAttribute("LineRule")> _
        Public Property LineRule() As LineRuleType()
            Get
                Return Me.lineRuleField
            End Get
            Set(ByVal value As LineRuleType())
                Me.lineRuleField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute(True)> _
        Public Property ShowInLegend() As Boolean
            Get
                Return Me.showInLegendField
            End Get
            Set(ByVal value As Boolean)
                Me.showInLegendField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Empty class with no members and no XmlInclude, so an instance serializes as an element with
    ''' no content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointSymbolizationType
    End Class

    ''' <summary>
    ''' Holds one point symbol in Item, typed as the SymbolType base so any of the five symbol
    ''' classes listed on Item can be stored.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointSymbolization2DType

        Private itemField As SymbolType

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' The runtime class chooses the element name: FontSymbolType becomes Font, MarkSymbolType
        ''' becomes Mark, ImageSymbolType becomes Image, and BlockSymbolType and W2DSymbolType
        ''' become Block and W2D. A SymbolType subclass not listed here has no element name and
        ''' cannot be written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Block", GetType(BlockSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Font", GetType(FontSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Image", GetType(ImageSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Mark", GetType(MarkSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("W2D", GetType(W2DSymbolType))> _
        Public Property Item() As SymbolType
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As SymbolType)
                Me.itemField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Point style rule: a filter, a legend label, an optional text label and a single point
    ''' symbolization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointRuleType

        Private legendLabelField As String

        Private filterField As String

        Private labelField As TextSymbolType

        Private itemField As PointSymbolization2DType

        Private extendedData1Field As ExtendedDataType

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
        ''' Optional TextSymbolType label; Nothing writes no Label element.
        ''' </summary>
        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set(ByVal value As TextSymbolType)
                Me.labelField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as PointSymbolization2D although the property is named Item; unlike
        ''' LineRuleType.Items this is a single object, so a point rule carries at most one
        ''' symbolization.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("PointSymbolization2D")> _
        Public Property Item() As PointSymbolization2DType
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As PointSymbolization2DType)
                Me.itemField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Style for point features: display and overpost switches, any number of PointRule entries and
    ''' a legend switch.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointTypeStyleType

        ''' <summary>
        ''' DisplayAsText and AllowOverpost are plain Booleans with no Specified flag or
        ''' DefaultValue, so both are always written, as false when never set.
        ''' </summary>
        Private displayAsTextField As Boolean

        Private allowOverpostField As Boolean

        Private pointRuleField() As PointRuleType

        Private showInLegendField As Boolean

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Only ShowInLegend gets a start value; DisplayAsText and AllowOverpost keep False.
        ''' </summary>
        Public Sub New()
            Me.showInLegendField = True
        End Sub

        Public Property DisplayAsText() As Boolean
            Get
                Return Me.displayAsTextField
            End Get
            Set(ByVal value As Boolean)
                Me.displayAsTextField = value
            End Set
        End Property

        Public Property AllowOverpost() As Boolean
            Get
                Return Me.allowOverpostField
            End Get
            Set(ByVal value As Boolean)
                Me.allowOverpostField = value
            End Set
        End Property

        ''' <summary>
        ''' Each rule is written as a repeated PointRule element in array order, with no wrapper;
        ''' Nothing writes no PointRule elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("PointRule")> _
        Public Property PointRule() As PointRuleType()
            Get
                Return Me.pointRuleField
            End Get
            Set(ByVal value As PointRuleType())
                Me.pointRuleField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute(True)> _
        Public Property ShowInLegend() As Boolean
            Get
                Return Me.showInLegendField
            End Get
            Set(ByVal value As Boolean)
                Me.showInLegendField = value
            End Set
        End Property

        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

End Namespace
