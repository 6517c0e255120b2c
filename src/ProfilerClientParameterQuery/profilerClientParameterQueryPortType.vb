' Declares the enumeration of profiler parameter source kinds and the service contract for the
' client parameter query, whose single operation takes a request message and returns a response
' message. The XmlSerializer format, fault support and namespace attributes fix how these types
' map to the service's XML, so changing a name or namespace changes the wire format.
Option Strict On
Option Explicit On

Namespace ProfilerClientParameterQuery
    
    ''' <summary>
    ''' Member names are serialized as their XML text values, so renaming one changes what is sent
    ''' and accepted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3163.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://inventory.example/asset/Asset-files/integration/co/profiler/1")>  _
    Public Enum ProfilerParameterNameType
        
        '''<remarks/>
        WMI
        
        '''<remarks/>
        SCCM
        
        '''<remarks/>
        EXCHANGE
        
        '''<remarks/>
        AD
        
        '''<remarks/>
        SSH
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="https://inventory.example/asset/Asset-files/integration/profilerclientparameterquery/1", ConfigurationName:="ProfilerClientParameterQuery.profilerClientParameterQueryPortType")>  _
    Public Interface profilerClientParameterQueryPortType
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="profilerClientParameterQuery", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function profilerClientParameterQuery(ByVal request As profilerClientParameterQueryRequest) As profilerClientParameterQueryResponse
    End Interface
    
End Namespace
