' Non-persistent popup object that holds one exchange rate typed into a dialog. It is hidden from
' navigation and from the New-object menus.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions>
<NavigationItem(False)> _
<CreatableItem(False)> <NonPersistent()> _
Public Class CurrencyRatePopup
    Inherits BaseObject
    
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _CurrencyRate As Double
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            ' The setter assigns the field directly rather than going through SetPropertyValue, so
            ' bound editors get no change notification when the rate is set in code.
            _CurrencyRate = value
        End Set
    End Property


End Class
