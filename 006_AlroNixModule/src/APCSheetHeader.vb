' Defines a persistent XPO business object, shown through XAF views, that holds one sheet header:
' customer and contact references, farm machinery and land figures, payment terms, several
' approval states, and child row collections. When a new instance is built it gets a registered
' status, is marked active and is seeded with nineteen numbered financial rows. On save it fills
' in a document number once and stamps the creation time and user on the first save. Class-level
' appearance and validation attributes drive the UI from current field values, so status and
' accept-type edits post back at once to re-evaluate them. The land and year setters derive
' dependent fields except while the session is loading or saving.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' The eleven Appearance rules with criterion 1=1 match every object, so those items are read-only
''' in views; of them only DocumentNumber, ObjectCreated, UserCreated, APCStatus and EconomyArea get
''' values from code in this class. DateSigned locks when APCStatus is 2, 3 or 4. Description_Reject
''' shows only at APCStatus 5. ManagementAcceptPerson shows only when ManagementAcceptType is 1. At
''' APCStatus 4 the wildcard target disables every item. NavigationItem(False) and
''' CreatableItem(False) keep the class out of navigation and the New menu.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("APCSheetHeader - Disable DocumentNumber all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)>
<Appearance("APCSheetHeader - Disable TerritorialArea all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="TerritorialArea", Enabled:=False)>
<Appearance("APCSheetHeader - Disable ManagementDeferredPaymentDay all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ManagementDeferredPaymentDay", Enabled:=False)>
<Appearance("APCSheetHeader - Disable ManagementTerritorialArea all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ManagementTerritorialArea", Enabled:=False)>
<Appearance("APCSheetHeader - Disable SalesDeferredPaymentHUF all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="SalesDeferredPaymentHUF", Enabled:=False)>
<Appearance("APCSheetHeader - Disable APCStatus all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="APCStatus", Enabled:=False)>
<Appearance("APCSheetHeader - Disable ObjectCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("APCSheetHeader - Disable UserCreated all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("APCSheetHeader - Disable EconomyArea all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="EconomyArea", Enabled:=False)>
<Appearance("APCSheetHeader - Disable DeferredPaymentHUF all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="DeferredPaymentHUF", Enabled:=False)>
<Appearance("APCSheetHeader - Disable DeferredPaymentDay all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="DeferredPaymentDay", Enabled:=False)>
<Appearance("APCSheetHeader - Disable DateSigned if APCStatus in (2,3,4)", AppearanceItemType.ViewItem, "APCStatus in (2,3,4)", TargetItems:="DateSigned", Enabled:=False)>
<Appearance("APCSheetHeader - Hide Description_Reject if  APCStatus <> 5", AppearanceItemType.ViewItem, "APCStatus <> 5", TargetItems:="Description_Reject", Visibility:=ViewItemVisibility.Hide)>
<Appearance("APCSheetHeader - Hide ManagementAcceptPerson if  ManagementAcceptType <> 1", AppearanceItemType.ViewItem, "ManagementAcceptType <> 1", TargetItems:="ManagementAcceptPerson", Visibility:=ViewItemVisibility.Hide)>
<Appearance("APCSheetHeader - Disable all properties, when APCStatus=4", AppearanceItemType.ViewItem, "APCStatus=4", TargetItems:="*", Enabled:=False)>
Public Class APCSheetHeader
    Inherits BaseObject

	''' <summary>
	''' Backing fields for the persistent properties below; each setter goes through
	''' SetPropertyValue, so XPO records the change and raises property-changed notifications that
	''' the views and appearance rules react to.
	''' </summary>
	Private _DocumentNumber As String
	Private _APCParameters As APCParameters
	Private _HRPerson As HRPerson
	Private _Customers As Customers
	Private _Contacts As Contacts
	Private _ContactsWithFullRight As Contacts
	Private _CustomersFrom As CustomersFrom
	Private _CropProtectionSpecialist As Contacts
	Private _ShortName As String
	Private _ObjectCreated As DateTime
	Private _UserCreated As User
	Private _APCStatus As eAPCStatus
	Private _PDFOriginal As FileData
	Private _PDFSigned As FileData
	''' <summary>
	''' Starts True for every instance, new or loaded; for a loaded object the stored value replaces
	''' it.
	''' </summary>
	Private _IsNewContact As Boolean = True
	Private _IsNewContactNoWhy As eIsNewContactNoWhy
	Private _IsNewContactNoReason As String
	Private _PaymentDiscipline As ePaymentDiscipline
	Private _CleanerDryerMachinetype As String
	Private _CleanerDryerMachineCapacity As Double
	Private _ShipmentCapacityMachine As Long
	Private _ShipmentCapacityAmount As Double
	Private _StorageCapacitybyFlat As Double
	Private _StorageCapacitybySilo As Double
	Private _MachineryTractors As Long
	Private _MachineryTillage As Long
	Private _MachineryHarvesting As Long
	Private _MachineryFighting As Long
	Private _MachinerySeedDrill As Long
	Private _MachinerySpecial As Long
	''' <summary>
	''' Kept equal to EconomyAreaOwner plus EconomyAreaRent by those two setters; views cannot edit
	''' it directly because of the 1=1 appearance rule.
	''' </summary>
	Private _EconomyArea As Double
	Private _EconomyMajorCropsGrown As String
	Private _EconomyAreaOwner As Double
	Private _EconomyAreaRent As Double
	Private _EconomyActualYear As Long
	Private _EconomyPreviousYear As Long
	Private _MainCustomers As String
	Private _Description As String
	Private _TerritorialArea As Double
	Private _DeferredPaymentDay As Long
	Private _DeferredPaymentHUF As Double
	Private _SalespersonsProposal As eSalespersonsProposal
	Private _SalesDeferredPaymentHUF As Double
	Private _BankPreQualificationState As eBankPreQualificationState
	Private _ManagementQualificationState As eManagementQualificationState
	Private _ManagementDeferredPaymentDay As Long
	Private _ManagementDeferredPaymentHUF As Double
	Private _ManagementTerritorialArea As Double
	Private _ManagementAcceptDocument As FileData
	Private _SendToBankDate As DateTime
	Private _ManagementAcceptType As eManagementAcceptType
	Private _ManagementAcceptPerson As HRPerson
	Private _Activity As String
	Private _ActivityStartDate As DateTime
	Private _IsPrivateCredit As Boolean
	Private _IsPrivateCreditAmountHUF As Double
	Private _OtherCompanyInfo As String
	Private _DateSigned As DateTime
	Private _Description_Reject As String
	Private _APCSheetAdministrator As HRPerson
	Private _APCSheetContractHandlingPlace As APCSheetContractHandlingPlace
	''' <summary>
	''' Hidden from every view and never assigned in this class.
	''' </summary>
	Private _MaxExpirationDate As DateTime
	Private _IsActive As Boolean

	''' <summary>
	''' XPO persistent objects must be created with the Session they belong to; every object this
	''' class creates or looks up uses that same Session.
	''' </summary>
	Public Sub New(session As Session)
		MyBase.New(session)
	End Sub
	
	''' <summary>
	''' XPO calls AfterConstruction for instances created in code, not for objects read from the
	''' database, so these defaults do not overwrite stored status or IsActive values.
	''' </summary>
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
		APCStatus = eAPCStatus.eRegistered
		IsActive = True

		' Seeding runs only while the header is not yet persisted. Each row is created in the same
		' Session, so committing that session stores the header and its rows together.
		If Session.IsNewObject(Me) Then
			' Setting APCSheetHeader on the row links it through the association, and the row then
			' appears in APCSheetCreditClassificationFinancialRows. The variable is reused for
			' each new row because the session and the association keep the earlier rows, not this
			' variable. RowIndex runs from 1 to 19 in creation order with no gaps.
			Dim objectAddAdd0 As APCSheetCreditClassificationFinancialRows = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 1
			objectAddAdd0.ShortName = "Pénzeszközök (összes bevétel-összes kiadás)"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 2
			objectAddAdd0.ShortName = "Tárgyi eszközök nettó értéke"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 3
			objectAddAdd0.ShortName = "Folyamatban lévő beruházások értéke"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 4
			objectAddAdd0.ShortName = "Forgóeszközök"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 5
			objectAddAdd0.ShortName = "Készletek leltár szerinti értéke"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 6
			objectAddAdd0.ShortName = "Vevőkkel szembeni követelések"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 7
			objectAddAdd0.ShortName = "Egyéb követelések"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 8
			objectAddAdd0.ShortName = "Határidőn túli követelések"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 9
			objectAddAdd0.ShortName = "Hosszú lejáratú kötelezettségek"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 10
			objectAddAdd0.ShortName = "Szállítókkal szembeni kötelezettségek"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 11
			objectAddAdd0.ShortName = "Adó és TB tartozás"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 12
			objectAddAdd0.ShortName = "Egyéb rövid lejáratú kötelezettségek"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 13
			objectAddAdd0.ShortName = "Hosszúlejáratú hitelek tárgyidőszaki törlesztése"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 14
			objectAddAdd0.ShortName = "Nettó árbevétel"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 15
			objectAddAdd0.ShortName = "Egyéb bevétel"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 16
			objectAddAdd0.ShortName = "Adózás előtti eredmény"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 17
			objectAddAdd0.ShortName = "Adózott eredmény"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 18
			objectAddAdd0.ShortName = "Fennálló összes hitel tipusú tartozás éves törlesztő részlete"
			objectAddAdd0 = New APCSheetCreditClassificationFinancialRows(Session)
			objectAddAdd0.APCSheetHeader = Me
			objectAddAdd0.RowIndex = 19
			' Last seeded row. Another row added here would take RowIndex 20 to keep the sequence
			' consecutive.
			objectAddAdd0.ShortName = "Terv szerinti ÉCS leírás"
		End If
	End Sub
	
	''' <summary>
	''' XPO runs OnSaving during every commit of this object, for inserts and updates alike, before
	''' the row is written.
	''' </summary>
	Protected Overrides Sub OnSaving()
		MyBase.OnSaving()

		' A number is generated only while DocumentNumber is Nothing or empty, so it is assigned
		' on the first save and kept on later saves. This line needs both APCParameters and its
		' NumberGenerator to be set. The Save rule on APCParameters checks only the first, and
		' only when validation runs before the commit. The generator passes itself as the first
		' argument, and the result is converted with CStr.
		If String.IsNullOrEmpty(DocumentNumber) Then
			DocumentNumber = CStr(Me.APCParameters.NumberGenerator.GetNewNumber(Me.APCParameters.NumberGenerator, "", ""))
		End If

		' Creation stamps are written only on the first save; after that IsNewObject is False and
		' they stay unchanged. The current user is fetched by key through this Session, so
		' UserCreated references an object from the same session as the header, as XPO requires
		' for persistent references.
		If Session.IsNewObject(Me) Then
			ObjectCreated = GeneralFunction.GetSQLTime(Session)
			UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
		End If
	End Sub

	Public Property DocumentNumber As String
		Get
			Return _DocumentNumber
		End Get
		Set
			SetPropertyValue("DocumentNumber", _DocumentNumber, Value)
		End Set
	End Property

	''' <summary>
	''' The Save-context rule stops XAF from saving without parameters, and OnSaving relies on this
	''' to reach the number generator.
	''' </summary>
	<RuleRequiredField("APCSheetHeader - APCParameters", DefaultContexts.Save)>
	Public Property APCParameters As APCParameters
		Get
			Return _APCParameters
		End Get
		Set
			SetPropertyValue("APCParameters", _APCParameters, Value)
		End Set
	End Property
    
	<RuleRequiredField("APCSheetHeader - HRPerson", DefaultContexts.Save)>
	Public Property HRPerson As HRPerson
		Get
			Return _HRPerson
		End Get
		Set
			SetPropertyValue("HRPerson", _HRPerson, Value)
		End Set
	End Property
    
	<RuleRequiredField("APCSheetHeader - Customers", DefaultContexts.Save)>
	Public Property Customers As Customers
		Get
			Return _Customers
		End Get
		Set
			SetPropertyValue("Customers", _Customers, Value)
		End Set
	End Property

	<DataSourceCriteria("Customers='@This.Customers'")>
	Public Property Contacts As Contacts
		Get
			Return _Contacts
		End Get
		Set
			SetPropertyValue("Contacts", _Contacts, Value)
		End Set
	End Property

	''' <summary>
	''' Same per-customer lookup filter as Contacts, and the field must be filled before saving.
	''' </summary>
	<RuleRequiredField("APCSheetHeader - ContactsWithFullRight", DefaultContexts.Save)>
	<DataSourceCriteria("Customers='@This.Customers'")>
	Public Property ContactsWithFullRight As Contacts
		Get
			Return _ContactsWithFullRight
		End Get
		Set
			SetPropertyValue("ContactsWithFullRight", _ContactsWithFullRight, Value)
		End Set
	End Property

	Public Property CustomersFrom As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set
			SetPropertyValue("CustomersFrom", _CustomersFrom, Value)
		End Set
	End Property

	''' <summary>
	''' The lookup comes from CropProtectionSpecialistList, so any contact with a registration
	''' number can be chosen, regardless of Customers.
	''' </summary>
	<RuleRequiredField("APCSheetHeader - CropProtectionSpecialist", DefaultContexts.Save)>
	<DataSourceProperty("CropProtectionSpecialistList")>
	Public Property CropProtectionSpecialist As Contacts
		Get
			Return _CropProtectionSpecialist
		End Get
		Set
			SetPropertyValue("CropProtectionSpecialist", _CropProtectionSpecialist, Value)
		End Set
	End Property

	<Size(255)>
	Public Property ShortName As String
		Get
			Return _ShortName
		End Get
		Set
			SetPropertyValue("ShortName", _ShortName, Value)
		End Set
	End Property

	''' <summary>
	''' NonCloneable leaves this out when XAF clones the object. The copy is new, so OnSaving stamps
	''' it afresh. Until the first save the value is DateTime.MinValue.
	''' </summary>
	<NonCloneable>
	Public Property ObjectCreated As DateTime
		Get
			Return _ObjectCreated
		End Get
		Set
			SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
		End Set
	End Property

	''' <summary>
	''' Also NonCloneable. It is filled only by OnSaving on the first save, from the current
	''' security user.
	''' </summary>
	<NonCloneable>
	Public Property UserCreated As User
		Get
			Return _UserCreated
		End Get
		Set
			SetPropertyValue("UserCreated", _UserCreated, Value)
		End Set
	End Property

	''' <summary>
	''' ImmediatePostData posts an edit to the object at once, so the status-driven appearance rules
	''' (DateSigned lock, Description_Reject visibility, lock-all at 4) and the DateSigned
	''' validation criterion are re-evaluated without leaving the field.
	''' </summary>
	<ImmediatePostData(True)>
	Public Property APCStatus As eAPCStatus
		Get
			Return _APCStatus
		End Get
		Set
			SetPropertyValue("APCStatus", _APCStatus, Value)
		End Set
	End Property
    
	Public Property PDFOriginal As FileData
		Get
			Return _PDFOriginal
		End Get
		Set
			SetPropertyValue("PDFOriginal", _PDFOriginal, Value)
		End Set
	End Property

	Public Property PDFSigned As FileData
		Get
			Return _PDFSigned
		End Get
		Set
			SetPropertyValue("PDFSigned", _PDFSigned, Value)
		End Set
	End Property

	Public Property IsNewContact As Boolean
		Get
			Return _IsNewContact
		End Get
		Set
			SetPropertyValue("IsNewContact", _IsNewContact, Value)
		End Set
	End Property

	Public Property IsNewContactNoWhy As eIsNewContactNoWhy
		Get
			Return _IsNewContactNoWhy
		End Get
		Set
			SetPropertyValue("IsNewContactNoWhy", _IsNewContactNoWhy, Value)
		End Set
	End Property

	<Size(255)>
	Public Property IsNewContactNoReason As String
		Get
			Return _IsNewContactNoReason
		End Get
		Set
			SetPropertyValue("IsNewContactNoReason", _IsNewContactNoReason, Value)
		End Set
	End Property

	Public Property PaymentDiscipline As ePaymentDiscipline
		Get
			Return _PaymentDiscipline
		End Get
		Set
			SetPropertyValue("PaymentDiscipline", _PaymentDiscipline, Value)
		End Set
	End Property

	<Size(255)>
	Public Property CleanerDryerMachinetype As String
		Get
			Return _CleanerDryerMachinetype
		End Get
		Set
			SetPropertyValue("CleanerDryerMachinetype", _CleanerDryerMachinetype, Value)
		End Set
	End Property

	Public Property CleanerDryerMachineCapacity As Double
		Get
			Return _CleanerDryerMachineCapacity
		End Get
		Set
			SetPropertyValue("CleanerDryerMachineCapacity", _CleanerDryerMachineCapacity, Value)
		End Set
	End Property

	Public Property ShipmentCapacityMachine As Long
		Get
			Return _ShipmentCapacityMachine
		End Get
		Set
			SetPropertyValue("ShipmentCapacityMachine", _ShipmentCapacityMachine, Value)
		End Set
	End Property

	Public Property ShipmentCapacityAmount As Double
		Get
			Return _ShipmentCapacityAmount
		End Get
		Set
			SetPropertyValue("ShipmentCapacityAmount", _ShipmentCapacityAmount, Value)
		End Set
	End Property

	Public Property StorageCapacitybyFlat As Double
		Get
			Return _StorageCapacitybyFlat
		End Get
		Set
			SetPropertyValue("StorageCapacitybyFlat", _StorageCapacitybyFlat, Value)
		End Set
	End Property

	Public Property StorageCapacitybySilo As Double
		Get
			Return _StorageCapacitybySilo
		End Get
		Set
			SetPropertyValue("StorageCapacitybySilo", _StorageCapacitybySilo, Value)
		End Set
	End Property

	Public Property MachineryTractors As Long
		Get
			Return _MachineryTractors
		End Get
		Set
			SetPropertyValue("MachineryTractors", _MachineryTractors, Value)
		End Set
	End Property

	Public Property MachineryTillage As Long
		Get
			Return _MachineryTillage
		End Get
		Set
			SetPropertyValue("MachineryTillage", _MachineryTillage, Value)
		End Set
	End Property

	Public Property MachineryHarvesting As Long
		Get
			Return _MachineryHarvesting
		End Get
		Set
			SetPropertyValue("MachineryHarvesting", _MachineryHarvesting, Value)
		End Set
	End Property

	Public Property MachineryFighting As Long
		Get
			Return _MachineryFighting
		End Get
		Set
			SetPropertyValue("MachineryFighting", _MachineryFighting, Value)
		End Set
	End Property

	Public Property MachinerySeedDrill As Long
		Get
			Return _MachinerySeedDrill
		End Get
		Set
			SetPropertyValue("MachinerySeedDrill", _MachinerySeedDrill, Value)
		End Set
	End Property

	Public Property MachinerySpecial As Long
		Get
			Return _MachinerySpecial
		End Get
		Set
			SetPropertyValue("MachinerySpecial", _MachinerySpecial, Value)
		End Set
	End Property

	''' <summary>
	''' Required on save. The value can change only through the Owner and Rent setters, so at least
	''' one of them must be entered.
	''' </summary>
	<RuleRequiredField("APCSheetHeader - EconomyArea", DefaultContexts.Save)>
	Public Property EconomyArea As Double
		Get
			Return _EconomyArea
		End Get
		Set
			SetPropertyValue("EconomyArea", _EconomyArea, Value)
		End Set
	End Property

	<Size(800)>
	Public Property EconomyMajorCropsGrown As String
		Get
			Return _EconomyMajorCropsGrown
		End Get
		Set
			SetPropertyValue("EconomyMajorCropsGrown", _EconomyMajorCropsGrown, Value)
		End Set
	End Property
	
	Public Property EconomyAreaOwner As Double
		Get
			Return _EconomyAreaOwner
		End Get 
		Set
			SetPropertyValue("EconomyAreaOwner", _EconomyAreaOwner, Value)
			' The sum is skipped while objects load or save, so stored values are not recalculated
			' mid-load, when EconomyAreaRent may not have its stored value yet. The expression
			' uses And rather than AndAlso, so both flags are read. Example: with EconomyAreaRent
			' at 30, setting EconomyAreaOwner to 120 makes EconomyArea 150.
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				EconomyArea = EconomyAreaRent + Value
			End If
		End Set
	End Property

	Public Property EconomyAreaRent As Double
		Get
			Return _EconomyAreaRent
		End Get 
		Set
			SetPropertyValue("EconomyAreaRent", _EconomyAreaRent, Value)
			' Mirror of the Owner setter, with the same load and save guard. Example: with
			' EconomyAreaOwner at 120, setting EconomyAreaRent to 45 makes EconomyArea 165.
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				EconomyArea = EconomyAreaOwner + Value
			End If
		End Set
	End Property

	Public Property EconomyActualYear As Long
		Get
			Return _EconomyActualYear
		End Get 
		Set
			SetPropertyValue("EconomyActualYear", _EconomyActualYear, Value)
			' The previous year follows each edit of the actual year. Example: setting 100 writes
			' 99. EconomyPreviousYear stays editable by itself, but the next change here
			' overwrites any manual value.
			If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
				EconomyPreviousYear = Value - 1
			End If
		End Set
	End Property
	
	Public Property EconomyPreviousYear As Long
		Get
			Return _EconomyPreviousYear
		End Get
		Set
			SetPropertyValue("EconomyPreviousYear", _EconomyPreviousYear, Value)
		End Set
	End Property

	<Size(255)>
	Public Property MainCustomers As String
		Get
			Return _MainCustomers
		End Get
		Set
			SetPropertyValue("MainCustomers", _MainCustomers, Value)
		End Set
	End Property

	''' <summary>
	''' SizeAttribute.Unlimited maps to an unbounded text column instead of XPO's default string
	''' length.
	''' </summary>
	<Size(SizeAttribute.Unlimited)>
	Public Property Description As String
		Get
			Return _Description
		End Get
		Set
			SetPropertyValue("Description", _Description, Value)
		End Set
	End Property

	Public Property TerritorialArea As Double
		Get
			Return _TerritorialArea
		End Get
		Set
			SetPropertyValue("TerritorialArea", _TerritorialArea, Value)
		End Set
	End Property

	Public Property DeferredPaymentDay As Long
		Get
			Return _DeferredPaymentDay
		End Get
		Set
			SetPropertyValue("DeferredPaymentDay", _DeferredPaymentDay, Value)
		End Set
	End Property

	Public Property DeferredPaymentHUF As Double
		Get
			Return _DeferredPaymentHUF
		End Get
		Set
			SetPropertyValue("DeferredPaymentHUF", _DeferredPaymentHUF, Value)
		End Set
	End Property

	Public Property SalespersonsProposal As eSalespersonsProposal
		Get
			Return _SalespersonsProposal
		End Get
		Set
			SetPropertyValue("SalespersonsProposal", _SalespersonsProposal, Value)
		End Set
	End Property

	Public Property SalesDeferredPaymentHUF As Double
		Get
			Return _SalesDeferredPaymentHUF
		End Get
		Set
			SetPropertyValue("SalesDeferredPaymentHUF", _SalesDeferredPaymentHUF, Value)
		End Set
	End Property
	
	Public Property BankPreQualificationState As eBankPreQualificationState
		Get
			Return _BankPreQualificationState
		End Get
		Set
			SetPropertyValue("BankPreQualificationState", _BankPreQualificationState, Value)
		End Set
	End Property

	Public Property ManagementQualificationState As eManagementQualificationState
		Get
			Return _ManagementQualificationState
		End Get
		Set
			SetPropertyValue("ManagementQualificationState", _ManagementQualificationState, Value)
		End Set
	End Property

	Public Property ManagementDeferredPaymentDay As Long
		Get
			Return _ManagementDeferredPaymentDay
		End Get
		Set
			SetPropertyValue("ManagementDeferredPaymentDay", _ManagementDeferredPaymentDay, Value)
		End Set
	End Property

	Public Property ManagementDeferredPaymentHUF As Double
		Get
			Return _ManagementDeferredPaymentHUF
		End Get
		Set
			SetPropertyValue("ManagementDeferredPaymentHUF", _ManagementDeferredPaymentHUF, Value)
		End Set
	End Property

	Public Property ManagementTerritorialArea As Double
		Get
			Return _ManagementTerritorialArea
		End Get
		Set
			SetPropertyValue("ManagementTerritorialArea", _ManagementTerritorialArea, Value)
		End Set
	End Property

	Public Property ManagementAcceptDocument As FileData
		Get
			Return _ManagementAcceptDocument
		End Get
		Set
			SetPropertyValue("ManagementAcceptDocument", _ManagementAcceptDocument, Value)
		End Set
	End Property
	
	Public Property SendToBankDate As DateTime
		Get
			Return _SendToBankDate
		End Get
		Set
			SetPropertyValue("SendToBankDate", _SendToBankDate, Value)
		End Set
	End Property

	''' <summary>
	''' ImmediatePostData makes a type change show or hide ManagementAcceptPerson and switch its
	''' required rule right away.
	''' </summary>
	<ImmediatePostData>
	Public Property ManagementAcceptType As eManagementAcceptType
		Get
			Return _ManagementAcceptType
		End Get
		Set
			SetPropertyValue("ManagementAcceptType", _ManagementAcceptType, Value)
		End Set
	End Property

	''' <summary>
	''' Required only when ManagementAcceptType is 1, the same condition under which the field is
	''' visible, so a hidden person never blocks a save.
	''' </summary>
	<RuleRequiredField("APCSheetHeader - ManagementAcceptPerson", DefaultContexts.Save, TargetCriteria:="ManagementAcceptType = 1")>
	Public Property ManagementAcceptPerson As HRPerson
		Get
			Return _ManagementAcceptPerson
		End Get
		Set
			SetPropertyValue("ManagementAcceptPerson", _ManagementAcceptPerson, Value)
		End Set
	End Property

	Public Property Activity As String
		Get
			Return _Activity
		End Get
		Set
			SetPropertyValue("Activity", _Activity, Value)
		End Set
	End Property

	Public Property ActivityStartDate As DateTime
		Get
			Return _ActivityStartDate
		End Get
		Set
			SetPropertyValue("ActivityStartDate", _ActivityStartDate, Value)
		End Set
	End Property

	Public Property IsPrivateCredit As Boolean
		Get
			Return _IsPrivateCredit
		End Get
		Set
			SetPropertyValue("IsPrivateCredit", _IsPrivateCredit, Value)
		End Set
	End Property

	Public Property IsPrivateCreditAmountHUF As Double
		Get
			Return _IsPrivateCreditAmountHUF
		End Get
		Set
			SetPropertyValue("IsPrivateCreditAmountHUF", _IsPrivateCreditAmountHUF, Value)
		End Set
	End Property

	Public Property OtherCompanyInfo As String
		Get
			Return _OtherCompanyInfo
		End Get
		Set
			SetPropertyValue("OtherCompanyInfo", _OtherCompanyInfo, Value)
		End Set
	End Property

	''' <summary>
	''' Required whenever APCStatus is not 0, but locked while APCStatus is 2, 3 or 4. It therefore
	''' has to be entered while the status is outside those values, or a save at those statuses
	''' fails validation with the field not editable.
	''' </summary>
	<ImmediatePostData>
	<RuleRequiredField("APCSheetHeader - DateSigned", DefaultContexts.Save, TargetCriteria:="APCStatus <> 0")>
	Public Property DateSigned As DateTime
		Get
			Return _DateSigned
		End Get
		Set
			SetPropertyValue("DateSigned", _DateSigned, Value)
		End Set
	End Property

	''' <summary>
	''' Visible only when APCStatus is 5. It is stored as unbounded text.
	''' </summary>
	<Size(SizeAttribute.Unlimited)>
	Public Property Description_Reject As String
		Get
			Return _Description_Reject
		End Get
		Set
			SetPropertyValue("Description_Reject", _Description_Reject, Value)
		End Set
	End Property

	Public Property APCSheetAdministrator As HRPerson
		Get
			Return _APCSheetAdministrator
		End Get
		Set
			SetPropertyValue("APCSheetAdministrator", _APCSheetAdministrator, Value)
		End Set
	End Property

	Public Property APCSheetContractHandlingPlace As APCSheetContractHandlingPlace
		Get
			Return _APCSheetContractHandlingPlace
		End Get
		Set
			SetPropertyValue("APCSheetContractHandlingPlace", _APCSheetContractHandlingPlace, Value)
		End Set
	End Property

	<VisibleInDetailView(False)>
	<VisibleInListView(False)>
	<VisibleInLookupListView(False)>
	Public Property MaxExpirationDate As DateTime
		Get
			Return _MaxExpirationDate
		End Get
		Set
			SetPropertyValue("MaxExpirationDate", _MaxExpirationDate, Value)
		End Set
	End Property

	Public Property IsActive As Boolean
		Get
			Return _IsActive
		End Get
		Set
			SetPropertyValue("IsActive", _IsActive, Value)
		End Set
	End Property

	''' <summary>
	''' An XPO one-to-many association: each APCSheetByProducts row holds the reference back to this
	''' header, and GetCollection returns the collection XPO keeps in step with those references.
	''' ImmediatePostData posts changes to the collection at once.
	''' </summary>
	<Association("APCSheetHeader-APCSheetByProducts", GetType(APCSheetByProducts))>
	<VisibleInListView(False)>
	<ImmediatePostData>
	Public ReadOnly Property APCSheetByProducts As XPCollection(Of APCSheetByProducts)
		Get
			Return GetCollection(Of APCSheetByProducts)("APCSheetByProducts")
		End Get
	End Property

	''' <summary>
	''' Child rows linked through their own reference to this header. Adding or removing here
	''' updates that reference.
	''' </summary>
	<Association("APCSheetHeader-APCSheetPresentation", GetType(APCSheetPresentation))>
	<VisibleInListView(False)>
	Public ReadOnly Property APCSheetPresentation As XPCollection(Of APCSheetPresentation)
		Get
			Return GetCollection(Of APCSheetPresentation)("APCSheetPresentation")
		End Get
	End Property

	''' <summary>
	''' Association collection maintained by XPO from each child's reference to this header, so
	''' linking a row in either direction shows up in both.
	''' </summary>
	<Association("APCSheetHeader-APCSheetByTerritorial", GetType(APCSheetByTerritorial))>
	<VisibleInListView(False)>
	Public ReadOnly Property APCSheetByTerritorial As XPCollection(Of APCSheetByTerritorial)
		Get
			Return GetCollection(Of APCSheetByTerritorial)("APCSheetByTerritorial")
		End Get
	End Property

	''' <summary>
	''' Association collection of animal classification rows. Unlike the financial rows, none are
	''' seeded on creation.
	''' </summary>
	<Association("APCSheetHeader-APCSheetCreditClassificationAnimalRows", GetType(APCSheetCreditClassificationAnimalRows))>
	<VisibleInListView(False)>
	Public ReadOnly Property APCSheetCreditClassificationAnimalRows As XPCollection(Of APCSheetCreditClassificationAnimalRows)
		Get
			Return GetCollection(Of APCSheetCreditClassificationAnimalRows)("APCSheetCreditClassificationAnimalRows")
		End Get
	End Property

	''' <summary>
	''' Filled with the nineteen rows built in AfterConstruction for a new header. Further rows can
	''' be linked by setting their APCSheetHeader reference.
	''' </summary>
	<Association("APCSheetHeader-APCSheetCreditClassificationFinancialRows", GetType(APCSheetCreditClassificationFinancialRows))>
	<VisibleInListView(False)>
	Public ReadOnly Property APCSheetCreditClassificationFinancialRows As XPCollection(Of APCSheetCreditClassificationFinancialRows)
		Get
			Return GetCollection(Of APCSheetCreditClassificationFinancialRows)("APCSheetCreditClassificationFinancialRows")
		End Get
	End Property

	''' <summary>
	''' Private and hidden, but reached by name through DataSourceProperty on
	''' CropProtectionSpecialist, so renaming it breaks that lookup. Each read builds a new
	''' collection of contacts whose CropProtectionRegistrationNumber is not null.
	''' </summary>
	<Browsable(False)>
	Private ReadOnly Property CropProtectionSpecialistList As XPCollection(Of Contacts)
		Get
			Return New XPCollection(Of Contacts)(Session, CriteriaOperator.Parse("IsNull(CropProtectionRegistrationNumber)=False"))
		End Get
	End Property

	''' <summary>
	''' Not an association. Each read builds a new query for review headers whose APCSheetByProducts
	''' belongs to this header, with the ? parameter bound to Me. Adding objects to this collection
	''' does not link them to the sheet.
	''' </summary>
	Public ReadOnly Property APCSheetReviewHeader As XPCollection(Of APCSheetReviewHeader)
		Get
			Return New XPCollection(Of APCSheetReviewHeader)(Session, CriteriaOperator.Parse("APCSheetByProducts.APCSheetHeader=?", Me))
		End Get
	End Property
End Class
