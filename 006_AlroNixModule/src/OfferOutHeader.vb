' Stores an outgoing offer's header and lets users build its item rows from entry fields that sit
' on the header itself. Choosing a customer, contact or payment option fills in dependent defaults
' through property setters. Each of those setters is guarded so it runs only while the session is
' neither loading nor saving objects. The non-persistent row_ properties hold one row being
' entered; changing its product or quantity prices it from the customer's pricing list or from the
' product's list price. The first save adds a generated document number, creator stamps and a
' child business directory, and RecalculateOfferOut rebuilds the per-VAT summary rows from the
' stored item rows.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Filtering.Helpers
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp

''' <summary>
''' Appearance rules drive most of the UI state. When IsEditable is False the detail view is
''' disabled and the row entry fields, row action, clone, open, delete and finalize actions are
''' hidden or disabled. The lost-reason fields appear only for state value 2 and reason value 7. Row
''' entry fields are shown or hidden by the numeric row types 0, 1 and 2. Only the list-price field
''' of the header's currency is shown. Contact, Customers and CustomersFrom lock once they have a
''' value. Layout item Item3 stays hidden until CustomersFrom, Contact, Customers, CurrencyName,
''' OfferOutParameters and PaymentOption are all set.
''' </summary>
<DefaultClassOptions()>
<DefaultProperty("DocumentNumber")>
<NavigationItem("BusinessTransactions")>
<Appearance("Disable properties when IsEditable=False", TargetItems:="*", Criteria:="IsEditable = False", Enabled:=False, Context:="DetailView"),
    Appearance("Hide OfferLOSTReasons when eOfferOutState <> 2", AppearanceItemType.ViewItem, "OfferOutState <> 2", TargetItems:="OfferLOSTReason", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide OfferLOSTReasonDescription when OfferLOSTReason <> 7", AppearanceItemType.ViewItem, "OfferLOSTReason <> 7", TargetItems:="OfferLOSTReasonDescription", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide Installation when row_RowType = Product", AppearanceItemType.ViewItem, "row_RowType = 0", TargetItems:="row_VAT;row_Description;row_Installation;row_ShortName;row_Units", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide Product when row_RowType = Installation", AppearanceItemType.ViewItem, "row_RowType = 2", TargetItems:="row_VAT;row_Products;row_Units;row_Description;row_ShortName", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide some properties when RowType = Other", AppearanceItemType.ViewItem, "row_RowType = 1", TargetItems:="row_Installation;row_Products", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Disable row action when IsEditable=False", AppearanceItemType.LayoutItem, "!IsEditable", TargetItems:="@OfferOutHeader_AC", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Disable DocumentNumber, DocumentOutNumber", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber;DocumentOutNumber", Enabled:=False),
    Appearance("Hide CloneObject-OfferOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="CloneObject", Enabled:=False),
    Appearance("Disable OpeneObject-OfferOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="OpenObject", Enabled:=False),
    Appearance("Disable Delete-OfferOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="Delete", Enabled:=False),
    Appearance("Disable ShowAllContexts-OfferOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="ShowAllContexts", Enabled:=False),
    Appearance("Hide _row_ListPriceDEV-OfferOut if CurrencyName is HUF", AppearanceItemType.ViewItem, "CurrencyName.ShortName='HUF'", TargetItems:="row_ListPriceDEV", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide _row_ListPriceHUF-OfferOut if CurrencyName is not HUF", AppearanceItemType.ViewItem, "CurrencyName.ShortName<>'HUF'", TargetItems:="row_ListPriceHUF", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Hide tab page Item3 if header is incomplete-OfferOut", AppearanceItemType.LayoutItem, "IsNull(CustomersFrom)=True Or IsNull(Contact)=True Or IsNull(Customers)=True Or IsNull(CurrencyName)=True Or IsNull(OfferOutParameters)=True Or IsNull(PaymentOption)=True", TargetItems:="Item3", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide),
    Appearance("Disable OfferOutHeader-Contact", AppearanceItemType.ViewItem, "IsNull(Contact)=False", TargetItems:="Contact", Enabled:=False),
    Appearance("Disable OfferOutHeader-Customers", AppearanceItemType.ViewItem, "IsNull(Customers)=False", TargetItems:="Customers", Enabled:=False),
    Appearance("Disable OfferOutHeader-CustomersFrom", AppearanceItemType.ViewItem, "IsNull(CustomersFrom)=False", TargetItems:="CustomersFrom", Enabled:=False),
    Appearance("Disable aOffersOutFinal", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aOffersOutFinal", Enabled:=False),
    Appearance("Hide row_ info when IsEditable=False OffersIn", AppearanceItemType.ViewItem, "IsEditable=False", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide, TargetItems:="row_RowType, row_Products; row_Installation;row_ShortName; row_Description; row_QTT; row_Units;  row_VAT; row_ListPriceHUF; row_ListPriceDEV; row_DiscountPercent; row_RowGroup1; row_RowGroup2"),
    Appearance("Disable ObjectCreated OfferOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False),
    Appearance("Disable UserCreated OfferOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
Public Class OfferOutHeader
Inherits BaseObject

''' <summary>
''' Supplies the number generator used in OnSaving and the master directory under which the new
''' offer's business directory is created.
''' </summary>
Private _OfferOutParameters As OfferOutParameters
Private _OfferOutState As eOfferOutState
Private _OfferLOSTReason As eOfferOutLOSTReason
Private _OfferLOSTReasonDescription As String
Private _DocumentNumber As String
Private _DocumentOutNumber As String
Private _CustomersFrom As CustomersFrom
Private _Customers As Customers
Private _Contact As Contacts
Private _DateCreated As DateTime
Private _DateExecution As DateTime
Private _DatePayment As DateTime
Private _DateDue As DateTime
Private _Description As String
Private _PaymentOption As PaymentOption
Private _ShipmentOption As ShipmentOption
Private _QualityOption As QualityOption
Private _CurrencyName As CurrencyName
''' <summary>
''' Cached totals: the getters recompute them from OfferOutRows, and XPO fills them from the stored
''' columns while loading.
''' </summary>
Private _SumPriceHUF As Double = 0.0
Private _SumPriceDEV As Double = 0.0
Private _ObjectCreated As DateTime
Private _UserCreated As User
''' <summary>
''' New headers start editable; setting this to False turns on the read-only appearance rules above.
''' </summary>
Private _IsEditable As Boolean = True
Private _IsStorno As Boolean = False
Private _DocumentBody As String
Private _ExcelProperty As String
Private _ExcelFile As FileData
Private _PDF_Original As FileData
Private _WorkflowSystemSteps As WorkflowSystemSteps

