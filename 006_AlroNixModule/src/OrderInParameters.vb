' Holds one reusable configuration record for incoming orders. It bundles number generators,
' report layouts, currencies, invoice types, storage move type, option defaults, permission
' settings and default controlling entries. All properties are persisted through SetPropertyValue,
' and nothing here derives one value from another. AfterConstruction sets nothing, so a new record
' starts with null references, False flags and zero numbers. The offer-rows header filters its
' OrderInParameters lookup on this record's CustomersFrom and CurrencyName, so those two fields
' decide where a parameter set is offered.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors

''' <summary>
''' Listed under the BusinessStocks navigation group and creatable there, unlike the row and header
''' helper types.
''' </summary>
<DefaultClassOptions(), NavigationItem("BusinessStocks")> _
Public Class OrderInParameters
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	Private _CustomersFrom As CustomersFrom
	Public Property CustomersFrom() As CustomersFrom
		Get
			Return _CustomersFrom
		End Get
		Set(value As CustomersFrom)
			SetPropertyValue("CustomersFrom", _CustomersFrom, value)
		End Set
	End Property
	
	Private _ShortName As String
	''' <summary>
	''' ShortName and NumberGenerator are the only fields checked on save. An empty ShortName or a
	''' missing generator blocks the save, while every other field may stay unset.
	''' </summary>
	<RuleRequiredField("OrderInParameters-ShortName", DefaultContexts.Save)> _
	Public Property ShortName() As String
		Get
			Return _ShortName
		End Get
		Set(value As String)
			SetPropertyValue("ShortName", _ShortName, value)
		End Set
	End Property

	Private _Description As String
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(value As String)
			SetPropertyValue("Description", _Description, value)
		End Set
	End Property

	Private _NumberGenerator As NumberGenerator
	<RuleRequiredField("OrderInParameters-NumberGenerator", DefaultContexts.Save)> _
	Public Property NumberGenerator() As NumberGenerator
		Get
			Return _NumberGenerator
		End Get
		Set(value As NumberGenerator)
			SetPropertyValue("NumberGenerator", _NumberGenerator, value)
		End Set
	End Property
	''' <summary>
	''' A second generator is kept apart from NumberGenerator and is not required. Code that reads
	''' it has to handle Nothing.
	''' </summary>
	Private _NumberGeneratorAcknowledgement As NumberGenerator
	Public Property NumberGeneratorAcknowledgement() As NumberGenerator
		Get
			Return _NumberGeneratorAcknowledgement
		End Get
		Set(value As NumberGenerator)
			SetPropertyValue("NumberGeneratorAcknowledgement", _NumberGeneratorAcknowledgement, value)
		End Set
	End Property
	
	''' <summary>
	''' Holds a reference to a stored report definition record, paired below with a second one for
	''' the acknowledgement. Both may be Nothing.
	''' </summary>
	Private _ReportData As DevExpress.Persistent.BaseImpl.ReportData
	Public Property ReportData() As DevExpress.Persistent.BaseImpl.ReportData
		Get
			Return _ReportData
		End Get
		Set(value As DevExpress.Persistent.BaseImpl.ReportData)
			SetPropertyValue("ReportData", _ReportData, value)
		End Set
	End Property
	Private _ReportDataAcknowledgement As DevExpress.Persistent.BaseImpl.ReportData
	Public Property ReportDataAcknowledgement() As DevExpress.Persistent.BaseImpl.ReportData
		Get
			Return _ReportDataAcknowledgement
		End Get
		Set(value As DevExpress.Persistent.BaseImpl.ReportData)
			SetPropertyValue("ReportDataAcknowledgement", _ReportDataAcknowledgement, value)
		End Set
	End Property
	
	''' <summary>
	''' CurrencyName is one of the two fields the header lookup matches on; CurrencyName_Invoice is
	''' a separate reference and is not part of that filter.
	''' </summary>
	Private _CurrencyName As CurrencyName
	Public Property CurrencyName() As CurrencyName
		Get
			Return _CurrencyName
		End Get
		Set(value As CurrencyName)
			SetPropertyValue("CurrencyName", _CurrencyName, value)
		End Set
	End Property
	Private _CurrencyName_Invoice As CurrencyName
	Public Property CurrencyName_Invoice() As CurrencyName
		Get
			Return _CurrencyName_Invoice
		End Get
		Set(value As CurrencyName)
			SetPropertyValue("CurrencyName_Invoice", _CurrencyName_Invoice, value)
		End Set
	End Property

	''' <summary>
	''' InvoiceType and InvoiceTypeAdvanced are independent references to the same type; either may
	''' be Nothing.
	''' </summary>
	Private _InvoiceType As InvoiceType
	Public Property InvoiceType() As InvoiceType
		Get
			Return _InvoiceType
		End Get
		Set(value As InvoiceType)
			SetPropertyValue("InvoiceType", _InvoiceType, value)
		End Set
	End Property
	Private _InvoiceTypeAdvanced As InvoiceType
	Public Property InvoiceTypeAdvanced() As InvoiceType
		Get
			Return _InvoiceTypeAdvanced
		End Get
		Set(value As InvoiceType)
			SetPropertyValue("InvoiceTypeAdvanced", _InvoiceTypeAdvanced, value)
		End Set
	End Property
	
	Private _StorageMoveType As StorageMoveType
	Public Property StorageMoveType() As StorageMoveType
		Get
			Return _StorageMoveType
		End Get
		Set(value As StorageMoveType)
			SetPropertyValue("StorageMoveType", _StorageMoveType, value)
		End Set
	End Property
	
	''' <summary>
	''' The explicit False matches the Boolean default, so new records behave the same with or
	''' without it.
	''' </summary>
	Private _IsAPCSheet As Boolean=False
	Public Property IsAPCSheet() As Boolean
		Get
			Return _IsAPCSheet
		End Get
		Set(value As Boolean)
			SetPropertyValue("IsAPCSheet", _IsAPCSheet, value)
		End Set
	End Property
	
	''' <summary>
	''' eExportMode is an enum, so an unset value is its zero member rather than Nothing.
	''' </summary>
	Private _ExportMode As eExportMode
	Public Property ExportMode() As eExportMode
		Get
			Return _ExportMode
		End Get
		Set(value As eExportMode)
			SetPropertyValue("ExportMode", _ExportMode, value)
		End Set
	End Property
	Private _QualityOption As QualityOption
	Public Property QualityOption() As QualityOption
		Get
			Return _QualityOption
		End Get
		Set(value As QualityOption)
			SetPropertyValue("QualityOption", _QualityOption, value)
		End Set
	End Property
	Private _ShipmentOption As ShipmentOption
	Public Property ShipmentOption() As ShipmentOption
		Get
			Return _ShipmentOption
		End Get
		Set(value As ShipmentOption)
			SetPropertyValue("ShipmentOption", _ShipmentOption, value)
		End Set
	End Property
	Private _PaymentOption As PaymentOption
	Public Property PaymentOption() As PaymentOption
		Get
			Return _PaymentOption
		End Get
		Set(value As PaymentOption)
			SetPropertyValue("PaymentOption", _PaymentOption, value)
		End Set
	End Property
	Private _BankInformation As BankInformation
	Public Property BankInformation() As BankInformation
		Get
			Return _BankInformation
		End Get
		Set(value As BankInformation)
			SetPropertyValue("BankInformation", _BankInformation, value)
		End Set
	End Property
	''' <summary>
	''' Like every flag here, these default to False on new records.
	''' </summary>
	Private _NeedPermission As Boolean
	Public Property NeedPermission() As Boolean
		Get
			Return _NeedPermission
		End Get
		Set(value As Boolean)
			SetPropertyValue("NeedPermission", _NeedPermission, value)
		End Set
	End Property
	Private _NeedPermissionToDeliveryNote As Boolean
	Public Property NeedPermissionToDeliveryNote() As Boolean
		Get
			Return _NeedPermissionToDeliveryNote
		End Get
		Set(value As Boolean)
			SetPropertyValue("NeedPermissionToDeliveryNote", _NeedPermissionToDeliveryNote, value)
		End Set
	End Property
	''' <summary>
	''' A Double that defaults to 0.
	''' </summary>
	Private _NeedPermissionVolumeByCustomersHUF As Double
	Public Property NeedPermissionVolumeByCustomersHUF() As Double
		Get
			Return _NeedPermissionVolumeByCustomersHUF
		End Get
		Set(value As Double)
			SetPropertyValue("NeedPermissionVolumeByCustomersHUF", _NeedPermissionVolumeByCustomersHUF, value)
		End Set
	End Property
	''' <summary>
	''' The property keeps the spelling NeedPersmission. XPO derives the column name from the
	''' property name, so renaming it changes the stored schema.
	''' </summary>
	Private _NeedPersmissionPaymentDay As Long
	Public Property NeedPersmissionPaymentDay() As Long
		Get
			Return _NeedPersmissionPaymentDay
		End Get
		Set(value As Long)
			SetPropertyValue("NeedPersmissionPaymentDay", _NeedPersmissionPaymentDay, value)
		End Set
	End Property
	Private _NeedPermissionHRPerson As HRPerson
	Public Property NeedPermissionHRPerson() As HRPerson
		Get
			Return _NeedPermissionHRPerson
		End Get
		Set(value As HRPerson)
			SetPropertyValue("NeedPermissionHRPerson", _NeedPermissionHRPerson, value)
		End Set
	End Property
	Private _Controlling_Rows_Default As Controlling
	Public Property Controlling_Rows_Default() As Controlling
		Get
			Return _Controlling_Rows_Default
		End Get
		Set(value As Controlling)
			SetPropertyValue("Controlling_Rows_Default", _Controlling_Rows_Default, value)
		End Set
	End Property
	''' <summary>
	''' The backing field is named _Controlling_RowsOther_Default, but SetPropertyValue receives the
	''' property name. That string must stay equal to Controlling_OtherRows_Default so change
	''' notification reaches the right member.
	''' </summary>
	Private _Controlling_RowsOther_Default As Controlling
	Public Property Controlling_OtherRows_Default() As Controlling
		Get
			Return _Controlling_RowsOther_Default
		End Get
		Set(value As Controlling)
			SetPropertyValue("Controlling_OtherRows_Default", _Controlling_RowsOther_Default, value)
		End Set
	End Property
	Private _Controlling_InvoiceAdvance_Default As Controlling
	Public Property Controlling_InvoiceAdvance_Default() As Controlling
		Get
			Return _Controlling_InvoiceAdvance_Default
		End Get
		Set(value As Controlling)
			SetPropertyValue("Controlling_InvoiceAdvance_Default", _Controlling_InvoiceAdvance_Default, value)
		End Set
	End Property
	''' <summary>
	''' A plain persisted reference; nothing in this class reads it.
	''' </summary>
	Private _WorkflowSystem As WorkflowSystem
	Public Property WorkflowSystem() As WorkflowSystem
		Get
			Return _WorkflowSystem
		End Get
		Set(value As WorkflowSystem)
			SetPropertyValue("WorkflowSystem", _WorkflowSystem, value)
		End Set
	End Property
	
End Class
