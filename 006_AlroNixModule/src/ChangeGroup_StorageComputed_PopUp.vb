' Holds the choices of a pop-up dialog as an in-memory object. It carries a flag saying whether
' the pricing minimum should be changed, and the PricingMinimum to apply. NonPersistent keeps the
' object out of the database, so its values last only as long as the session that created it.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
Public Class ChangeGroup_StorageComputed_PopUp
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The flag starts cleared, so the pricing minimum is left alone unless the user ticks it.
        Change_PricingMinimum = False
    End Sub

    Private _Change_PricingMinimum As Boolean
    Public Property Change_PricingMinimum As Boolean
        Get
            Return _Change_PricingMinimum
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Change_PricingMinimum", _Change_PricingMinimum, value)
        End Set
    End Property

    Private _PricingMinimum As PricingMinimum
    Public Property PricingMinimum As PricingMinimum
        Get
            Return _PricingMinimum
        End Get
        Set(value As PricingMinimum)
            SetPropertyValue(Of PricingMinimum)("PricingMinimum", _PricingMinimum, value)
        End Set
    End Property


End Class