Private _MasterBusinessDirectory As BusinessDirectory
Private _DocumentPath As String


''' <summary>
''' Entry buffer for one item row. These values are never stored with the header; they only live in
''' the view.
''' </summary>
Private _row_RowType As eRowType
Private _row_Products As Products
Private _row_Installation As Installation
Private _row_ShortName As String
Private _row_Description As String
Private _row_QTT As Double
Private _row_Units As Units
Private _row_VAT As VAT
Private _row_ListPriceHUF As Double
Private _row_ListPriceDEV As Double
Private _row_DiscountPercent As Double
Private _row_RowGroup1 As String
Private _row_RowGroup2 As String
Private _CRM_Opportunities As CRM_Opportunities
Private _OtherCostPercent As Double

Public Sub New(ByVal session As Session)
    MyBase.New(session)

End Sub

''' <summary>
''' Defaults every new offer to HUF and to the VAT and unit records flagged DefaultForBusinnes.
''' FindObject yields Nothing when no record matches, which leaves the property empty for the
''' required-field rules to catch. DateExecution is set here so that picking a PaymentOption later
''' has a base date for DatePayment.
''' </summary>
Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
    DateExecution = GeneralFunction.GetSQLTime(Me.Session)
    DateCreated = GeneralFunction.GetSQLTime(Me.Session)
    CurrencyName = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName = 'HUF'"))
    row_VAT = Me.Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
    row_Units = Me.Session.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes='True'"))
End Sub

''' <summary>
''' Numbering happens on every save where DocumentNumber is still empty. It needs
''' OfferOutParameters, which the required-field rule enforces in the Save context.
''' </summary>
Protected Overrides Sub OnSaving()
    MyBase.OnSaving()

    'csak új tételnél töltse fel
    If String.IsNullOrEmpty(DocumentNumber) Then
        DocumentNumber = CStr(OfferOutParameters.NumberGenerator.GetNewNumber(OfferOutParameters.NumberGenerator, "", ""))
    End If

    'létrehozás dátuma, létrehozó user
    If Me.Session.IsNewObject(Me) Then
        ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
        ' CurrentUser may belong to another session, so it is re-fetched by key into this session
        ' before being assigned; XPO rejects references to objects from a different session.
        UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(SecuritySystem.CurrentUser))

        'A DocumentNumber-nél generálódó feladathoz készül a BusinessDirectory-ben az új történet leírása (Master-child)
        If Not Me.OfferOutParameters Is Nothing Then
            ' The directory's ShortName is DocumentNumber. It is created after numbering above so
            ' the name is never empty; without a master directory on the parameters nothing is
            ' created.
            If Not Me.OfferOutParameters.MasterBusinessDirectory Is Nothing Then
                Dim _BusinessDirectory As New BusinessDirectory(Me.Session)
                _BusinessDirectory.ShortName = DocumentNumber
                _BusinessDirectory.BusinessDirectory_Parent = Me.OfferOutParameters.MasterBusinessDirectory
                _BusinessDirectory.IsDashBoard = False
                _BusinessDirectory.Save()
            End If
        End If

    End If

End Sub

