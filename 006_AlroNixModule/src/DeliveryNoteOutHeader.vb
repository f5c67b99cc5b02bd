' Represents an outgoing delivery note header: a persistent document with type, customer, sender,
' shipment and transport data, plus a collection of DeliveryNoteOutRows. On save, OnSaving fills
' an empty document number from the type's NumberGenerator and copies it into an empty
' ConnectInfo. On the first save it also stamps the creation time and user. IsEditable drives the
' class-level appearance rules, which lock the fields and the row-editing actions once it is
' False. The non-persistent row_ properties and the private StorageOutRowsInRows list let the view
' pick a storage-out row, a quantity and a note from the header form.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' The appearance rules act by their targets and conditions, not by their names. IsEditable,
''' IsStorno, DocumentNumber, ObjectCreated and UserCreated are always disabled, and every item is
''' disabled while IsEditable is False. Item2 stays hidden until DocumentNumber,
''' DeliveryNoteOutType, Customers, CustomersFrom and ShipmentOption all have values. While
''' IsEditable is False the row actions are disabled or hidden and the row_ fields are hidden;
''' aBackToEdit is disabled while it is True. DocumentNumber is filled only in OnSaving, so Item2
''' stays hidden on a new note until it is saved.
''' </summary>
<DefaultClassOptions()> <NavigationItem("BusinessTransactions")> _
<Appearance("DeliveryNoteOutHeader - Disabled IsEditable and IsStorno", "1=1", TargetItems:="IsEditable;IsStorno", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable DeliveryNoteOutHeader-DocumentNumber", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable ObjectCreated DeliveryNoteOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable UserCreated DeliveryNoteOutHeader", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="*", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable all property when IsEditable=False DeliveryNoteOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Hide Item2 DeliveryNoteOutHeader", AppearanceItemType.LayoutItem, "IsNull(DocumentNumber) Or IsNull(DeliveryNoteOutType) Or IsNull(Customers) Or IsNull(CustomersFrom) Or IsNull(ShipmentOption)", TargetItems:="Item2", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("DeliveryNoteOutHeader - Disable aTotable_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aTotable_DeliveryNoteOut", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Hide aTotableD_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aTotableD_DeliveryNoteOut", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("DeliveryNoteOutHeader - Hide aFinalize_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aFinalize_DeliveryNoteOut", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("DeliveryNoteOutHeader - Disable aDown_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aDown_DeliveryNoteOut", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable aUp_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aUp_DeliveryNoteOut", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader - Disable aBackToEdit_DeliveryNoteOut", AppearanceItemType.Action, "IsEditable = True", TargetItems:="aBackToEdit_DeliveryNoteOut", Enabled:=False)> _
<Appearance("DeliveryNoteOutHeader -  Hide all row_ properties, when IsEditable = False", AppearanceItemType.ViewItem, "IsEditable = False", TargetItems:="row_StorageOutRowsInRows;row_QTT;row_NoteRows", Visibility:=ViewItemVisibility.Hide)> _
Public Class DeliveryNoteOutHeader
    Inherits BaseObject


    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' An empty number is filled by calling the type's NumberGenerator with the generator
        ' itself and two empty strings, so DeliveryNoteOutType and its NumberGenerator must be set
        ' here; a number already present is kept.
        If String.IsNullOrEmpty(Me.DocumentNumber) Then
            ' Writes the backing field rather than the property, so no change notification is
            ' raised for DocumentNumber.
            Me._DocumentNumber = CStr(Me.DeliveryNoteOutType.NumberGenerator.GetNewNumber(Me.DeliveryNoteOutType.NumberGenerator, "", ""))
        End If

        ' Runs after numbering, so an empty ConnectInfo receives the newly generated number
        ' instead of an empty value.
        If String.IsNullOrEmpty(Me.ConnectInfo) Then
            Me.ConnectInfo = Me.DocumentNumber
        End If

        ' Creation stamps are set only on the first save, and later saves leave them unchanged;
        ' ObjectCreated takes GeneralFunction.GetSQLTime for this session.
        If Me.Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            ' The current user is loaded by key into this object's own session, because an XPO
            ' reference must belong to the same session as the object holding it.
            Me.UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _DeliveryNoteOutType As DeliveryNoteOutType
    <RuleRequiredFieldAttribute("DeliveryNoteOutHeader.DeliveryNoteOutType", DefaultContexts.Save)>
    Public Property DeliveryNoteOutType() As DeliveryNoteOutType
        Get
            Return _DeliveryNoteOutType
        End Get
        Set(value As DeliveryNoteOutType)
            SetPropertyValue("DeliveryNoteOutType", _DeliveryNoteOutType, value)
        End Set
    End Property

    Private _DocumentNumber As String
    ''' <summary>
    ''' NonCloneable keeps a copied note from reusing this number, so OnSaving generates a fresh one
    ''' for the copy.
    ''' </summary>
    <NonCloneable()> _
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property


    Private _Customers As Customers
    <RuleRequiredFieldAttribute("DeliveryNoteOutHeader.Customers", DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    <RuleRequiredFieldAttribute("DeliveryNoteOutHeader.CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _DateCreated As Date
    Public Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
        Set(value As Date)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property

    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _ShipmentOption As ShipmentOption
    <RuleRequiredFieldAttribute("DeliveryNoteOutHeader.ShipmentOption", DefaultContexts.Save)>
    Public Property ShipmentOption() As ShipmentOption
        Get
            Return _ShipmentOption
        End Get
        Set(value As ShipmentOption)
            SetPropertyValue(Of ShipmentOption)("ShipmentOption", _ShipmentOption, value)
        End Set
    End Property

    Private _QualityOption As QualityOption
    Public Property QualityOption() As QualityOption
        Get
            Return _QualityOption
        End Get
        Set(value As QualityOption)
            SetPropertyValue(Of QualityOption)("QualityOption", _QualityOption, value)
        End Set
    End Property

    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _Note As String
    ''' <summary>
    ''' Size(-1) removes the length limit on the stored text.
    ''' </summary>
    <Size(-1)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property

    Private _TransportAddress As Address
    <RuleRequiredFieldAttribute("DeliveryNoteOutHeader.TransportAddress", DefaultContexts.Save)> _
    Public Property TransportAddress As Address
        Get
            Return _TransportAddress
        End Get
        Set(value As Address)
            SetPropertyValue("TransportAddress", _TransportAddress, value)
        End Set
    End Property

    ''' <summary>
    ''' New notes start editable, and the appearance rules lock fields and actions once this turns
    ''' False; the field is always disabled in views, so it changes only through code.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    ''' <summary>
    ''' Like IsEditable, it is shown but never editable in views, so its value is set only from
    ''' code.
    ''' </summary>
    Private _IsStorno As Boolean = False
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable on ObjectCreated and UserCreated lets a copy get its own stamps when OnSaving
    ''' sees it as a new object.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ConnectInfo As String
    ''' <summary>
    ''' Defaults to DocumentNumber on save when left empty; a value entered beforehand is kept.
    ''' </summary>
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property

    ''' <summary>
    ''' The association name matches the one on DeliveryNoteOutRows.DeliveryNoteOutHeader, which is
    ''' how XPO pairs the two ends of this one-to-many link.
    ''' </summary>
    <Association("DeliveryNoteOutHeader-DeliveryNoteOutRows", GetType(DeliveryNoteOutRows)), _
    VisibleInListView(False)> _
    Public ReadOnly Property DeliveryNoteOutRows As XPCollection(Of DeliveryNoteOutRows)
        Get
            Return GetCollection(Of DeliveryNoteOutRows)("DeliveryNoteOutRows")
        End Get
    End Property


    Private _row_StorageOutRowsInRows As StorageOutRowsInRows
    ''' <summary>
    ''' The row_ properties are not stored: they hold a row being entered from the header form and
    ''' are hidden when IsEditable is False. The lookup for this one is filled from the private
    ''' StorageOutRowsInRows property.
    ''' </summary>
    <NonPersistentAttribute()> _
    <DataSourceProperty("StorageOutRowsInRows")> _
    Public Property row_StorageOutRowsInRows As StorageOutRowsInRows
        Get
            Return _row_StorageOutRowsInRows
        End Get
        Set(value As StorageOutRowsInRows)
            SetPropertyValue(Of StorageOutRowsInRows)("row_StorageOutRowsInRows", _row_StorageOutRowsInRows, value)
        End Set
    End Property

    Private _row_QTT As Double
    <NonPersistentAttribute()> _
    Public Property row_QTT As Double
        Get
            Return _row_QTT
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("row_QTT", _row_QTT, value)
        End Set
    End Property

    Private _row_NoteRows As String
    <NonPersistentAttribute()> _
    Public Property row_NoteRows As String
        Get
            Return _row_NoteRows
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("row_NoteRows", _row_NoteRows, value)
        End Set
    End Property

    <BrowsableAttribute(False)> _
    <VisibleInListView(False)> _
    Private ReadOnly Property StorageOutRowsInRows As XPCollection(Of StorageOutRowsInRows)
        Get
            ' Each read builds a new collection over every StorageOutRowsInRows in the session
            ' whose delivered plus pending quantity is still below QTT, whatever its customer.
            ' Example: QTT 10, QTT_To_DeliveryOut 6 and QTT_Will 3 give 9 < 10, so the row is
            ' offered; with QTT_Will 4 the sum is 10 and the row drops out.
            Return New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("(QTT_To_DeliveryOut + QTT_Will) < QTT"))
        End Get
    End Property

End Class
