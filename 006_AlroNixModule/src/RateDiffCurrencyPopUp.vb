' Non-persistent popup that asks for one of two exchange rates, with IsHUF deciding which one the
' dialog shows. The two Appearance rules on the class hide CurrencyRate2 when IsHUF is True and
' hide CurrencyRate when it is False. Both rules also hide the IsHUF editor itself, so the user
' never toggles the flag and its value comes from code before the view is shown.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

<DefaultClassOptions>
<NavigationItem(False)> _
<CreatableItem(False)> <NonPersistent()> _
<Appearance("Hide CurrencyRate2 when IsHUF=True", TargetItems:="CurrencyRate2;IsHUF", AppearanceItemType:="ViewItem", Criteria:="IsHUF=True", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide CurrencyRate when IsHUF=False", TargetItems:="CurrencyRate;IsHUF", AppearanceItemType:="ViewItem", Criteria:="IsHUF=False", Visibility:=ViewItemVisibility.Hide)> _
Public Class RateDiffCurrencyPopUp
    Inherits BaseObject
    
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _CurrencyRate As Double
    Private _CurrencyRate2 As Double
    ''' <summary>
    ''' Defaults to False, so unless the flag is set, the dialog shows CurrencyRate2 and hides
    ''' CurrencyRate.
    ''' </summary>
    Private _IsHUF As Boolean = False
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property
    Public Property CurrencyRate2() As Double
        Get
            Return _CurrencyRate2
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate2", _CurrencyRate2, value)
        End Set
    End Property
    Public Property IsHUF() As Boolean
        Get
            Return _IsHUF
        End Get
        Set(ByVal value As Boolean)
            ' SetPropertyValue raises the change notification that lets the Appearance criteria
            ' re-evaluate when the flag changes.
            SetPropertyValue("IsHUF", _IsHUF, value)


        End Set
    End Property


End Class
