' Defines the persistent XPO header of an incoming offer, together with the XAF rules that drive
' its detail view. Appearance and validation attributes on the class hide, disable and require
' fields depending on state values, the editable flag and the chosen currency. Property setters
' keep dependent fields consistent while the user edits. New objects get defaults in
' AfterConstruction, and on the first save OnSaving stamps the creation time, the creating user
' and, when parameters are set, a generated document number. Rows and file attachments hang off
' the header through two XPO associations, and a block of non-persistent row_ fields holds one
' row's input in memory only.
Imports AlroNix.[Module].GeneralFunction

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering

''' <summary>
''' Appearance rules are re-evaluated as the view refreshes, and properties marked ImmediatePostData
''' push edits at once so the rules follow them. The save rule rejects only the pair OfferInState 2
''' with OfferLOSTReason 0: state 1 with reason 0 saves, and state 2 with reason 3 saves. The three
''' row_RowType rules differ: type 0 leaves row_Products visible, type 2 leaves row_Installation
''' visible, and type 1 hides both. Contact, Customers and OfferInParameters lock once filled.
''' ObjectCreated and UserCreated are always read-only through the constant true criterion 1=1.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem("BusinessTransactions")> _
<Appearance("Disable properties when IsEditable=False (IN)", TargetItems:="*", Criteria:="IsEditable = False", Enabled:=False, Context:="DetailView")> _
<RuleCriteria("RuleCriteria IF OfferLOSTReason <> NotSet OR OfferInState <> ClosedLost THEN Save (IN)", DefaultContexts.Save, "OfferLOSTReason != 0 OR OfferInState !=2", "", SkipNullOrEmptyValues:=False)> _
<Appearance("Hide OfferLOSTReasons when eOfferInState <> 2 (IN)", AppearanceItemType.ViewItem, "OfferInState <> 2", TargetItems:="OfferLOSTReason", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable OfferLOSTReasonDescription when OfferLOSTReason <> 7 (IN)", AppearanceItemType.ViewItem, "OfferLOSTReason <> 7", TargetItems:="OfferLOSTReasonDescription", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable OfferInHeader-Contact", AppearanceItemType.ViewItem, "IsNull(Contact)=False", TargetItems:="Contact", Enabled:=False)> _
<Appearance("Disable OfferInHeader-Customers", AppearanceItemType.ViewItem, "IsNull(Customers)=False", TargetItems:="Customers", Enabled:=False)> _
<Appearance("Disable OfferInHeader-OfferOutParameters", AppearanceItemType.ViewItem, "IsNull(OfferInParameters)=False", TargetItems:="OfferInParameters", Enabled:=False)> _
<Appearance("Disable aOffersInFinal", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aOffersInFinal", Enabled:=False)> _
<Appearance("Hide OfferInHeader _row_XX' properties when RowType = Other", AppearanceItemType.ViewItem, "row_RowType = 1", TargetItems:="row_Installation;row_Products", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide OfferInHeader Installation properties when row_RowType = Product", AppearanceItemType.ViewItem, "row_RowType = 0", TargetItems:="row_VAT;row_Description;row_Installation;row_ShortName;row_Units", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide OfferInHeader Product propertis when row_RowType = Installation", AppearanceItemType.ViewItem, "row_RowType = 2", TargetItems:="row_VAT;row_Products;row_Units;row_Description;row_ShortName", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide CloneObject-OfferIn, addrow and removerow", AppearanceItemType.Action, "IsEditable = False", TargetItems:="CloneObject;aTotable_OfferIn;aTotableD_OfferIn", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide _row_FinalPriceDEV-OfferIn if CurrencyName is HUF", AppearanceItemType.ViewItem, "CurrencyName.ShortName='HUF'", TargetItems:="row_FinalPriceDEV", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide _row_FinalPriceHUF-OfferIn if CurrencyName is not HUF", AppearanceItemType.ViewItem, "CurrencyName.ShortName<>'HUF'", TargetItems:="row_FinalPriceHUF", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide row_ info when IsEditable=False OffersIn", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="row_RowType; row_Products; row_Installation; row_ShortName;row_Description; row_QTT; row_Units; row_VAT; row_FinalPriceHUF; row_FinalPriceDEV; row_RowGroup1; row_RowGroup2", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable ObjectCreated OfferInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("Disable UserCreated OfferInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
Public Class OfferInHeader
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields for the properties below. Every change goes through SetPropertyValue so XPO
    ''' tracks it and raises change notifications.
    ''' </summary>
    Private _OfferInParameters As OfferInParameters
    Private _OfferInState As eOfferInState
    Private _OfferLOSTReason As eOfferInLOSTReason
    Private _OfferLOSTReasonDescription As String
    Private _DocumentNumber As String
    Private _CustomersFrom As CustomersFrom
    Private _Customers As Customers
    Private _Contact As Contacts
    Private _DateCreated As DateTime
    Private _DateExecution As DateTime
    Private _DatePayment As DateTime
    Private _DateDue As DateTime
    Private _DateAcknowledgement As DateTime
    Private _Description As String
    Private _PaymentOption As PaymentOption
    Private _ShipmentOption As ShipmentOption
    Private _QualityOption As QualityOption
    Private _CurrencyName As CurrencyName
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    ''' <summary>
    ''' Starts as True so a fresh header is editable. While it is False, the class rules lock the
    ''' detail view, hide the row_ editors and hide the clone and row actions.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Private _IsStorno As Boolean
    Private _DocumentBody As String
    Private _ExcelProperty As String
    Private _ExcelFile As FileData
    ''' <summary>
    ''' The fields from here to _row_RowGroup2 back non-persistent properties. Their values live
    ''' only in this object instance in memory and are never written to the database.
    ''' </summary>
    Private _row_RowType As eRowType
    Private _row_Products As Products
    Private _row_Installation As Installation
    Private _row_ShortName As String
    Private _row_Description As String
    Private _row_QTT As Double
    Private _row_Units As Units
    Private _row_VAT As VAT
    Private _row_FinalPriceHUF As Double
    Private _row_FinalPriceDEV As Double
    Private _row_RowGroup1 As String
    Private _row_RowGroup2 As String
    Private _CRM_Opportunities As CRM_Opportunities

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs during the XPO save, before the data is written.
    ''' </summary>
    Protected Overrides Sub OnSaving()

        ' Only the first save of a new object fills the creation data, and later saves leave it
        ' unchanged.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GetSQLTime(Session)

            ' Fetches the current security user again by key inside this object's own session,
            ' because an XPO reference must belong to the same session as the object that holds
            ' it.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' Without parameters there is no number generator, so DocumentNumber stays as entered.
            If OfferInParameters Is Nothing Then
            Else
                ObjectCreated = GetSQLTime(Session)
                ' A number typed in by hand is kept. Otherwise the parameters' generator supplies
                ' the next number, receiving the generator itself and two empty strings as
                ' arguments.
                If DocumentNumber = "" Then DocumentNumber = OfferInParameters.NumberGenerator.GetNewNumber(OfferInParameters.NumberGenerator, "", "")
            End If
        End If
        ' The base call comes last so the values set above are part of the same save.
        MyBase.OnSaving()
    End Sub
    ''' <summary>
    ''' XPO calls this only for objects newly created in code or in the UI, not for objects loaded
    ''' from the database, so these defaults never overwrite stored data.
    ''' </summary>
    Public Overrides Sub AfterConstruction()

        MyBase.AfterConstruction()
        IsEditable = True
        IsStorno = False
        ' Looks up the currency whose ShortName is HUF. If none exists, the property stays Nothing
        ' and the required rule on CurrencyName blocks saving until a currency is chosen.
        CurrencyName = Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", "HUF"))
        ' Preselects the VAT and unit records flagged as the business default for new row input.
        ' FindObject returns a single match, and when no record is flagged the field stays empty.
        row_VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
        row_Units = Session.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))

    End Sub
#Region "Standard property"
    ''' <summary>
    ''' The lookup lists only parameter records whose CustomersFrom equals this header's, so
    ''' CustomersFrom has to be set first. Once a value is chosen, the class rules make this field
    ''' read-only.
    ''' </summary>
    <ImmediatePostData()> _
        <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
    <RuleRequiredField("OfferInHeader.OfferInParameters", DefaultContexts.Save)> _
    Public Property OfferInParameters As OfferInParameters
        Get
            Return _OfferInParameters
        End Get
        Set(ByVal value As OfferInParameters)
            SetPropertyValue("OfferInParameters", _OfferInParameters, value)
        End Set
    End Property
    <ImmediatePostData(), NonCloneable()>
    Public Property OfferInState As eOfferInState
        Get
            Return _OfferInState
        End Get
        Set(ByVal value As eOfferInState)
            ' The new value is stored before the Select, so OfferInState below already reads it.
            SetPropertyValue("OfferInState", _OfferInState, value)
            ' This block is skipped while XPO loads or saves objects, so reading a stored state
            ' never clears a stored loss reason.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Moving to won, in progress or thinking of resets the loss reason to not set. Any
                ' state not listed here keeps the current reason.
                Select Case OfferInState
                    Case eOfferInState.eClosedWON
                        OfferLOSTReason = eOfferInLOSTReason.eNotSet
                    Case eOfferInState.eInProgress
                        OfferLOSTReason = eOfferInLOSTReason.eNotSet
                    Case eOfferInState.eInThinkingOf
                        OfferLOSTReason = eOfferInLOSTReason.eNotSet
                End Select
            End If
        End Set
    End Property

    <ImmediatePostData(), NonCloneable()>
    Public Property OfferLOSTReason As eOfferInLOSTReason
        Get
            Return _OfferLOSTReason
        End Get
        Set(ByVal value As eOfferInLOSTReason)
            SetPropertyValue("OfferLOSTReason", _OfferLOSTReason, value)
            ' The same loading and saving guard as in OfferInState.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Each reason named in these cases wipes the free-text description, so text typed
                ' for an earlier reason does not linger after a switch. A reason value not named
                ' in the cases leaves the text as it is.
                Select Case OfferLOSTReason
                    Case eOfferInLOSTReason.eNotSet
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eTooExpensive
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eTooLate
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eChooseConcurrency
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eQualityProblem
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eNoAnswer
                        OfferLOSTReasonDescription = ""
                    Case eOfferInLOSTReason.eWINOther
                        OfferLOSTReasonDescription = ""
                End Select
            End If

        End Set
    End Property

    ''' <summary>
    ''' Required on save only when OfferLOSTReason is 7, the same value for which the class rules
    ''' show this field. Size(-1) maps the field to unlimited-length text.
    ''' </summary>
    <RuleRequiredField("OfferInHeader-OfferLOSTReasonDescription", DefaultContexts.Save, TargetCriteria:="OfferLOSTReason = 7"), ImmediatePostData()>
    <Size(-1)>
    Public Property OfferLOSTReasonDescription As String
        Get
            Return _OfferLOSTReasonDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("OfferLOSTReasonDescription", _OfferLOSTReasonDescription, value)
        End Set
    End Property

    ''' <summary>
    ''' Excluded from cloning, so a copied offer starts without a number and receives its own from
    ''' OnSaving instead of duplicating the source's number.
    ''' </summary>
    <NonCloneable()>
    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save, and it is also the filter value for the OfferInParameters lookup.
    ''' </summary>
    <RuleRequiredField("OfferInHeader-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


    ''' <summary>
    ''' Posted immediately so the Contact lookup, which lists this customer's contacts, refreshes at
    ''' once.
    ''' </summary>
    <ImmediatePostData()>
    <RuleRequiredField("OfferInHeader-Customers", DefaultContexts.Save)>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' With Customers empty, the lookup offers every contact. With a customer set, it offers only
    ''' Customers.Contacts.
    ''' </summary>
    <ImmediatePostData()>
    <DataSourceProperty("Customers.Contacts", DataSourcePropertyIsNullMode.SelectAll)>
    Public Property Contact As Contacts
        Get
            Return _Contact
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue("Contact", _Contact, value)
            ' Picking a contact fills Customers with that contact's customer, so choosing the
            ' contact first still yields a matching pair. Clearing the contact leaves Customers
            ' unchanged.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not value Is Nothing Then
                    Customers = value.Customers
                End If
            End If
        End Set
    End Property


    <RuleRequiredField("OfferInHeader-DateCreated", DefaultContexts.Save)>
    Public Property DateCreated As DateTime 'Dátum
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    Public Property DateExecution As DateTime 'Teljesítés dátuma
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Public Property DatePayment As DateTime 'Fizetési határidő
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property

    ''' <summary>
    ''' DateCreated and DateDue are both required on save, while the other dates here are optional.
    ''' </summary>
    <RuleRequiredField("OfferInHeader-DateDue", DefaultContexts.Save)>
    Public Property DateDue As DateTime 'Lejárati dátum 
        Get
            Return _DateDue
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateDue", _DateDue, value)
        End Set
    End Property

    Public Property DateAcknowledgement As DateTime 'Visszaigazolt 
        Get
            Return _DateAcknowledgement
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateAcknowledgement", _DateAcknowledgement, value)
        End Set
    End Property
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' PaymentOption, ShipmentOption and QualityOption must each be set before the header can be
    ''' saved.
    ''' </summary>
    <RuleRequiredField("OfferInHeader-PaymentOption", DefaultContexts.Save)>
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    <RuleRequiredField("OfferInHeader-ShipmentOption", DefaultContexts.Save)>
    Public Property ShipmentOption As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(ByVal value As ShipmentOption)
            SetPropertyValue("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    <RuleRequiredField("OfferInHeader-QualityOption", DefaultContexts.Save)>
    Public Property QualityOption As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(ByVal value As QualityOption)
            SetPropertyValue("QualityOption", _QualityOption, value)
        End Set
    End Property

    <RuleRequiredField("OfferInHeader-CurrencyName", DefaultContexts.Save)>
    Public Property CurrencyName As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    ''' <summary>
    ''' Left out of cloned copies, as are IsStorno, ObjectCreated and UserCreated.
    ''' </summary>
    <NonCloneable()>
    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property
    ''' <summary>
    ''' Set to False for new headers. No code in this class sets it to True.
    ''' </summary>
    <NonCloneable()>
    Public Property IsStorno As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property
    ''' <summary>
    ''' Filled only by OnSaving on the first save, and always disabled in the view.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' The association name OfferInHeader must match the name on the OfferInRows side so XPO can
    ''' pair the two ends. The collection is hidden from list and lookup views.
    ''' </summary>
    <VisibleInListView(False), _
   VisibleInLookupListView(False), _
   Association("OfferInHeader", GetType(OfferInRows))> _
    Public ReadOnly Property OfferInRows() As XPCollection(Of OfferInRows)
        Get
            Return GetCollection(Of OfferInRows)("OfferInRows")
        End Get
    End Property

    ''' <summary>
    ''' Collection end of the association that OfferInheaderFileAttachment.OfferInHeader declares
    ''' under the same name.
    ''' </summary>
    <VisibleInListView(False), _
           Association("OfferInheader-OfferInheaderFileAttachment", GetType(OfferInheaderFileAttachment))>
    Public ReadOnly Property OfferInheaderFileAttachment As XPCollection(Of OfferInheaderFileAttachment)
        Get
            Return GetCollection(Of OfferInheaderFileAttachment)("OfferInheaderFileAttachment")
        End Get
    End Property


#End Region

#Region "XSL property"
    ''' <summary>
    ''' Unlimited-length text, hidden from list and lookup views like the other fields in this
    ''' region.
    ''' </summary>
    <Size(-1), VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property DocumentBody As String
        Get
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentBody", _DocumentBody, value)
        End Set
    End Property
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property ExcelProperty As String
        Get
            Return _ExcelProperty
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ExcelProperty", _ExcelProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Reference to a single stored file record, separate from the attachment collection.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property ExcelFile As FileData
        Get
            Return _ExcelFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("ExcelFile", _ExcelFile, value)
        End Set
    End Property

#End Region


#Region "ROW property"
    'tranziens property (NonPersistentAttribute) 
    <NonPersistent()> _
    <ImmediatePostData(), VisibleInListView(False)>
    Public Property row_RowType As eRowType 'Sor típusa
        Get
            Return _row_RowType
        End Get
        Set(ByVal value As eRowType)
            ' Because the editor is ImmediatePostData, a new row type (0, 1 or 2) immediately
            ' changes which row_ editors the class rules show.
            SetPropertyValue("row_RowType", _row_RowType, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_Products As Products 'Product
        Get
            Return _row_Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("row_Products", _row_Products, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_Installation As Installation
        Get
            Return _row_Installation
        End Get
        Set(ByVal value As Installation)
            SetPropertyValue("row_Installation", _row_Installation, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_ShortName As String 'Megnevezés
        Get
            Return _row_ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_ShortName", _row_ShortName, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_Description As String 'Leírás
        Get
            Return _row_Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_Description", _row_Description, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_QTT As Double 'mennyiség
        Get
            Return _row_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_QTT", _row_QTT, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_Units As Units 'Mennyiségi egység
        Get
            Return _row_Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("row_Units", _row_Units, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_VAT As VAT 'Áfa
        Get
            Return _row_VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("row_VAT", _row_VAT, value)
        End Set
    End Property
    ''' <summary>
    ''' Only one of the two prices is visible: row_FinalPriceHUF when the currency ShortName is HUF,
    ''' and row_FinalPriceDEV otherwise.
    ''' </summary>
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_FinalPriceHUF As Double 'Egységár HUF
        Get
            Return _row_FinalPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_FinalPriceHUF", _row_FinalPriceHUF, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_FinalPriceDEV As Double 'egységár EURO
        Get
            Return _row_FinalPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_FinalPriceDEV", _row_FinalPriceDEV, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_RowGroup1 As String 'Sor csoport1
        Get
            Return _row_RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_RowGroup1", _row_RowGroup1, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)>
    Public Property row_RowGroup2 As String 'Sor csoport2 
        Get
            Return _row_RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_RowGroup2", _row_RowGroup2, value)
        End Set
    End Property

#End Region

#Region "Business property"
    ''' <summary>
    ''' Reference end of the association named OfferInHeader-CRM_Opportunities.
    ''' </summary>
    <Association("OfferInHeader-CRM_Opportunities", GetType(CRM_Opportunities))>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
            ' For a new header that has not been saved yet, choosing an opportunity copies its
            ' CustomersFrom. After the first save, while loading or saving, or when the
            ' opportunity is cleared, CustomersFrom is left alone.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading And Not CRM_Opportunities Is Nothing And Session.IsNewObject(Me) Then CustomersFrom = CRM_Opportunities.CustomersFrom
        End Set
    End Property

#End Region

End Class
