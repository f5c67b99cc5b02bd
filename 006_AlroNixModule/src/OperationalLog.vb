' Records one operational log entry for a customer workplace. On creation it resolves the current
' user to a Contacts record and then to a Subcontractor, and caches them. Those cached values feed
' the Customers and WorkPlace lookup lists. Choosing a WorkPlace, once CustomersFrom is set, finds
' the matching OperationalLogParameters. On the first save, the NumberGenerator of those
' parameters supplies the document number, and the creation time and user are stamped.
Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp

''' <summary>
''' Every appearance rule uses the always-true criterion "1=1", so the creation user, the creation
''' time and the document number are never editable in views. OnSaving fills them in instead.
''' </summary>
<DefaultClassOptions(), CreatableItem(False), NavigationItem(False)>
<Appearance("OperationalLog - Disable UserCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("OperationalLog - Disable ObjectCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("OperationalLog - Disable DocumentNumber all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)>
<Appearance("OperationalLog - Disable Save,SaveAndNew", AppearanceItemType.Action, "1=1", TargetItems:="Save;SaveAndNew", Visibility:=ViewItemVisibility.Show)>
Public Class OperationalLog
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for new objects. For a log loaded from storage, the three cached
    ''' Logged fields stay Nothing, so both lookup lists return Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Takes the work state flagged IsOperationalLog as the default. If no such state exists,
        ' WorkState stays Nothing.
        WorkState = Session.FindObject(Of WorkState)(CriteriaOperator.Parse("IsOperationalLog = True"))
        ' Looks up the security user by its key in this Session, so the object can be referenced
        ' from records in the same session.
        _LoggedUser = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        _LoggedContacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", _LoggedUser))
        ' When the current user has no Contacts record, no subcontractor is looked up.
        If _LoggedContacts IsNot Nothing Then
            ' The subcontractor is matched through the Customers of the user's contact. If no row
            ' matches, _LoggedSubcontractor stays Nothing.
            _LoggedSubcontractor = Session.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", _LoggedContacts.Customers))
        End If
    End Sub

    ''' <summary>
    ''' The creation stamps are written only while the object is still new, so later saves keep
    ''' them. A document number is added only when none is set.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        If String.IsNullOrEmpty(DocumentNumber) Then
            ' Precondition: OperationalLogParameters must be set, because its NumberGenerator is
            ' dereferenced here. The WorkPlace setter is what fills it.
            DocumentNumber = OperationalLogParameters.NumberGenerator.GetNewNumber(OperationalLogParameters.NumberGenerator, "", "")
        End If
    End Sub

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' ImmediatePostData sends the value as soon as it changes, so lists that depend on
    ''' CustomersFrom, such as the WorkPlace lookup, refresh right away.
    ''' </summary>
    <ImmediatePostData()>
    <RuleRequiredField("OperationalLog - CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    ''' <summary>
    ''' The lookup offers only the customers returned by Customers_Collection.
    ''' </summary>
    <DataSourceProperty("Customers_Collection")>
    <ImmediatePostData()>
    <RuleRequiredField("OperationalLog - Customers", DefaultContexts.Save)>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    Private _DocumentNumber As String
    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Private _WorkPlace As WorkPlace
    ''' <summary>
    ''' The WorkPlace_Collection list is narrowed further by the current CustomersFrom and
    ''' Customers. For example, with CustomersFrom X and Customers Y, only workplaces with both X
    ''' and Y remain.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and Customers='@This.Customers'")>
    <DataSourceProperty("WorkPlace_Collection")>
    <ImmediatePostData()>
    <RuleRequiredField("OperationalLog - WorkPlace", DefaultContexts.Save)>
    Public Property WorkPlace As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(value As WorkPlace)
            SetPropertyValue("WorkPlace", _WorkPlace, value)
            ' The lookup is skipped while XPO loads or saves objects, so loading a stored log does
            ' not overwrite its saved parameters. It is also skipped until CustomersFrom is set.
            ' Changing CustomersFrom later does not repeat the lookup. If no row matches, the
            ' parameters become Nothing and the required rule blocks saving.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Me.CustomersFrom IsNot Nothing Then
                OperationalLogParameters = Session.FindObject(Of OperationalLogParameters)(CriteriaOperator.Parse("WorkPlace=? AND CustomersFrom=?", value, Me.CustomersFrom))
            End If
        End Set
    End Property

    Private _WorkState As WorkState
    Public Property WorkState As WorkState
        Get
            Return _WorkState
        End Get
        Set(value As WorkState)
            SetPropertyValue("WorkState", _WorkState, value)
        End Set
    End Property

    Private _OperationalLogParameters As OperationalLogParameters
    ''' <summary>
    ''' OperationalLogParameters is hidden from views and is set only by the WorkPlace setter. It is
    ''' still required on save.
    ''' </summary>
    <RuleRequiredField("OperationalLog - OperationalLogParameters", DefaultContexts.Save)>
    <VisibleInListView(False), VisibleInDetailView(False)>
    Public Property OperationalLogParameters As OperationalLogParameters
        Get
            Return _OperationalLogParameters
        End Get
        Set(value As OperationalLogParameters)
            SetPropertyValue("OperationalLogParameters", _OperationalLogParameters, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited text.
    ''' </summary>
    <Size(-1)>
    <RuleRequiredField("OperationalLog - Description", DefaultContexts.Save)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _WorkDescription As String
    'Descriere Lucrare 
    <Size(-1)>
    Public Property WorkDescription As String
        Get
            Return _WorkDescription
        End Get
        Set(value As String)
            SetPropertyValue("WorkDescription", _WorkDescription, value)
        End Set
    End Property

    Private _WorkUsedMaterialDescription As String
    'Descrierea materiei utiliztae 
    <Size(-1)>
    Public Property WorkUsedMaterialDescription As String
        Get
            Return _WorkUsedMaterialDescription
        End Get
        Set(value As String)
            SetPropertyValue("WorkUsedMaterialDescription", _WorkUsedMaterialDescription, value)
        End Set
    End Property

    Private _WorkDescriptionOther As String
    'Descriere alte informatii
    <Size(-1)>
    Public Property WorkDescriptionOther As String
        Get
            Return _WorkDescriptionOther
        End Get
        Set(value As String)
            SetPropertyValue("WorkDescriptionOther", _WorkDescriptionOther, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' This collection pairs with OperationalLogDocuments.OperationalLog through the shared
    ''' association name. GetCollection loads it on demand.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("OperationalLog-OperationalLogDocuments", GetType(OperationalLogDocuments))>
    Public ReadOnly Property OperationalLogDocuments As XPCollection(Of OperationalLogDocuments)
        Get
            Return GetCollection(Of OperationalLogDocuments)("OperationalLogDocuments")
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property FirstDocument() As OperationalLogDocuments
        Get
            ' The loop exits after the first item, and d keeps that item. So the property returns
            ' the first document in collection order, or Nothing when the collection is empty.
            Dim d As OperationalLogDocuments = Nothing
            For Each d In OperationalLogDocuments
                Exit For
            Next d
            Return d
        End Get
    End Property

    ''' <summary>
    ''' These fields are filled only in AfterConstruction and are read by both lookup lists.
    ''' </summary>
    Dim _LoggedUser As User
    Dim _LoggedContacts As Contacts
    Dim _LoggedSubcontractor As Subcontractor

    ''' <summary>
    ''' Returns Nothing until CustomersFrom is chosen, or when no subcontractor was found. Otherwise it returns the CustomersFrom
    ''' workplaces that appear in the logged subcontractor's SubcontractorCustomers rows.
    ''' </summary>
    <VisibleInListView(False)>
    Private ReadOnly Property WorkPlace_Collection As XPCollection(Of WorkPlace)
        Get
            If Me.CustomersFrom Is Nothing OrElse _LoggedSubcontractor Is Nothing Then Return Nothing
            ' Holds every workplace of the chosen CustomersFrom, compared by Oid.
            Dim ListWorkplace As New XPCollection(Of WorkPlace)(Session, CriteriaOperator.Parse("CustomersFrom.Oid=?", Me.CustomersFrom.Oid))
            ' The criterion "1=2" is never true, so this collection starts empty but is bound to
            ' the Session. Items are then added to it by hand.
            Dim ReturnListWorkplace As New XPCollection(Of WorkPlace)(Session, CriteriaOperator.Parse("1=2"))
            ' Despite its name, AddedOid holds WorkPlace objects and serves as the duplicate
            ' guard.
            Dim AddedOid As New ArrayList
            ' _LoggedSubcontractor is set here, as checked above.
            Dim ListSubcontractorCustomers As New XPCollection(Of SubcontractorCustomers)(Session, CriteriaOperator.Parse("Subcontractor.Oid=?", _LoggedSubcontractor.Oid))

            AddedOid.Clear()
            Dim W As WorkPlace
            ' A workplace is kept when at least one of the subcontractor's rows points to it. For
            ' example, with workplaces A, B and C, and rows pointing to B, B and C, the result is
            ' B and C, in the order of ListWorkplace.
            For Each W In ListWorkplace
                Dim SubC As SubcontractorCustomers
                For Each SubC In ListSubcontractorCustomers
                    If SubC.Workplace IsNot Nothing Then
                        If W.Oid = SubC.Workplace.Oid Then
                            ' Continue For moves on to the next row, so a workplace that several
                            ' rows reference is added only once.
                            If AddedOid.Contains(W) Then Continue For
                            AddedOid.Add(W)
                        End If
                    End If
                Next
            Next

            For Each W In AddedOid
                ReturnListWorkplace.Add(W)
            Next
            Return ReturnListWorkplace
        End Get
    End Property

    <VisibleInListView(False)>
    Private ReadOnly Property Customers_Collection As XPCollection(Of Customers)
        Get
            ' Adds the Customers of each SubcontractorCustomers row for the logged subcontractor.
            ' With no subcontractor, the list is Nothing.
            If _LoggedSubcontractor IsNot Nothing Then
                Dim ListCustomers As New XPCollection(Of Customers)(Session, CriteriaOperator.Parse("1=2"))
                Dim ListSubC As New XPCollection(Of SubcontractorCustomers)(Session, CriteriaOperator.Parse("Subcontractor.Oid=?", _LoggedSubcontractor.Oid))
                Dim subC As SubcontractorCustomers
                For Each subC In ListSubC
                    ListCustomers.Add(subC.Customers)
                Next
                Return ListCustomers
            End If
            Return Nothing
        End Get
    End Property
End Class
