' Defines the data-contract classes that DataContractSerializer writes into, and reads from, the
' SOAP body elements of the exchange-rate service. Request classes without members produce an
' empty wrapper element for operations that take no parameters. Each response class holds the
' single string the service returns. A caller fills a request body, sends it, and then reads the
' matching result field from the response body.
Option Strict On
Option Explicit On


Namespace MNBArfolyamService

    ' Request and response bodies of the exchange-rate web service (MNBArfolyamService, SOAP 1.1,
    ' namespace http://www.mnb.hu/webservices/), in the form of the service reference's generated
    ' code. Each body is the wrapper element of one operation; its members are the elements inside
    ' it, in order. The clients in this part (MNBArfolyamServiceSoapClient.vb) and in AlroNix.Win
    ' wrap them in their request/response messages. Every value travels as a string; the results
    ' are XML documents in a string.

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrenciesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrenciesResponseBody

        ''' <summary>
        ''' EmitDefaultValue False leaves the element out when the field is Nothing. On reading, a
        ''' missing element leaves the field Nothing, so a caller must check for Nothing before
        ''' parsing the returned XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetCurrenciesResult As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrencyUnitsRequestBody

        ''' <summary>
        ''' When this is Nothing, no currencyNames element is sent at all. An empty string is not
        ''' the default value, so it is still sent as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public currencyNames As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrencyUnitsResponseBody

        ''' <summary>
        ''' Filled from the response in the same way as GetCurrenciesResult, and left Nothing when
        ''' the element is absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetCurrencyUnitsResult As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrentExchangeRatesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetCurrentExchangeRatesResponseBody

        ''' <summary>
        ''' Holds the service's answer for the current rates as text. It stays Nothing if the
        ''' response carries no such element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetCurrentExchangeRatesResult As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetDateIntervalRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetDateIntervalResponseBody

        ''' <summary>
        ''' Result text of the date-interval query, left Nothing when the response has no such
        ''' element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetDateIntervalResult As String
    End Class

    ''' <summary>
    ''' The dates are sent as text; CurrencyRateVC assigns Date values, which Visual Basic turns into
    ''' text in the current culture. currencyNames is a comma-separated list of currency codes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetExchangeRatesRequestBody

        ''' <summary>
        ''' This member has no Order value, and DataContractSerializer places members without an
        ''' Order before the ordered ones, so startDate is always the first element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public startDate As String

        ''' <summary>
        ''' The Order values fix the element sequence as startDate, endDate, currencyNames. Without
        ''' them the serializer would sort the members alphabetically, giving currencyNames,
        ''' endDate, startDate, and the service would receive the elements in that different order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public endDate As String

        ''' <summary>
        ''' Order 2 keeps this element after endDate, as the last parameter of the request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public currencyNames As String
    End Class

    ''' <summary>
    ''' GetExchangeRatesResult holds an XML document:
    ''' &lt;MNBExchangeRates&gt;&lt;Day date="yyyy-MM-dd"&gt;&lt;Rate unit="1" curr="EUR"&gt;rate&lt;/Rate&gt;&lt;/Day&gt;...
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetExchangeRatesResponseBody

        ''' <summary>
        ''' The whole document arrives as one string, so XML parsing starts from this field. A
        ''' missing element leaves it Nothing rather than an empty document.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetExchangeRatesResult As String
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetInfoRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.mnb.hu/webservices/")> _
    Partial Public Class GetInfoResponseBody

        ''' <summary>
        ''' Like the other results, this is a plain string that is left Nothing when the response
        ''' omits the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)> _
        Public GetInfoResult As String
    End Class
End Namespace
