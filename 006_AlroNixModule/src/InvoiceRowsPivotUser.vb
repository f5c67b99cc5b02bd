' Link record that attaches one User to an InvoiceRowsPivot definition. Its InvoiceRowsPivot
' property is the single-object end of the association whose collection InvoiceRowsPivot exposes.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp

<DefaultClassOptions, CreatableItem(False), NavigationItem(False)>
Public Class InvoiceRowsPivotUser
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _InvoiceRowsPivot As InvoiceRowsPivot
    <Association("InvoiceRowsPivot-InvoiceRowsPivotUser", GetType(InvoiceRowsPivot))>
    Public Property InvoiceRowsPivot() As InvoiceRowsPivot
        Get
            Return _InvoiceRowsPivot
        End Get
        Set(ByVal value As InvoiceRowsPivot)
            SetPropertyValue("InvoiceRowsPivot", _InvoiceRowsPivot, value)
        End Set
    End Property

    ''' <summary>
    ''' User is a plain reference with no association, so a User object has no back collection of
    ''' these links.
    ''' </summary>
    Private _User As User
    Public Property User() As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property

End Class
