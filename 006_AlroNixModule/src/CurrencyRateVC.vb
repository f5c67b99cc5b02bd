' Adds an action to CurrencyRate list views that downloads exchange rates from the MNB web service
' into CurrencyRate rows. The handler opens a separate UnitOfWork and passes it to
' SyncroniseMNBCurrencyRate. That method first clears every Active flag. It then fetches each
' non-HUF currency in windows of up to 31 days, from the day after its latest stored rate up to
' today, and adds only the missing dates. Finally it marks each currency's newest row Active,
' commits, and closes the service client.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports System.ServiceModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports System.Security.Cryptography
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

Public Class CurrencyRateVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the action is created and registered before
        ' the controller joins the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aSyncroniseMNBCurrencyRate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSyncroniseMNBCurrencyRate
        '
        Me.aSyncroniseMNBCurrencyRate.Caption = "aSyncronise MNBCurrency Rate"
        Me.aSyncroniseMNBCurrencyRate.ConfirmationMessage = "Do you want to execute command ?"
        Me.aSyncroniseMNBCurrencyRate.Id = "aSyncroniseMNBCurrencyRate"
        Me.aSyncroniseMNBCurrencyRate.ImageName = Nothing
        Me.aSyncroniseMNBCurrencyRate.Shortcut = Nothing
        Me.aSyncroniseMNBCurrencyRate.Tag = Nothing
        Me.aSyncroniseMNBCurrencyRate.TargetObjectsCriteria = Nothing
        Me.aSyncroniseMNBCurrencyRate.TargetObjectType = GetType(CurrencyRate)
        Me.aSyncroniseMNBCurrencyRate.TargetViewId = Nothing
        Me.aSyncroniseMNBCurrencyRate.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aSyncroniseMNBCurrencyRate.ToolTip = Nothing
        Me.aSyncroniseMNBCurrencyRate.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub

    ''' <summary>
    ''' WithEvents is what lets the Handles clause below attach the Execute handler.
    ''' </summary>
    Friend WithEvents aSyncroniseMNBCurrencyRate As DevExpress.ExpressApp.Actions.SimpleAction

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    Sub New()
        ' InitializeComponent must run first, because RegisterActions registers the actions held
        ' in the components container it creates.
        Me.InitializeComponent()
        Me.RegisterActions(Me.components)
    End Sub

    Private Sub aSyncroniseMNBCurrencyRate_Execute(ByVal sender As Object, ByVal [e] As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSyncroniseMNBCurrencyRate.Execute
        ' The object space supplies only its data layer. Changes go through the new UnitOfWork and
        ' are committed by the sync method, not by the view's object space.
        Using OS As DevExpress.ExpressApp.Xpo.XPObjectSpace = DirectCast(Me.Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Using _UoW As New DevExpress.Xpo.UnitOfWork(OS.Session.DataLayer)
                SyncroniseMNBCurrencyRate(_UoW)
            End Using
        End Using
    End Sub
    Sub SyncroniseMNBCurrencyRate(ByVal _uow As DevExpress.Xpo.UnitOfWork)
        Dim wsMNBArfolyamService As MNBArfolyamService.MNBArfolyamServiceSoapClient

        wsMNBArfolyamService = New MNBArfolyamService.MNBArfolyamServiceSoapClient
        Try

        ' "1=1" matches every CurrencyName, so all currencies are visited.
        Dim xpcCurrencyNames As XPCollection(Of CurrencyName) = New XPCollection(Of CurrencyName)(_uow, CriteriaOperator.Parse("1=1"))
        Dim xpcCurrencyRate As XPCollection(Of CurrencyRate) = New XPCollection(Of CurrencyRate)(_uow, CriteriaOperator.Parse("Active=True"))
        Dim _CurrencyRate, _CurrencyRate_New As CurrencyRate
        Dim dtStart, dtEnd As Date
        Dim dtMinDate As Date = "2011-01-01"
        Dim dtMaxDate As Date = CDate(Format(Now.Year, "0000") & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00"))

        Dim XmlDoc = New Xml.XmlDocument()

        If Not wsMNBArfolyamService Is Nothing Then
            ' Clears every Active flag and commits it separately, before any download. The final
            ' loop then leaves only the newest row of each currency Active.
            If xpcCurrencyRate.Count > 0 Then
                For Each _CurrencyRate In xpcCurrencyRate
                    _CurrencyRate.Active = False
                Next
                _uow.CommitChanges()
            End If

            For Each _CurrencyName As CurrencyName In xpcCurrencyNames
                ' HUF is skipped, so no rates are fetched or activated for it.
                If Not _CurrencyName.ShortName = "HUF" Then

                    xpcCurrencyRate = New XPCollection(Of CurrencyRate)(_uow, CriteriaOperator.Parse("CurrencyName.ShortName=?", _CurrencyName.ShortName))

                    If xpcCurrencyRate.Count > 0 Then
                        ' Descending sort on DateValid puts the newest row at index 0, so fetching
                        ' resumes the day after the last stored rate.
                        xpcCurrencyRate.Sorting.Add(New DevExpress.Xpo.SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                        dtStart = DateAdd(DateInterval.Day, 1, xpcCurrencyRate(0).DateValid)
                    Else
                        ' A currency with no rows yet starts from the fixed minimum date.
                        dtStart = dtMinDate
                    End If

                    ' Each request spans the start day plus 30 days, capped at today. If the
                    ' newest stored rate is today, the start is after today and the loop sends no
                    ' request.
                    dtEnd = DateAdd(DateInterval.Day, 30, dtStart)
                    If dtEnd > Now.Date Then
                        dtEnd = Now.Date
                    End If

                    While dtStart <= Now.Date

                        Dim _getExchangeRatesRequestBody = New MNBArfolyamService.GetExchangeRatesRequestBody
                        'Paraméterlista összeállítása, MNB WS XML elemek kitöltése
                        _getExchangeRatesRequestBody.startDate = dtStart
                        _getExchangeRatesRequestBody.endDate = dtEnd
                        _getExchangeRatesRequestBody.currencyNames = _CurrencyName.ToString

                        Dim _requestResult = wsMNBArfolyamService.GetExchangeRates(_getExchangeRatesRequestBody)
                        Dim _result = _requestResult.GetExchangeRatesResult
                        Dim _Day As Double
                        Dim _DayDate As Date

                        ' The reply text is parsed as XML. Each Day element under MNBExchangeRates
                        ' gives one rate, with its value in the inner text and its day in the date
                        ' attribute.
                        XmlDoc.LoadXml(_result.ToString)
                        For Each XmlRateNode As Xml.XmlNode In XmlDoc.SelectNodes("MNBExchangeRates")
                            For Each XmlDayNode As Xml.XmlNode In XmlRateNode.SelectNodes("Day")
                                ' CDbl and CDate follow the current culture when converting the
                                ' reply text.
                                _Day = CDbl(XmlDayNode.InnerText)
                                _DayDate = CDate(XmlDayNode.Attributes("date").Value)

                                ' A rate already stored for this currency and day is left
                                ' unchanged, so running the action again creates no duplicates.
                                _CurrencyRate = _uow.FindObject(Of CurrencyRate)(CriteriaOperator.Parse("CurrencyName.ShortName=? And DateValid=?", _CurrencyName.ShortName, _DayDate))
                                If _CurrencyRate Is Nothing Then
                                    _CurrencyRate_New = New CurrencyRate(_uow)
                                    _CurrencyRate_New.CurrencyName = _CurrencyName
                                    _CurrencyRate_New.DateValid = _DayDate
                                    _CurrencyRate_New.RateAverage = _Day
                                    ' New rows are flagged IsMNB. They stay uncommitted in the
                                    ' UnitOfWork until the single commit at the end.
                                    _CurrencyRate_New.IsMNB = True
                                    _CurrencyRate_New.Save()
                                End If
                            Next
                        Next
                        ' The next window starts the day after the previous end. For example,
                        ' start S and end S+30 are followed by start S+31.
                        dtStart = DateAdd(DateInterval.Day, 1, dtEnd.Date)
                        dtEnd = DateAdd(DateInterval.Day, 30, dtStart)
                        If dtEnd > Now.Date Then
                            dtEnd = Now.Date
                        End If
                    End While

                    ' InTransaction makes the query include the rows added above but not yet
                    ' committed, so the newest one, possibly just downloaded, is marked Active.
                    xpcCurrencyRate = New XPCollection(Of CurrencyRate)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("CurrencyName.ShortName=?", _CurrencyName.ShortName))

                    If xpcCurrencyRate.Count > 0 Then
                        xpcCurrencyRate.Sorting.Add(New DevExpress.Xpo.SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                        dtStart = DateAdd(DateInterval.Day, 1, xpcCurrencyRate(0).DateValid)
                        xpcCurrencyRate(0).Active = True
                        xpcCurrencyRate(0).Save()
                    End If
                End If
            Next
        End If
        ' One commit saves all new rates and Active flags for every currency together.
        _uow.CommitChanges()
        Finally
            ' A faulted channel can only be aborted. Close can also throw, in which case the
            ' client is aborted instead.
            If wsMNBArfolyamService.State = CommunicationState.Faulted Then
                wsMNBArfolyamService.Abort()
            Else
                Try
                    wsMNBArfolyamService.Close()
                Catch ex As Exception
                    wsMNBArfolyamService.Abort()
                End Try
            End If
        End Try
    End Sub
End Class
