Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The request body of GetHidroServerUpdateDate has no members, so the request it goes into
    ''' carries no parameters.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class GetHidroServerUpdateDateRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' With IsWrapped false, the SOAP body holds the Body member's element directly, with no extra
    ''' wrapper element; that element's name and namespace come from the attribute on Body.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdatefilesRequest
        
        ''' <summary>
        ''' This name and namespace must match what the service expects for this operation, or the
        ''' server will not recognise the request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdatefiles", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdatefilesRequestBody
    End Class
    
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdatefilesResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdatefilesResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdatefilesResponseBody
    End Class
    
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdatefileDataRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdatefileData", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdatefileDataRequestBody
    End Class
    
    ''' <summary>
    ''' The client of the update service. The constructor without arguments takes its endpoint
    ''' from the configuration file (contract ServiceReference1.WebServiceSoap).
    ''' </summary>
    Public Class WebServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of ServiceReference1.WebServiceSoap)
        
        ''' <summary>
        ''' ClientBase throws if the configuration has no endpoint, or more than one, for this
        ''' contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The binding and address come from code, so no configuration entry is needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function GetHidroServerUpdateDate() As String
            ' The channel's operation takes a request message, not plain arguments, so an empty
            ' body is wrapped in one.
            Dim inValue As New ServiceReference1.GetHidroServerUpdateDateRequest(New ServiceReference1.GetHidroServerUpdateDateRequestBody())
            ' Blocks until the reply arrives or the binding's timeout passes; service faults and
            ' connection failures come out of this call as exceptions.
            Return MyBase.Channel.GetHidroServerUpdateDate(inValue).Body.GetHidroServerUpdateDateResult
        End Function
    End Class
End Namespace
