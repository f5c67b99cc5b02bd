' Persistent lead record for the real-estate CRM, holding contact data, source, status, the
' assigned HRPerson, and the chosen price list and property type. On construction it assigns the
' HRPerson linked to the logged-in user and fills both names with a placeholder; on its first save
' it stamps the creation time and user. ImmovablesTypes drives the class-level appearance rules so
' that only one price-list row list shows in the detail view, and those lists are requeried from
' ImmovablesPriceListHeader on every read. The Selected_* lists load the immovables linked through
' CRMEstate_Leads_Immovables and copy each link's offer prices onto them.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation


''' <summary>
''' Each Appearance rule hides one list in the detail view unless ImmovablesTypes has that rule's
''' number: 0 Apartments, 1 Offices, 2 Container, 3 Garages, 4 StudentHostel. For example,
''' ImmovablesTypes = 3 fails only the Garages criterion, so Garages stays visible and the other
''' four lists are hidden.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem("RealEstateTransactions")> _
<DefaultProperty("DisplayName")> _
<Appearance("Hide apartments", TargetItems:="Apartments", Criteria:="ImmovablesTypes !=0", Visibility:=Editors.ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide offices", TargetItems:="Offices", Criteria:="ImmovablesTypes !=1", Visibility:=Editors.ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide garages", TargetItems:="Garages", Criteria:="ImmovablesTypes !=3", Visibility:=Editors.ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide container", TargetItems:="Container", Criteria:="ImmovablesTypes !=2", Visibility:=Editors.ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide studenthostel", TargetItems:="StudentHostel", Criteria:="ImmovablesTypes !=4", Visibility:=Editors.ViewItemVisibility.Hide, Context:="DetailView")>
Public Class CRMEstate_Leads
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields for the persisted properties; they are written only through SetPropertyValue
    ''' so XPO tracks each change.
    ''' </summary>
    Private _FirstName As String
    Private _LastName As String
    Private _EMail As String
    Private _Mobile As String
    Private _Contacts As Contacts
    Private _CRMEstate_FirstMeet As CRMEstate_FirstMeet
    Private _LeadSource As eLeadSource
    Private _PreferredContactMethod As ePreferredContactMethod
    Private _LeadStatus As eLeadStatus
    Private _ImmovablesTypes As eImmovablesTypes
    Private _HRPerson As HRPerson
    Private _ObjectCreated As Date
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    Private _DocumentBody As String
    Private _ImmovablesPriceListHeader As ImmovablesPriceListHeader

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' Without a logged-in user HRPerson stays empty, and because HRPerson is a required field,
        ' it must then be chosen by hand before saving.
        If SecuritySystem.CurrentUser IsNot Nothing Then
            ' The current user is reloaded by key into this object's own Session, because XPO does
            ' not allow a reference to an object that belongs to a different session.
            Dim _currentUser As DevExpress.Persistent.BaseImpl.User = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' FindObject returns the first HRPerson whose User matches, or Nothing when no
            ' HRPerson is linked to that user.
            HRPerson = Session.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _currentUser))

        End If

        ' The placeholder is non-empty, so the required-field rules on FirstName and LastName pass
        ' even when the user never edits these fields.
        FirstName = "<Nincs kitöltve>"
        LastName = "<Nincs kitöltve>"
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' IsNewObject is true only until the first commit, so the creation stamp is written once
        ' and is not changed by later saves.
        If Session.IsNewObject(Me) Then
            ' The timestamp comes from GeneralFunction.GetSQLTime called with this session, not
            ' from the local clock.
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' ImmediatePostData posts the new header at once, so the Apartments, Offices, Garages and
    ''' Container lists, which are filtered by it, refresh in the open view.
    ''' </summary>
    <ImmediatePostData(True)> _
    Public Property ImmovablesPriceListHeader As ImmovablesPriceListHeader
        Get
            Return _ImmovablesPriceListHeader
        End Get
        Set(ByVal value As ImmovablesPriceListHeader)
            SetPropertyValue(Of ImmovablesPriceListHeader)("ImmovablesPriceListHeader", _ImmovablesPriceListHeader, value)
        End Set
    End Property

    Public Property Contacts As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
        End Set
    End Property


    <RuleRequiredField("CRMEstate_Leads-FirstName", DefaultContexts.Save)> _
    Public Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("FirstName", _FirstName, value)
        End Set
    End Property

    <RuleRequiredField("CRMEstate_Leads-LastName", DefaultContexts.Save)> _
    Public Property LastName As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("LastName", _LastName, value)
        End Set
    End Property

    Public Property EMail As String
        Get
            Return _EMail
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("EMail", _EMail, value)
        End Set
    End Property

    Public Property Mobile As String
        Get
            Return _Mobile
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Mobile", _Mobile, value)
        End Set
    End Property

    Public Property CRMEstate_FirstMeet As CRMEstate_FirstMeet
        Get
            Return _CRMEstate_FirstMeet
        End Get
        Set(ByVal value As CRMEstate_FirstMeet)
            SetPropertyValue(Of CRMEstate_FirstMeet)("CRMEstate_FirstMeet", _CRMEstate_FirstMeet, value)
        End Set
    End Property


    Public Property LeadSource As eLeadSource
        Get
            Return _LeadSource
        End Get
        Set(ByVal value As eLeadSource)
            SetPropertyValue(Of eLeadSource)("LeadSource", _LeadSource, value)
        End Set
    End Property

    Public Property PreferredContactMethod As ePreferredContactMethod
        Get
            Return _PreferredContactMethod
        End Get
        Set(ByVal value As ePreferredContactMethod)
            SetPropertyValue(Of ePreferredContactMethod)("PreferredContactMethod", _PreferredContactMethod, value)
        End Set
    End Property

    Public Property LeadStatus As eLeadStatus
        Get
            Return _LeadStatus
        End Get
        Set(ByVal value As eLeadStatus)
            SetPropertyValue(Of eLeadStatus)("LeadStatus", _LeadStatus, value)
        End Set
    End Property

    ''' <summary>
    ''' Posted immediately so the class-level appearance rules are re-evaluated and the matching
    ''' price-list list appears as soon as the type changes.
    ''' </summary>
    <ImmediatePostData(True)> _
    Public Property ImmovablesTypes As eImmovablesTypes
        Get
            Return _ImmovablesTypes
        End Get
        Set(ByVal value As eImmovablesTypes)
            SetPropertyValue(Of eImmovablesTypes)("ImmovablesTypes", _ImmovablesTypes, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save; AfterConstruction pre-fills it only when a logged-in user has a linked
    ''' HRPerson.
    ''' </summary>
    <RuleRequiredField("CRMEstate_Leads-HRPerson", DefaultContexts.Save)> _
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property


    ''' <summary>
    ''' NonCloneable keeps the creation stamp off a copy; the copy is a new object, so OnSaving
    ''' stamps it afresh.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property


    <NonCloneable()> _
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlimited size maps this to an unbounded text column instead of the default length limit.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property DocumentBody As String
        Get
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentBody", _DocumentBody, value)
        End Set
    End Property

    ''' <summary>
    ''' This is not an association: each read runs a new query for opportunities whose
    ''' CRMEstate_Leads equals this lead.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property CRMEstate_Opportunity As XPCollection(Of CRMEstate_Opportunity)
        Get
            Return New XPCollection(Of CRMEstate_Opportunity)(Session, CriteriaOperator.Parse("CRMEstate_Leads=?", Me))
        End Get
    End Property

    ''' <summary>
    ''' Apartments, Offices, Garages and Container share one filter on the current
    ''' ImmovablesPriceListHeader and differ only in row class; each read builds a fresh collection.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property Apartments As XPCollection(Of ImmovablesPriceListRowsA)
        Get
            Return New XPCollection(Of ImmovablesPriceListRowsA)(Session, CriteriaOperator.Parse("ImmovablesPriceListHeader=?", Me.ImmovablesPriceListHeader))
        End Get
    End Property


    <VisibleInListView(False)> _
    Public ReadOnly Property Offices As XPCollection(Of ImmovablesPriceListRowsO)
        Get
            Return New XPCollection(Of ImmovablesPriceListRowsO)(Session, CriteriaOperator.Parse("ImmovablesPriceListHeader=?", Me.ImmovablesPriceListHeader))
        End Get
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property Garages As XPCollection(Of ImmovablesPriceListRowsG)
        Get
            Return New XPCollection(Of ImmovablesPriceListRowsG)(Session, CriteriaOperator.Parse("ImmovablesPriceListHeader=?", Me.ImmovablesPriceListHeader))
        End Get
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property Container As XPCollection(Of ImmovablesPriceListRowsC)
        Get
            Return New XPCollection(Of ImmovablesPriceListRowsC)(Session, CriteriaOperator.Parse("ImmovablesPriceListHeader=?", Me.ImmovablesPriceListHeader))
        End Get
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property StudentHostel As XPCollection(Of StudentHostel)
        Get
            ' Unlike the other lists, this one ignores the price-list header and shows every
            ' StudentHostel with CanForSale set to true.
            Return New XPCollection(Of StudentHostel)(Session, CriteriaOperator.Parse("CanForSale=True"))
        End Get
    End Property

    ''' <summary>
    ''' This association collection is obtained through GetCollection, which caches it and keeps it
    ''' in step with the other end of the link.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("CRMEstate_Leads-CRMEstate_Leads_Immovables", GetType(CRMEstate_Leads_Immovables))> _
    Public ReadOnly Property CRMEstate_Leads_Immovables As XPCollection(Of CRMEstate_Leads_Immovables)
        Get
            Return GetCollection(Of CRMEstate_Leads_Immovables)("CRMEstate_Leads_Immovables")
        End Get
    End Property


    ''' <summary>
    ''' The filter is built from the Oids of all linked immovables; two links with Oids a and b give
    ''' "Oid in ('a','b')". Oids that belong to other kinds of immovable match no Apartments row, so
    ''' they drop out.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property Selected_Apartments As XPCollection(Of Apartments)
        Get
            Dim _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
            Dim _ApartmentsFilterString As String = ""
            If Me.CRMEstate_Leads_Immovables.Count > 0 Then

                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _ApartmentsFilterString = "" Then
                        _ApartmentsFilterString = "Oid in ('" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    Else
                        _ApartmentsFilterString = _ApartmentsFilterString + ",'" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    End If

                Next


                _ApartmentsFilterString = _ApartmentsFilterString & ")"

            Else
                ' With no links the filter becomes "1=2", which is always false, so an empty
                ' selection yields an empty collection instead of an empty in-list.
                _ApartmentsFilterString += "1=2"
            End If

            Dim _ApartmentCollection As DevExpress.Xpo.XPCollection(Of Apartments) = New XPCollection(Of Apartments)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse(_ApartmentsFilterString))

            ' Every loaded apartment is compared with every link by Oid string, and the link's
            ' list prices are copied into the apartment's offer price fields. If two links point
            ' to the same apartment, the prices from the later link win.
            For Each row As Apartments In _ApartmentCollection
                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _CRMEstate_Leads_Immovables.Immovables.Oid.ToString = row.Oid.ToString Then
                        row.OfferListPriceNettoHUF = _CRMEstate_Leads_Immovables.ListPriceNettoHUF
                        row.OfferListPriceNettoHUFRent = _CRMEstate_Leads_Immovables.ListPriceNettoHUFRent
                        row.OfferListPriceBruttoHUF = _CRMEstate_Leads_Immovables.ListPriceBruttoHUF
                        row.OfferListPriceBruttoHUFRent = _CRMEstate_Leads_Immovables.ListPriceBruttoHUFRent
                    End If
                Next
            Next

            Return _ApartmentCollection
        End Get


    End Property

    ''' <summary>
    ''' The same filter and price copy as Selected_Apartments, applied to Garages.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property Selected_Garages As XPCollection(Of Garages)
        Get
            Dim _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
            Dim _Filter As String = ""
            If Me.CRMEstate_Leads_Immovables.Count > 0 Then

                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _Filter = "" Then
                        _Filter = "Oid in ('" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    Else
                        _Filter = _Filter + ",'" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    End If

                Next


                _Filter = _Filter & ")"

            Else
                _Filter += "1=2"
            End If

            Dim _Collection As DevExpress.Xpo.XPCollection(Of Garages) = New XPCollection(Of Garages)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse(_Filter))

            For Each row As Garages In _Collection
                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _CRMEstate_Leads_Immovables.Immovables.Oid.ToString = row.Oid.ToString Then
                        row.OfferListPriceNettoHUF = _CRMEstate_Leads_Immovables.ListPriceNettoHUF
                        row.OfferListPriceNettoHUFRent = _CRMEstate_Leads_Immovables.ListPriceNettoHUFRent
                        row.OfferListPriceBruttoHUF = _CRMEstate_Leads_Immovables.ListPriceBruttoHUF
                        row.OfferListPriceBruttoHUFRent = _CRMEstate_Leads_Immovables.ListPriceBruttoHUFRent
                    End If
                Next
            Next

            Return _Collection
        End Get


    End Property

    ''' <summary>
    ''' The same filter and price copy as Selected_Apartments, applied to Container.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property Selected_Container As XPCollection(Of Container)
        Get
            Dim _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
            Dim _Filter As String = ""
            If Me.CRMEstate_Leads_Immovables.Count > 0 Then

                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _Filter = "" Then
                        _Filter = "Oid in ('" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    Else
                        _Filter = _Filter + ",'" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    End If

                Next


                _Filter = _Filter & ")"

            Else
                _Filter += "1=2"
            End If

            Dim _Collection As DevExpress.Xpo.XPCollection(Of Container) = New XPCollection(Of Container)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse(_Filter))

            For Each row As Container In _Collection
                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _CRMEstate_Leads_Immovables.Immovables.Oid.ToString = row.Oid.ToString Then
                        row.OfferListPriceNettoHUF = _CRMEstate_Leads_Immovables.ListPriceNettoHUF
                        row.OfferListPriceNettoHUFRent = _CRMEstate_Leads_Immovables.ListPriceNettoHUFRent
                        row.OfferListPriceBruttoHUF = _CRMEstate_Leads_Immovables.ListPriceBruttoHUF
                        row.OfferListPriceBruttoHUFRent = _CRMEstate_Leads_Immovables.ListPriceBruttoHUFRent
                    End If
                Next
            Next
            Return _Collection
        End Get


    End Property

    ''' <summary>
    ''' The same filter and price copy as Selected_Apartments, applied to Offices.
    ''' </summary>
    <VisibleInListView(False)> _
    Public ReadOnly Property Selected_Offices As XPCollection(Of Offices)
        Get
            Dim _CRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
            Dim _Filter As String = ""
            If Me.CRMEstate_Leads_Immovables.Count > 0 Then

                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _Filter = "" Then
                        _Filter = "Oid in ('" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    Else
                        _Filter = _Filter + ",'" + _CRMEstate_Leads_Immovables.Immovables.Oid.ToString + "'"
                    End If

                Next


                _Filter = _Filter & ")"

            Else
                _Filter += "1=2"
            End If

            Dim _Collection As DevExpress.Xpo.XPCollection(Of Offices) = New XPCollection(Of Offices)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse(_Filter))

            For Each row As Offices In _Collection
                For Each _CRMEstate_Leads_Immovables In Me.CRMEstate_Leads_Immovables
                    If _CRMEstate_Leads_Immovables.Immovables.Oid.ToString = row.Oid.ToString Then
                        row.OfferListPriceNettoHUF = _CRMEstate_Leads_Immovables.ListPriceNettoHUF
                        row.OfferListPriceNettoHUFRent = _CRMEstate_Leads_Immovables.ListPriceNettoHUFRent
                        row.OfferListPriceBruttoHUF = _CRMEstate_Leads_Immovables.ListPriceBruttoHUF
                        row.OfferListPriceBruttoHUFRent = _CRMEstate_Leads_Immovables.ListPriceBruttoHUFRent
                    End If
                Next
            Next
            Return _Collection
        End Get


    End Property


    ''' <summary>
    ''' The lead's activity records, held through a two-way association that GetCollection keeps in
    ''' sync.
    ''' </summary>
    <Association("CRMEstate_Leads-CRMEstate_Leads_Activity", GetType(CRMEstate_Leads_Activity))> _
    <VisibleInListView(False)> _
    Public ReadOnly Property CRMEstate_Leads_Activity As XPCollection(Of CRMEstate_Leads_Activity)
        Get
            Return GetCollection(Of CRMEstate_Leads_Activity)("CRMEstate_Leads_Activity")
        End Get
    End Property

    ''' <summary>
    ''' Used as the DefaultProperty. VB string concatenation treats Nothing as empty text, so with
    ''' LastName "X", FirstName "Y" and no contact data, the result is "X Y, m: , e: ".
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return LastName + " " + FirstName + ", m: " + Mobile + ", e: " + EMail
        End Get
    End Property
End Class