''' <summary>
''' Computes the HUF net unit price for row_Products from Customers.Pricing, with this precedence: a
''' fixed price for the product, then a volume-staged price whose range contains row_QTT, then a
''' discount on the product's group or one of its ancestors, then the list price. Matching uses
''' reference identity (Is), so the product and groups must come from the same session. Unlike the
''' DEV variant, a group match also copies the discount into row_DiscountPercent.
''' </summary>
Public Function CalculatePriceNettoHUF() As Double
    Dim i As Integer = 0
    ' The first fixed-price entry for the product wins, whatever the quantity.
    For Each _PricingFix As PricingFix In Me.Customers.Pricing.PricingFix
        If _PricingFix.Products Is row_Products Then
            Return _PricingFix.PriceNetto
        End If
    Next

    ' i counts only staged entries for this product whose range misses row_QTT, and the list price
    ' is returned once i reaches the total staged count. Example: three staged entries, all for
    ' this product, with ranges 1–10, 11–20 and 21–40, and row_QTT = 50. Here i reaches 3 and
    ' ListPriceOutHUF is returned. If other products' entries are in the list, i stays below the
    ' count and the search falls through to group pricing.
    For Each _PricingFixStaged As PricingFixStaged In Me.Customers.Pricing.PricingFixStaged
        If _PricingFixStaged.Products Is row_Products Then
            ' Both bounds are inclusive: row_QTT = 10 matches the ranges 1–10 and 10–20 alike, and
            ' the first one in the collection wins.
            If row_QTT >= _PricingFixStaged.VolumeFrom And row_QTT <= _PricingFixStaged.VolumeTo Then
                Return _PricingFixStaged.PriceNetto
            Else
                i = i + 1
                If i >= Me.Customers.Pricing.PricingFixStaged.Count Then
                    Return row_Products.ListPriceOutHUF
                End If
            End If
        End If
    Next

    ' Example for a direct group match: list price 10000 and DiscountPercent 15 give 10000 - 0.15
    ' * 10000 = 8500.
    For Each _PricingProductsGroups As PricingProductsGroups In Me.Customers.Pricing.PricingProductsGroups
        If _PricingProductsGroups.ProductsGroups Is row_Products.ProductGroups Then
            row_DiscountPercent = _PricingProductsGroups.DiscountPercent
            Return row_Products.ListPriceOutHUF - (_PricingProductsGroups.DiscountPercent / 100 * row_Products.ListPriceOutHUF)
        Else
            ' The recursive helper returns the unchanged list price when no ancestor matches. A
            ' result equal to the list price therefore counts as no match and the loop moves on,
            ' so an ancestor rule with 0% discount is skipped in the same way.
            Dim _GroupPriceHUF As Double = RecurziveProductsGroupsHUF(row_Products, _PricingProductsGroups, row_Products.ProductGroups)
            If _GroupPriceHUF <> row_Products.ListPriceOutHUF Then
                row_DiscountPercent = _PricingProductsGroups.DiscountPercent
                Return _GroupPriceHUF
            End If
        End If
    Next
    ' When group rules exist but none applied, the plain list price is returned.
    If Me.Customers.Pricing.PricingProductsGroups.Count > 0 Then
        Return row_Products.ListPriceOutHUF
    End If
End Function

''' <summary>
''' Same precedence as CalculatePriceNettoHUF, but works with ListPriceOutDEV and leaves
''' row_DiscountPercent untouched.
''' </summary>
Public Function CalculatePriceNettoDEV() As Double

    Dim i As Integer = 0

    For Each _PricingFix As PricingFix In Me.Customers.Pricing.PricingFix
        If _PricingFix.Products Is row_Products Then
            Return _PricingFix.PriceNetto
        End If
    Next

    For Each _PricingFixStaged As PricingFixStaged In Me.Customers.Pricing.PricingFixStaged
        If _PricingFixStaged.Products Is row_Products Then
            If row_QTT >= _PricingFixStaged.VolumeFrom And row_QTT <= _PricingFixStaged.VolumeTo Then
                Return _PricingFixStaged.PriceNetto
            Else
                i = i + 1
                If i >= Me.Customers.Pricing.PricingFixStaged.Count Then
                    Return row_Products.ListPriceOutDEV
                End If
            End If
        End If
    Next

    For Each _PricingProductsGroups As PricingProductsGroups In Me.Customers.Pricing.PricingProductsGroups
        If _PricingProductsGroups.ProductsGroups Is row_Products.ProductGroups Then
            Return row_Products.ListPriceOutDEV - (_PricingProductsGroups.DiscountPercent / 100 * row_Products.ListPriceOutDEV)
        Else
            Dim _GroupPriceDEV As Double = RecurziveProductsGroupsDEV(row_Products, _PricingProductsGroups, row_Products.ProductGroups)
            If _GroupPriceDEV <> row_Products.ListPriceOutDEV Then
                Return _GroupPriceDEV
            End If
        End If
    Next
    If Me.Customers.Pricing.PricingProductsGroups.Count > 0 Then
        Return row_Products.ListPriceOutDEV
    End If
End Function

''' <summary>
''' Walks up the Parent chain from _p_ProductsGroups looking for the group priced by
''' _p_PricingProductsGroups; the starting group itself is not compared, because the caller checks
''' it first. Example: the product is in C, C's parent is B, and B's parent is A, with a rule on A.
''' C.Parent = B does not match, so the call recurses with B, where B.Parent = A matches and the
''' discounted price is returned. Reaching a root gives the list price.
''' </summary>
Public Function RecurziveProductsGroupsHUF(_p_Products As Products, _p_PricingProductsGroups As PricingProductsGroups, _p_ProductsGroups As ProductsGroups) As Double
    If Not _p_ProductsGroups.Parent Is Nothing Then
        If _p_ProductsGroups.Parent Is _p_PricingProductsGroups.ProductsGroups Then
            Return _p_Products.ListPriceOutHUF - (_p_PricingProductsGroups.DiscountPercent / 100 * _p_Products.ListPriceOutHUF)
        Else
            Return RecurziveProductsGroupsHUF(_p_Products, _p_PricingProductsGroups, _p_ProductsGroups.Parent)
        End If
    End If
    Return _p_Products.ListPriceOutHUF
End Function

''' <summary>
''' DEV twin of RecurziveProductsGroupsHUF, with identical walk and fallback, using ListPriceOutDEV.
''' </summary>
Public Function RecurziveProductsGroupsDEV(_p_Products As Products, _p_PricingProductsGroups As PricingProductsGroups, _p_ProductsGroups As ProductsGroups) As Double
    If Not _p_ProductsGroups.Parent Is Nothing Then
        If _p_ProductsGroups.Parent Is _p_PricingProductsGroups.ProductsGroups Then
            Return _p_Products.ListPriceOutDEV - (_p_PricingProductsGroups.DiscountPercent / 100 * _p_Products.ListPriceOutDEV)
        Else
            Return RecurziveProductsGroupsDEV(_p_Products, _p_PricingProductsGroups, _p_ProductsGroups.Parent)
        End If
    End If
    Return _p_Products.ListPriceOutDEV
End Function


''' <summary>
''' Only parameter sets with the same CustomersFrom as this header are offered. ImmediatePostData
''' makes the choice visible at once to rules that depend on it, such as the Item3 visibility and
''' WorkflowSystemSteps filtering.
''' </summary>
<DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.OfferOutParameters", DefaultContexts.Save)>
Public Property OfferOutParameters As OfferOutParameters
    Get
        Return _OfferOutParameters
    End Get
    Set(value As OfferOutParameters)
        SetPropertyValue("OfferOutParameters", _OfferOutParameters, value)
    End Set
