Option Strict On
Option Explicit On

Namespace ProfilerEventParameterQuery
    
    '''<remarks/>
    <System.ServiceModel.ServiceContractAttribute([Namespace]:="https://inventory.example/asset/Asset-files/integration/profilereventparameterquery/1", ConfigurationName:="ProfilerEventParameterQuery.clientEventParameter"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface clientEventParameter
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ProfilerEventParameterQuery(ByVal request As ProfilerEventParameterQueryRequest) As ProfilerEventParameterQueryResponse
    End Interface
    
End Namespace
