' Persistent link row tying one JobNumberObjects record to a TrialBalanceHeader. The header side
' is a named association, so assigning TrialBalanceHeader adds the row to that header's
' collection. JobNumberObjects is a plain reference with no back collection. There is no
' DeferredDeletion attribute, so the base class's default deletion mode applies.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class TrialBalanceJobNumberObjects
    Inherits BaseObject

    Private _TrialBalanceHeader As TrialBalanceHeader
    Private _JobNumberObjects As JobNumberObjects

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name must equal the one declared on TrialBalanceHeader's collection, or XPO
    ''' cannot pair the two ends.
    ''' </summary>
    <Association("TrialBalanceHeader-TrialBalanceJobNumberObjects", GetType(TrialBalanceHeader))> _
    Public Property TrialBalanceHeader() As TrialBalanceHeader
        Get
            Return _TrialBalanceHeader
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue(Of TrialBalanceHeader)("TrialBalanceHeader", _TrialBalanceHeader, value)
        End Set
    End Property

    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

End Class
