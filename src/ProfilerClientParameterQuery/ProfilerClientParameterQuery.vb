' Client-side contract for one SOAP query that returns profiler parameter data for a customer and
' installation. A caller builds a request payload and passes it to
' profilerClientParameterQueryPortTypeClient.profilerClientParameterQuery. That method wraps the
' payload in the unwrapped request message, sends it through the WCF channel and returns the
' payload taken out of the reply message. The reply payload carries two identifiers followed by
' three repeated element lists, one of which holds ProfilerParameterType entries. Every data class
' raises PropertyChanged from each setter, so bound views see every assignment.
Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace ProfilerClientParameterQuery
    
    ''' <summary>
    ''' One parameter entry: three optional XML attributes plus the text content of the element
    ''' itself. The XmlType namespace puts this type in the common profiler namespace rather than
    ''' the query's own namespace, which is why the response names that namespace on its
    ''' ProfilerParameter element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1")>  _
    Public Class ProfilerParameterType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' This is a value type, so it always holds some enum member. Whether that member reaches
        ''' the XML depends on typeFieldSpecified, not on this value.
        ''' </summary>
        Private typeField As ProfilerParameterNameType
        
        ''' <summary>
        ''' Presence flag that XmlSerializer reads through typeSpecified. The type attribute is
        ''' written only while this flag is True, and reading a document sets it True only when the
        ''' attribute was present.
        ''' </summary>
        Private typeFieldSpecified As Boolean
        
        Private classField As String
        
        Private captionField As String
        
        Private valueField As String
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property type() As ProfilerParameterNameType
            Get
                Return Me.typeField
            End Get
            Set
                ' Assigning type leaves typeSpecified untouched, so a caller must set both, or the
                ' assigned type is left out of the output.
                Me.typeField = value
                Me.RaisePropertyChanged("type")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. The serializer pairs it with type only
        ''' through the Specified name suffix, so renaming either property breaks that pairing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property typeSpecified() As Boolean
            Get
                Return Me.typeFieldSpecified
            End Get
            Set
                Me.typeFieldSpecified = value
                Me.RaisePropertyChanged("typeSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' The name is bracketed because Class is a Visual Basic keyword; the XML attribute is
        ''' still named class.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property [class]() As String
            Get
                Return Me.classField
            End Get
            Set
                Me.classField = value
                ' PropertyChanged listeners match on this literal, so it has to follow the
                ' property if the property is renamed.
                Me.RaisePropertyChanged("class")
            End Set
        End Property
        
        ''' <summary>
        ''' A string attribute holding Nothing is omitted from the output rather than written as an
        ''' empty value, and the same holds for class.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property caption() As String
            Get
                Return Me.captionField
            End Get
            Set
                Me.captionField = value
                Me.RaisePropertyChanged("caption")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlText maps this property to the character content between the element's tags, so in
        ''' XML the value has no element or attribute name of its own.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
                Me.RaisePropertyChanged("Value")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raised on every assignment, even one that stores an equal value. RaiseEvent does nothing
        ''' when no handler is attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply payload. The Order values fix the sequence the serializer writes and expects: the two
    ''' identifiers come first, then the three lists.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientparameterquery/1")>  _
    Public Class ProfilerClientParameterQueryResponseType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private customerIDField As String
        
        Private installationIDField As String
        
        ''' <summary>
        ''' Each array item becomes one repeated ProfilerParameter sibling element with no enclosing
        ''' wrapper element, so an empty array and Nothing both produce no elements.
        ''' </summary>
        Private profilerParameterField() As ProfilerParameterType
        
        Private profilerClientParameterField() As ProfilerClientParameterType
        
        Private profilerClientClassField() As ProfilerClientClassType
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
                Me.RaisePropertyChanged("CustomerID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property InstallationID() As String
            Get
                Return Me.installationIDField
            End Get
            Set
                Me.installationIDField = value
                Me.RaisePropertyChanged("InstallationID")
            End Set
        End Property
        
        ''' <summary>
        ''' The namespace is given explicitly because these items belong to the common profiler
        ''' namespace, while CustomerID and InstallationID stay in the response type's own
        ''' namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ProfilerParameter", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1", Order:=2)>  _
        Public Property ProfilerParameter() As ProfilerParameterType()
            Get
                Return Me.profilerParameterField
            End Get
            Set
                ' The array reference is stored as given, so replacing one item inside it later
                ' raises no PropertyChanged.
                Me.profilerParameterField = value
                Me.RaisePropertyChanged("ProfilerParameter")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("ProfilerClientParameter", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1", Order:=3)>  _
        Public Property ProfilerClientParameter() As ProfilerClientParameterType()
            Get
                Return Me.profilerClientParameterField
            End Get
            Set
                Me.profilerClientParameterField = value
                Me.RaisePropertyChanged("ProfilerClientParameter")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("ProfilerClientClass", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1", Order:=4)>  _
        Public Property ProfilerClientClass() As ProfilerClientClassType()
            Get
                Return Me.profilerClientClassField
            End Get
            Set
                Me.profilerClientClassField = value
                Me.RaisePropertyChanged("ProfilerClientClass")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract with IsWrapped set to False. The SOAP body holds the payload element
    ''' directly, and that element takes the name given in MessageBodyMember rather than the field
    ''' name with its trailing 1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class profilerClientParameterQueryRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientParameterQueryRequest", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientparameterquery/1", Order:=0)>  _
        Public ProfilerClientParameterQueryRequest1 As ProfilerClientParameterQueryRequestType
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ProfilerClientParameterQueryRequest1 As ProfilerClientParameterQueryRequestType)
            MyBase.New
            Me.ProfilerClientParameterQueryRequest1 = ProfilerClientParameterQueryRequest1
        End Sub
    End Class
    
    ''' <summary>
    ''' The reply uses the same unwrapped shape, and the channel fills
    ''' ProfilerClientParameterQueryResponse1 from the body element named in the attribute.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class profilerClientParameterQueryResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientParameterQueryResponse", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientparameterquery/1", Order:=0)>  _
        Public ProfilerClientParameterQueryResponse1 As ProfilerClientParameterQueryResponseType
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ProfilerClientParameterQueryResponse1 As ProfilerClientParameterQueryResponseType)
            MyBase.New
            Me.ProfilerClientParameterQueryResponse1 = ProfilerClientParameterQueryResponse1
        End Sub
    End Class
    
    ''' <summary>
    ''' Typed proxy over ClientBase. The constructors only choose the endpoint, and ClientBase
    ''' supplies the channel that carries each call.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class profilerClientParameterQueryPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of ProfilerClientParameterQuery.profilerClientParameterQueryPortType)
        Implements ProfilerClientParameterQuery.profilerClientParameterQueryPortType
        
        ''' <summary>
        ''' Uses the single endpoint configured for this contract; ClientBase throws when the
        ''' configuration has none or has several.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' remoteAddress replaces the configured address, while the binding and behaviours still
        ''' come from the named endpoint entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This overload needs no configuration entry at all, because the binding and the address
        ''' are both supplied by code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ProfilerClientParameterQuery_profilerClientParameterQueryPortType_profilerClientParameterQuery(ByVal request As ProfilerClientParameterQuery.profilerClientParameterQueryRequest) As ProfilerClientParameterQuery.profilerClientParameterQueryResponse Implements ProfilerClientParameterQuery.profilerClientParameterQueryPortType.profilerClientParameterQuery
            Return MyBase.Channel.profilerClientParameterQuery(request)
        End Function
        
        Public Function profilerClientParameterQuery(ByVal ProfilerClientParameterQueryRequest1 As ProfilerClientParameterQueryRequestType) As ProfilerClientParameterQueryResponseType
            Dim inValue As ProfilerClientParameterQuery.profilerClientParameterQueryRequest = New ProfilerClientParameterQuery.profilerClientParameterQueryRequest()
            inValue.ProfilerClientParameterQueryRequest1 = ProfilerClientParameterQueryRequest1
            ' The cast is required because the operation is implemented only under the long name
            ' above. Calling through the interface member is what reaches that implementation.
            Dim retVal As ProfilerClientParameterQuery.profilerClientParameterQueryResponse = CType(Me,ProfilerClientParameterQuery.profilerClientParameterQueryPortType).profilerClientParameterQuery(inValue)
            ' Only the payload is returned, and the message object around it is discarded.
            Return retVal.ProfilerClientParameterQueryResponse1
        End Function
    End Class
    
End Namespace
