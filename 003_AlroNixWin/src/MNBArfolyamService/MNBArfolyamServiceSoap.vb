' Declares the WCF service contract and the unwrapped SOAP message classes its client proxy
' serializes. Each of the six operations takes one request class and returns one response class,
' and each message class declares a single body field typed with a body class from AlroNix.Module.
' Because IsWrapped is False, that field is the whole SOAP body, so its element name and namespace
' come from the MessageBodyMember attribute, not from the field's name. Option Strict On forbids
' implicit narrowing and late binding, so every conversion in this file must be explicit.
Option Strict On
Option Explicit On


Namespace MNBArfolyamService

    ' Contract and request/response messages of the exchange-rate web service (MNBArfolyamService,
    ' SOAP 1.1, namespace http://www.mnb.hu/webservices/) for MNBArfolyamServiceSoapClient, in the
    ' form of the service reference's generated code. The messages carry the bodies of
    ' AlroNix.Module.MNBArfolyamService. The contract's configuration name is the one the endpoint in
    ' App.config names (shared with AlroNix.Module's own client).

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.mnb.hu/webservices/", ConfigurationName:="MNBArfolyamService.MNBArfolyamServiceSoap")> _
    Public Interface MNBArfolyamServiceSoap

        ''' <summary>
        ''' Each Action value is sent as the SOAPAction header of its request, so it must match the
        ''' service's operation exactly; ReplyAction "*" makes the proxy accept the reply whatever
        ''' action it carries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetCurrencies", ReplyAction:="*")> _
        Function GetCurrencies(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrenciesRequest) As AlroNix.Win.MNBArfolyamService.GetCurrenciesResponse

        ''' <summary>
        ''' Calls are synchronous: the proxy blocks the calling thread until the response message
        ''' arrives or the call faults, as with every operation in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetCurrencyUnits", ReplyAction:="*")> _
        Function GetCurrencyUnits(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsRequest) As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsResponse

        ''' <summary>
        ''' The compiler cannot catch a mistaken Action string, for example GetExchangeRates written
        ''' in place of GetCurrentExchangeRates; the mismatch shows up only when the service is
        ''' called.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetCurrentExchangeRates", ReplyAction:="*")> _
        Function GetCurrentExchangeRates(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesRequest) As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesResponse

        ''' <summary>
        ''' The request and response types must pair as declared: the proxy serializes the request's
        ''' single body field and reads the reply into the response's field.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetDateInterval", ReplyAction:="*")> _
        Function GetDateInterval(ByVal request As AlroNix.Win.MNBArfolyamService.GetDateIntervalRequest) As AlroNix.Win.MNBArfolyamService.GetDateIntervalResponse

        ''' <summary>
        ''' The Action is a literal in the attribute, so renaming this function leaves the wire
        ''' action unchanged; the wire name comes from the attribute, not the method name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetExchangeRates", ReplyAction:="*")> _
        Function GetExchangeRates(ByVal request As AlroNix.Win.MNBArfolyamService.GetExchangeRatesRequest) As AlroNix.Win.MNBArfolyamService.GetExchangeRatesResponse

        ''' <summary>
        ''' Like the other operations it declares no FaultContract, so a SOAP fault from the service
        ''' reaches the caller as a general FaultException rather than a typed fault.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetInfo", ReplyAction:="*")> _
        Function GetInfo(ByVal request As AlroNix.Win.MNBArfolyamService.GetInfoRequest) As AlroNix.Win.MNBArfolyamService.GetInfoResponse
    End Interface

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrenciesRequest

        ''' <summary>
        ''' With IsWrapped False this field is the entire SOAP body; it serializes as a
        ''' GetCurrencies element in the service namespace, whatever the body class is named.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrencies", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrencies As AlroNix.Module.MNBArfolyamService.GetCurrenciesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrenciesResponse

        ''' <summary>
        ''' The reply's GetCurrenciesResponse element is read into this field; the trailing 1 in the
        ''' field name never reaches the wire, since Name fixes the element name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrenciesResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrenciesResponse1 As AlroNix.Module.MNBArfolyamService.GetCurrenciesResponseBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrencyUnitsRequest

        ''' <summary>
        ''' Order 0 is the body position; it matters only if another body member is added, which
        ''' would then need a distinct Order value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrencyUnits", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrencyUnits As AlroNix.Module.MNBArfolyamService.GetCurrencyUnitsRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrencyUnitsResponse

        ''' <summary>
        ''' The message class only wraps the body type from AlroNix.Module, so a change to that body
        ''' class changes this message's XML as well.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrencyUnitsResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrencyUnitsResponse1 As AlroNix.Module.MNBArfolyamService.GetCurrencyUnitsResponseBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrentExchangeRatesRequest

        ''' <summary>
        ''' Callers fill this public field before passing the request to the proxy; the message
        ''' class adds nothing else to the body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrentExchangeRates", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrentExchangeRates As AlroNix.Module.MNBArfolyamService.GetCurrentExchangeRatesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetCurrentExchangeRatesResponse

        ''' <summary>
        ''' The deserializer fills this field from the reply; read the returned values from the body
        ''' object held here, not from the message itself.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCurrentExchangeRatesResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetCurrentExchangeRatesResponse1 As AlroNix.Module.MNBArfolyamService.GetCurrentExchangeRatesResponseBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetDateIntervalRequest

        ''' <summary>
        ''' EditorBrowsable Advanced hides these message classes from default IntelliSense lists,
        ''' though they stay public and usable.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDateInterval", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetDateInterval As AlroNix.Module.MNBArfolyamService.GetDateIntervalRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetDateIntervalResponse

        ''' <summary>
        ''' The response element name is the request element name plus Response, matching the
        ''' request and response pairs in the contract above.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDateIntervalResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetDateIntervalResponse1 As AlroNix.Module.MNBArfolyamService.GetDateIntervalResponseBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetExchangeRatesRequest

        ''' <summary>
        ''' The namespace, trailing slash included, is part of the element's XML name, so it must be
        ''' written exactly as in the service's schema.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRates", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetExchangeRates As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetExchangeRatesResponse

        ''' <summary>
        ''' The body class's serializer, not this message, decides which child elements of the reply
        ''' body are read into the returned object.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRatesResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetExchangeRatesResponse1 As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponseBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetInfoRequest

        ''' <summary>
        ''' Like the other requests, this message declares no MessageHeader members, so everything
        ''' sent is this one body element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetInfo", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetInfo As AlroNix.Module.MNBArfolyamService.GetInfoRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetInfoResponse

        ''' <summary>
        ''' GetInfoResponse1 carries the reply element GetInfoResponse; the caller takes the body
        ''' object from here to read the returned values.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetInfoResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetInfoResponse1 As AlroNix.Module.MNBArfolyamService.GetInfoResponseBody
    End Class
End Namespace
