' Holds XML-serializable data classes for a layer definition schema. One is a resize box whose
' sizes, positions and grow control are plain strings with preset defaults. The other wraps a
' compound symbol definition as a root element named "CompoundSymbolDefinition" in no namespace
' and adds a version attribute. All values are stored as given with no parsing or checks, so
' callers read and write raw text.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace OSGeo.MapGuide.Schema.LayerDefinition
    ''' <summary>
    ''' ResizeBox
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ResizeBox

        ''' <summary>
        ''' Sizes and positions are strings, not numbers. Any text is accepted, and the defaults
        ''' describe a 1.0 by 1.0 box placed at 0.0, 0.0.
        ''' </summary>
        Private sizeXField As String = "1.0"

        Private sizeYField As String = "1.0"

        Private positionXField As String = "0.0"

        Private positionYField As String = "0.0"

        ''' <summary>
        ''' The default keeps single quotes around the name, so the stored text is the quoted string
        ''' itself, not a bare value.
        ''' </summary>
        Private growControlField As String = "'GrowInXYMaintainAspect'"

        ''' <summary>
        ''' Starts as Nothing, since no instance is created here.
        ''' </summary>
        Private extendedData1Field As ExtendedDataType

        '''<remarks/>
        Public Property SizeX() As String
            Get
                Return Me.sizeXField
            End Get
            Set(ByVal value As String)
                ' The value is stored unchanged, so Nothing or text that is not a number is kept
                ' as it is.
                Me.sizeXField = value
            End Set
        End Property

        '''<remarks/>
        Public Property SizeY() As String
            Get
                Return Me.sizeYField
            End Get
            Set(ByVal value As String)
                Me.sizeYField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PositionX() As String
            Get
                Return Me.positionXField
            End Get
            Set(ByVal value As String)
                Me.positionXField = value
            End Set
        End Property

        '''<remarks/>
        Public Property PositionY() As String
            Get
                Return Me.positionYField
            End Get
            Set(ByVal value As String)
                Me.positionYField = value
            End Set
        End Property

        '''<remarks/>
        Public Property GrowControl() As String
            Get
                Return Me.growControlField
            End Get
            Set(ByVal value As String)
                Me.growControlField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ExtendedData1() As ExtendedDataType
            Get
                Return Me.extendedData1Field
            End Get
            Set(ByVal value As ExtendedDataType)
                Me.extendedData1Field = value
            End Set
        End Property
    End Class

    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute("CompoundSymbolDefinition", Namespace:="", IsNullable:=False)> _
    Public Class CompoundSymbolDefinition1
        Inherits CompoundSymbolDefinition

        ''' <summary>
        ''' Written as an attribute on the root element. It stays "1.1.0" unless a caller or
        ''' deserialized input sets another value.
        ''' </summary>
        Private versionField As String = "1.1.0"

        '''<remarks/>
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
End Namespace
