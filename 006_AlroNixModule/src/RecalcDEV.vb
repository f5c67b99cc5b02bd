' Non-persistent input object that keeps CurrencyRate in step with the chosen currency and
' execution date. Changing PriceMode or CurrencyName reassigns DateExecution to itself, which
' reruns the rate lookup in that setter. The lookup reads IsMNB rate records for the currency,
' valid on or before the date, and takes the newest one's RateAverage. All three setters skip the
' extra work while the session is loading or saving objects.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), NonPersistent()> _
Public Class RecalcDEV
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _PriceMode As ePriceMode
    ''' <summary>
    ''' ImmediatePostData makes the editor post each change at once, so the rate is refreshed while
    ''' the user is still editing.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property PriceMode() As ePriceMode
        Get
            Return _PriceMode
        End Get
        Set(ByVal Value As ePriceMode)
            SetPropertyValue(Of ePriceMode)("PriceMode", _PriceMode, Value)
            ' Self-assignment reruns the lookup, because the DateExecution setter runs its code
            ' even when the value is unchanged.
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                DateExecution = DateExecution
            End If
        End Set
    End Property


    Private _CurrencyRate As Double
    ''' <summary>
    ''' Filled by the DateExecution setter. It can also be set directly, but a later change of date
    ''' or currency overwrites it.
    ''' </summary>
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, Value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    <ImmediatePostData()> _
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal Value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, Value)
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                DateExecution = DateExecution
            End If
        End Set
    End Property

    Private _DateExecution As Date
    <ImmediatePostData()> _
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("DateExecution", _DateExecution, Value)
            If Not (Session.IsObjectsLoading Or Session.IsObjectsSaving) Then
                ' Without a currency no lookup runs and CurrencyRate keeps its value.
                If Not (CurrencyName Is Nothing) Then
                    ' GetDate strips the time part of DateValid, so a rate stamped later on the
                    ' same day still counts for that date.
                    Dim CRs = New XPCollection(Of CurrencyRate)(Session, _
                                                    CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", _
                                                    CurrencyName.ShortName, DateExecution.Date))
                    ' Sorting by newest valid date first means the loop below meets the most
                    ' recent rate before any older one.
                    CRs.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))
                    If CRs.Count > 0 Then
                        ' Only the first item is examined. With rates valid on day 3 and day
                        ' 5, choosing day 5 gives the day-5 RateAverage, and choosing day 6
                        ' gives it too. With no candidate at all, CurrencyRate keeps its previous
                        ' value.
                        For Each itm In CRs
                            If itm.DateValid.Date <= Value.Date Then
                                CurrencyRate = itm.RateAverage
                                Exit For
                            Else
                                CurrencyRate = 0
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End Set
    End Property

End Class
