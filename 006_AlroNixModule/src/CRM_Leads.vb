' Keeps a sales lead: the person's names, company, phones, address and status, plus the notes,
' activities, documents and opportunities hung off it. Property setters fill in other fields.
' Changing the names or company rebuilds Topic through CreateTopic, setting ZIP looks up city,
' county and country, and choosing a customer or contact copies their data onto the lead. Each
' setter skips this derived work while the session is loading or saving, so stored values are
' never overwritten on read. OnSaving stamps the creation time and user once, on the first save.
' Appearance rules lock fields that have been filled from a linked contact or customer.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance


''' <summary>
''' The first rule hides the Opportunity tab whenever LeadStatus is not equal to the literal 5. The
''' rule that locks LeadStatus compares it with the enum name 'Qualified' instead. Once a contact is
''' linked, the rules lock LastName, FirstName, Topic and Contacts in the detail view, and once a
''' customer is linked they lock Customers.
''' </summary>
<DefaultClassOptions(), NavigationItem("CRM"), DefaultProperty("Topic"), _
 Appearance("Hide CRM_Leads_CRM_Opportunity_ListView Tab when LeadStatus<>eLeadStatus.Qualified", AppearanceItemType.ViewItem, "LeadStatus<>5", TargetItems:="CRM_Opportunity", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide), _
 Appearance("Disable LastName", TargetItems:="LastName", Context:="DetailView", Criteria:="IsNull(Contacts) = False", Enabled:=False), _
 Appearance("Disable FirstName", TargetItems:="FirstName", Context:="DetailView", Criteria:="IsNull(Contacts) = False", Enabled:=False), _
 Appearance("Disable Topic", TargetItems:="Topic", Context:="DetailView", Criteria:="IsNull(Contacts) = False", Enabled:=False), _
 Appearance("Disable Customers when is not empty", TargetItems:="Customers", Context:="DetailView", Criteria:="IsNull(Customers) = False", Enabled:=False), _
 Appearance("Disable Contacts when is not empty_1", TargetItems:="Contacts", Context:="DetailView", Criteria:="IsNull(Contacts) = False", Enabled:=False), _
 Appearance("Disable LeadStatus when is  Qualified = 5", TargetItems:="LeadStatus", Context:="DetailView", Criteria:="LeadStatus='Qualified'", Enabled:=False) _
