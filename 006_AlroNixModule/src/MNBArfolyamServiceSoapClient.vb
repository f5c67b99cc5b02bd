Option Strict On
Option Explicit On


Namespace MNBArfolyamService

    ' This part's own client of the exchange-rate web service, for CurrencyRateVC (the program's
    ' client in AlroNix.Win is out of this assembly's reach). Only the operation CurrencyRateVC calls.
    ' Its contract has the same configuration name as AlroNix.Win's, so the one endpoint in the
    ' program's .config serves both.

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.mnb.hu/webservices/", ConfigurationName:="MNBArfolyamService.MNBArfolyamServiceSoap")> _
    Public Interface MNBArfolyamServiceSoap

        <System.ServiceModel.OperationContractAttribute(Action:="http://www.mnb.hu/webservices/GetExchangeRates", ReplyAction:="*")> _
        Function GetExchangeRates(ByVal request As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequest) As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponse
    End Interface

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetExchangeRatesRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRates", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetExchangeRates As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequestBody
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class GetExchangeRatesResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRatesResponse", [Namespace]:="http://www.mnb.hu/webservices/", Order:=0)> _
        Public GetExchangeRatesResponse1 As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponseBody
    End Class

    ''' <summary>
    ''' Uses the configured endpoint for the contract (the program's .config points it at this
    ''' machine).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Partial Public Class MNBArfolyamServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of AlroNix.Module.MNBArfolyamService.MNBArfolyamServiceSoap)
        Implements AlroNix.Module.MNBArfolyamService.MNBArfolyamServiceSoap

        Public Sub New()
            MyBase.New
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetExchangeRates(ByVal request As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequest) As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponse Implements AlroNix.Module.MNBArfolyamService.MNBArfolyamServiceSoap.GetExchangeRates
            Return MyBase.Channel.GetExchangeRates(request)
        End Function

        ''' <summary>
        ''' Sends the request without the caller's synchronization context. CurrencyRateVC calls from the
        ''' window's thread, which Mono's WCF blocks until the answer arrives; Mono's HttpWebRequest
        ''' continues some of its steps on the captured context (that blocked thread) whenever the
        ''' connection was ready at once, so such a call waited out the send timeout.
        ''' </summary>
        Public Function GetExchangeRates(ByVal GetExchangeRates1 As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequestBody) As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponseBody
            Dim inValue As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequest = New AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequest()
            inValue.GetExchangeRates = GetExchangeRates1
            Dim context As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current
            System.Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            Try
                Dim retVal As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponse = CType(Me, AlroNix.Module.MNBArfolyamService.MNBArfolyamServiceSoap).GetExchangeRates(inValue)
                Return retVal.GetExchangeRatesResponse1
            Finally
                System.Threading.SynchronizationContext.SetSynchronizationContext(context)
            End Try
        End Function
    End Class
End Namespace
