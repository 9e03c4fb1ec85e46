' Typed WCF messages for a SOAP service that returns an update date, a list of update files and a
' file's bytes. Each operation pairs an outer message-contract class, whose single Body member
' becomes the SOAP body, with a data-contract body class that holds the parameters or the result.
' A client builds a request object, the WCF channel serializes it, and the response body's result
' field carries the returned string or byte array back. Option Strict and Explicit force explicit
' conversions and declared variables throughout.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' IsWrapped false means no extra wrapper element is written, so the Body member itself is the
    ''' element named in its MessageBodyMember attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdateDateRequest
        
        ''' <summary>
        ''' The name and namespace here fix the XML element the service expects; changing either
        ''' breaks matching with the server's operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdateDate", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdateDateRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Convenience constructor; the parameterless one leaves Body as Nothing for the serializer
        ''' or the caller to fill.
        ''' </summary>
        Public Sub New(ByVal Body As ServiceReference1.GetHidroServerUpdateDateRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdateDateResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdateDateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdateDateResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ServiceReference1.GetHidroServerUpdateDateResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetHidroServerUpdateDateResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue false omits the element when the value is Nothing, so a missing element
        ''' deserializes back to Nothing rather than an empty string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetHidroServerUpdateDateResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetHidroServerUpdateDateResult As String)
            MyBase.New
            Me.GetHidroServerUpdateDateResult = GetHidroServerUpdateDateResult
        End Sub
    End Class
    
    ''' <summary>
    ''' No namespace is given, so the data contract uses the default one derived from the CLR
    ''' namespace; with no members, the request carries no parameters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class GetHidroServerUpdatefilesRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetHidroServerUpdatefilesResponseBody
        
        ''' <summary>
        ''' The file-list result arrives as one string; any further splitting is left to the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetHidroServerUpdatefilesResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetHidroServerUpdatefilesResult As String)
            MyBase.New
            Me.GetHidroServerUpdatefilesResult = GetHidroServerUpdatefilesResult
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetHidroServerUpdatefileDataRequestBody
        
        ''' <summary>
        ''' The only parameter sent with the file-data request, serialized under its member name str
        ''' and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public str As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal str As String)
            MyBase.New
            Me.str = str
        End Sub
    End Class
    
    ''' <summary>
    ''' Outer message for the file-data reply, unwrapped like the other message classes so the body
    ''' element is read directly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetHidroServerUpdatefileDataResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetHidroServerUpdatefileDataResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ServiceReference1.GetHidroServerUpdatefileDataResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As ServiceReference1.GetHidroServerUpdatefileDataResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetHidroServerUpdatefileDataResponseBody
        
        ''' <summary>
        ''' The data-contract serializer writes this byte array as base64 text in the XML; a missing
        ''' element leaves it Nothing, so callers check before reading Length.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetHidroServerUpdatefileDataResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetHidroServerUpdatefileDataResult() As Byte)
            MyBase.New
            Me.GetHidroServerUpdatefileDataResult = GetHidroServerUpdatefileDataResult
        End Sub
    End Class
    
End Namespace
