' Declares the contract and client proxy for a remote order submission service, plus an enum used
' in its results. The interface names three operations and the SOAP action each one sends and
' expects back. The client class inherits ClientBase, so each constructor only chooses how the
' channel is built: from endpoint configuration, an address or a binding. Each method then
' forwards its arguments unchanged to that channel and returns the service's reply.
Option Strict On
Option Explicit On


Namespace OSWS
    
    ''' <summary>
    ''' ConfigurationName is matched against the contract attribute of endpoint entries in
    ''' configuration, and Namespace sets the XML namespace of the messages, so both must agree with
    ''' the service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="OSWS.OrderSubmissionWebServiceProxy", [Namespace]:="http://localhost/Bradedor/OrderSubmissionWebService/")>  _
    Public Interface OrderSubmissionWebServiceProxy
        
        ''' <summary>
        ''' The action strings are split across lines with &amp; and rejoin to one value, for
        ''' example "SubmitOrde" &amp; "r" giving ".../SubmitOrder", which must equal the service's
        ''' action exactly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/SubmitOrde"& _ 
            "r", ReplyAction:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/SubmitO"& _ 
            "rderResponse")>  _
        Function SubmitOrder(ByVal order As BrateZo.OSWS.Order, ByVal caller As String) As BrateZo.OSWS.OrderSubmissionResult
        
        ''' <summary>
        ''' Takes a ClientOrder rather than the Order that SubmitOrder takes, and answers with a
        ''' WebServiceResult.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/Configure"& _ 
            "Lines", ReplyAction:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/Confi"& _ 
            "gureLinesResponse")>  _
        Function ConfigureLines(ByVal order As BrateZo.OSWS.ClientOrder) As BrateZo.OSWS.WebServiceResult
        
        ''' <summary>
        ''' Uses the same argument and result types as ConfigureLines, under a different action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/WriteSXe"& _ 
            "OrderXml", ReplyAction:="http://localhost/Bradedor/OrderSubmissionWebService/OrderSubmissionWebServiceProxy/Writ"& _ 
            "eSXeOrderXmlResponse")>  _
        Function WriteSXeOrderXml(ByVal order As BrateZo.OSWS.ClientOrder) As BrateZo.OSWS.WebServiceResult
    End Interface
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class OrderSubmissionWebServiceProxyClient
        Inherits System.ServiceModel.ClientBase(Of BrateZo.OSWS.OrderSubmissionWebServiceProxy)
        Implements BrateZo.OSWS.OrderSubmissionWebServiceProxy
        
        ''' <summary>
        ''' Relies on configuration holding an endpoint for this contract's configuration name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects an endpoint by the name of its configuration entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named entry's binding but replaces its address with the one given.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration at all, since the binding and the address are both supplied in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The caller string travels alongside the order as a second message part.
        ''' </summary>
        Public Function SubmitOrder(ByVal order As BrateZo.OSWS.Order, ByVal caller As String) As BrateZo.OSWS.OrderSubmissionResult Implements OrderSubmissionWebServiceProxy.SubmitOrder
            Return MyBase.Channel.SubmitOrder(order, caller)
        End Function
        
        Public Function ConfigureLines(ByVal order As BrateZo.OSWS.ClientOrder) As BrateZo.OSWS.WebServiceResult Implements OrderSubmissionWebServiceProxy.ConfigureLines
            Return MyBase.Channel.ConfigureLines(order)
        End Function
        
        Public Function WriteSXeOrderXml(ByVal order As BrateZo.OSWS.ClientOrder) As BrateZo.OSWS.WebServiceResult Implements OrderSubmissionWebServiceProxy.WriteSXeOrderXml
            Return MyBase.Channel.WriteSXeOrderXml(order)
        End Function
    End Class
    
    ''' <summary>
    ''' Serialized by member name under the Contract namespace, so renaming a member changes what
    ''' goes over the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="WebServiceResultSource", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contra"& _ 
        "ct")>  _
    Public Enum WebServiceResultSource As Integer
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Validation = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Configuration = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Serialization = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unknown = 3
    End Enum
End Namespace
