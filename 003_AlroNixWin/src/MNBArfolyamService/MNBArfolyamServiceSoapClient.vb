' A WCF client proxy that sends six SOAP operations through a channel that
' System.ServiceModel.ClientBase creates for the MNBArfolyamServiceSoap contract. Each operation
' comes as a pair of methods. A public method takes a request body, wraps it in the message-level
' request object, and calls the interface member. That explicit implementation forwards the
' wrapped request to MyBase.Channel, and the public method then returns the body held in the
' response wrapper. The only state is the channel and endpoint held by ClientBase, chosen by
' whichever constructor built the instance.
Option Strict On
Option Explicit On


Namespace MNBArfolyamService
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them, so
    ''' breakpoints belong in calling code.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class MNBArfolyamServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap)
        Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap
        
        ''' <summary>
        ''' ClientBase takes the endpoint for this contract from the application's configuration, so
        ''' that configuration must define one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Chooses one named endpoint element from configuration, for when several endpoints serve
        ''' the same contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding from the named configuration entry but sends to the given address
        ''' string instead of the configured one.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Uses no configuration at all: binding and address come from the caller, which suits
        ''' setups where the endpoint is built at run time.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' EditorBrowsable Advanced hides this message-level member from default IntelliSense
        ''' lists; callers normally use the body-level GetCurrencies below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetCurrencies(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrenciesRequest) As AlroNix.Win.MNBArfolyamService.GetCurrenciesResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetCurrencies
            ' Channel is the proxy that ClientBase builds for the contract; the wrapped request is
            ' sent as it is and the whole response wrapper comes back.
            Return MyBase.Channel.GetCurrencies(request)
        End Function
        
        ''' <summary>
        ''' The body type comes from the AlroNix.Module namespace while the wrapper types come from
        ''' AlroNix.Win, so this method is where the two meet.
        ''' </summary>
        Public Function GetCurrencies(ByVal GetCurrencies1 As AlroNix.Module.MNBArfolyamService.GetCurrenciesRequestBody) As AlroNix.Module.MNBArfolyamService.GetCurrenciesResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetCurrenciesRequest = New AlroNix.Win.MNBArfolyamService.GetCurrenciesRequest()
            inValue.GetCurrencies = GetCurrencies1
            ' Casting Me to the contract interface dispatches to the explicit implementation
            ' above, which is the only path that reaches the channel.
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetCurrenciesResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetCurrencies(inValue)
            ' Only the inner body is returned; the wrapper object is discarded here.
            Return retVal.GetCurrenciesResponse1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetCurrencyUnits(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsRequest) As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetCurrencyUnits
            Return MyBase.Channel.GetCurrencyUnits(request)
        End Function
        
        ''' <summary>
        ''' Same wrap, call, unwrap sequence as GetCurrencies, with the GetCurrencyUnits request
        ''' body set on the wrapper's GetCurrencyUnits member.
        ''' </summary>
        Public Function GetCurrencyUnits(ByVal GetCurrencyUnits1 As AlroNix.Module.MNBArfolyamService.GetCurrencyUnitsRequestBody) As AlroNix.Module.MNBArfolyamService.GetCurrencyUnitsResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsRequest = New AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsRequest()
            inValue.GetCurrencyUnits = GetCurrencyUnits1
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetCurrencyUnitsResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetCurrencyUnits(inValue)
            Return retVal.GetCurrencyUnitsResponse1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetCurrentExchangeRates(ByVal request As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesRequest) As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetCurrentExchangeRates
            Return MyBase.Channel.GetCurrentExchangeRates(request)
        End Function
        
        ''' <summary>
        ''' Follows the same pattern; the argument becomes the wrapper's GetCurrentExchangeRates
        ''' member before the call goes through the interface.
        ''' </summary>
        Public Function GetCurrentExchangeRates(ByVal GetCurrentExchangeRates1 As AlroNix.Module.MNBArfolyamService.GetCurrentExchangeRatesRequestBody) As AlroNix.Module.MNBArfolyamService.GetCurrentExchangeRatesResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesRequest = New AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesRequest()
            inValue.GetCurrentExchangeRates = GetCurrentExchangeRates1
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetCurrentExchangeRatesResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetCurrentExchangeRates(inValue)
            Return retVal.GetCurrentExchangeRatesResponse1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetDateInterval(ByVal request As AlroNix.Win.MNBArfolyamService.GetDateIntervalRequest) As AlroNix.Win.MNBArfolyamService.GetDateIntervalResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetDateInterval
            Return MyBase.Channel.GetDateInterval(request)
        End Function
        
        ''' <summary>
        ''' Same pattern again: the body is stored in the wrapper's GetDateInterval member, and
        ''' GetDateIntervalResponse1 is read back from the response.
        ''' </summary>
        Public Function GetDateInterval(ByVal GetDateInterval1 As AlroNix.Module.MNBArfolyamService.GetDateIntervalRequestBody) As AlroNix.Module.MNBArfolyamService.GetDateIntervalResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetDateIntervalRequest = New AlroNix.Win.MNBArfolyamService.GetDateIntervalRequest()
            inValue.GetDateInterval = GetDateInterval1
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetDateIntervalResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetDateInterval(inValue)
            Return retVal.GetDateIntervalResponse1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetExchangeRates(ByVal request As AlroNix.Win.MNBArfolyamService.GetExchangeRatesRequest) As AlroNix.Win.MNBArfolyamService.GetExchangeRatesResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetExchangeRates
            Return MyBase.Channel.GetExchangeRates(request)
        End Function
        
        ''' <summary>
        ''' Wraps the GetExchangeRates body, sends it through the interface member, and returns
        ''' GetExchangeRatesResponse1 from the reply.
        ''' </summary>
        Public Function GetExchangeRates(ByVal GetExchangeRates1 As AlroNix.Module.MNBArfolyamService.GetExchangeRatesRequestBody) As AlroNix.Module.MNBArfolyamService.GetExchangeRatesResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetExchangeRatesRequest = New AlroNix.Win.MNBArfolyamService.GetExchangeRatesRequest()
            inValue.GetExchangeRates = GetExchangeRates1
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetExchangeRatesResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetExchangeRates(inValue)
            Return retVal.GetExchangeRatesResponse1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function MNBArfolyamService_MNBArfolyamServiceSoap_GetInfo(ByVal request As AlroNix.Win.MNBArfolyamService.GetInfoRequest) As AlroNix.Win.MNBArfolyamService.GetInfoResponse Implements AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap.GetInfo
            ' Like the other explicit members, this passes the wrapped GetInfo request to the
            ' channel unchanged.
            Return MyBase.Channel.GetInfo(request)
        End Function
        
        ''' <summary>
        ''' Last operation of the contract; it follows the same wrap, call and unwrap sequence as
        ''' the five above it.
        ''' </summary>
        Public Function GetInfo(ByVal GetInfo1 As AlroNix.Module.MNBArfolyamService.GetInfoRequestBody) As AlroNix.Module.MNBArfolyamService.GetInfoResponseBody
            Dim inValue As AlroNix.Win.MNBArfolyamService.GetInfoRequest = New AlroNix.Win.MNBArfolyamService.GetInfoRequest()
            inValue.GetInfo = GetInfo1
            Dim retVal As AlroNix.Win.MNBArfolyamService.GetInfoResponse = CType(Me,AlroNix.Win.MNBArfolyamService.MNBArfolyamServiceSoap).GetInfo(inValue)
            Return retVal.GetInfoResponse1
        End Function
    End Class
End Namespace