End Property

<ImmediatePostData()>
Public Property OfferOutState As eOfferOutState
    Get
        Return _OfferOutState
    End Get
    Set(value As eOfferOutState)
        SetPropertyValue("OfferOutState", _OfferOutState, value)
        ' Moving to won, in-progress or thinking-of clears any lost reason; other states keep it.
        ' The guard stops this from firing while XPO loads or saves, which would otherwise wipe
        ' stored reasons.
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            Select Case OfferOutState
                Case eOfferOutState.eClosedWON
                    OfferLOSTReason = eOfferOutLOSTReason.eNotSet
                Case eOfferOutState.eInProgress
                    OfferLOSTReason = eOfferOutLOSTReason.eNotSet
                Case eOfferOutState.eInThinkingOf
                    OfferLOSTReason = eOfferOutLOSTReason.eNotSet
            End Select
        End If
    End Set
End Property

<ImmediatePostData()>
<RuleValueComparison("OfferOutHeader.OfferLostReason", DefaultContexts.Save, ValueComparisonType.NotEquals, eOfferOutLOSTReason.eNotSet, TargetCriteria:="OfferOutState = 2")>
Public Property OfferLOSTReason As eOfferOutLOSTReason
    Get
        Return _OfferLOSTReason
    End Get
    Set(value As eOfferOutLOSTReason)
        SetPropertyValue("OfferLOSTReason", _OfferLOSTReason, value)
        ' Every listed reason clears the free-text description, so switching reasons discards it;
        ' a reason not listed here keeps what was typed. The description is required on save only
        ' for reason value 7.
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            Select Case OfferLOSTReason
                Case eOfferOutLOSTReason.eNotSet
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eTooExpensive
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eTooLate
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eChooseConcurrency
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eQualityProblem
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eNoAnswer
                    OfferLOSTReasonDescription = ""
                Case eOfferOutLOSTReason.eWINOther
                    OfferLOSTReasonDescription = ""
            End Select
        End If
    End Set
End Property

<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.OfferLostReasonDescription", DefaultContexts.Save, TargetCriteria:="OfferLOSTReason = 7")>
<Size(-1)>
Public Property OfferLOSTReasonDescription As String
    Get
        Return _OfferLOSTReasonDescription
    End Get
    Set(value As String)
        SetPropertyValue("OfferLOSTReasonDescription", _OfferLOSTReasonDescription, value)
    End Set
End Property

Public Property DocumentNumber As String
    Get
        Return _DocumentNumber
    End Get
    Set(value As String)
        ' Normally filled by OnSaving; the appearance rules keep it read-only in the UI.
        SetPropertyValue("DocumentNumber", _DocumentNumber, value)
    End Set
End Property

Public Property DocumentOutNumber As String
    Get
        Return _DocumentOutNumber
    End Get
    Set(value As String)
        SetPropertyValue("DocumentOutNumber", _DocumentOutNumber, value)
    End Set
End Property

<RuleRequiredField("OfferOutHeader.CustomersFrom", DefaultContexts.Save)>
Public Property CustomersFrom As CustomersFrom
    Get
        Return _CustomersFrom
    End Get
    Set(value As CustomersFrom)
        SetPropertyValue("CustomersFrom", _CustomersFrom, value)
    End Set
End Property

Public Property Customers As Customers
    Get
        Return _Customers
    End Get
    Set(value As Customers)
        ' Copies the customer's payment, shipment and quality defaults only into header fields
        ' that are still empty, so values the user already chose survive a customer change.
        ' Assigning PaymentOption here also runs its setter, which recomputes DatePayment.
        SetPropertyValue("Customers", _Customers, value)
        If Not Me.Session.IsObjectsSaving And Not Me.Session.IsObjectsLoading Then
            If Not value Is Nothing Then
                If Not value.PaymentOption Is Nothing And Me.PaymentOption Is Nothing Then
                    Me.PaymentOption = value.PaymentOption
                End If


                If Not value.ShipmentOption Is Nothing And Me.ShipmentOption Is Nothing Then
                    Me.ShipmentOption = value.ShipmentOption
                End If
                If Not value.QualityOption Is Nothing And Me.QualityOption Is Nothing Then
                    Me.QualityOption = value.QualityOption
                End If

            End If
        End If

    End Set
End Property

<ImmediatePostData>
<DataSourceProperty("Customers.Contacts", DataSourcePropertyIsNullMode.SelectAll)>
<RuleRequiredField("OfferOutHeader.Contact", DefaultContexts.Save)>
Public Property Contact As Contacts
    Get
        Return _Contact
    End Get
    Set(value As Contacts)
        SetPropertyValue("Contact", _Contact, value)
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            If Not value Is Nothing Then
                ' Picking a contact sets Customers to the contact's customer, which cascades into
                ' the Customers setter and its defaults.
                Me.Customers = Contact.Customers
            End If
        End If
    End Set
End Property

Public Property DateCreated As DateTime
    Get
        Return _DateCreated
    End Get
    Set(value As DateTime)
        SetPropertyValue("DateCreated", _DateCreated, value)
    End Set
