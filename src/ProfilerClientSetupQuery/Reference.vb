' Client-side contract for a SOAP query that fetches the profiler client setup for one customer
' and installation. profilerClientSetupQueryPortTypeClient.profilerClientSetupQuery takes a
' request payload holding the two identifiers, wraps it in the unwrapped request message, sends it
' over the WCF channel and returns the reply payload. That reply nests three levels deep. The
' response type holds a customer identifier and a ProfilerClientSetupType, which in turn holds an
' overall activation switch, two report options, a web service URL and a
' ProfilerCommonActivationSetupType of per-source flags. Four of those flags travel only when
' their paired Specified property is True, so callers must check each pair and not the Boolean
' alone.
Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace ProfilerClientSetupQuery
    
    ''' <summary>
    ''' Request payload. Both identifiers are plain strings with no checks here, and an identifier
    ''' left as Nothing is not written, so the request then goes out without that element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientsetupquery/1")>  _
    Public Class ProfilerClientSetupQueryRequestType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private customerIDField As String
        
        Private installationIDField As String
        
        ''' <summary>
        ''' The Order values make the serializer write CustomerID before InstallationID and expect
        ''' the same sequence when reading.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CustomerID() As String
            Get
                Return Me.customerIDField
            End Get
            Set
                Me.customerIDField = value
                ' Listeners receive the event synchronously inside this setter, on the thread that
                ' made the assignment.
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Per-source activation flags. The first five Booleans have no Specified partner and are
    ''' always written, so one that was never set goes out as false. The last four are written only
    ''' when their Specified flag is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1")>  _
    Public Class ProfilerCommonActivationSetupType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The default False cannot be told apart from a deliberate False in the XML, because this
        ''' element is always emitted.
        ''' </summary>
        Private wmiActivatedField As Boolean
        
        Private snmpActivatedField As Boolean
        
        Private sccmActivatedField As Boolean
        
        Private adActivatedField As Boolean
        
        Private exchangeActivatedField As Boolean
        
        ''' <summary>
        ''' Example: setting SshActivated to True while SshActivatedSpecified stays False writes no
        ''' SshActivated element, so the True never reaches the other side.
        ''' </summary>
        Private sshActivatedField As Boolean
        
        ''' <summary>
        ''' When reading, this flag becomes True only if the element was present. While it is False,
        ''' SshActivated is just the default False and says nothing about the remote value.
        ''' </summary>
        Private sshActivatedFieldSpecified As Boolean
        
        Private profilerClientActivatedField As Boolean
        
        Private profilerClientActivatedFieldSpecified As Boolean
        
        Private profilerServerActivatedField As Boolean
        
        Private profilerServerActivatedFieldSpecified As Boolean
        
        Private perfDataActivatedField As Boolean
        
        Private perfDataActivatedFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property WmiActivated() As Boolean
            Get
                Return Me.wmiActivatedField
            End Get
            Set
                Me.wmiActivatedField = value
                Me.RaisePropertyChanged("WmiActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property SnmpActivated() As Boolean
            Get
                Return Me.snmpActivatedField
            End Get
            Set
                Me.snmpActivatedField = value
                Me.RaisePropertyChanged("SnmpActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property SccmActivated() As Boolean
            Get
                Return Me.sccmActivatedField
            End Get
            Set
                Me.sccmActivatedField = value
                Me.RaisePropertyChanged("SccmActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property AdActivated() As Boolean
            Get
                Return Me.adActivatedField
            End Get
            Set
                Me.adActivatedField = value
                Me.RaisePropertyChanged("AdActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property ExchangeActivated() As Boolean
            Get
                Return Me.exchangeActivatedField
            End Get
            Set
                Me.exchangeActivatedField = value
                Me.RaisePropertyChanged("ExchangeActivated")
            End Set
        End Property
        
        ''' <summary>
        ''' Order 5 is the last position whose element is always written; from here on, each flag's
        ''' presence depends on its Specified partner.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property SshActivated() As Boolean
            Get
                Return Me.sshActivatedField
            End Get
            Set
                Me.sshActivatedField = value
                Me.RaisePropertyChanged("SshActivated")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML, so it takes no Order slot, and
        ''' ProfilerClientActivated follows SshActivated with Order 6.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property SshActivatedSpecified() As Boolean
            Get
                Return Me.sshActivatedFieldSpecified
            End Get
            Set
                Me.sshActivatedFieldSpecified = value
                Me.RaisePropertyChanged("SshActivatedSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' The same presence rule applies: this value is only sent or trusted together with
        ''' ProfilerClientActivatedSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property ProfilerClientActivated() As Boolean
            Get
                Return Me.profilerClientActivatedField
            End Get
            Set
                Me.profilerClientActivatedField = value
                Me.RaisePropertyChanged("ProfilerClientActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ProfilerClientActivatedSpecified() As Boolean
            Get
                Return Me.profilerClientActivatedFieldSpecified
            End Get
            Set
                ' Setting the value does not raise this flag by itself, so callers that assign
                ' ProfilerClientActivated must also set this to True.
                Me.profilerClientActivatedFieldSpecified = value
                Me.RaisePropertyChanged("ProfilerClientActivatedSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' This value is paired with ProfilerServerActivatedSpecified. While that flag is False,
        ''' the element is omitted on output, and the value reads as False after input.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property ProfilerServerActivated() As Boolean
            Get
                Return Me.profilerServerActivatedField
            End Get
            Set
                Me.profilerServerActivatedField = value
                Me.RaisePropertyChanged("ProfilerServerActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ProfilerServerActivatedSpecified() As Boolean
            Get
                Return Me.profilerServerActivatedFieldSpecified
            End Get
            Set
                Me.profilerServerActivatedFieldSpecified = value
                Me.RaisePropertyChanged("ProfilerServerActivatedSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' PerfDataActivated is the last element in the sequence and follows the same pairing rule
        ''' with PerfDataActivatedSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property PerfDataActivated() As Boolean
            Get
                Return Me.perfDataActivatedField
            End Get
            Set
                Me.perfDataActivatedField = value
                Me.RaisePropertyChanged("PerfDataActivated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property PerfDataActivatedSpecified() As Boolean
            Get
                Return Me.perfDataActivatedFieldSpecified
            End Get
            Set
                Me.perfDataActivatedFieldSpecified = value
                Me.RaisePropertyChanged("PerfDataActivatedSpecified")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter funnels through here with its own literal name. The name the setters for the
        ''' Specified flags pass includes the Specified suffix.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Client setup block inside the reply. Activated and the two report options are value-type
    ''' elements that are always written, while ActivationSetup and ProfilerWebserviceUrl are
    ''' references that are left out entirely when they are Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1")>  _
    Public Class ProfilerClientSetupType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private activatedField As Boolean
        
        ''' <summary>
        ''' This is a nested object. A reply without this element leaves it Nothing, so callers must
        ''' test it before reading any per-source flag.
        ''' </summary>
        Private activationSetupField As ProfilerCommonActivationSetupType
        
        Private saveReportsToFolderField As Boolean
        
        ''' <summary>
        ''' The serializer derives the element name from the property name, so renaming
        ''' SendReportsTodrataTro changes the element it writes and looks for.
        ''' </summary>
        Private sendReportsTodrataTroField As Boolean
        
        ''' <summary>
        ''' The URL is held as an unparsed string, and nothing here checks that it is a well-formed
        ''' address.
        ''' </summary>
        Private profilerWebserviceUrlField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Activated() As Boolean
            Get
                Return Me.activatedField
            End Get
            Set
                Me.activatedField = value
                Me.RaisePropertyChanged("Activated")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ActivationSetup() As ProfilerCommonActivationSetupType
            Get
                Return Me.activationSetupField
            End Get
            Set
                Me.activationSetupField = value
                Me.RaisePropertyChanged("ActivationSetup")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property SaveReportsToFolder() As Boolean
            Get
                Return Me.saveReportsToFolderField
            End Get
            Set
                Me.saveReportsToFolderField = value
                Me.RaisePropertyChanged("SaveReportsToFolder")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property SendReportsTodrataTro() As Boolean
            Get
                Return Me.sendReportsTodrataTroField
            End Get
            Set
                Me.sendReportsTodrataTroField = value
                Me.RaisePropertyChanged("SendReportsTodrataTro")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property ProfilerWebserviceUrl() As String
            Get
                Return Me.profilerWebserviceUrlField
            End Get
            Set
                Me.profilerWebserviceUrlField = value
                Me.RaisePropertyChanged("ProfilerWebserviceUrl")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply payload. Unlike the request, it carries CustomerID but no InstallationID.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientsetupquery/1")>  _
    Public Class ProfilerClientSetupQueryResponseType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private customerIDField As String
        
        Private profilerClientSetupField As ProfilerClientSetupType
        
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
        
        ''' <summary>
        ''' ProfilerClientSetup names the common namespace explicitly because its type is declared
        ''' there, while CustomerID stays in the setup query namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/co/profiler/1", Order:=1)>  _
        Public Property ProfilerClientSetup() As ProfilerClientSetupType
            Get
                Return Me.profilerClientSetupField
            End Get
            Set
                Me.profilerClientSetupField = value
                Me.RaisePropertyChanged("ProfilerClientSetup")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Unwrapped request message. The payload element sits directly in the SOAP body under the name
    ''' given in MessageBodyMember.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class profilerClientSetupQueryRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientSetupQueryRequest", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientsetupquery/1", Order:=0)>  _
        Public ProfilerClientSetupQueryRequest1 As ProfilerClientSetupQueryRequestType
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ProfilerClientSetupQueryRequest1 As ProfilerClientSetupQueryRequestType)
            MyBase.New
            Me.ProfilerClientSetupQueryRequest1 = ProfilerClientSetupQueryRequest1
        End Sub
    End Class
    
    ''' <summary>
    ''' The reply message has the same unwrapped shape. ProfilerClientSetupQueryResponse1 receives
    ''' the body element of the matching name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class profilerClientSetupQueryResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ProfilerClientSetupQueryResponse", [Namespace]:="https://profiler.vendor.example/asset/Asset-files/integration/profilerclientsetupquery/1", Order:=0)>  _
        Public ProfilerClientSetupQueryResponse1 As ProfilerClientSetupQueryResponseType
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ProfilerClientSetupQueryResponse1 As ProfilerClientSetupQueryResponseType)
            MyBase.New
            Me.ProfilerClientSetupQueryResponse1 = ProfilerClientSetupQueryResponse1
        End Sub
    End Class
    
    ''' <summary>
    ''' Typed proxy for the setup query. Each constructor forwards to ClientBase, which resolves the
    ''' binding and address and supplies the channel.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class profilerClientSetupQueryPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of ProfilerClientSetupQuery.profilerClientSetupQueryPortType)
        Implements ProfilerClientSetupQuery.profilerClientSetupQueryPortType
        
        ''' <summary>
        ''' Resolves the endpoint from configuration by contract type alone, so exactly one matching
        ''' endpoint entry must exist.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The string address replaces the configured one, while the rest of the named endpoint
        ''' entry still applies.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Both binding and address come from code, so no configuration entry is read.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ProfilerClientSetupQuery_profilerClientSetupQueryPortType_profilerClientSetupQuery(ByVal request As ProfilerClientSetupQuery.profilerClientSetupQueryRequest) As ProfilerClientSetupQuery.profilerClientSetupQueryResponse Implements ProfilerClientSetupQuery.profilerClientSetupQueryPortType.profilerClientSetupQuery
            ' Passes the whole message to the channel. Serialisation, transport and any fault or
            ' communication exception all come from that call, and none of them is caught here.
            Return MyBase.Channel.profilerClientSetupQuery(request)
        End Function
        
        ''' <summary>
        ''' Convenience entry point: callers deal only with the payload types, and the message
        ''' classes stay internal to this method.
        ''' </summary>
        Public Function profilerClientSetupQuery(ByVal ProfilerClientSetupQueryRequest1 As ProfilerClientSetupQueryRequestType) As ProfilerClientSetupQueryResponseType
            Dim inValue As ProfilerClientSetupQuery.profilerClientSetupQueryRequest = New ProfilerClientSetupQuery.profilerClientSetupQueryRequest()
            inValue.ProfilerClientSetupQueryRequest1 = ProfilerClientSetupQueryRequest1
            ' The cast to the contract interface reaches the implementation declared under the
            ' long name above, since no member of this class is named profilerClientSetupQuery
            ' with a message parameter.
            Dim retVal As ProfilerClientSetupQuery.profilerClientSetupQueryResponse = CType(Me,ProfilerClientSetupQuery.profilerClientSetupQueryPortType).profilerClientSetupQuery(inValue)
            ' Returns just the payload carried in the reply message, which may be Nothing if the
            ' reply body did not contain that element.
            Return retVal.ProfilerClientSetupQueryResponse1
        End Function
    End Class
    
End Namespace
