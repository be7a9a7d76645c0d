Option Strict On
Option Explicit On

Namespace OSWS

    ' The order service's data contracts, which the service reference in Reference.vb names and no
    ' part holds: written from their callers with the members they use, in the contract namespace of
    ' the reference's WebServiceResultSource.

    ''' <summary>One name and value pair of an order's header, line or configuration.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="NvParameter", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class NvParameter
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Name As String
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Value As String
    End Class

    ''' <summary>One order line: its parameters and its configuration parameters.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="OrderLine", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class OrderLine
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property LineParameters As NvParameter()
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property ConfigParameters As NvParameter()
    End Class

    ''' <summary>The order submitted: header parameters and lines.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="Order", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class Order
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HeaderParameters As NvParameter()
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Lines As OrderLine()
    End Class

    ''' <summary>The service's answer to SubmitOrder: success, the vendor's order number or its message.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="OrderSubmissionResult", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class OrderSubmissionResult
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Successful As Boolean
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OrderNumber As String
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Message As String
    End Class

    ''' <summary>The order of ConfigureLines and WriteSXeOrderXml, which no caller sends.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="ClientOrder", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class ClientOrder
    End Class

    ''' <summary>The answer of ConfigureLines and WriteSXeOrderXml, which no caller reads.</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="WebServiceResult", [Namespace]:="http://schemas.datacontract.org/2004/07/LORVATRA.Enhancements.Bradedor.OSWS.Contract")>
    Partial Public Class WebServiceResult
    End Class
End Namespace
