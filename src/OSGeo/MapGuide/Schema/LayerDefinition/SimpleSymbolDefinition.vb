Namespace OSGeo.MapGuide.Schema.LayerDefinition

    'FeatureSource.vb Klasse erzeugt aus xml und Sampel
    'LayerDefinition.vb Klasse erzeugt aus xsd

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    <System.Xml.Serialization.XmlRootAttribute("SimpleSymbolDefinition", [Namespace]:="", IsNullable:=False)>
    Public Class SimpleSymbolDefinition1
        Inherits SimpleSymbolDefinition

        ''' <summary>
        ''' Root SimpleSymbolDefinition element in no namespace. It adds only the version attribute,
        ''' which is written as "1.1.0" unless it is set otherwise. All content comes from the base
        ''' class.
        ''' </summary>
        Private versionField As String = "1.1.0"

        ''' <summary>
        ''' XmlAttribute places version on the root element itself. A Nothing value omits it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property version() As String
            Get
                ' Returns "1.1.0" until a setter call replaces it. A document read without the
                ' version attribute leaves the initializer in place, so the object still reports
                ' "1.1.0" and writes it again on the next save.
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                ' Any string is stored without a format check, so "2.0" or "abc" is written
                ' unchanged on the next save. No comparison against supported versions happens in
                ' this class.
                Me.versionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Symbol content shared with the root class. Every reference-typed member left Nothing is
    ''' omitted from the XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class SimpleSymbolDefinition
        Inherits SymbolDefinitionBase

        ''' <summary>
        ''' Nothing writes no Graphics element, while a zero-length array writes an empty Graphics
        ''' element, so the two states produce different XML. Reading an empty Graphics element
        ''' gives a zero-length array rather than Nothing.
        ''' </summary>
        Private graphicsField() As GraphicBase

        ''' <summary>
        ''' ResizeBox is held by reference, so edits made to that object after assignment show up in
        ''' the next write.
        ''' </summary>
        Private resizeBoxField As ResizeBox

        ''' <summary>
        ''' PointUsage, LineUsage and AreaUsage are independent members, so a symbol can carry any
        ''' combination of the three. Setting one leaves the others unchanged, and this class
        ''' requires none of them.
        ''' </summary>
        Private pointUsageField As PointUsage

        ''' <summary>
        ''' Assigning a new LineUsage object replaces the old one entirely rather than merging
        ''' settings into it.
        ''' </summary>
        Private lineUsageField As LineUsage

        Private areaUsageField As AreaUsage

        ''' <summary>
        ''' Held by reference. The serializer writes whatever the ParameterDefinition object
        ''' contains at the time of writing, so it can be filled after assignment.
        ''' </summary>
        Private parameterDefinitionField As ParameterDefinition

        ''' <summary>
        ''' The element is named ExtendedData1 after the property, because no XmlElement attribute
        ''' renames it. Renaming the property would rename the element, and documents written
        ''' earlier would no longer fill it on read.
        ''' </summary>
        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Entries sit inside a Graphics element and are written as Image, Path or Text according
        ''' to their runtime type. Any other GraphicBase subtype cannot be serialized. With
        ''' IsNullable False, Nothing entries are not written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute(GetType(Image), IsNullable:=False),
         System.Xml.Serialization.XmlArrayItemAttribute(GetType(Path), IsNullable:=False),
         System.Xml.Serialization.XmlArrayItemAttribute(GetType(Text), IsNullable:=False)>
        Public Property Graphics() As GraphicBase()
            Get
                ' Returns the stored array, not a copy, so replacing an entry through it changes
                ' what is written. Each entry's position in the array is its position among the
                ' Graphics children.
                Return Me.graphicsField
            End Get
            Set(ByVal value As GraphicBase())
                ' Stores the caller's array reference. Each entry's runtime type is checked
                ' against Image, Path and Text only when the serializer writes it, so a bad entry
                ' is accepted here and fails later.
                Me.graphicsField = value
            End Set
        End Property

        Public Property ResizeBox() As ResizeBox
            Get
                Return Me.resizeBoxField
            End Get
            Set(ByVal value As ResizeBox)
                Me.resizeBoxField = value
            End Set
        End Property

        Public Property PointUsage() As PointUsage
            Get
                Return Me.pointUsageField
            End Get
            Set(ByVal value As PointUsage)
                Me.pointUsageField = value
            End Set
        End Property

        Public Property LineUsage() As LineUsage
            Get
                Return Me.lineUsageField
            End Get
            Set(ByVal value As LineUsage)
                Me.lineUsageField = value
            End Set
        End Property

        Public Property AreaUsage() As AreaUsage
            Get
                Return Me.areaUsageField
            End Get
            Set(ByVal value As AreaUsage)
                Me.areaUsageField = value
            End Set
        End Property

        Public Property ParameterDefinition() As ParameterDefinition
            Get
                Return Me.parameterDefinitionField
            End Get
            Set(ByVal value As ParameterDefinition)
                Me.parameterDefinitionField = value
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
    ''' Image graphic. Sizes, angle and positions are held as text, so no numeric check happens
    ''' here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class Image
        Inherits GraphicBase

        ''' <summary>
        ''' The setter accepts any Object. An unsupported type such as a String is stored without
        ''' complaint and fails only when this Image is serialized.
        ''' </summary>
        Private itemField As Object

        ''' <summary>
        ''' SizeX and SizeY start at "1.0" but carry no DefaultValue, so they are always written,
        ''' even when unchanged.
        ''' </summary>
        Private sizeXField As String = "1.0"

        ''' <summary>
        ''' Starts at "1.0" like SizeX. The two are independent strings, so changing one does not
        ''' scale or change the other.
        ''' </summary>
        Private sizeYField As String = "1.0"

        ''' <summary>
        ''' The comparison with DefaultValue is on text. "true" is omitted, but "True" or "1" differ
        ''' from it and are written, even if a later reader treats them as the same setting.
        ''' </summary>
        Private sizeScalableField As String = "true"

        ''' <summary>
        ''' Example: "0.0" is omitted on write, while "0" or "0.00" are written, because the
        ''' comparison with the default is on strings, not numbers. All three read back as the exact
        ''' text stored.
        ''' </summary>
        Private angleField As String = "0.0"

        ''' <summary>
        ''' PositionX and PositionY are separate strings with their own defaults, so setting one
        ''' leaves the other at "0.0" and omitted on write.
        ''' </summary>
        Private positionXField As String = "0.0"

        Private positionYField As String = "0.0"

        ''' <summary>
        ''' Image keeps its own ExtendedData1, separate from the one on SimpleSymbolDefinition, and
        ''' Nothing omits it.
        ''' </summary>
        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' The XML holds either Content or Reference, and the runtime type picks which one. Byte()
        ''' is written as base64 Content and ImageReference as Reference. Nothing writes neither,
        ''' and any other type cannot be serialized.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Content", GetType(Byte()), DataType:="base64Binary"),
         System.Xml.Serialization.XmlElementAttribute("Reference", GetType(ImageReference))>
        Public Property Item() As Object
            Get
                ' After reading, callers must test the runtime type, Byte() or ImageReference, to
                ' know which form the document used. Nothing means the document had neither
                ' Content nor Reference.
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property

        Public Property SizeX() As String
            Get
                Return Me.sizeXField
            End Get
            Set(ByVal value As String)
                ' Any text is accepted. A non-numeric size such as "wide" is written and read back
                ' unchanged, because no number conversion happens in this class.
                Me.sizeXField = value
            End Set
        End Property

        ''' <summary>
        ''' SizeY is stored apart from SizeX, so a caller wanting a square image must set both. For
        ''' example, setting SizeX to "2.0" alone still writes SizeY as "1.0".
        ''' </summary>
        Public Property SizeY() As String
            Get
                Return Me.sizeYField
            End Get
            Set(ByVal value As String)
                Me.sizeYField = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue makes the serializer omit the element while it equals "true". A missing
        ''' element then reads back as the field initializer, so both values must stay equal or an
        ''' omitted value comes back changed.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("true")>
        Public Property SizeScalable() As String
            Get
                Return Me.sizeScalableField
            End Get
            Set(ByVal value As String)
                Me.sizeScalableField = value
            End Set
        End Property

        ''' <summary>
        ''' The same rule applies with "0.0". If this attribute and the initializer differ, a value
        ''' equal to the attribute is dropped on write and reads back as the initializer.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("0.0")>
        Public Property Angle() As String
            Get
                Return Me.angleField
            End Get
            Set(ByVal value As String)
                Me.angleField = value
            End Set
        End Property

        ''' <summary>
        ''' Example: a document with PositionX "2.5" reads as "2.5". Setting it back to "0.0" drops
        ''' the element on the next write, and reading that output yields "0.0" again from the
        ''' initializer.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("0.0")>
        Public Property PositionX() As String
            Get
                Return Me.positionXField
            End Get
            Set(ByVal value As String)
                Me.positionXField = value
            End Set
        End Property

        ''' <summary>
        ''' PositionY follows the same DefaultValue rule as PositionX, so an image at "0.0", "0.0"
        ''' writes neither position element.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("0.0")>
        Public Property PositionY() As String
            Get
                Return Me.positionYField
            End Get
            Set(ByVal value As String)
                Me.positionYField = value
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
    ''' Refers to an image by resource ID and library item name instead of embedding its bytes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class ImageReference

        ''' <summary>
        ''' Stored as text, with no check that the resource exists or that the identifier is well
        ''' formed. Nothing omits the ResourceId element.
        ''' </summary>
        Private resourceIdField As String

        ''' <summary>
        ''' Independent of ResourceId in this class: either may be set without the other. An
        ''' ImageReference with both left Nothing writes an empty Reference element.
        ''' </summary>
        Private libraryItemNameField As String

        Public Property ResourceId() As String
            Get
                Return Me.resourceIdField
            End Get
            Set(ByVal value As String)
                Me.resourceIdField = value
            End Set
        End Property

        Public Property LibraryItemName() As String
            Get
                ' Returns the stored text unchanged. Nothing here means the Reference element that
                ' was read had no LibraryItemName child.
                Return Me.libraryItemNameField
            End Get
            Set(ByVal value As String)
                Me.libraryItemNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid styling for one scale range. MinScale and MaxScale are optional through their Specified
    ''' flags.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class GridScaleRangeType

        ''' <summary>
        ''' A Double defaults to 0, so an unset MinScale and an explicit 0 hold the same number.
        ''' Only MinScaleSpecified tells them apart, both in memory and in the written XML.
        ''' </summary>
        Private minScaleField As Double

        Private minScaleFieldSpecified As Boolean

        ''' <summary>
        ''' Written only while MaxScaleSpecified is True, by the same rule as MinScale, and also 0
        ''' until assigned.
        ''' </summary>
        Private maxScaleField As Double

        Private maxScaleFieldSpecified As Boolean

        Private surfaceStyleField As GridSurfaceStyleType

        Private colorStyleField As GridColorStyleType

        ''' <summary>
        ''' A document that lacks RebuildFactor reads back with 0 here, so saving it adds a
        ''' RebuildFactor element that was not in the input.
        ''' </summary>
        Private rebuildFactorField As Double

        Private extendedData1Field As ExtendedDataType

        Public Property MinScale() As Double
            Get
                Return Me.minScaleField
            End Get
            Set(ByVal value As Double)
                ' Storing a value does not touch MinScaleSpecified. The value and the flag can be
                ' set in either order, as long as both are set before the object is written.
                Me.minScaleField = value
            End Set
        End Property

        ''' <summary>
        ''' MinScale is written only while this flag is True, and reading sets the flag when the
        ''' element is present. If the flag is left False, an assigned MinScale is dropped from the
        ''' output.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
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

        ''' <summary>
        ''' No check relates the two scales: MinScale 5000 with MaxScale 1000 is stored and written
        ''' as given, and either bound may be present alone.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property MaxScaleSpecified() As Boolean
            Get
                Return Me.maxScaleFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.maxScaleFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Held by reference, so changes made to the GridSurfaceStyleType object after assignment
        ''' appear in the output. Nothing omits the SurfaceStyle element.
        ''' </summary>
        Public Property SurfaceStyle() As GridSurfaceStyleType
            Get
                Return Me.surfaceStyleField
            End Get
            Set(ByVal value As GridSurfaceStyleType)
                Me.surfaceStyleField = value
            End Set
        End Property

        ''' <summary>
        ''' ColorStyle is independent of SurfaceStyle. Either can be set without the other, and each
        ''' one left Nothing is omitted.
        ''' </summary>
        Public Property ColorStyle() As GridColorStyleType
            Get
                Return Me.colorStyleField
            End Get
            Set(ByVal value As GridColorStyleType)
                Me.colorStyleField = value
            End Set
        End Property

        ''' <summary>
        ''' RebuildFactor has no Specified flag, so it is always written, as 0 when never assigned.
        ''' </summary>
        Public Property RebuildFactor() As Double
            Get
                Return Me.rebuildFactorField
            End Get
            Set(ByVal value As Double)
                Me.rebuildFactorField = value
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
    ''' Band and DefaultColor are omitted while Nothing. ZeroValue and ScaleFactor follow the
    ''' Specified rule.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class GridSurfaceStyleType

        ''' <summary>
        ''' Band is free text with no check on its content. HillShadeType carries its own separate
        ''' Band, and this code never keeps the two in step.
        ''' </summary>
        Private bandField As String

        Private zeroValueField As Double

        ''' <summary>
        ''' The reader sets this to True when a ZeroValue element is present. Code that assigns
        ''' ZeroValue must set it too, or the assignment is not written.
        ''' </summary>
        Private zeroValueFieldSpecified As Boolean

        Private scaleFactorField As Double

        Private scaleFactorFieldSpecified As Boolean

        ''' <summary>
        ''' DefaultColor is kept as text with no colour-format check, so any string, including an
        ''' empty one, is written unchanged.
        ''' </summary>
        Private defaultColorField As String

        Private extendedData1Field As ExtendedDataType

        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(ByVal value As String)
                Me.bandField = value
            End Set
        End Property

        Public Property ZeroValue() As Double
            Get
                ' Returns the stored number even while ZeroValueSpecified is False, so callers
                ' must check the flag to know whether the value came from the document.
                Return Me.zeroValueField
            End Get
            Set(ByVal value As Double)
                Me.zeroValueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ZeroValueSpecified() As Boolean
            Get
                Return Me.zeroValueFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.zeroValueFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer writes Doubles culture-independently, so 0.5 appears as 0.5 whatever the
        ''' thread culture, and reading uses the same format.
        ''' </summary>
        Public Property ScaleFactor() As Double
            Get
                Return Me.scaleFactorField
            End Get
            Set(ByVal value As Double)
                Me.scaleFactorField = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as ZeroValueSpecified: while this is False, ScaleFactor is not written, even
        ''' if a non-zero value was assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ScaleFactorSpecified() As Boolean
            Get
                Return Me.scaleFactorFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.scaleFactorFieldSpecified = value
            End Set
        End Property

        Public Property DefaultColor() As String
            Get
                Return Me.defaultColorField
            End Get
            Set(ByVal value As String)
                Me.defaultColorField = value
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
    ''' XmlAnyElement collects every child element as raw XML, so extension content round-trips
    ''' without matching classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class ExtendedDataType

        ''' <summary>
        ''' Each element keeps its name, namespace, attributes and children as raw XML, in the order
        ''' the document listed them, and is written back in array order.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement

        ''' <summary>
        ''' An ExtendedDataType instance whose array is Nothing or empty still writes its container
        ''' element, empty. Only a Nothing reference in the parent omits it.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()>
        Public Property Any() As System.Xml.XmlElement()
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Xml.XmlElement())
                Me.anyField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Colour settings for a grid: hill shading, a transparency colour, optional brightness and
    ''' contrast factors, and unwrapped ColorRule entries. Each optional member follows either the
    ''' Nothing rule or the Specified rule.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class GridColorStyleType

        Private hillShadeField As HillShadeType

        ''' <summary>
        ''' Holds any Object. The setter does no type check, so an unsupported value is accepted
        ''' here and fails only when the colour style is serialized.
        ''' </summary>
        Private transparencyColorField As Object

        Private brightnessFactorField As Double

        ''' <summary>
        ''' Both factors default to 0 with their flags False. A document that omits them reads back
        ''' in that state, and they are written out again only if a flag is set.
        ''' </summary>
        Private brightnessFactorFieldSpecified As Boolean

        Private contrastFactorField As Double

        Private contrastFactorFieldSpecified As Boolean

        Private colorRuleField() As GridColorRuleType

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' HillShade is held by reference. Nothing omits the HillShade element, and the object's
        ''' own Specified rule governs the ScaleFactor inside it.
        ''' </summary>
        Public Property HillShade() As HillShadeType
            Get
                Return Me.hillShadeField
            End Get
            Set(ByVal value As HillShadeType)
                Me.hillShadeField = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Object with no element type list, so the serializer writes the runtime type as
        ''' xsi:type. Only types it knows can be written.
        ''' </summary>
        Public Property TransparencyColor() As Object
            Get
                ' After reading, the runtime type of the returned Object depends on the document's
                ' content, so callers must test it before use.
                Return Me.transparencyColorField
            End Get
            Set(ByVal value As Object)
                Me.transparencyColorField = value
            End Set
        End Property

        ''' <summary>
        ''' No range check: a negative or very large factor is stored and written as given, so for
        ''' example -3.5 round-trips unchanged.
        ''' </summary>
        Public Property BrightnessFactor() As Double
            Get
                Return Me.brightnessFactorField
            End Get
            Set(ByVal value As Double)
                Me.brightnessFactorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property BrightnessFactorSpecified() As Boolean
            Get
                Return Me.brightnessFactorFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.brightnessFactorFieldSpecified = value
            End Set
        End Property

        Public Property ContrastFactor() As Double
            Get
                Return Me.contrastFactorField
            End Get
            Set(ByVal value As Double)
                Me.contrastFactorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ContrastFactorSpecified() As Boolean
            Get
                Return Me.contrastFactorFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.contrastFactorFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' There is no wrapper element. Each rule is written as a sibling ColorRule element, and
        ''' Nothing writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ColorRule")>
        Public Property ColorRule() As GridColorRuleType()
            Get
                ' Returns the stored array. Rule order in the array is the order of ColorRule
                ' elements in the output, and the reader fills it in document order.
                Return Me.colorRuleField
            End Get
            Set(ByVal value As GridColorRuleType())
                Me.colorRuleField = value
            End Set
        End Property

        ''' <summary>
        ''' This ExtendedData1 is separate from the ones on each ColorRule entry and on HillShade,
        ''' and each is written inside its own owner.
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
    ''' Azimuth and Altitude have no Specified flag and are always written, as 0 when never
    ''' assigned. Only ScaleFactor is optional.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class HillShadeType

        ''' <summary>
        ''' Band here is separate from GridSurfaceStyleType.Band. Setting one does not change the
        ''' other, and each is omitted while Nothing.
        ''' </summary>
        Private bandField As String

        Private azimuthField As Double

        Private altitudeField As Double

        Private scaleFactorField As Double

        Private scaleFactorFieldSpecified As Boolean

        Private extendedData1Field As ExtendedDataType

        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(ByVal value As String)
                Me.bandField = value
            End Set
        End Property

        ''' <summary>
        ''' Stored with no range check, so for example 400 is written unchanged and not reduced to
        ''' 40, since no normalization happens in this class.
        ''' </summary>
        Public Property Azimuth() As Double
            Get
                Return Me.azimuthField
            End Get
            Set(ByVal value As Double)
                Me.azimuthField = value
            End Set
        End Property

        ''' <summary>
        ''' Same as Azimuth: any Double is accepted and written. A document without Altitude reads
        ''' back as 0, which is then written on the next save.
        ''' </summary>
        Public Property Altitude() As Double
            Get
                Return Me.altitudeField
            End Get
            Set(ByVal value As Double)
                Me.altitudeField = value
            End Set
        End Property

        Public Property ScaleFactor() As Double
            Get
                Return Me.scaleFactorField
            End Get
            Set(ByVal value As Double)
                Me.scaleFactorField = value
            End Set
        End Property

        ''' <summary>
        ''' The reader sets this when ScaleFactor appears. Code assigning ScaleFactor must also set
        ''' this to True, or the value is left out of the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ScaleFactorSpecified() As Boolean
            Get
                Return Me.scaleFactorFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.scaleFactorFieldSpecified = value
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
    ''' Legend label, filter text, label symbol and colour for one grid rule. Label reuses
    ''' TextSymbolType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class GridColorRuleType

        Private legendLabelField As String

        ''' <summary>
        ''' Filter is kept as raw text. The serializer escapes characters such as &lt; and &gt; on
        ''' write and restores them on read, so comparison operators survive a round trip.
        ''' </summary>
        Private filterField As String

        ''' <summary>
        ''' Declared as TextSymbolType, so a plain TextSymbolType instance is written without an
        ''' xsi:type attribute. Nothing omits the Label element.
        ''' </summary>
        Private labelField As TextSymbolType

        Private colorField As GridColorType

        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' LegendLabel is written as given. An empty string produces an empty LegendLabel element,
        ''' unlike Nothing, which writes none.
        ''' </summary>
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
                ' Stores the reference, so one label object can be shared between rules. The
                ' serializer then writes a separate copy under each rule, and reading gives each
                ' rule its own object.
                Me.labelField = value
            End Set
        End Property

        Public Property Color() As GridColorType
            Get
                Return Me.colorField
            End Get
            Set(ByVal value As GridColorType)
                Me.colorField = value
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
    ''' The serializer writes the inherited SymbolType members before these. Bold, Italic and
    ''' Underlined are strings, so any text is accepted on read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class TextSymbolType
        Inherits SymbolType

        Private textField As String

        Private fontNameField As String

        Private foregroundColorField As String

        Private backgroundColorField As String

        Private backgroundStyleField As BackgroundStyleType

        ''' <summary>
        ''' Alignments are strings, so any text is accepted and written unchanged, and no fixed set
        ''' of values is enforced here.
        ''' </summary>
        Private horizontalAlignmentField As String

        Private verticalAlignmentField As String

        ''' <summary>
        ''' Example: "true", "True" and "1" are three different stored values that each round-trip
        ''' unchanged. How each is interpreted depends on code outside this class.
        ''' </summary>
        Private boldField As String

        Private italicField As String

        Private underlinedField As String

        ''' <summary>
        ''' Nothing omits AdvancedPlacement. An instance whose ScaleLimitSpecified is False still
        ''' writes an empty AdvancedPlacement element.
        ''' </summary>
        Private advancedPlacementField As TextSymbolTypeAdvancedPlacement

        ''' <summary>
        ''' SymbolType has no ExtendedData1 of its own, so a TextSymbolType writes at most one
        ''' ExtendedData1 element.
        ''' </summary>
        Private extendedData1Field As ExtendedDataType

        ''' <summary>
        ''' Text is stored verbatim. Characters such as &amp; are escaped by the serializer on write
        ''' and restored on read.
        ''' </summary>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set(ByVal value As String)
                Me.textField = value
            End Set
        End Property

        Public Property FontName() As String
            Get
                Return Me.fontNameField
            End Get
            Set(ByVal value As String)
                Me.fontNameField = value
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

        Public Property BackgroundStyle() As BackgroundStyleType
            Get
                Return Me.backgroundStyleField
            End Get
            Set(ByVal value As BackgroundStyleType)
                Me.backgroundStyleField = value
            End Set
        End Property

        Public Property HorizontalAlignment() As String
            Get
                Return Me.horizontalAlignmentField
            End Get
            Set(ByVal value As String)
                Me.horizontalAlignmentField = value
            End Set
        End Property

        Public Property VerticalAlignment() As String
            Get
                Return Me.verticalAlignmentField
            End Get
            Set(ByVal value As String)
                Me.verticalAlignmentField = value
            End Set
        End Property

        Public Property Bold() As String
            Get
                Return Me.boldField
            End Get
            Set(ByVal value As String)
                Me.boldField = value
            End Set
        End Property

        Public Property Italic() As String
            Get
                Return Me.italicField
            End Get
            Set(ByVal value As String)
                Me.italicField = value
            End Set
        End Property

        Public Property Underlined() As String
            Get
                Return Me.underlinedField
            End Get
            Set(ByVal value As String)
                Me.underlinedField = value
            End Set
        End Property

        Public Property AdvancedPlacement() As TextSymbolTypeAdvancedPlacement
            Get
                ' Returns the stored object itself, so setting ScaleLimit through it changes this
                ' symbol's output directly.
                Return Me.advancedPlacementField
            End Get
            Set(ByVal value As TextSymbolTypeAdvancedPlacement)
                Me.advancedPlacementField = value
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
    ''' Anonymous type nested under TextSymbolType. ScaleLimit is written only while
    ''' ScaleLimitSpecified is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class TextSymbolTypeAdvancedPlacement

        ''' <summary>
        ''' A Double that defaults to 0. A document without ScaleLimit reads back as 0 with the flag
        ''' False, so that 0 is not written again.
        ''' </summary>
        Private scaleLimitField As Double

        Private scaleLimitFieldSpecified As Boolean

        Public Property ScaleLimit() As Double
            Get
                Return Me.scaleLimitField
            End Get
            Set(ByVal value As Double)
                Me.scaleLimitField = value
            End Set
        End Property

        ''' <summary>
        ''' The reader sets this when ScaleLimit appears. Code that assigns ScaleLimit must set this
        ''' too for the value to be written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ScaleLimitSpecified() As Boolean
            Get
                Return Me.scaleLimitFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.scaleLimitFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' XmlInclude lists every derived symbol type, so instances typed as SymbolType are written
    ''' with xsi:type. A subclass missing from this list cannot be serialized through a SymbolType
    ''' member.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlIncludeAttribute(GetType(BlockSymbolType)),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(W2DSymbolType)),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(FontSymbolType)),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ImageSymbolType)),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MarkSymbolType)),
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TextSymbolType))>
    Public Class SymbolType

        Private unitField As LengthUnitType

        Private sizeContextField As SizeContextType

        ''' <summary>
        ''' SizeX, SizeY and Rotation are strings with no numeric parsing, so any text is written
        ''' and read back unchanged, and Nothing omits each element.
        ''' </summary>
        Private sizeXField As String

        Private sizeYField As String

        Private rotationField As String

        ''' <summary>
        ''' Defaults to False. A document without MaintainAspect reads back with both this value and
        ''' its flag False.
        ''' </summary>
        Private maintainAspectField As Boolean

        Private maintainAspectFieldSpecified As Boolean

        Private insertionPointXField As String

        ''' <summary>
        ''' InsertionPointY is a Double written only when InsertionPointYSpecified is True.
        ''' InsertionPointX is a string written whenever it is not Nothing. Both must be set to give
        ''' a full point.
        ''' </summary>
        Private insertionPointYField As Double

        Private insertionPointYFieldSpecified As Boolean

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

        Public Property SizeX() As String
            Get
                Return Me.sizeXField
            End Get
            Set(ByVal value As String)
                Me.sizeXField = value
            End Set
        End Property

        Public Property SizeY() As String
            Get
                Return Me.sizeYField
            End Get
            Set(ByVal value As String)
                Me.sizeYField = value
            End Set
        End Property

        ''' <summary>
        ''' Rotation is text like the sizes, so "90" and "90.0" are different stored values, though
        ''' both round-trip unchanged.
        ''' </summary>
        Public Property Rotation() As String
            Get
                Return Me.rotationField
            End Get
            Set(ByVal value As String)
                Me.rotationField = value
            End Set
        End Property

        Public Property MaintainAspect() As Boolean
            Get
                Return Me.maintainAspectField
            End Get
            Set(ByVal value As Boolean)
                ' Assigning False with the flag True writes an explicit False element. That output
                ' differs from leaving the flag False, which writes none.
                Me.maintainAspectField = value
            End Set
        End Property

        ''' <summary>
        ''' MaintainAspect is written only while this flag is True. Without the flag, a True value
        ''' is lost on write.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property MaintainAspectSpecified() As Boolean
            Get
                Return Me.maintainAspectFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.maintainAspectFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The text is not parsed, so a non-numeric InsertionPointX reads back unchanged. The same
        ''' text in InsertionPointY makes reading fail, because that member is a Double.
        ''' </summary>
        Public Property InsertionPointX() As String
            Get
                Return Me.insertionPointXField
            End Get
            Set(ByVal value As String)
                Me.insertionPointXField = value
            End Set
        End Property

        Public Property InsertionPointY() As Double
            Get
                Return Me.insertionPointYField
            End Get
            Set(ByVal value As Double)
                Me.insertionPointYField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property InsertionPointYSpecified() As Boolean
            Get
                Return Me.insertionPointYFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.insertionPointYFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Block symbol. Its own members, including ExtendedData1, follow the inherited SymbolType
    ''' members in the XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class BlockSymbolType
        Inherits SymbolType

        ''' <summary>
        ''' DrawingName and BlockName are free text, and nothing here checks that either one names
        ''' something that exists.
        ''' </summary>
        Private drawingNameField As String

        Private blockNameField As String

        ''' <summary>
        ''' BlockColor and LayerColor are strings with no format check, so any text is written
        ''' unchanged, and each Nothing omits its element.
        ''' </summary>
        Private blockColorField As String

        Private layerColorField As String

        Private extendedData1Field As ExtendedDataType

        Public Property DrawingName() As String
            Get
                Return Me.drawingNameField
            End Get
            Set(ByVal value As String)
                Me.drawingNameField = value
            End Set
        End Property

        Public Property BlockName() As String
            Get
                Return Me.blockNameField
            End Get
            Set(ByVal value As String)
                Me.blockNameField = value
            End Set
        End Property

        Public Property BlockColor() As String
            Get
                Return Me.blockColorField
            End Get
            Set(ByVal value As String)
                Me.blockColorField = value
            End Set
        End Property

        Public Property LayerColor() As String
            Get
                Return Me.layerColorField
            End Get
            Set(ByVal value As String)
                Me.layerColorField = value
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
    ''' W2D symbol. Its colour overrides are strings and follow the inherited SymbolType members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
    <System.SerializableAttribute()>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class W2DSymbolType
        Inherits SymbolType

        ''' <summary>
        ''' Held by reference. Nothing omits the W2DSymbol element, while the colour overrides below
        ''' are still written if set.
        ''' </summary>
        Private w2DSymbolField As W2DSymbolTypeW2DSymbol

        ''' <summary>
        ''' FillColor, LineColor and TextColor are independent. Setting one leaves the others
        ''' Nothing and their elements omitted.
        ''' </summary>
        Private fillColorField As String

        Private lineColorField As String

        Private textColorField As String

        Private extendedData1Field As ExtendedDataType

        Public Property W2DSymbol() As W2DSymbolTypeW2DSymbol
            Get
                ' Returns the stored object itself, so edits made through it change what is
                ' written for this symbol.
                Return Me.w2DSymbolField
            End Get
            Set(ByVal value As W2DSymbolTypeW2DSymbol)
                Me.w2DSymbolField = value
            End Set
        End Property

        Public Property FillColor() As String
            Get
                Return Me.fillColorField
            End Get
            Set(ByVal value As String)
                Me.fillColorField = value
            End Set
        End Property

        Public Property LineColor() As String
            Get
                Return Me.lineColorField
            End Get
            Set(ByVal value As String)
                Me.lineColorField = value
            End Set
        End Property

        Public Property TextColor() As String
            Get
                Return Me.textColorField
            End Get
            Set(ByVal value As String)
                Me.textColorField = value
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