End Property

Public Property DateExecution As DateTime
    Get
        Return _DateExecution
    End Get
    Set(value As DateTime)
        SetPropertyValue("DateExecution", _DateExecution, value)
    End Set
End Property

Public Property DatePayment As DateTime
    Get
        Return _DatePayment
    End Get
    Set(value As DateTime)
        SetPropertyValue("DatePayment", _DatePayment, value)
    End Set
End Property


<RuleRequiredField("OfferOutHeader-DateDue", DefaultContexts.Save)>
Public Property DateDue As DateTime
    Get
        Return _DateDue
    End Get
    Set(value As DateTime)
        SetPropertyValue("DateDue", _DateDue, value)
    End Set
End Property

<Size(-1)>
Public Property Description As String
    Get
        Return _Description
    End Get
    Set(value As String)
        SetPropertyValue("Description", _Description, value)
    End Set
End Property

<RuleRequiredField("OfferOutHeader.PaymentOption", DefaultContexts.Save)>
Public Property PaymentOption As PaymentOption
    Get
        Return _PaymentOption
    End Get
    Set(value As PaymentOption)
        SetPropertyValue("PaymentOption", _PaymentOption, value)
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving And Not Me.PaymentOption Is Nothing Then
            ' DatePayment is DateExecution plus the option's PayDay: an execution on day 1 with
            ' PayDay 8 gives day 9. Later changes to DateExecution do not update it, because only
            ' this setter does the calculation.
            Me.DatePayment = Me.DateExecution.AddDays(Me.PaymentOption.PayDay)
        End If
    End Set
End Property

Public Property ShipmentOption As ShipmentOption
    Get
        Return _ShipmentOption
    End Get
    Set(value As ShipmentOption)
        SetPropertyValue("ShipmentOption", _ShipmentOption, value)
    End Set
End Property

Public Property QualityOption As QualityOption
    Get
        Return _QualityOption
    End Get
    Set(value As QualityOption)
        SetPropertyValue("QualityOption", _QualityOption, value)
    End Set
End Property

<RuleRequiredField("OfferOutHeader.CurrencyName", DefaultContexts.Save)>
Public Property CurrencyName As CurrencyName
    Get
        Return _CurrencyName
    End Get
    Set(value As CurrencyName)
        SetPropertyValue("CurrencyName", _CurrencyName, value)
    End Set
End Property


Public Property IsEditable As Boolean
    Get
        Return _IsEditable
    End Get
    Set(value As Boolean)
        SetPropertyValue("IsEditable", _IsEditable, value)
    End Set
End Property
Public Property IsStorno As Boolean
    Get
        Return _IsStorno
    End Get
    Set(value As Boolean)
        SetPropertyValue("IsStorno", _IsStorno, value)
    End Set
End Property

<Size(-1)>
Public Property DocumentBody As String
    Get
        Return _DocumentBody
    End Get
    Set(value As String)
        SetPropertyValue("DocumentBody", _DocumentBody, value)
    End Set
End Property

<Size(-1)> Public Property ExcelProperty As String
    Get
        Return _ExcelProperty
    End Get
    Set(value As String)
        SetPropertyValue("ExcelProperty", _ExcelProperty, value)
    End Set
End Property
Public Property ExcelFile As FileData
    Get
        Return _ExcelFile
    End Get
    Set(value As FileData)
        SetPropertyValue("ExcelFile", _ExcelFile, value)
    End Set
End Property

Public Property PDF_Original As FileData
    Get
        Return _PDF_Original
    End Get
    Set(value As FileData)
        SetPropertyValue("PDF_Original", _PDF_Original, value)
    End Set
End Property

''' <summary>
''' Only steps belonging to the workflow system of the chosen OfferOutParameters are offered.
''' </summary>
<DataSourceCriteria("WorkflowSystem='@This.OfferOutParameters.WorkflowSystem'")>
Public Property WorkflowSystemSteps As WorkflowSystemSteps
    Get
        Return _WorkflowSystemSteps
    End Get
    Set(value As WorkflowSystemSteps)
        SetPropertyValue("WorkflowSystemSteps", _WorkflowSystemSteps, value)
    End Set
End Property

''' <summary>
''' Persisted under the SumPriceHUF column although read-only. Outside loading and saving the getter
''' re-sums OfferOutRows and updates the field, which XPO then writes on save.
''' </summary>
<Persistent("SumPriceHUF")>
Public ReadOnly Property SumPriceHUF As Double
    Get
        ' During loading or saving the cached field is returned instead, so loading does not query
        ' the rows collection.
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            _SumPriceHUF = 0
            For Each row_OfferOutRows As OfferOutRows In Me.OfferOutRows
                _SumPriceHUF += row_OfferOutRows.SumPriceHUF
            Next
            'ebben a sorban már VAT nélküli érték van
            Return _SumPriceHUF
        Else
            Return _SumPriceHUF
        End If
    End Get
End Property

<Persistent("SumPriceDEV")>
Public ReadOnly Property SumPriceDEV As Double
    Get
        ' DEV counterpart of SumPriceHUF, recomputed from the rows' SumPriceDEV under the same
        ' guard.
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            _SumPriceDEV = 0
            For Each row_OfferOutRows As OfferOutRows In Me.OfferOutRows
                _SumPriceDEV += row_OfferOutRows.SumPriceDEV
            Next
            Return _SumPriceDEV
        Else
            Return _SumPriceDEV
        End If
    End Get
End Property

''' <summary>
''' Creation stamps are excluded from cloning, so a cloned offer gets fresh values in OnSaving.
''' </summary>
<NonCloneable()>
Public Property ObjectCreated As DateTime
    Get
        Return _ObjectCreated
    End Get
    Set(value As DateTime)
        SetPropertyValue("ObjectCreated", _ObjectCreated, value)
    End Set
