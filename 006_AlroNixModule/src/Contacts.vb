' Defines a persistent XPO contact person that belongs to a customer, plus a small ContactsNG
' object whose NumberGenerator supplies contact numbers. A new contact gets a ContactsNG taken
' from the session and default flag values in AfterConstruction. OnSaving later uses that
' ContactsNG to give a new contact an empty number, and stamps CheckedDate while Checked is set.
' Read-only members build display strings from the name parts in the order set by FullNameOrder,
' and pick a sync icon from the two sync flags. Related opportunity and lead-activity collections
' are queried on each read, except while the session is loading or saving.
Imports DevExpress.ExpressApp.DC
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation.ValidationRuleBaseAttribute
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraRichEdit
Imports DevExpress.Persistent.BaseImpl
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.ReportitemBase
Imports DevExpress.XtraReports
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports
Imports System.Drawing
Imports DevExpress.ExpressApp.Utils

''' <summary>
''' A contact person linked to one Customers record through the "Contacts" association; DisplayName
''' is the default property, so lookups and captions show that composed string.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("Customers")> _
<DefaultProperty("DisplayName")> _
Public Class Contacts
    Inherits Person

    ''' <summary>
    ''' Starts as an empty string, so both new and cloned contacts begin unnumbered and OnSaving can
    ''' fill the number in.
    ''' </summary>
    Private _ContactNumber As [String] = ""
    Private _Customers As Customers
    Private _User As DevExpress.Persistent.BaseImpl.User
    Private _ContactsNG As ContactsNG
    Private _CRM_Leads As CRM_Leads
    Private _AccountName As [String]
    Private _ImportedID As Int64
    Private _Position As [String]
    Private _IsOutlookSync As Boolean
    Private _IsExchangeSync As Boolean
    Private _EntryID_Outlook As [String]
    Private _ContactItemFolderEntryID_Outlook As [String]
    Private _EntryID_Exchange As [String]
    Private _BusinessTelephoneNumber As [String]
    Private _BusinessFaxNumber As [String]
    Private _HomeFaxNumber As [String]
    Private _HomeTelephoneNumber As [String]
    Private _MobileTelephoneNumber As [String]
    Private _IsChristmasCard As Boolean = False
    Private _Title As [String]
    Private _FullNameOrder As eFullNameOrder = eFullNameOrder.eLastNameFirstName
    Private _Description As [String]
    Private _EMailPrivate As [String]
    Private _EMail2 As [String]
    Private _EMail3 As [String]
    Private _Checked As Boolean = False
    Private _CheckedDate As Date
    Private _CheckStatus As String
    Private _CropProtectionRegistrationNumber As String
    Private _ChambersRegistrationNumber As String
    Private _ChamberNumber As String
    Private _IsAssetsHandlingResponsible As Boolean
    Private _IsInvoiceResponsible As Boolean
    Private _PrivateVATNumber As String
    Private _MotherName As String
    Private _BirthPlace As String
    Private _TAJNumber As String
    Private _IdentityCardNumber As String
    Private _IdentityNumber As String
    ''' <summary>
    ''' Reads and writes the inherited Person value unchanged; Shadows hides the base member, so
    ''' code typed as Contacts binds to this declaration instead.
    ''' </summary>
    Public Shadows Property Email() As String
        Get
            Return MyBase.Email
        End Get
        Set(ByVal value As String)
            MyBase.Email = value
        End Set
    End Property
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

#Region "Default"
    ''' <summary>
    ''' XPO calls this only for newly created objects, not for ones loaded from the database, so
    ''' these defaults never overwrite stored values.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The criterion compares Oid with itself, so it matches any ContactsNG; whichever one
        ' FindObject returns is used, and Nothing if none exists yet.
        Me.ContactsNG = Session.FindObject(Of ContactsNG)(CriteriaOperator.Parse("Oid=Oid"))
        Me.IsOutlookSync = False
        Me.IsExchangeSync = False
        ' New contacts start as responsible for asset handling but not for invoices.
        Me.IsAssetsHandlingResponsible = True
        Me.IsInvoiceResponsible = False
        
    End Sub

    ''' <summary>
    ''' Runs before each save of this object, new or existing, so both steps below repeat on every
    ''' save where their conditions hold.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Without a ContactsNG there is no generator to ask, so the number stays as it is; the
        ' save rule on ContactsNG normally stops such a save.
        If _ContactsNG Is Nothing Then

        Else
            ' VB string equality treats Nothing as equal to "", so a Nothing number also enters
            ' this branch.
            If _ContactNumber = "" Then
                ' The IsNewObject check means an existing contact whose number was cleared is not
                ' renumbered; a missing NumberGenerator also leaves the number empty.
                If (Session.IsNewObject(Me)) AndAlso _ContactsNG.NumberGenerator IsNot Nothing Then
                    ' The generator is passed to its own GetNewNumber with two empty strings, and
                    ' the result is written straight to the field without a property-change
                    ' notification.
                    _ContactNumber = _ContactsNG.NumberGenerator.GetNewNumber(_ContactsNG.NumberGenerator, "", "")
                End If
            Else

            End If
        End If
        ' CheckedDate is refreshed on every save while Checked is True, not only on the save where
        ' it first becomes checked, and it uses the time from GeneralFunction.GetSQLTime for this
        ' session.
        If Checked = True Then
            CheckedDate = GeneralFunction.GetSQLTime(Session)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Excluded from cloning, so a copy keeps the "" initial value and receives its own number when
    ''' first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property ContactNumber() As [String]
        Get
            Return _ContactNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("ContactNumber", _ContactNumber, value)
        End Set
    End Property
    ''' <summary>
    ''' The many side of a one-to-many link; the matching collection on Customers must use the same
    ''' association name "Contacts".
    ''' </summary>
    <Association("Contacts", GetType(Customers))> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    ''' <summary>
    ''' Not copied when the contact is cloned, so a clone starts with no linked user.
    ''' </summary>
    <NonCloneable()> _
    Public Property User() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _User
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property
    ''' <summary>
    ''' Required for every save but hidden in all views, so it is filled in code by
    ''' AfterConstruction or the lazy getter rather than by the user.
    ''' </summary>
    <RuleRequiredField("Contacts-ContactsNG", DefaultContexts.Save), VisibleInDetailView(False), VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property ContactsNG As ContactsNG
        Get
            ' Lazy fallback for contacts that reach this getter with no ContactsNG, using the same
            ' match-any criterion as AfterConstruction.
            If _ContactsNG Is Nothing Then
                ' Skipped while saving or loading, so reading a stored Nothing during load does
                ' not fire a query or silently assign a value at that moment.
                If Not (IsSaving Or IsLoading) Then
                    ' InTransaction also evaluates objects created in this session but not yet
                    ' committed, so a ContactsNG made in the same unit of work can be found.
                    _ContactsNG = Session.FindObject(Of ContactsNG)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("Oid=Oid"))
                End If
            End If
            Return _ContactsNG
        End Get
        Set(ByVal value As ContactsNG)
            SetPropertyValue("ContactsNG", _ContactsNG, Value)
        End Set
    End Property
    ''' <summary>
    ''' Hidden and not cloned; CRM_Leads_Activity reads activities through this lead.
    ''' </summary>
    <Browsable(False), NonCloneable()> _
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal value As CRM_Leads)
            SetPropertyValue("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the UI and limited to 255 characters in the database column.
    ''' </summary>
    <Browsable(False), Size(255)> _
    Public Property AccountName() As [String]
        Get
            Return _AccountName
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("AccountName", _AccountName, value)
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the UI; nothing in this class reads it.
    ''' </summary>
    <Browsable(False)> _
    Public Property ImportedID() As Long
        Get
            Return _ImportedID
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("ImportedID", _ImportedID, value)
        End Set
    End Property
    Public Property Position() As [String]
        Get
            Return _Position
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("Position", _Position, value)
        End Set
    End Property
    Public Property IsOutlookSync() As Boolean
        Get
            Return _IsOutlookSync
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsOutlookSync", _IsOutlookSync, value)
        End Set
    End Property
    Public Property IsExchangeSync() As Boolean
        Get
            Return _IsExchangeSync
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsExchangeSync", _IsExchangeSync, value)
        End Set
    End Property
    ''' <summary>
    ''' Size -1 maps the column to unlimited-length text, so long identifier strings are not
    ''' truncated.
    ''' </summary>
    <Size(-1)> _
    Public Property EntryIDOutlook() As [String]
        Get
            Return _EntryID_Outlook
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("EntryIDOutlook", _EntryID_Outlook, value)
        End Set
    End Property
    <Size(-1)> _
    Public Property ContactItemFolderEntryID_Outlook() As [String]
        Get
            Return _ContactItemFolderEntryID_Outlook
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("ContactItemFolderEntryID_Outlook", _ContactItemFolderEntryID_Outlook, value)
        End Set
    End Property
    <Size(-1)> _
    Public Property EntryIDExchange() As [String]
        Get
            Return _EntryID_Exchange
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("EntryIDExchange", _EntryID_Exchange, value)
        End Set
    End Property
    ''' <summary>
    ''' Phone and fax columns are limited to 255 characters.
    ''' </summary>
    <Size(255)> _
    Public Property BusinessTelephoneNumber() As [String]
        Get
            Return _BusinessTelephoneNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("BusinessTelephoneNumber", _BusinessTelephoneNumber, value)
        End Set
    End Property
    <Size(255)> _
    Public Property BusinessFaxNumber() As [String]
        Get
            Return _BusinessFaxNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("BusinessFaxNumber", _BusinessFaxNumber, value)
        End Set
    End Property
    <Size(255)> _
    Public Property HomeFaxNumber() As [String]
        Get
            Return _HomeFaxNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("HomeFaxNumber", _HomeFaxNumber, value)
        End Set
    End Property
    <Size(255)> _
    Public Property HomeTelephoneNumber() As [String]
        Get
            Return _HomeTelephoneNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("HomeTelephoneNumber", _HomeTelephoneNumber, value)
        End Set
    End Property
    <Size(255)> _
    Public Property MobileTelephoneNumber() As [String]
        Get
            Return _MobileTelephoneNumber
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("MobileTelephoneNumber", _MobileTelephoneNumber, value)
        End Set
    End Property
    ''' <summary>
    ''' Unlimited-length text column for free notes.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As [String]
        Get
            Return _Description
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Public Property IsChristmasCard() As Boolean
        Get
            Return _IsChristmasCard
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsChristmasCard", _IsChristmasCard, value)
        End Set
    End Property

    Public Property Title() As [String]
        Get
            Return _Title
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("Title", _Title, value)
        End Set
    End Property
    ''' <summary>
    ''' Controls the part order in DisplayName and DisplayNamePostal; new contacts default to last
    ''' name first.
    ''' </summary>
    Public Property FullNameOrder() As eFullNameOrder
        Get
            Return _FullNameOrder
        End Get
        Set(ByVal value As eFullNameOrder)
            SetPropertyValue("FullNameOrder", _FullNameOrder, value)
        End Set
    End Property
    ''' <summary>
    ''' The extra e-mail fields are separate 255-character columns; only the inherited Email appears
    ''' in DisplayName.
    ''' </summary>
    <Size(255)> _
    Public Property EMailPrivate() As [String]
        Get
            Return _EMailPrivate
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("EMailPrivate", _EMailPrivate, value)
        End Set
    End Property
    <Size(255)> _
    Public Property EMail2() As [String]
        Get
            Return _EMail2
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("EMail2", _EMail2, value)
        End Set
    End Property
    <Size(255)> _
    Public Property EMail3() As [String]
        Get
            Return _EMail3
        End Get
        Set(ByVal value As [String])
            SetPropertyValue("EMail3", _EMail3, value)
        End Set
    End Property
    ''' <summary>
    ''' ImmediatePostData makes the UI post a change at once, so anything depending on Checked
    ''' updates before the object is saved.
    ''' </summary>
    <ImmediatePostData> _
    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Checked", _Checked, value)
        End Set
    End Property
    Public Property CheckStatus As String
        Get
            Return _CheckStatus
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CheckStatus", _CheckStatus, value)
        End Set
    End Property
    ''' <summary>
    ''' Written by OnSaving while Checked is True; a manual value is overwritten on the next such
    ''' save.
    ''' </summary>
    Property CheckedDate As Date
        Get
            Return _CheckedDate
        End Get
        Set(value As Date)
            SetPropertyValue("CheckedDate", _CheckedDate, value)
        End Set
    End Property
    Property CropProtectionRegistrationNumber As String
        Get
            Return _CropProtectionRegistrationNumber
        End Get
        Set(value As String)
            SetPropertyValue("CropProtectionRegistrationNumber", _CropProtectionRegistrationNumber, value)
        End Set
    End Property
    Property ChambersRegistrationNumber As String
        Get
            Return _ChambersRegistrationNumber
        End Get
        Set(value As String)
            SetPropertyValue("ChambersRegistrationNumber", _ChambersRegistrationNumber, value)
        End Set
    End Property
    Property ChamberNumber As String
        Get
            Return _ChamberNumber
        End Get
        Set(value As String)
            SetPropertyValue("ChamberNumber", _ChamberNumber, value)
        End Set
    End Property
    <Size(255)> _
    Public Property IsAssetsHandlingResponsible As Boolean
        Get
            Return _IsAssetsHandlingResponsible
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsAssetsHandlingResponsible", _IsAssetsHandlingResponsible, value)
        End Set
    End Property
    Property IsInvoiceResponsible As Boolean
        Get
            Return _IsInvoiceResponsible
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsInvoiceResponsible", _IsInvoiceResponsible, value)
        End Set
    End Property
    Property PrivateVATNumber As String
        Get
            Return _PrivateVATNumber
        End Get
        Set(value As String)
            SetPropertyValue("PrivateVATNumber", _PrivateVATNumber, value)
        End Set
    End Property
    Property MotherName As String
        Get
            Return _MotherName
        End Get
        Set(value As String)
            SetPropertyValue("MotherName", _MotherName, value)
        End Set
    End Property
    Property BirthPlace As String
        Get
            Return _BirthPlace
        End Get
        Set(value As String)
            SetPropertyValue("BirthPlace", _BirthPlace, value)
        End Set
    End Property
    Property TAJNumber As String
        Get
            Return _TAJNumber
        End Get
        Set(value As String)
            SetPropertyValue("TAJNumber", _TAJNumber, value)
        End Set
    End Property
    Property IdentityCardNumber As String
        Get
            Return _IdentityCardNumber
        End Get
        Set(value As String)
            SetPropertyValue("IdentityCardNumber", _IdentityCardNumber, value)
        End Set
    End Property
    Property IdentityNumber As String
        Get
            Return _IdentityNumber
        End Get
        Set(value As String)
            SetPropertyValue("IdentityNumber", _IdentityNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' With first-name order and Title T, FirstName F, LastName L, mobile M, e-mail E this gives "T
    ''' F L M E"; with any other order it gives "L F T M E". Nothing parts format as empty, leaving
    ''' runs of spaces.
    ''' </summary>
    Public ReadOnly Property DisplayName() As [String]
        Get

            If FullNameOrder = eFullNameOrder.eFirstNameLastName Then
                Return String.Format("{0} {1} {2} {3} {4}", Title, FirstName, LastName, MobileTelephoneNumber, Email)
            Else
                Return String.Format("{0} {1} {2} {3} {4}", LastName, FirstName, Title, MobileTelephoneNumber, Email)
            End If

        End Get
    End Property

    ''' <summary>
    ''' The same two name orders as DisplayName but without phone and e-mail; for example "T F L" or
    ''' "L F T".
    ''' </summary>
    Public ReadOnly Property DisplayNamePostal() As [String]
        Get

            If FullNameOrder = eFullNameOrder.eFirstNameLastName Then
                Return String.Format("{0} {1} {2}", Title, FirstName, LastName)
            Else
                Return String.Format("{0} {1} {2}", LastName, FirstName, Title)
            End If

        End Get
    End Property
    ''' <summary>
    ''' The four checks cover each combination of the two sync flags exactly once, so exactly one
    ''' image key is looked up: Outlook only, Exchange only, neither, or both.
    ''' </summary>
    Public ReadOnly Property SysncTypeImage As Image
        Get
            Dim xImage As Image = Nothing
            If (Me.IsOutlookSync And Me.IsExchangeSync = False) Then
                xImage = ImageLoader.Instance.GetImageInfo("Outlook2010").Image
            End If
            If (Me.IsExchangeSync And Me.IsOutlookSync = False) Then
                xImage = ImageLoader.Instance.GetImageInfo("mail_exchange").Image
            End If
            If (Me.IsOutlookSync = False And Me.IsExchangeSync = False) Then
                xImage = ImageLoader.Instance.GetImageInfo("NoImage").Image
            End If
            If (Me.IsOutlookSync = True And Me.IsExchangeSync = True) Then
                xImage = ImageLoader.Instance.GetImageInfo("selection_recycle").Image
            End If
            Return xImage
        End Get
    End Property

    <VisibleInListView(False)> _
    Public ReadOnly Property CRM_Opportunities() As XPCollection(Of CRM_Opportunities)
        Get
            ' Returns Nothing during session load or save so a binding does not start a query
            ' then; otherwise each read builds a new collection.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Selects opportunities whose Contacts reference has this contact's Oid; the empty
                ' SortProperty array means no sorting is requested.
                Return New XPCollection(Of CRM_Opportunities)(Session, CriteriaOperator.Parse("Contacts.Oid=?", Me.Oid), New SortProperty(-1) {})

            Else
                Return Nothing
            End If
        End Get
    End Property
    <VisibleInListView(False)> _
    Public ReadOnly Property CRM_Leads_Activity() As XPCollection(Of CRM_Leads_Activity)
        Get
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Activities are found through the linked lead rather than the contact, so a
                ' contact without a lead shows none.
                If Not Me.CRM_Leads Is Nothing Then
                    ' Selects activities whose CRM_Leads reference has the linked lead's Oid, with
                    ' no sorting requested.
                    Return New XPCollection(Of CRM_Leads_Activity)(Session, CriteriaOperator.Parse("CRM_Leads.Oid=?", Me.CRM_Leads.Oid), New SortProperty(-1) {})
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class

''' <summary>
''' Holds the number generator and short name that Contacts look up in AfterConstruction and use in
''' OnSaving to number new contacts.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("Customers")> _
Public Class ContactsNG
    Inherits BaseObject

    Private _ShortName As String
    Private _NumberGenerator As NumberGenerator
    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    ''' <summary>
    ''' If left Nothing, OnSaving skips numbering and contacts are saved with an empty
    ''' ContactNumber.
    ''' </summary>
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
End Class
