' Link row that records a quantity of one product for an installation. It is the many end of the
' Installation-InstallationProductsVariable association. Its product reference is plain, with no
' association of its own.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraScheduler
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.LookAndFeel
Imports DevExpress.ExpressApp.DemoData
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class InstallationProductsVariable
    Inherits BaseObject
    ''' <summary>
    ''' The association name must match the one on Installation.InstallationProductsVariable for XPO
    ''' to pair the two ends.
    ''' </summary>
    Private _Installation As Installation
    <Association("Installation-InstallationProductsVariable", GetType(Installation))>
    Public Property Installation() As Installation
        Get
            Return _Installation
        End Get
        Set(ByVal value As Installation)
            SetPropertyValue("Installation", _Installation, value)
        End Set
    End Property

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    ''' <summary>
    ''' New rows default to 0. Nothing here validates the quantity, so zero or negative values are
    ''' saved as entered.
    ''' </summary>
    Private _QTT As Double = 0
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

End Class
