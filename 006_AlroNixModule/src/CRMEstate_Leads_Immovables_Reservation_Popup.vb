' Persistent input object for a reservation on a lead-immovable link; it cannot be created from
' the UI and has no navigation entry. The user enters DateFrom, and DateTo is derived as 72 hours
' later and shown read-only. The link itself is hidden, and the existing reservations of that link
' are listed through CollectionOfReservation.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultClassOptions()> _
<Appearance("Hide CRMEstate_Leads_Immovables", AppearanceItemType.ViewItem, "1=1", TargetItems:="CRMEstate_Leads_Immovables", Visibility:=Editors.ViewItemVisibility.Hide)> _
<Appearance("Disable DateTo", AppearanceItemType.ViewItem, "1=1", TargetItems:="DateTo", Enabled:=False)> _
Public Class CRMEstate_Leads_Immovables_Reservation_Popup
    Inherits BaseObject

    Private _DateTo As Date
    Private _DateFrom As Date
    Private _AlertPeriod As AlertPeriod
    Private _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    <RuleRequiredField("CRMEstate_Leads_Immovables_Reservation_Popup-DateTo", DefaultContexts.Save)> _
    Public Property DateTo As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Leads_Immovables_Reservation_Popup-DateFrom", DefaultContexts.Save)> _
    <ImmediatePostData()> _
    Public Property DateFrom As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
            ' The guard stops loading or saving from overwriting a stored DateTo. For example, a
            ' DateFrom of 10:00 on day 1 gives a DateTo of 10:00 on day 4.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                Me.DateTo = Me.DateFrom.AddHours(72)
            End If
        End Set
    End Property

    Public Property AlertPeriod As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    Public Property CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
        Get
            Return _CRMEstate_Leads_Immovables
        End Get
        Set(ByVal value As CRMEstate_Leads_Immovables)
            SetPropertyValue(Of CRMEstate_Leads_Immovables)("CRMEstate_Leads_Immovables", _CRMEstate_Leads_Immovables, value)
        End Set
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property CollectionOfReservation As XPCollection(Of CRMEstate_Leads_Immovables_Reservation)
        Get
            ' This reads straight from the link, so CRMEstate_Leads_Immovables must be set before
            ' the view asks for this list.
            Return _CRMEstate_Leads_Immovables.CRMEstate_Leads_Immovables_Reservation
        End Get
    End Property
End Class