End Property

<NonCloneable()>
Public Property UserCreated As User
    Get
        Return _UserCreated
    End Get
    Set(value As User)
        SetPropertyValue("UserCreated", _UserCreated, value)
    End Set
End Property

<VisibleInListView(False)>
<Association("OfferOutHeader", GetType(OfferOutRows))>
Public ReadOnly Property OfferOutRows As XPCollection(Of OfferOutRows)
    Get
        Return GetCollection(Of OfferOutRows)("OfferOutRows")
    End Get
End Property

<VisibleInListView(False)>
<Association("OfferOutCostRows", GetType(OfferOutCostRows))>
Public ReadOnly Property OfferOutCostRows As XPCollection
    Get
        Return GetCollection("OfferOutCostRows")
    End Get
End Property

<VisibleInListView(False)>
<Association("OfferOutHeader-OfferOutVATRows", GetType(OfferOutVATRows))>
Public ReadOnly Property OfferOutVATRows As XPCollection
    Get
        Return GetCollection("OfferOutVATRows")
    End Get
End Property

''' <summary>
''' Builds a fresh in-memory list of incoming offers linked through OfferOutHeaderInHeader records.
''' The "1=2" criterion matches nothing, so the list starts empty and holds exactly the linked
''' headers added below.
''' </summary>
Public ReadOnly Property OfferInHeader As XPCollection(Of OfferInHeader)
    Get
        Dim _OfferInHeader As New XPCollection(Of OfferInHeader)(Me.Session, CriteriaOperator.Parse("1=2"))

        Dim _OfferOutHeaderInHeader As New XPCollection(Of OfferOutHeaderInHeader)(Me.Session, CriteriaOperator.Parse("OfferOutHeader=?", Me))

        For Each _ReferencedOfferOutHeaderInHeader As OfferOutHeaderInHeader In _OfferOutHeaderInHeader
            _OfferInHeader.Add(_ReferencedOfferOutHeaderInHeader.OfferInHeader)
        Next

        Return _OfferInHeader

    End Get
End Property


'###################################
<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
Public Property row_RowType As eRowType
    Get
        Return _row_RowType
    End Get
    Set(value As eRowType)
        SetPropertyValue("row_RowType", _row_RowType, value)
        'SetDefaultForBuissness VAT és Units
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            ' An "other" row gets the unit whose ShortName is 'DB' and the first VAT flagged
            ' DefaultForBusinnes. If no VAT carries that flag, the previous row_VAT stays.
            If Me.row_RowType = eRowType.IsOther Then
                Me.row_Units = Me.Session.FindObject(Of Units)(CriteriaOperator.Parse("ShortName='DB'"))

                Dim _DefaultForBusinnessVAT As VAT = Nothing
                Dim _VATS As New XPCollection(Of VAT)(Me.Session)
                For Each _VAT As VAT In _VATS
                    If _VAT.DefaultForBusinnes Then
                        _DefaultForBusinnessVAT = _VAT
                        Exit For
                    End If
                Next
                If Not _DefaultForBusinnessVAT Is Nothing Then
                    Me.row_VAT = _DefaultForBusinnessVAT
                End If

            End If
        End If

    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.row_Products", "aTotable_OfferOut", TargetCriteria:="row_RowType = 0")>
Public Property row_Products As Products
    Get
        Return _row_Products
    End Get
    Set(value As Products)
        SetPropertyValue("row_Products", _row_Products, value)

        ' This setter dereferences Customers, OfferOutParameters and CurrencyName, so all three
        ' must be set before a product is chosen.
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            If Not value Is Nothing Then
                'Actív árlistából feltölti az árat, ha van, ha FromProducts
                If Not Me.Customers.Pricing Is Nothing And Me.OfferOutParameters.OfferOutMainType = eOfferOutMainType.eFromProducts And Me.row_QTT > 0 Then
                    If Me.CurrencyName.ShortName = "HUF" Then
                        row_ListPriceHUF = CalculatePriceNettoHUF()
                    Else
                        row_ListPriceDEV = CalculatePriceNettoDEV()
                    End If
                End If

                'Ha nincs actív árlista, a standard ár alapján
                If Me.Customers.Pricing Is Nothing Then
                    If Me.CurrencyName.ShortName = "HUF" Then
                        row_ListPriceHUF = row_Products.ListPriceOutHUF
                    End If

                    If Me.CurrencyName.ShortName <> "HUF" Then
                        row_ListPriceDEV = row_Products.ListPriceOutDEV
                    End If

                End If

            End If
        End If

    End Set
End Property


<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.row_Installation", "aTotable_OfferOut", TargetCriteria:="row_RowType = 2")>
Public Property row_Installation As Installation
    Get
        Return _row_Installation
    End Get
    Set(value As Installation)
        SetPropertyValue("row_Installation", _row_Installation, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.row_ShortName", "aTotable_OfferOut", TargetCriteria:="row_RowType = 1")>
Public Property row_ShortName As String
    Get
        Return _row_ShortName
    End Get
    Set(value As String)
        SetPropertyValue("row_ShortName", _row_ShortName, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.row_Description", "aTotable_OfferOut", TargetCriteria:="row_RowType = 1")>
Public Property row_Description As String
    Get
        Return _row_Description
    End Get
    Set(value As String)
        SetPropertyValue("row_Description", _row_Description, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRange("OfferOutHeader._row_QTT", "aTotable_OfferOut", 0.001, Double.MaxValue)>
Public Property row_QTT As Double
    Get
        Return _row_QTT
    End Get
    Set(value As Double)
        SetPropertyValue("row_QTT", _row_QTT, value)
        'SetDefaultForBuissness VAT és Units
        If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
            ' With a pricing list the price is recomputed on every quantity change, so crossing a
            ' staged boundary changes it. For example, moving from 5 to 50 can select a different
            ' staged range.
            If value > 0 Then
                'Actív árlistából feltölti az árat, ha van, ha FromProducts
                If Not Me.Customers.Pricing Is Nothing And Me.OfferOutParameters.OfferOutMainType = eOfferOutMainType.eFromProducts And Not row_Products Is Nothing Then
                    If Me.CurrencyName.ShortName = "HUF" Then
                        row_ListPriceHUF = CalculatePriceNettoHUF()
                    Else
                        row_ListPriceDEV = CalculatePriceNettoDEV()
                    End If
                End If

                'Ha nincs actív árlista, a standard ár alapján
                If Me.Customers.Pricing Is Nothing Then
                    'Update csak akkor, ha mégnincs feltöltve ár
                    If Me.row_ListPriceHUF = 0 And Me.CurrencyName.ShortName = "HUF" And Not row_Products Is Nothing Then
                        row_ListPriceHUF = row_Products.ListPriceOutHUF
                    End If
                    If Me.row_ListPriceDEV = 0 And Me.CurrencyName.ShortName <> "HUF" And Not row_Products Is Nothing Then
                        row_ListPriceDEV = row_Products.ListPriceOutDEV
                    End If

                End If


            End If
        End If
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<ImmediatePostData()>
<RuleRequiredField("OfferOutHeader.row_Units", "aTotable_OfferOut", TargetCriteria:="row_RowType = 1")>
Public Property row_Units As Units
    Get
        Return _row_Units
    End Get
    Set(value As Units)
        SetPropertyValue("row_Units", _row_Units, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<RuleRequiredField("OfferOutHeader-row_VAT", "aToTable_OfferOut")>
Public Property row_VAT As VAT
    Get
        Return _row_VAT
    End Get
    Set(value As VAT)
        SetPropertyValue("row_VAT", _row_VAT, value)
    End Set
End Property


<NonPersistent()>
<VisibleInListView(False)>
<RuleRange("OfferOutHeader-row_ListPriceHUF", "aToTable_OfferOut", 0.0001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName='HUF'")>
Public Property row_ListPriceHUF As Double
    Get
        Return _row_ListPriceHUF
    End Get
    Set(value As Double)
        SetPropertyValue("row_ListPriceHUF", _row_ListPriceHUF, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<RuleRange("OfferOutHeader-row_ListPriceDEV", "aToTable_OfferOut", 0.0001, Double.MaxValue, TargetCriteria:="CurrencyName.ShortName!='HUF'")>
Public Property row_ListPriceDEV As Double
    Get
        Return _row_ListPriceDEV
    End Get
    Set(value As Double)
        SetPropertyValue("row_ListPriceDEV", _row_ListPriceDEV, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
<RuleRange("OfferOutHeader-row_DiscountPercent", "aToTable_OfferOut", 0, 99)>
Public Property row_DiscountPercent As Double
    Get
        Return _row_DiscountPercent
    End Get
    Set(value As Double)
        SetPropertyValue("row_DiscountPercent", _row_DiscountPercent, value)
    End Set
End Property


<NonPersistent()>
<VisibleInListView(False)>
Public Property row_RowGroup1 As String
    Get
        Return _row_RowGroup1
    End Get
    Set(value As String)
        SetPropertyValue("RowGroup1", _row_RowGroup1, value)
    End Set
End Property

<NonPersistent()>
<VisibleInListView(False)>
Public Property row_RowGroup2 As String
    Get
        Return _row_RowGroup2
    End Get
    Set(value As String)
        SetPropertyValue("RowGroup2", _row_RowGroup2, value)
    End Set
End Property
'###################################

<Association("OfferOutHeader-CRM_Opportunities", GetType(CRM_Opportunities))>
Public Property CRM_Opportunities As CRM_Opportunities
    Get
        Return _CRM_Opportunities
    End Get
    Set(value As CRM_Opportunities)
        SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
    End Set
End Property

Public Property OtherCostPercent As Double
    Get
        Return _OtherCostPercent
    End Get
    Set(value As Double)
        SetPropertyValue("OtherCostPercent", _OtherCostPercent, value)
    End Set
End Property

''' <summary>
''' Root of the directory tree listed by OfferOutHeader_BusinessDirectory.
''' </summary>
Public Property MasterBusinessDirectory As BusinessDirectory
    Get
        Return _MasterBusinessDirectory
    End Get
    Set(value As BusinessDirectory)
        SetPropertyValue("MasterBusinessDirectory", _MasterBusinessDirectory, value)
    End Set
