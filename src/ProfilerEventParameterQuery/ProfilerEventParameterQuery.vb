Option Strict On
Option Explicit On


Namespace ProfilerEventParameterQuery

    '''<summary>
    '''Input to the PEP query operation.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://asset.dratatro.com/asset/Asset-files/integration/profilereventparameterquery/"& _ 
        "1")>  _
    Partial Public Class ProfilerEventParameterQueryRequestType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds the only value the request carries, the customer ID, as text. It is Nothing until
        ''' assigned.
        ''' </summary>
        Private customerIDField As String

        ''' <summary>
        ''' Serialized as a CustomerID element in the profilereventparameterquery/1 namespace
        ''' declared by XmlType on this class.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
                ' Raised after the store, so listeners see the new value. It fires on every
                ' assignment, even a repeated one.
                Me.RaisePropertyChanged("CustomerID")
            End Set
        End Property

        ''' <summary>
        ''' VB creates a hidden PropertyChangedEvent field for this event. RaisePropertyChanged
        ''' reads that field.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The local copy keeps a handler removed on another thread from leaving a Nothing
            ' delegate between the test and the invocation.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute([IsWrapped]:=false)>  _
    Partial Public Class ProfilerEventParameterQueryRequest

        '''<summary>
        '''ProfilerEventParameterQueryRequest
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerEventParameterQueryRequest", Namespace:="https://asset.dratatro.com/asset/Asset-files/integration/profilereventparameterquery/1", Order:=0)>  _
        Public ProfilerEventParameterQueryRequest1 As ProfilerEventParameterQueryRequestType

        '''<summary>
        '''Initializes a new instance of the <see cref="ProfilerEventParameterQueryRequest"/> class.
        '''</summary>
        Public Sub New()
            ' Lets the message be built empty and have its body assigned later, which the client's
            ' ProfilerEventParameterQuery method does.
            MyBase.New
        End Sub

        '''<summary>
        '''Initializes a new instance of the <see cref="ProfilerEventParameterQueryRequest"/> class.
        '''</summary>
        Public Sub New(ByVal ProfilerEventParameterQueryRequest1 As ProfilerEventParameterQueryRequestType)
            ' With IsWrapped false, this one body member forms the whole SOAP body, as the
            ' ProfilerEventParameterQueryRequest element.
            MyBase.New
            Me.ProfilerEventParameterQueryRequest1 = ProfilerEventParameterQueryRequest1
        End Sub
    End Class

    '''<summary>
    '''Output of the Profiler Event Parameter Query operation.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute([IsWrapped]:=false)>  _
    Partial Public Class ProfilerEventParameterQueryResponse

        '''<summary>
        '''ProfilerEventParameterQueryResponse
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerEventParameterQueryResponse", Namespace:="https://asset.dratatro.com/asset/Asset-files/integration/profilereventparameterq"& _ 
            "uery/1", Order:=0),  _
         System.Xml.Serialization.XmlArrayItemAttribute("ProfilerEventParameter", [Namespace]:="https://asset.dratatro.com/asset/Asset-files/integrat"& _ 
            "ion/co/profiler/1", IsNullable:=false)>  _
        Public ProfilerEventParameterQueryResponse1() As ProfilerEventParameterType

        '''<summary>
        '''Initializes a new instance of the <see cref="ProfilerEventParameterQueryResponse"/> class.
        '''</summary>
        Public Sub New()
            ' Leaves the array field Nothing until the reply body is deserialized into it.
            MyBase.New
        End Sub

        '''<summary>
        '''Initializes a new instance of the <see cref="ProfilerEventParameterQueryResponse"/> class.
        '''</summary>
        Public Sub New(ByVal ProfilerEventParameterQueryResponse1() As ProfilerEventParameterType)
            ' The reply body is an array. Its container element is in the
            ' profilereventparameterquery/1 namespace, but each item is a ProfilerEventParameter
            ' element in the co/profiler/1 namespace.
            MyBase.New
            ' Arrays are reference types, so this keeps the caller's array itself. Later edits to
            ' its entries change this message too.
            Me.ProfilerEventParameterQueryResponse1 = ProfilerEventParameterQueryResponse1
        End Sub
    End Class

    '''<summary>
    '''Results of the windows server events.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://asset.dratatro.com/asset/Asset-files/integration/co/profiler/1")>  _
    Partial Public Class ProfilerEventParameterType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' All four fields are strings, so event IDs and levels travel as text. Compare them as
        ''' strings, not numbers.
        ''' </summary>
        Private logNameField As String

        ''' <summary>
        ''' Stays Nothing when the reply omits EventId, because there is no default value.
        ''' </summary>
        Private eventIdField As String

        Private eventLevelField As String

        Private sourceField As String

        ''' <summary>
        ''' The Order values 0 to 3 fix the element sequence LogName, EventId, EventLevel, Source.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property LogName() As String
            Get
                Return Me.logNameField
            End Get
            Set
                Me.logNameField = value
                ' Each setter stores first and then notifies, so a listener reading the property
                ' in its handler gets the new value.
                Me.RaisePropertyChanged("LogName")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property EventId() As String
            Get
                Return Me.eventIdField
            End Get
            Set
                Me.eventIdField = value
                ' The notification name matches the property name, so data binding can match the
                ' event to the property.
                Me.RaisePropertyChanged("EventId")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property EventLevel() As String
            Get
                Return Me.eventLevelField
            End Get
            Set
                Me.eventLevelField = value
                ' There is no equality check before raising, so assigning the current value still
                ' notifies listeners.
                Me.RaisePropertyChanged("EventLevel")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property Source() As String
            Get
                Return Me.sourceField
            End Get
            Set
                Me.sourceField = value
                ' Notifies after storing, in the same pattern as the other three setters.
                Me.RaisePropertyChanged("Source")
            End Set
        End Property

        ''' <summary>
        ''' One event serves all four properties. Listeners tell them apart by PropertyName in the
        ''' event args.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Reading the backing field into a local avoids a race with handlers being removed on
            ' another thread during the call.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class clientEventParameterClient
        Inherits System.ServiceModel.ClientBase(Of ProfilerClient.ProfilerEventParameterQuery.clientEventParameter)
        Implements ProfilerClient.ProfilerEventParameterQuery.clientEventParameter

        ''' <summary>
        ''' ClientBase reads the binding and address from the default endpoint in the application
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Looks up the endpoint by its configuration name and uses its configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes the binding from the named endpoint and the address from the given string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Same as the string overload, but the address comes as an EndpointAddress object.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' No configuration is read. The caller supplies both the binding and the address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Explicit implementation of the contract operation. It exchanges message wrappers, and
        ''' EditorBrowsable Advanced hides it from default IntelliSense.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ProfilerEventParameterQuery_clientEventParameter_ProfilerEventParameterQuery(ByVal request As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryRequest) As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryResponse Implements ProfilerClient.ProfilerEventParameterQuery.clientEventParameter.ProfilerEventParameterQuery
            ' The call is a blocking call through the ClientBase channel. Faults, timeouts and
            ' transport errors surface as exceptions to the caller.
            Return MyBase.Channel.ProfilerEventParameterQuery(request)
        End Function

        '''<summary>
        '''Returns details of available event logs from Windows servers. Unique combinations of event IDs, sources, event levels.
        '''</summary>
        Public Function ProfilerEventParameterQuery(ByVal ProfilerEventParameterQueryRequest1 As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryRequestType) As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterType()
            ' The channel expects the message wrapper, so the caller's body object is put into a
            ' freshly built one.
            Dim inValue As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryRequest = New ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryRequest
            inValue.ProfilerEventParameterQueryRequest1 = ProfilerEventParameterQueryRequest1
            ' The cast to clientEventParameter sends the call to the explicit implementation
            ' above, a different method that shares this name.
            Dim retVal As ProfilerClient.ProfilerEventParameterQuery.ProfilerEventParameterQueryResponse = CType(Me,ProfilerClient.ProfilerEventParameterQuery.clientEventParameter).ProfilerEventParameterQuery(inValue)
            ' Returns the array as deserialized, with no null or length checks on it or its
            ' entries.
            Return retVal.ProfilerEventParameterQueryResponse1
        End Function
    End Class
End Namespace