> _
Public Class CRM_Leads
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' While CreateTopic is running, this flag is True. Any nested call to CreateTopic made in that
    ''' time returns without doing anything.
    ''' </summary>
    Dim _InProcess As Boolean = False
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' The base OnSaving runs first. The stamps are then written only for a new object, so later
    ''' saves leave the creation data as it is.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user's key is looked up again in this lead's own session, so the User
            ' object that is stored belongs to the same session as the lead.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#Region "Available methods"

    ''' <summary>
    ''' Create a name by the first and last names
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateTopic()
        If _InProcess = True Then Exit Sub
        _InProcess = True
        ' In VB, a string that is Nothing compares equal to "". Unset names and company therefore
        ' count as empty here. If neither branch applies, Topic keeps its previous value.
        If CompanyName <> "" Then
            Topic = CompanyName
        End If
        ' The name branch runs after the company branch, so it takes precedence. For example,
        ' CompanyName "Acme", LastName "Kovacs" and FirstName "Anna" give the Topic "Kovacs Anna".
        ' If only CompanyName is set, Topic becomes "Acme".
        If FirstName <> "" And LastName <> "" Then
            Topic = LastName + " " + FirstName
        End If
        _InProcess = False
    End Sub
#End Region


#Region "Vezet?nevnél 255 karakter a kifejezés max db in SQL"
    ''' <summary>
    ''' Vezet?név (int. ID: Topic)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Topic() As String
        Get
            Return _Topic
        End Get
        Set(ByVal Value As String)
            ' Setting Topic does not call CreateTopic. A typed topic therefore stays until the
            ' next change to FirstName, LastName or CompanyName rebuilds it.
            SetPropertyValue("Topic", _Topic, Value)
        End Set
    End Property
    Dim _Topic As String
#End Region

#Region "Let?rési név: Last name és First name"
    ''' <summary>
    ''' First name: a utónev(First Name)
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("CRM_Leads-FirstName", DefaultContexts.Save)>
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("FirstName", _FirstName, Value)
            ' The topic is rebuilt only for user edits, not while XPO is filling the object from
            ' the database or saving it. A stored Topic is therefore never overwritten on load.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                CreateTopic()
            End If
        End Set
    End Property
    Dim _FirstName As String
    ''' <summary>
    ''' Last name: az el?tag(Last Name)
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("CRM_Leads-LastName", DefaultContexts.Save)>
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("LastName", _LastName, Value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                CreateTopic()
            End If
        End Set
    End Property
    Dim _LastName As String
#End Region

#Region "Els? találkozás"
    ''' <summary>
    ''' Els? találkozás módja (pl. aktív kutatás, hideg keres?üzem, rendezvény, lead stb...)
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", DefaultContexts.Save), _
     DataSourceCriteria("Active=True")> _
    Public Property CRM_FirstMeet() As CRM_FirstMeet
        Get
            ' DataSourceCriteria limits the picker to CRM_FirstMeet entries whose Active is True.
            ' The Save rule above makes a first-meeting entry mandatory before the lead can be
            ' stored.
            Return _CRM_FirstMeet
        End Get
        Set(ByVal Value As CRM_FirstMeet)
            SetPropertyValue("CRM_FirstMeet", _CRM_FirstMeet, Value)
        End Set
    End Property
    Dim _CRM_FirstMeet As CRM_FirstMeet
#End Region

#Region "Cég könyv neve(Company name)"
    ''' <summary>
    '''Cég könyv neve(Company name)
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", "aQualifiedLeads_Contexts")>
    Public Property CompanyName() As String
        Get
            Return _CompanyName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("CompanyName", _CompanyName, Value)
            ' As with the name setters, only edits outside loading and saving rebuild Topic. When
            ' both names are present, they win over the company name.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                CreateTopic()
            End If
        End Set
    End Property
    Dim _CompanyName As String
#End Region

#Region "beosztás(Job Title)"
    ''' <summary>
    ''' beosztás(Job Title)/csak Magyar megnevezéssel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property JobTitle() As String
        Get
            Return _JobTitle
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("JobTitle", _JobTitle, Value)
        End Set
    End Property
    Dim _JobTitle As String
#End Region

#Region "telefon vezetékes OfficePhone"
    ''' <summary>
    ''' OfficePhone
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OfficePhone() As String
        Get
            Return _OfficePhone
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("OfficePhone", _OfficePhone, Value)
        End Set
    End Property
    Dim _OfficePhone As String
#End Region

#Region "Fax"
    ''' <summary>
    ''' Fax
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Fax", _Fax, Value)
        End Set
    End Property
    Dim _Fax As String
#End Region

#Region "mobil"
    ''' <summary>
    ''' MobilePhone
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("CRM_Leads-MobilePhone", "aQualifiedLeads_Contexts", TargetCriteria:="isnull(EMail)=True")> _
    Public Property MobilePhone() As String
        Get
            ' This rule and the one on EMail run only in the aQualifiedLeads_Contexts context.
            ' Each is required only when the other field is null, so that context needs at least
            ' one of mobile phone or e-mail.
            Return _MobilePhone
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("MobilePhone", _MobilePhone, Value)
        End Set
    End Property
    Dim _MobilePhone As String
#End Region

#Region "home"
    ''' <summary>
    ''' home
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HomePhone() As String
        Get
            Return _HomePhone
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("HomePhone", _HomePhone, Value)
        End Set
    End Property
    Dim _HomePhone As String
#End Region

#Region "Other phone"
    ''' <summary>
    ''' Other phone
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OtherPhone() As String
        Get
            Return _OtherPhone
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("OtherPhone", _OtherPhone, Value)
        End Set
    End Property
    Dim _OtherPhone As String
#End Region

#Region "WEB Site"
    ''' <summary>
    ''' WEB Site
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WEB() As String
        Get
            Return _WEB
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("WEB", _WEB, Value)
        End Set
    End Property
    Dim _WEB As String
#End Region

#Region "e-mail email"
    ''' <summary>
    ''' e-mail email
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("CRM_Leads-EMail", "aQualifiedLeads_Contexts", TargetCriteria:="isnull(MobilePhone)=True")> _
    Public Property EMail() As String
        Get
            ' This check mirrors the rule on MobilePhone: EMail becomes required in
            ' aQualifiedLeads_Contexts only while MobilePhone is null.
            Return _EMail
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("EMail", _EMail, Value)
        End Set
    End Property
    Dim _EMail As String
#End Region

#Region "éves nettó(Annual Revenue)"
    ''' <summary>
    ''' éves nettó(Annual Revenue)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AnnualRevenue() As Double
        Get
            Return _AnnualRevenue
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue("AnnualRevenue", _AnnualRevenue, Value)
        End Set
    End Property
    Dim _AnnualRevenue As Double
#End Region

#Region "alkalmazásban foglalkoztatott dolgozó lét(Number Of Employees)"
    ''' <summary>
    ''' Number Of Employees
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NumberOfEmployees() As Long
        Get
            Return _NumberOfEmployees
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("NumberOfEmployees", _NumberOfEmployees, Value)
        End Set
    End Property
    Dim _NumberOfEmployees As Long
#End Region

    Public Property LeadSource() As eLeadSource
        Get
            Return _LeadSource
        End Get
        Set(ByVal Value As eLeadSource)
            SetPropertyValue("LeadSource", _LeadSource, Value)
        End Set
    End Property
    Dim _LeadSource As eLeadSource

#Region "Szekhely beruhazási cím"
    ''' <summary>
    ''' üzleti cím(Address1), el?ször a Magyar nyelv, aztán lehet több
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", "aQualifiedLeads_Contexts")>
    Public Property Street1() As String
        Get
            Return _Street1
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Street1", _Street1, Value)
        End Set
    End Property
    Dim _Street1 As String
    ''' <summary>
    ''' üzleti cím(Address2)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Street2() As String
        Get
            Return _Street2
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Street2", _Street2, Value)
        End Set
    End Property
    Dim _Street2 As String
    ''' <summary>
    ''' város(City)
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", "aQualifiedLeads_Contexts")>
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("City", _City, Value)
        End Set
    End Property
    Dim _City As String
    ''' <summary>
    ''' ország
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", "aQualifiedLeads_Contexts")>
    Public Property Country() As Country
        Get
            Return _Country
        End Get
        Set(ByVal Value As Country)
            SetPropertyValue("Country", _Country, Value)
        End Set
    End Property
    Dim _Country As Country
    ''' <summary>
    ''' megye
    ''' </summary>
    ''' <remarks></remarks>
    Public Property State() As String
        Get
            Return _State
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("State", _State, Value)
        End Set
    End Property
    Dim _State As String
    ''' <summary>
    ''' 4 számjegy (HU), 5 szám USA, 
    ''' </summary>
    ''' <remarks></remarks>
    <RuleRequiredField("", "aQualifiedLeads_Contexts")>
    Public Property ZIP() As String
        Get
            Return _ZIP
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ZIP", _ZIP, Value)
            ' ZIP is written first, so the lookup below reads the new value through the ZIP
            ' getter. Any City, State or Country entered earlier is replaced.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' The lookup is the first ZIPHU row whose Zip equals the entered code exactly.
                Dim zipcode As ZIPHU = Session.FindObject(Of ZIPHU)(CriteriaOperator.Parse("Zip=?", ZIP))
                If Not zipcode Is Nothing Then
                    ' When the code is found, Country is set to the CountryExtend object whose
                    ' ShortName matches the fixed name in this line. If no such record exists,
                    ' Country becomes Nothing.
                    Country = Session.FindObject(Of CountryExtend)(CriteriaOperator.Parse("ShortName=?", "Magyarország"))
                    City = zipcode.City
                    State = zipcode.County
                Else
                    ' When the code is not found, Country is cleared and City and State are both
                    ' set to the same fixed text.
                    Country = Nothing
                    City = "Nem magyarországi irányítószám"
                    State = "Nem magyarországi irányítószám"
                End If
            End If
        End Set
    End Property
    Dim _ZIP As String
#End Region

#Region "el?nyben részesített kontakt típusa(Preferred Contact Method)"
    ''' <summary>
    ''' el?nyben részesített kontakt típusa(Preferred Contact Method)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PreferredContactMethod() As ePreferredContactMethod
        Get
            Return _PreferredContactMethod
        End Get
        Set(ByVal Value As ePreferredContactMethod)
            SetPropertyValue("PreferredContactMethod", _PreferredContactMethod, Value)
        End Set
    End Property
    Dim _PreferredContactMethod As ePreferredContactMethod
#End Region

    Public Property LeadStatus() As eLeadStatus
        Get
            Return _LeadStatus
        End Get
        Set(ByVal Value As eLeadStatus)
            ' LeadStatus drives two appearance rules on the class. The rule comparing it with 5
            ' controls whether the Opportunity tab is shown, and once the status is 'Qualified'
            ' the field is locked in the detail view.
            SetPropertyValue("LeadStatus", _LeadStatus, Value)
        End Set
    End Property
    Dim _LeadStatus As eLeadStatus

#Region "HRPerson"
    ''' <summary>
    '''  HRPerson
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal Value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, Value)
        End Set
    End Property
    Dim _HRPerson As HRPerson
#End Region

#Region "létrehozás?át a user"
    ''' <summary>
    ''' Létrehozás?át a user 
    ''' </summary>
    ''' <remarks></remarks>
    <NonCloneable> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As Date)
            ' NonCloneable keeps a cloned lead from copying this timestamp, so OnSaving stamps the
            ' clone as new.
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property
    Dim _ObjectCreated As Date

    ''' <summary>
    ''' Created by User 
    ''' </summary>
    ''' <remarks></remarks>
    <NonCloneable> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As User)
            ' NonCloneable keeps the creator from being copied to a clone, so the clone records
            ' whoever saves it first.
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property
    Dim _UserCreated As User
#End Region

#Region "Customer"
    ''' <summary>
    ''' Customer
    ''' </summary>
    ''' <remarks></remarks>
    <ImmediatePostData> _
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal Value As Customers)
            ' ImmediatePostData sends the choice to the object as soon as the user picks it, so
            ' the copied fields below show up in the view immediately.
            SetPropertyValue("Customers", _Customers, Value)
            ' Clearing the customer copies nothing, and the values copied earlier stay on the
            ' lead.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not Customers Is Nothing Then
                ' Setting CompanyName runs its own setter, which rebuilds Topic. The company name
                ' becomes the topic unless both person names are filled.
                CompanyName = Customers.FullName
                WEB = Customers.WebSite
                ' The address fields are copied only when the customer has an Address1. Otherwise
                ' the lead keeps its current address.
                If Not Customers.Address1 Is Nothing Then
                    'Alapadatok fül... 3 sor cím
                    Street1 = Customers.Address1.Street
                    City = Customers.Address1.City
                    Country = Customers.Address1.Country
                    State = Customers.Address1.StateProvince
                    ' ZIP is stored without running the postal code lookup of its setter.
                    ' City, State and Country therefore keep the values just copied from the
                    ' customer.
                    SetPropertyValue("ZIP", _ZIP, Customers.Address1.ZipPostal)
                End If
            End If
        End Set
    End Property
    Dim _Customers As Customers
#End Region

#Region "Contact"
    ''' <summary>
    ''' Contact
    ''' </summary>
    ''' <remarks></remarks>
    <ImmediatePostData(), DataSourceCriteria("Customers='@This.Customers'")> _
    Public Property Contacts As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal Value As Contacts)
            SetPropertyValue("Contacts", _Contacts, Value)
            ' As with Customers, clearing the contact leaves the copied fields in place.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not Contacts Is Nothing Then
                ' Each name assignment runs CreateTopic. After FirstName is set as well, Topic
                ' becomes LastName followed by FirstName.
                LastName = Contacts.LastName
                FirstName = Contacts.FirstName
                'Telefonos...
                For Each Tel As DevExpress.Persistent.BaseImpl.PhoneNumber In Contacts.PhoneNumbers
                    ' Phone types are matched by exact string. A number of any other type is
                    ' ignored, and when a contact has two numbers of the same type, the one listed
                    ' later wins.
                    If Tel.PhoneType = "OfficePhone" Then
                        OfficePhone = Tel.Number
                    End If
                    If Tel.PhoneType = "Fax" Then
                        Fax = Tel.Number
                    End If
                    If Tel.PhoneType = "MobilePhone" Then
                        MobilePhone = Tel.Number
                    End If
                    If Tel.PhoneType = "HomePhone" Then
                        HomePhone = Tel.Number
                    End If
                    If Tel.PhoneType = "OtherPhone" Then
                        OtherPhone = Tel.Number
                    End If
                Next
                'Email 
                EMail = Contacts.Email
                'Customers
                If Not Contacts.Customers Is Nothing And Customers Is Nothing Then
                    ' The contact's customer is copied only if the lead has no customer yet.
                    ' Setting it runs the Customers setter, which also copies that customer's
                    ' company name, web site and address.
                    Me.Customers = Contacts.Customers
                End If
            End If
        End Set
    End Property
    Dim _Contacts As Contacts
#End Region

#Region "Leads_Activity"
    ''' <summary>
    '''  Aktivitás  CRM_Leads -> CRM_Leads_Activity.CRM_Leads, Association as one-to-many
    ''' </summary>
    ''' <remarks></remarks>
    <Association("CRM_Leads-CRM_Leads_Activity", GetType(CRM_Leads_Activity)), VisibleInListView(False)> _
    Public ReadOnly Property CRM_Leads_Activity() As XPCollection(Of CRM_Leads_Activity)
        Get
            ' The collection is paired through the association name with
            ' CRM_Leads_Activity.CRM_Leads, and both sides must use the same name.
            Return GetCollection(Of CRM_Leads_Activity)("CRM_Leads_Activity")
        End Get
    End Property
#End Region

#Region "Opportunity"
    'Opportunity(CRM_Opportunity)
    ''' <summary>
    ''' Opportunity
    ''' </summary>
    ''' <remarks></remarks>
    <VisibleInListView(False)> _
    Public ReadOnly Property CRM_Opportunity() As XPCollection(Of CRM_Opportunities)
        Get
            ' This is not an association. Every read builds a new collection that queries
            ' CRM_Opportunities whose CRM_Leads matches this lead's Oid, so adding items to it
            ' does not link them to the lead.
            Return New XPCollection(Of CRM_Opportunities)(Session, CriteriaOperator.Parse("CRM_Leads.Oid=?", Oid))
        End Get
    End Property
#End Region

#Region "Jegyzet"
    'Megjegyzés(CRMNote)
    ''' <summary>
    '''  Jegyzet CRM_Leads -> CRMNote.CRM_Leads, Association as one-to-many
    ''' </summary>
    ''' <remarks>Megjegyzés fül</remarks>
    <Association("CRM_Leads-CRMNote", GetType(CRMNote)), VisibleInListView(False)> _
    Public ReadOnly Property CRMNote() As XPCollection(Of CRMNote)
        Get
            ' The collection pairs with CRMNote.CRM_Leads through "CRM_Leads-CRMNote". Adding a
            ' note here sets that note's CRM_Leads to this lead.
            Return GetCollection(Of CRMNote)("CRMNote")
        End Get
    End Property
#End Region

#Region "Documentation"
    <Association("CRM_Leads-CRM_LeadsDocumentation", GetType(CRM_LeadsDocumentation))> _
     Public ReadOnly Property CRM_LeadsDocumentation() As XPCollection(Of CRM_LeadsDocumentation)
        Get
            ' The collection is paired through "CRM_Leads-CRM_LeadsDocumentation" with the
            ' matching association on CRM_LeadsDocumentation.
            Return GetCollection(Of CRM_LeadsDocumentation)("CRM_LeadsDocumentation")
        End Get
    End Property
#End Region

End Class