End Property


<Size(900)>
Public Property DocumentPath As String
    Get
        Return _DocumentPath
    End Get
    Set(value As String)
        SetPropertyValue("DocumentPath", _DocumentPath, value)
    End Set
End Property

''' <summary>
''' Returns the master directory and all its descendants flattened depth-first, each parent before
''' its children. Example: Master has X (whose child is Y) and Z, giving Master, X, Y, Z. The result
''' is empty when no master is set.
''' </summary>
<VisibleInListView(False)>
<VisibleInLookupListView(False)>
Public ReadOnly Property OfferOutHeader_BusinessDirectory As XPCollection(Of BusinessDirectory)
    Get
        Dim _BusinessDirectoryList As New XPCollection(Of BusinessDirectory)(Me.Session, CriteriaOperator.Parse("1=2"))
        If Not MasterBusinessDirectory Is Nothing Then
            If MasterBusinessDirectory.Children.Count > 0 Then
                _BusinessDirectoryList.Add(MasterBusinessDirectory)
                RecursiveBusinessDirectory(_BusinessDirectoryList, MasterBusinessDirectory.NestedBusinessDirectory)
            Else
                _BusinessDirectoryList.Add(MasterBusinessDirectory)
            End If
        End If
        Return _BusinessDirectoryList
    End Get
End Property

''' <summary>
''' Adds each nested directory in order and recurses into those whose Children collection is
''' non-empty, appending to the same list passed in.
''' </summary>
Private Sub RecursiveBusinessDirectory(_BusinessDirectoryList As XPCollection(Of BusinessDirectory), _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
    For Each row_BusinessDirectory As BusinessDirectory In _NestedBusinessDirectory
        If row_BusinessDirectory.Children.Count > 0 Then
            _BusinessDirectoryList.Add(row_BusinessDirectory)
            RecursiveBusinessDirectory(_BusinessDirectoryList, row_BusinessDirectory.NestedBusinessDirectory)
        Else
            _BusinessDirectoryList.Add(row_BusinessDirectory)
        End If
    Next
End Sub

''' <summary>
''' Rebuilds the per-VAT summary of _OfferOutHeader: existing VAT rows are deleted through this
''' object's session, then one new row per distinct row VAT is created in _ocur and the header is
''' saved.
''' </summary>
Public Sub RecalculateOfferOut(_OfferOutHeader As OfferOutHeader, _ocur As XPObjectSpace)

    'CreateVATRows

    Dim _row_OfferOutVATRows As OfferOutVATRows
    Dim i As Long = 1
    Dim _GroupRowNumber As Long = 1

    Dim _IsManagementHurdleRateExceeded As Boolean = False
    'az összes ÁFA sort letörli
    Me.Session.Delete(_OfferOutHeader.OfferOutVATRows)

    'a fej id-je alapján az összes ÁFA-s tétel lekérdezése csoportosítva
    'A számlázás tételeit így teljesen ki is töltik bele
    Dim ReturnInvoice = From OfferRow In New XPQuery(Of OfferOutRows)(_ocur.Session) Where OfferRow.OfferOutHeader.Oid = _OfferOutHeader.Oid _
                        Group OfferRow By VAT = OfferRow.VAT Into GroupOfferRow = Group _
                        Select VAT, AmountNettoHUF = GroupOfferRow.Sum(Function(inv As OfferOutRows) inv.FinalPriceHUF * inv.QTT), AmountNettoDEV = GroupOfferRow.Sum(Function(inv As OfferOutRows) inv.FinalPriceDEV * inv.QTT), S2 = GroupOfferRow.Sum(Function(inv As OfferOutRows) inv.FinalPriceDEV), M1 = GroupOfferRow.Max(Function(inv As OfferOutRows) inv.DiscountPriceHUF * inv.QTT)
    ' Each group sums FinalPrice × QTT over the rows sharing a VAT; rows without a VAT form one
    ' group whose VAT amounts stay 0, so brutto equals netto.
    For Each ReturnInvoices In ReturnInvoice

        _row_OfferOutVATRows = _ocur.CreateObject(Of OfferOutVATRows)()
        _row_OfferOutVATRows.OfferOutHeader = _OfferOutHeader

        'A VAT ról megvan a kulcs értéke (persistent) a %-ok osztva 100-al, ezért szorzódik
        _row_OfferOutVATRows.VAT = ReturnInvoices.VAT
        ' HUF is rounded to whole units, half away from zero, and VAT is computed on the rounded
        ' net. Example: net 12345.5 becomes 12346; with KeyValue 0.27, VAT is 3333.42, rounded to
        ' 3333, and brutto is 15679.
        _row_OfferOutVATRows.AmountNettoHUF = Math.Round(ReturnInvoices.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
        _row_OfferOutVATRows.AmountVATHUF = 0
        If Not ReturnInvoices.VAT Is Nothing Then
            _row_OfferOutVATRows.AmountVATHUF = Math.Round(ReturnInvoices.VAT.KeyValue * _row_OfferOutVATRows.AmountNettoHUF, 0, MidpointRounding.AwayFromZero)
        End If
        _row_OfferOutVATRows.AmountBruttoHUF = _row_OfferOutVATRows.AmountNettoHUF + _row_OfferOutVATRows.AmountVATHUF
        ' DEV amounts are rounded to 2 decimals. Example: net 40.123 becomes 40.12; with KeyValue
        ' 0.27, VAT is 10.8324, rounded to 10.83, and brutto is 50.95.
        _row_OfferOutVATRows.AmountNettoDEV = Math.Round(ReturnInvoices.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
        _row_OfferOutVATRows.AmountVATDEV = 0
        If Not ReturnInvoices.VAT Is Nothing Then
            _row_OfferOutVATRows.AmountVATDEV = Math.Round(ReturnInvoices.VAT.KeyValue * _row_OfferOutVATRows.AmountNettoDEV, 2, MidpointRounding.AwayFromZero)
        End If
        _row_OfferOutVATRows.AmountBruttoDEV = _row_OfferOutVATRows.AmountNettoDEV + _row_OfferOutVATRows.AmountVATDEV
        _row_OfferOutVATRows.Save()

        ' Adding the row to the association collection ties it to this header in memory before the
        ' header is saved.
        _OfferOutHeader.OfferOutVATRows.Add(_row_OfferOutVATRows)
    Next

    _OfferOutHeader.Save()

End Sub

End Class
