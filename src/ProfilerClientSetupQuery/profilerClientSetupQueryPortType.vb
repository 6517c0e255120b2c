Option Strict On
Option Explicit On

Namespace ProfilerClientSetupQuery
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="https://inventory.example/asset/Asset-files/integration/profilerclientsetupquery/1", ConfigurationName:="ProfilerClientSetupQuery.profilerClientSetupQueryPortType")>  _
    Public Interface profilerClientSetupQueryPortType
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="profilerClientSetupQuery", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function profilerClientSetupQuery(ByVal request As profilerClientSetupQueryRequest) As profilerClientSetupQueryResponse
    End Interface
    
End Namespace
