' Holds one persistent balance amount for a combination of GLReport, GLReportRows, CostHolder,
' HRPerson and FixedAssets references. None of these references carries an Association attribute,
' so XPO stores each as a plain foreign key and ties none of them to a collection on the
' referenced object. Nothing here computes or validates the amount; whoever creates the record
' fills every field. Unlike the chart-of-accounts and customer links, no appearance rule is
' attached.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Utils.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Deferred deletion is off, so deleting a holder row removes it physically rather than marking it.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class GLReportRowsCostHolder
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Without an Association, this link can only be followed from the holder to the report; XPO
    ''' keeps no reverse collection on GLReport for it.
    ''' </summary>
    Private _GLReport As GLReport
    Public Property GLReport() As GLReport
        Get
            Return Me._GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue("GLReport", Me._GLReport, value)
        End Set
    End Property

    Private _GLReportRows As GLReportRows
    Public Property GLReportRows() As GLReportRows
        Get
            Return Me._GLReportRows

        End Get
        Set(ByVal value As GLReportRows)
            SetPropertyValue("GLReportRows", Me._GLReportRows, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return Me._CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", Me._CostHolder, value)
        End Set
    End Property

    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return Me._HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson", Me._HRPerson, value)
        End Set
    End Property

    Private _FixedAssets As FixedAssets
    Public Property FixedAssets() As FixedAssets
        Get
            Return Me._FixedAssets
        End Get
        Set(ByVal value As FixedAssets)
            SetPropertyValue("FixedAssets", Me._FixedAssets, value)
        End Set
    End Property

    ''' <summary>
    ''' A new object starts at 0, because Double defaults to zero and AfterConstruction assigns
    ''' nothing. SetPropertyValue raises a change notification only when the new value differs from
    ''' the stored one.
    ''' </summary>
    Private _BallanceAmount As Double
    Public Property BallanceAmount() As Double
        Get
            Return Me._BallanceAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceAmount", Me._BallanceAmount, value)
        End Set
    End Property

End Class
