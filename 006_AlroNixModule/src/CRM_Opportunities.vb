' Persistent opportunity record for the CRM area that ties together a customer, contacts,
' products, services, a workflow step and revenue estimates, and exposes related documents as
' lists. On each save that is not a deletion, OnSaving fills gaps in a fixed order: creation
' stamps for new objects, then default parameters chosen by CustomersFrom, then the workflow's
' first step and a document number, both taken from those parameters. Each later step therefore
' depends on the earlier ones. Some lists are XPO association collections; the rest are fresh
' queries built on every read from Customers, CustomersFrom, the lead or this object. The
' business-directory list is assembled in memory from a chosen root.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports System.ComponentModel


''' <summary>
''' DefaultProperty makes ShortName the caption used wherever an opportunity is shown as a reference
''' or in a lookup.
''' </summary>
<DefaultClassOptions>
<NavigationItemAttribute("CRM")>
<DefaultProperty("ShortName")>
Public Class CRM_Opportunities
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This runs before every commit, not only the first. So an opportunity saved earlier without
    ''' parameters, step or number gets them on a later save once CustomersFrom is set. Example: a
    ''' new opportunity that has only CustomersFrom is stamped, then receives the parameters marked
    ''' IsDefault for that CustomersFrom, then that workflow's step with StepIndex 1, then a number
    ''' from the parameters' generator. If no default parameters match, it is saved with none of
    ''' those last three.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The stamps are set only on the first save. The creator is loaded by key into this
        ' object's own session, so the reference lives in the same session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        ' Deletions also pass through OnSaving; this check keeps defaults from being assigned to
        ' an object that is being removed.
        If Not IsDeleted Then
            ' Parameters the user already chose are kept. A default is looked up only when none is
            ' set and CustomersFrom is known, because the lookup filters on it.
            If CRM_Opportunities_Parameters Is Nothing Then
                If Not CustomersFrom Is Nothing Then
                    Dim _Parameters As CRM_Opportunities_Parameters = Session.FindObject(Of CRM_Opportunities_Parameters)(CriteriaOperator.Parse("IsDefault=True and CustomersFrom=?", CustomersFrom))
                    If Not _Parameters Is Nothing Then
                        CRM_Opportunities_Parameters = _Parameters
                    End If
                End If
            End If
            If Not CRM_Opportunities_Parameters Is Nothing Then
                If Not CRM_Opportunities_Parameters.WorkflowSystem Is Nothing Then
                    ' An existing step is kept. Only an empty one is set to step 1 of the
                    ' parameters' workflow, the same workflow that limits the WorkflowSystemSteps
                    ' lookup.
                    If WorkflowSystemSteps Is Nothing Then
                        Dim _FirstStep As WorkflowSystemSteps = Session.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("WorkflowSystem=? and StepIndex=1", CRM_Opportunities_Parameters.WorkflowSystem))
                        If Not _FirstStep Is Nothing Then
                            WorkflowSystemSteps = _FirstStep
                        End If
                    End If
                End If
                ' Under VB's = operator a Nothing string compares equal to the empty literal, so a
                ' number is generated both when DocumentNumber was never set and when it was
                ' cleared. A number already present is never replaced.
                If DocumentNumber = "" Then
                    DocumentNumber = CStr(CRM_Opportunities_Parameters.NumberGenerator.GetNewNumber(CRM_Opportunities_Parameters.NumberGenerator, "", ""))
                End If
            End If
        End If
    End Sub

#Region "Properties"

    Private _CRM_Opportunities_Parameters As CRM_Opportunities_Parameters
    Public Property CRM_Opportunities_Parameters As CRM_Opportunities_Parameters
        Get
            Return _CRM_Opportunities_Parameters
        End Get
        Set(value As CRM_Opportunities_Parameters)
            SetPropertyValue(Of CRM_Opportunities_Parameters)("CRM_Opportunities_Parameters", _CRM_Opportunities_Parameters, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _CloseDate As Date
    Public Property CloseDate() As Date
        Get
            Return _CloseDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("CloseDate", _CloseDate, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _Contacts As Contacts
    ''' <summary>
    ''' The lookup offers only contacts whose Customers matches this opportunity's Customers, so the
    ''' customer should be picked before the contact.
    ''' </summary>
    <DataSourceCriteria("'@This.Customers'=Customers")>
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
        End Set
    End Property

    Private _EstimatedRevenue As Double
    Public Property EstimatedRevenue() As Double
        Get
            Return _EstimatedRevenue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("EstimatedRevenue", _EstimatedRevenue, value)
        End Set
    End Property

    Private _EstimatedCurrencyName As CurrencyName
    Public Property EstimatedCurrencyName() As CurrencyName
        Get
            Return _EstimatedCurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("EstimatedCurrencyName", _EstimatedCurrencyName, value)
        End Set
    End Property

    Private _EstimatedRevenueHUF As Double
    Public Property EstimatedRevenueHUF() As Double
        Get
            Return _EstimatedRevenueHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("EstimatedRevenueHUF", _EstimatedRevenueHUF, value)
        End Set
    End Property

    Private _EstimatedCloseDate As Date
    Public Property EstimatedCloseDate() As Date
        Get
            Return _EstimatedCloseDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("EstimatedCloseDate", _EstimatedCloseDate, value)
        End Set
    End Property

    Private _Probability As Long
    ''' <summary>
    ''' The rule is checked on save, so a Probability outside 1 to 100, including the Long default
    ''' of 0, blocks the commit. The required preset below normally supplies the value.
    ''' </summary>
    <RuleRange("CRM_Opportunities-Probability", DefaultContexts.Save, 1, 100)>
    Public Property Probability() As Long
        Get
            Return _Probability
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("Probability", _Probability, value)
        End Set
    End Property

    Private _CRM_Opportunities_Probability As CRM_Opportunities_Probability
    <RuleRequiredField("CRM_Opportunities-CRM_Opportunities_Probability", DefaultContexts.Save)>
    Public Property CRM_Opportunities_Probability() As CRM_Opportunities_Probability
        Get
            Return _CRM_Opportunities_Probability
        End Get
        Set(ByVal value As CRM_Opportunities_Probability)
            SetPropertyValue(Of CRM_Opportunities_Probability)("CRM_Opportunities_Probability", _CRM_Opportunities_Probability, value)
            ' The preset's value is copied only on interactive changes, not while objects are
            ' loading or saving, so a stored Probability is not overwritten when the record is
            ' read back. Example: picking a preset whose Probability is 60 sets Probability to 60,
            ' and the number can still be edited afterwards.
            If Not value Is Nothing And Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                Probability = value.Probability
            End If
        End Set
    End Property

    Private _OpportunityRating As eOpportunityRating
    Public Property OpportunityRating() As eOpportunityRating
        Get
            Return _OpportunityRating
        End Get
        Set(ByVal value As eOpportunityRating)
            SetPropertyValue(Of eOpportunityRating)("OpportunityRating", _OpportunityRating, value)
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Private _WorkPlace As WorkPlace
    ''' <summary>
    ''' The work-place lookup is limited to entries with the same CustomersFrom as this opportunity.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom'")>
    Public Property WorkPlace() As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(ByVal value As WorkPlace)
            SetPropertyValue(Of WorkPlace)("WorkPlace", _WorkPlace, value)
        End Set
    End Property

    Private _MasterBusinessDirectory As BusinessDirectory
    Public Property MasterBusinessDirectory() As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(ByVal value As BusinessDirectory)
            SetPropertyValue(Of BusinessDirectory)("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property

    Private _CRM_Leads As CRM_Leads
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal value As CRM_Leads)
            SetPropertyValue(Of CRM_Leads)("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property

    Private _OpportunityStatus As eOpportunityStatus
    Public Property OpportunityStatus() As eOpportunityStatus
        Get
            Return _OpportunityStatus
        End Get
        Set(ByVal value As eOpportunityStatus)
            SetPropertyValue(Of eOpportunityStatus)("OpportunityStatus", _OpportunityStatus, value)
        End Set
    End Property

    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _WorkflowSystemSteps As WorkflowSystemSteps
    ''' <summary>
    ''' The lookup lists only steps of the workflow attached to the selected parameters, so it stays
    ''' empty until parameters with a workflow are set.
    ''' </summary>
    <DataSourceCriteria("WorkflowSystem='@This.CRM_Opportunities_Parameters.WorkflowSystem'")>
    Public Property WorkflowSystemSteps() As WorkflowSystemSteps
        Get
            Return _WorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue(Of WorkflowSystemSteps)("WorkflowSystemSteps", _WorkflowSystemSteps, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' Cloning skips this value, so a copy starts blank and is stamped by OnSaving on its own first
    ''' save.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO keeps this association collection in sync with the reference on the other side; both
    ''' sides must declare the same association name.
    ''' </summary>
    <Association("OfferOutHeader-CRM_Opportunities", GetType(OfferOutHeader))>
    <VisibleInListView(False)>
    Public ReadOnly Property OfferOutHeader() As XPCollection(Of OfferOutHeader)
        Get
            Return GetCollection(Of OfferOutHeader)("OfferOutHeader")
        End Get
    End Property

    <Association("OfferInHeader-CRM_Opportunities", GetType(OfferInHeader))>
    <VisibleInListView(False)>
    Public ReadOnly Property OfferInHeader() As XPCollection(Of OfferInHeader)
        Get
            Return GetCollection(Of OfferInHeader)("OfferInHeader")
        End Get
    End Property

    <Association("CRM_Opportunities-OrderInHeader", GetType(OrderInHeader))>
    <VisibleInListView(False)>
    Public ReadOnly Property OrderInHeader() As XPCollection(Of OrderInHeader)
        Get
            Return GetCollection(Of OrderInHeader)("OrderInHeader")
        End Get
    End Property

    <Association("CRM_Opportunities-Contract", GetType(Contracts))>
    <VisibleInListView(False)>
    Public ReadOnly Property Contracts() As XPCollection(Of Contracts)
        Get
            Return GetCollection(Of Contracts)("Contracts")
        End Get
    End Property

    ''' <summary>
    ''' A new query-backed collection is built on each read, not an association. It lists every
    ''' delivery note for the same Customers and CustomersFrom, whether or not it concerns this
    ''' opportunity.
    ''' </summary>
    <VisibleInListView(False)>
    Public ReadOnly Property DeliveryNoteOutHeader() As XPCollection(Of DeliveryNoteOutHeader)
        Get
            Dim _Result As New XPCollection(Of DeliveryNoteOutHeader)(Session, CriteriaOperator.Parse("Customers=? and CustomersFrom=?", Customers, CustomersFrom))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property InvoiceHeader() As XPCollection(Of InvoiceHeader)
        Get
            Dim _Result As New XPCollection(Of InvoiceHeader)(Session, CriteriaOperator.Parse("Customers=? and CustomersFrom=?", Customers, CustomersFrom))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property PCIDetail() As XPCollection(Of PCIDetail)
        Get
            ' Besides matching the customer, rows are limited to those with PartnerType equal to
            ' 0.
            Dim _Result As New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("PartnerType=0 and Customers=? and CustomersFrom=?", Customers, CustomersFrom))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property CRM_Leads_Activity() As XPCollection(Of CRM_Leads_Activity)
        Get
            ' Activities are matched through this opportunity's lead, so an activity linked only
            ' to the opportunity and not to the lead does not appear here.
            Dim _Result As New XPCollection(Of CRM_Leads_Activity)(Session, CriteriaOperator.Parse("CRM_Leads=?", CRM_Leads))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    <Association("CRM_Opportunities-CRM_Opportunities_Contacts_Roles", GetType(CRM_Opportunities_Contacts_Roles))>
    Public ReadOnly Property CRM_Opportunities_Contacts_Roles() As XPCollection(Of CRM_Opportunities_Contacts_Roles)
        Get
            Return GetCollection(Of CRM_Opportunities_Contacts_Roles)("CRM_Opportunities_Contacts_Roles")
        End Get
    End Property


    <VisibleInListView(False)>
    Public ReadOnly Property CRM_Leads_Activity_Task() As XPCollection(Of CRM_Leads_Activity_Task)
        Get
            ' A task is listed if its activity belongs to the same lead or if it points straight
            ' at this opportunity; the two conditions are joined with or.
            Dim _Result As New XPCollection(Of CRM_Leads_Activity_Task)(Session, CriteriaOperator.Parse("CRM_Leads_Activity.CRM_Leads=? or CRM_Opportunities=?", CRM_Leads, Me))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property RegistryTask() As XPCollection(Of RegistryTasks)
        Get
            ' This returns Nothing rather than an empty collection when CustomersFrom is unset, so
            ' callers must handle Nothing.
            If Not CustomersFrom Is Nothing Then
                Dim _Result As New XPCollection(Of RegistryTasks)(Session, CriteriaOperator.Parse("RegistryHeader.CustomersFrom=?  and Status<>4 and RegistryHeader.RegistryType.RegistryMainType=5", CustomersFrom))
                Return _Result
            Else
                Return Nothing
            End If
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property WorkSheet_Header() As XPCollection(Of WorkSheet_Header)
        Get
            Dim _Result As New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("Customers=? and CustomersFrom=?", Customers, CustomersFrom))
            Return _Result
        End Get
    End Property

    <Association("CRM_Opportunities-CRM_Opportunities_Products", GetType(CRM_Opportunities_Products))>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property CRM_Opportunities_Products() As XPCollection(Of CRM_Opportunities_Products)
        Get
            Return GetCollection(Of CRM_Opportunities_Products)("CRM_Opportunities_Products")
        End Get
    End Property

    <Association("CRM_Opportunities-CRM_Opportunities_Services", GetType(CRM_Opportunities_Services))>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property CRM_Opportunities_Services() As XPCollection(Of CRM_Opportunities_Services)
        Get
            Return GetCollection(Of CRM_Opportunities_Services)("CRM_Opportunities_Services")
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property CRM_Opportunities_BusinessDirectory() As XPCollection(Of BusinessDirectory)
        Get
            ' The criterion 1=2 is always false, so the collection starts empty and is filled in
            ' memory. Example: a root with children A and B, where A has child C, yields root, A,
            ' C, B in depth-first order. Without a root, the result stays empty.
            Dim _Result As New XPCollection(Of BusinessDirectory)(Session, CriteriaOperator.Parse("1=2"))
            If Not MasterBusinessDirectory Is Nothing Then
                If MasterBusinessDirectory.Children.Count > 0 Then
                    _Result.Add(MasterBusinessDirectory)
                    RecursiveBusinessDirectory(_Result, MasterBusinessDirectory.NestedBusinessDirectory)
                Else
                    _Result.Add(MasterBusinessDirectory)
                End If
            End If
            Return _Result
        End Get
    End Property

    ''' <summary>
    ''' Each item is added, and the walk descends into its NestedBusinessDirectory only when its
    ''' Children collection is non-empty. Items are appended to the shared list passed in.
    ''' </summary>
    Private Sub RecursiveBusinessDirectory(ByVal _BusinessDirectoryList As XPCollection(Of BusinessDirectory), ByVal _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
        For Each _BusinessDirectory As BusinessDirectory In _NestedBusinessDirectory
            If _BusinessDirectory.Children.Count > 0 Then
                _BusinessDirectoryList.Add(_BusinessDirectory)
                RecursiveBusinessDirectory(_BusinessDirectoryList, _BusinessDirectory.NestedBusinessDirectory)
            Else
                _BusinessDirectoryList.Add(_BusinessDirectory)
            End If
        Next
    End Sub

    <Browsable(False)>
    Public ReadOnly Property MasterBusinessDirectoryCollection() As XPCollection(Of BusinessDirectory)
        Get
            Dim _Result As XPCollection(Of BusinessDirectory) = Nothing
            Dim stringIn As String
            Dim _BusinessDirectory As New XPCollection(Of BusinessDirectory)(Session)
            ' With no business-directory rows at all, the loop is skipped and Nothing is returned.
            If _BusinessDirectory.Count > 0 Then
                stringIn = "Oid in("
                For Each obj As BusinessDirectory In _BusinessDirectory
                    If obj.IsFolder = True Then
                        stringIn = stringIn & "'" & obj.Oid.ToString & "',"
                    End If
                Next
                ' This strips the trailing comma. Example: two folders give Oid in('x','y'), where
                ' x and y stand for their Oid values. With no folders the text becomes Oid in)
                ' with length 7, which fails the length check, so Nothing is returned.
                stringIn = stringIn.Remove(stringIn.Length - 1, 1)
                stringIn = stringIn & ")"
                If stringIn.Length > 8 Then
                    _Result = New XPCollection(Of BusinessDirectory)(Session, CriteriaOperator.Parse(stringIn))
                    _BusinessDirectory.Filter = CriteriaOperator.Parse("IsFolder=True")
                Else
                    stringIn = "1=2"
                End If
            End If
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property CRM_Opportunities_Customers() As XPCollection(Of CRM_Opportunities_Customers)
        Get
            ' This query matches on this object itself instead of using an association, so it is
            ' rebuilt on every read.
            Dim _Result As New XPCollection(Of CRM_Opportunities_Customers)(Session, CriteriaOperator.Parse("CRM_Opportunities=?", Me))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property CRM_Opportunities_CustomersContacts() As XPCollection(Of CRM_Opportunities_CustomersContacts)
        Get
            Dim _Result As New XPCollection(Of CRM_Opportunities_CustomersContacts)(Session, CriteriaOperator.Parse("CRM_Opportunities=?", Me))
            Return _Result
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property OrderInRowsOther() As XPCollection(Of OrderInRowsOther)
        Get
            ' Order rows are reached through their order header, so rows of every order linked to
            ' this opportunity are listed.
            Dim _Result As New XPCollection(Of OrderInRowsOther)(Session, CriteriaOperator.Parse("OrderInHeader.CRM_Opportunities=?", Me))
            Return _Result
        End Get
    End Property


#End Region

End Class
