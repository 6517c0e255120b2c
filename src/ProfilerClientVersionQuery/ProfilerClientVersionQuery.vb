Option Strict On
Option Explicit On


Namespace ProfilerClientVersionQuery

    '''<summary>
    '''Input to the Profiler Client Version Query operation.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute([IsWrapped]:=false)>  _
    Partial Public Class profilerClientVersionQueryRequest

        '''<summary>
        '''ProfilerClientVersionQueryRequest
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientVersionQueryRequest", Namespace:="https://asset.dratatro.com/asset/Asset-files/integration/profilerclientversionquery/1", Order:=0)>  _
        Public ProfilerClientVersionQueryRequest1 As ProfilerClientVersionQueryRequestType

        '''<summary>
        '''Initializes a new instance of the <see cref="profilerClientVersionQueryRequest"/> class.
        '''</summary>
        Public Sub New()
            ' A message with no body can be created first and its body field filled in afterwards,
            ' as profilerClientVersionQuery below does with its own request.
            MyBase.New
        End Sub

        '''<summary>
        '''Initializes a new instance of the <see cref="profilerClientVersionQueryRequest"/> class.
        '''</summary>
        Public Sub New(ByVal ProfilerClientVersionQueryRequest1 As ProfilerClientVersionQueryRequestType)
            ' The contract is unwrapped (IsWrapped false), so the single body member is the root
            ' of the SOAP body: an element named ProfilerClientVersionQueryRequest in the
            ' profilerclientversionquery/1 namespace.
            MyBase.New
            Me.ProfilerClientVersionQueryRequest1 = ProfilerClientVersionQueryRequest1
        End Sub
    End Class

    '''<summary>
    '''Output of the Profiler Client Version Query operation.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute([IsWrapped]:=false)>  _
    Partial Public Class profilerClientVersionQueryResponse

        '''<summary>
        '''ProfilerClientVersionQueryResponse
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientVersionQueryResponse", Namespace:="https://asset.dratatro.com/asset/Asset-files/integration/profilerclientversionquery/1", Order:=0)>  _
        Public ProfilerClientVersionQueryResponse1 As ProfilerClientVersionQueryResponseType

        '''<summary>
        '''Initializes a new instance of the <see cref="profilerClientVersionQueryResponse"/> class.
        '''</summary>
        Public Sub New()
            ' Leaves ProfilerClientVersionQueryResponse1 as Nothing until the body is deserialized
            ' into it or a caller assigns it.
            MyBase.New
        End Sub

        '''<summary>
        '''Initializes a new instance of the <see cref="profilerClientVersionQueryResponse"/> class.
        '''</summary>
        Public Sub New(ByVal ProfilerClientVersionQueryResponse1 As ProfilerClientVersionQueryResponseType)
            ' Because the contract is unwrapped, this field alone is the reply body, and the
            ' client returns it as the operation's result.
            MyBase.New
            Me.ProfilerClientVersionQueryResponse1 = ProfilerClientVersionQueryResponse1
        End Sub
    End Class

    '''<summary>
    '''Specifies version and update information.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://asset.dratatro.com/asset/Asset-files/integration/profilerclientversionquer"& _ 
        "y/1")>  _
    Partial Public Class ProfilerClientVersionQueryResponseType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields stay Nothing until the serializer or a caller sets them. An element
        ''' missing from the reply leaves its property as Nothing.
        ''' </summary>
        Private versionField As String

        Private urlField As String

        Private updateInfoField As String

        Private checksumField As String

        ''' <summary>
        ''' The Order values 0 to 3 fix the element sequence Version, Url, UpdateInfo, Checksum.
        ''' XmlSerializer writes the elements in that order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Version() As String
            Get
                ' Version is compared for plain inequality against the running client's version in
                ' Updater.CheckForNewVersion.
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
                ' The field is stored before the event is raised, so handlers read the new value.
                ' The event fires on every assignment, even when the value is unchanged.
                Me.RaisePropertyChanged("Version")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Url() As String
            Get
                ' Updater.DownloadNewVersion passes Url unchanged to WebClient.DownloadFile.
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
                Me.RaisePropertyChanged("Url")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property UpdateInfo() As String
            Get
                ' UpdateInfo is only written to the debugging log by Updater.
                Return Me.updateInfoField
            End Get
            Set
                Me.updateInfoField = value
                Me.RaisePropertyChanged("UpdateInfo")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property Checksum() As String
            Get
                ' Updater.ValidateNewPackage compares Checksum, case-insensitively, with the hex
                ' SHA-256 of the downloaded file. A Nothing checksum makes that comparison throw,
                ' and the package is rejected.
                Return Me.checksumField
            End Get
            Set
                Me.checksumField = value
                Me.RaisePropertyChanged("Checksum")
            End Set
        End Property

        ''' <summary>
        ''' VB backs this event with a hidden PropertyChangedEvent field, which RaisePropertyChanged
        ''' reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local first means it can't turn to Nothing between the
            ' check and the call if another thread removes the last handler.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class profilerClientVersionQueryPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryPortType)
        Implements ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryPortType

        ''' <summary>
        ''' ClientBase takes the binding and address from the default endpoint in the application
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Chooses a named endpoint from configuration and keeps its configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Uses the named endpoint's binding but replaces its address with the given URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Builds the client entirely in code, with no configuration. Updater.CheckForNewVersion
        ''' uses this overload with an HTTPS binding and Basic credentials.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Explicit contract implementation that takes and returns the message-contract wrappers.
        ''' EditorBrowsable Advanced hides it from default IntelliSense lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ProfilerClientVersionQuery_profilerClientVersionQueryPortType_profilerClientVersionQuery(ByVal request As ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryRequest) As ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryResponse Implements ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryPortType.profilerClientVersionQuery
            ' ClientBase.Channel supplies the proxy, and the call is synchronous. It blocks until
            ' the reply arrives, or a fault, timeout or transport error is thrown back to the
            ' caller.
            Return MyBase.Channel.profilerClientVersionQuery(request)
        End Function

        '''<summary>
        '''Returns the version of the latest available Profiler client along with an URL where the package can be downloaded.
        '''</summary>
        Public Function profilerClientVersionQuery(ByVal ProfilerClientVersionQueryRequest1 As ProfilerClient.ProfilerClientVersionQuery.ProfilerClientVersionQueryRequestType) As ProfilerClient.ProfilerClientVersionQuery.ProfilerClientVersionQueryResponseType
            ' The channel contract takes the message wrapper, not the body type, so the body
            ' object is placed into a new wrapper first.
            Dim inValue As ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryRequest = New ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryRequest
            inValue.ProfilerClientVersionQueryRequest1 = ProfilerClientVersionQueryRequest1
            ' Casting Me to the port type sends the call to the explicit implementation above,
            ' which shares this name but takes the wrapper. Without the cast, this call would not
            ' go through the channel forwarding method.
            Dim retVal As ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryResponse = CType(Me,ProfilerClient.ProfilerClientVersionQuery.profilerClientVersionQueryPortType).profilerClientVersionQuery(inValue)
            ' The body is unwrapped with no null check. If the reply carried no body element, the
            ' result is Nothing.
            Return retVal.ProfilerClientVersionQueryResponse1
        End Function
    End Class
End Namespace
