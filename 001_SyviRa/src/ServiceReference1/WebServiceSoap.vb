' Declares a WCF service contract with three SOAP operations, each taking a request message object
' and returning the matching response type, for a generated client proxy to call.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' ConfigurationName must match the contract name in the client endpoint configuration, or that
    ''' endpoint cannot be bound to this interface.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServiceReference1.WebServiceSoap"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface WebServiceSoap
        
        ''' <summary>
        ''' ReplyAction "*" lets the client accept a reply with any action, so only the request
        ''' Action has to match the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHidroServerUpdateDate", ReplyAction:="*")>  _
        Function GetHidroServerUpdateDate(ByVal request As GetHidroServerUpdateDateRequest) As GetHidroServerUpdateDateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHidroServerUpdatefiles", ReplyAction:="*")>  _
        Function GetHidroServerUpdatefiles(ByVal request As GetHidroServerUpdatefilesRequest) As GetHidroServerUpdatefilesResponse
        
        ''' <summary>
        ''' Each Action string is sent as the SOAP action, so its exact spelling, including the
        ''' lowercase "file", has to stay as the service declares it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHidroServerUpdatefileData", ReplyAction:="*")>  _
        Function GetHidroServerUpdatefileData(ByVal request As GetHidroServerUpdatefileDataRequest) As GetHidroServerUpdatefileDataResponse
    End Interface
    
End Namespace
