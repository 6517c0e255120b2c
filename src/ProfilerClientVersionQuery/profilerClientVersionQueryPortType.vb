Option Strict On
Option Explicit On

Namespace ProfilerClientVersionQuery
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="https://inventory.example/asset/Asset-files/integration/profilerclientversionquery/1", ConfigurationName:="ProfilerClientVersionQuery.profilerClientVersionQueryPortType")>  _
    Public Interface profilerClientVersionQueryPortType
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="profilerClientVersionQuery", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function profilerClientVersionQuery(ByVal request As profilerClientVersionQueryRequest) As profilerClientVersionQueryResponse
    End Interface
    
End Namespace
