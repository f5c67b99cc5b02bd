' Defines persistent XPO business objects for warehouses and their incoming stock documents. A
' Storage holds per-warehouse number generators and report links; a StorageInHeader is an incoming
' document tied to one Storage; StorageInRows are its line items, linked through the "StorageIn"
' association. On its first save a header draws its document number from its Storage's
' NumberGeneratorIn, and each row copies its warehouse from the header while saving. After every
' row save, the row rebuilds the StorageComputed total for its warehouse and product from all
' undeleted rows with that pair. The header's non-persistent row_ fields act as an entry buffer
' that AddRows copies into a row, and appearance rules on the header show, hide or disable editors
' and actions by IsEditable, IsStorno and move type.
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' Warehouse record. Its four number generators are required on save and marked NonCloneable, so a
''' copied Storage must be given generators before it can be saved. StorageInHeader.OnSaving depends
''' on NumberGeneratorIn being set.
''' </summary>
<DefaultClassOptions(), NavigationItem("StorageStocks")> _
Public Class Storage
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()

    End Sub
    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' The customer drives the Address lookup, because CustomersFrom_Address is built from it.
    ''' Changing the customer here does not clear an Address already chosen.
    ''' </summary>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' The Address editor offers only the list built by CustomersFrom_Address, so it has nothing to
    ''' pick until a CustomersFrom is set.
    ''' </summary>
    <DataSourceProperty("CustomersFrom_Address")> _
    Public Property Address() As Address
        Get
            Return _Address
        End Get
        Set(ByVal value As Address)
            SetPropertyValue("Address", _Address, value)
        End Set
    End Property
    Private _Address As Address
    ''' <summary>
    ''' ShortName and Description must be non-empty before a Storage can be saved.
    ''' </summary>
    <RuleRequiredField("Storage-ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String
    <RuleRequiredField("Storage-Description", DefaultContexts.Save)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Private _Description As String

    <NonCloneable()> _
    <RuleRequiredField("Storage-NumberGeneratorOut", DefaultContexts.Save)> _
    Public Property NumberGeneratorOut() As NumberGenerator
        Get
            Return _NumberGeneratorOut
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorOut", _NumberGeneratorOut, value)
        End Set
    End Property
    Private _NumberGeneratorOut As NumberGenerator
    ''' <summary>
    ''' StorageInHeader.OnSaving calls this generator to number a new incoming document. It passes
    ''' the generator itself plus two empty strings to GetNewNumber.
    ''' </summary>
    <NonCloneable()> _
    <RuleRequiredField("Storage-NumberGeneratorIn", DefaultContexts.Save)> _
    Public Property NumberGeneratorIn() As NumberGenerator
        Get
            Return _NumberGeneratorIn
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorIn", _NumberGeneratorIn, value)
        End Set
    End Property
    Private _NumberGeneratorIn As NumberGenerator
    ''' <summary>
    ''' Like the two generators above, these are required on save and are not carried over when the
    ''' object is cloned.
    ''' </summary>
    <NonCloneable()> _
    <RuleRequiredField("Storage-NumberGeneratorOutS", DefaultContexts.Save)> _
    Public Property NumberGeneratorOutS() As NumberGenerator
        Get
            Return _NumberGeneratorOutS
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorOutS", _NumberGeneratorOutS, value)
        End Set
    End Property
    Private _NumberGeneratorOutS As NumberGenerator
    <NonCloneable()> _
    <RuleRequiredField("Storage-NumberGeneratorInS", DefaultContexts.Save)> _
    Public Property NumberGeneratorInS() As NumberGenerator
        Get
            Return _NumberGeneratorInS
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGeneratorInS", _NumberGeneratorInS, value)
        End Set
    End Property
    Private _NumberGeneratorInS As NumberGenerator
    ''' <summary>
    ''' The three report links have no validation rule, so a Storage can be saved with any of them
    ''' empty.
    ''' </summary>
    Public Property ReportIn() As ReportData
        Get
            Return _ReportIn
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportIn", _ReportIn, value)
        End Set
    End Property
    Private _ReportIn As ReportData
    Public Property ReportOut() As ReportData
        Get
            Return _ReportOut
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportOut", _ReportOut, value)
        End Set
    End Property
    Private _ReportOut As ReportData
    Public Property ReportInventory() As ReportData
        Get
            Return _ReportInventory
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportInventory", _ReportInventory, value)
        End Set
    End Property
    Private _ReportInventory As ReportData
    <VisibleInListView(False)> _
    Private ReadOnly Property CustomersFrom_Address() As XPCollection(Of Address)
        Get
            ' "Oid<>Oid" matches no record, so the collection starts empty. It is then filled
            ' by hand with the customer's two main addresses and every CustomersAddress linked
            ' to that customer. Without a CustomersFrom the lookup stays empty.
            Dim result As New XPCollection(Of Address)(Session, CriteriaOperator.Parse("Oid<>Oid"))
            If CustomersFrom Is Nothing Then
                Return result
            End If
            ' The customer's two main addresses go in first, followed by the addresses found
            ' through CustomersAddress, in the order the query returns them.
            result.Add(CustomersFrom.Address1)
            result.Add(CustomersFrom.Address2)
            ' Links are matched on the customer's key, Customers.Oid, and each matching link
            ' contributes its Address to the list.
            Dim YearList As New XPCollection(Of CustomersAddress)(Session, CriteriaOperator.Parse("Customers.Oid=?", CustomersFrom.Oid))
            For Each current As CustomersAddress In YearList
                result.Add(current.Address)
            Next
            Return result
        End Get
    End Property
End Class

''' <summary>
''' In the detail view, IsEditable False disables every item and hides or disables the row_ entry
''' editors and the table actions. Move type 6 hides the table and PDA actions and the row_ editors,
''' and shows StorageFrom and the transfer actions instead.
''' </summary>
<Appearance("Disabled properties when IsEditable=False", Context:="DetailView", TargetItems:="*", Enabled:=False, Criteria:="IsEditable = False")> _
<Appearance("Hide row_ properties when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", Visibility:=ViewItemVisibility.Hide, TargetItems:="row_Products;row_QTT_WILL;row_PacketNumber;row_SerialNumber;row_Weight")> _
<Appearance("Disable aToTable_StorageIn", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aToTable_StorageIn", Enabled:=False)> _
<Appearance("Hide aToTable_StorageIn", AppearanceItemType.Action, "StorageMoveType.MoveType=6", TargetItems:="aToTable_StorageIn", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide aStorageInFromPdaCollection", AppearanceItemType.Action, "StorageMoveType.MoveType=6", TargetItems:="aStorageInFromPdaCollection", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable aToTableD_SIH", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aToTableD_SIH", Enabled:=False)> _
<Appearance("Hide Item3 StorageOutHeader", AppearanceItemType.LayoutItem, "IsNull(Storage) Or IsNull(DocumentNumber) Or IsNull(StorageMoveType)", TargetItems:="Item3", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable StorageInRows when IsStorno=True", AppearanceItemType.ViewItem, "IsStorno=True", Enabled:=False, TargetItems:="StorageInRows")> _
<Appearance("Hide row_PacketNumber when row_Products.ProductType!=2", AppearanceItemType.ViewItem, "row_Products.ProductType!=2", TargetItems:="row_PacketNumber", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide row_SerialNumber when row_Products.ProductType!=1", AppearanceItemType.ViewItem, "row_Products.ProductType!=1", TargetItems:="row_SerialNumber", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide StorageFrom property when StorageMoveType.MoveType<>6", AppearanceItemType.ViewItem, "StorageMoveType.MoveType<>6", TargetItems:="StorageFrom", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide aStorageInHeader_InsertInventoryTransfer when StorageMoveType.MoveType<>6",
    AppearanceItemType.Action,
    "StorageMoveType.MoveType<>6",
    Visibility:=ViewItemVisibility.Hide,
    TargetItems:="aStorageInHeader_InsertInventoryTransfer,aStorageInHeader_InsertInventoryTransfer_FIFO,aCheckInventoryTransfer")> _
<Appearance("Hide row_ properties when StorageMoveType.MoveType<>6", AppearanceItemType.ViewItem, "StorageMoveType.MoveType=6", TargetItems:="row_Weight;row_Products;row_QTT_WILL;row_PacketNumber;row_SerialNumber", Visibility:=ViewItemVisibility.Hide)> _
<DefaultClassOptions(), NavigationItem("StorageTransactions")> _
Public Class StorageInHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Numbering happens at save time, and only when DocumentNumber is blank, so a number typed in
    ''' by hand is kept. The call needs Storage and its NumberGeneratorIn to be set.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If String.IsNullOrEmpty(DocumentNumber) Then
            DocumentNumber = _Storage.NumberGeneratorIn.GetNewNumber(_Storage.NumberGeneratorIn, "", "")
            ' ConnectInfo takes the new document number only when it is empty, and only in the
            ' same save that assigns that number.
            If String.IsNullOrEmpty(ConnectInfo) Then
                ConnectInfo = DocumentNumber
            End If
        End If
        ' The creation stamps are written once, on the first save. The current user is loaded
        ' again by key in this header's session, because XPO objects from another session cannot
        ' be assigned to a property here.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' CreateDate is filled as soon as the object is built, which satisfies its required rule
        ' unless a user clears it. ObjectCreated, by contrast, records the first save.
        CreateDate = GetSQLTime(Session)
    End Sub
    ''' <summary>
    ''' Only move types whose Storage equals this header's Storage are offered. ImmediatePostData
    ''' pushes a change to the object at once, so the move-type appearance rules re-evaluate right
    ''' away.
    ''' </summary>
    <RuleRequiredField("StorageInHeader-StorageMoveType", DefaultContexts.Save)> _
    <DataSourceCriteriaAttribute("Storage='@This.Storage'")> _
    <ImmediatePostData()> _
    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue("StorageMoveType", _StorageMoveType, value)
        End Set
    End Property
    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' This pairs with StorageInRows.StorageInHeader under the name "StorageIn". A row whose header
    ''' reference points here appears in this collection.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("StorageIn", GetType(StorageInRows))> _
    Public ReadOnly Property StorageInRows() As XPCollection(Of StorageInRows)
        Get
            Return GetCollection(Of StorageInRows)("StorageInRows")
        End Get
    End Property
    ''' <summary>
    ''' DocumentNumber stays empty on a new header until OnSaving fills it.
    ''' </summary>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Private _ConnectInfo As String
    ''' <summary>
    ''' Storage is required. OnSaving numbers the document from it, and every row copies it on save.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property
    Private _Storage As Storage
    ''' <summary>
    ''' StorageFrom is required only when the move type is 6. For other move types it may stay
    ''' empty, and an appearance rule hides it.
    ''' </summary>
    <ImmediatePostData()> _
    <RuleRequiredField("StorageInHeader - StorageFrom", DefaultContexts.Save, TargetCriteria:="StorageMoveType.MoveType=6")> _
    Public Property StorageFrom() As Storage
        Get
            Return _StorageFrom
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("StorageFrom", _StorageFrom, value)
        End Set
    End Property
    Private _StorageFrom As Storage
    <RuleRequiredField("StorageInHeader-CreateDate", DefaultContexts.Save)> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("CreateDate", _CreateDate, value)
        End Set
    End Property
    Private _CreateDate As DateTime
    ''' <summary>
    ''' Active defaults to True. AddRows copies nothing into a row while the header is inactive.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property
    Private _Active As Boolean = True
    ''' <summary>
    ''' The creation stamps are NonCloneable, so a copied header gets fresh values from OnSaving on
    ''' its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    ''' <summary>
    ''' When IsStorno is True, an appearance rule disables the StorageInRows editor.
    ''' </summary>
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property
    Private _IsStorno As Boolean = False
    ''' <summary>
    ''' IsEditable defaults to True. When False, it disables every detail item, hides the row_
    ''' editors, and also switches off the quantity range check below.
    ''' </summary>
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property
    Private _IsEditable As Boolean = True
    <Browsable(False)> _
    Public Property IsFinalized() As Boolean
        Get
            Return _IsFinalized
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsFinalized", _IsFinalized, value)
        End Set
    End Property
    Private _IsFinalized As Boolean = False
    Public Property RecipeExecutionSimple() As RecipeExecutionSimple
        Get
            Return _RecipeExecutionSimple
        End Get
        Set(ByVal value As RecipeExecutionSimple)
            SetPropertyValue("RecipeExecutionSimple", _RecipeExecutionSimple, value)
        End Set
    End Property
    Private _RecipeExecutionSimple As RecipeExecutionSimple
    Public Property StoragePDACollectionHeader() As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(ByVal value As StoragePDACollectionHeader)
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property
    Private _StoragePDACollectionHeader As StoragePDACollectionHeader
    ''' <summary>
    ''' The row_ fields are a non-persistent entry buffer. They are never stored, are checked only
    ''' in the aToTable_StorageIn_Context rule context, and AddRows copies them into a new
    ''' StorageInRows.
    ''' </summary>
    <NonPersistent()> _
    <RuleRequiredField("StorageInHeader-row_Products", "aToTable_StorageIn_Context")> _
    <VisibleInListView(False)> _
    <ImmediatePostData()> _
    Public Property row_Products() As Products
        Get
            Return _row_Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("row_Products", _row_Products, value)
        End Set
    End Property
    Private _row_Products As Products
    ''' <summary>
    ''' While the header is editable, this context rejects zero and negative quantities. For
    ''' example, 0 fails and 0.0001 passes.
    ''' </summary>
    <NonPersistent()> _
    <RuleRange("StorageInHeader-row_QTT_Will", "aToTable_StorageIn_Context", 0.0001, Double.MaxValue, TargetCriteria:="IsEditable=True")> _
    <VisibleInListView(False)> _
    Public Property row_QTT_WILL() As Double
        Get
            Return _row_QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_QTT_Will", _row_QTT_Will, value)
        End Set
    End Property
    Private _row_QTT_Will As Double
    <NonPersistent()> _
    <VisibleInListView(False)> _
    Public Property row_PacketNumber() As String
        Get
            Return _row_PacketNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_PacketNumber", _row_PacketNumber, value)
        End Set
    End Property
    Private _row_PacketNumber As String
    <NonPersistent()> _
    <VisibleInListView(False)> _
    Public Property row_SerialNumber() As String
        Get
            Return _row_SerialNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_SerialNumber", _row_SerialNumber, value)
        End Set
    End Property
    Private _row_SerialNumber As String
    <NonPersistent()> _
    <VisibleInListView(False)> _
    Public Property row_Weight() As Double
        Get
            Return _row_Weight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_Weight", _row_Weight, value)
        End Set
    End Property
    Private _row_Weight As Double
    ''' <summary>
    ''' The weight mode travels with row_Weight into the row's WeightMode when AddRows runs.
    ''' </summary>
    <NonPersistent()> _
    Public Property row_WeightMode() As eWeightMode
        Get
            Return _row_WeightMode
        End Get
        Set(ByVal value As eWeightMode)
            SetPropertyValue("row_WeightMode", _row_WeightMode, value)
        End Set
    End Property
    Private _row_WeightMode As eWeightMode
End Class

''' <summary>
''' One line item of an incoming document. DefaultProperty makes the product its display text, and
''' CreatableItem(False) keeps it off the New menu, so rows are created through code such as
''' AddRows.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DefaultProperty("Products")> _
Public Class StorageInRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument112834.aspx).
    End Sub

    ''' <summary>
    ''' Storage is copied from the header on every save, so the row follows the header's current
    ''' warehouse. A row with no header keeps whatever Storage it already had.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If StorageInHeader IsNot Nothing Then
            Storage = StorageInHeader.Storage
        End If
    End Sub
    ''' <summary>
    ''' After each save, the total for this row's Storage and Products pair is rebuilt from scratch
    ''' rather than adjusted by a difference. Only rows not marked deleted are summed.
    ''' </summary>
    Protected Overrides Sub OnSaved()
        MyBase.OnSaved()
        Dim dc As New XPCollection(Of StorageInRows)(Session, CriteriaOperator.Parse("Storage=? and Products=? AND IsNull(GCRecord)=True", Storage, Products))
        ' An existing total is zeroed so the loop below can accumulate into it. QTTReserved is
        ' zeroed but not summed again, so it ends at 0.
        Dim sc As StorageComputed = Session.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? and Products=?", Storage, Products))
        If sc IsNot Nothing Then
            sc.QTTFree = 0
            sc.QTTReserved = 0
            sc.QTTReservedIn = 0
            sc.QTTReservedOut = 0
        Else
            ' A missing total is created on the first save for this warehouse and product
            ' pair. Its warehouse comes from Storage, which OnSaving copies from the header
            ' when there is one.
            sc = New StorageComputed(Session)
            sc.Storage = Storage
            sc.Products = Products
        End If
        ' Example: a row with QTT 10, QTT_Out 3 and QTT_Out_Will 2, plus a row with QTT 5 and
        ' QTT_Will 4, gives QTTFree (10-3-2)+(5-0-0)=10, QTTReservedIn 4 and QTTReservedOut 2.
        For Each sr As StorageInRows In dc
            sc.QTTFree += sr.QTT - sr.QTT_Out - sr.QTT_Out_Will
            sc.QTTReservedIn += sr.QTT_Will
            sc.QTTReservedOut += sr.QTT_Out_Will
        Next
        ' The total is saved explicitly. When no session-wide save is in progress, the session's
        ' transaction is committed here as well.
        sc.Save()
        If Not Session.IsObjectsSaving Then
            Session.CommitTransaction()
        End If
    End Sub
    ''' <summary>
    ''' Fills this row from the header's row_ buffer and attaches it to the header. Nothing happens
    ''' if the header is missing, has no row_Products, or is inactive. The buffer is copied but not
    ''' cleared, so the header keeps its row_ values.
    ''' </summary>
    Public Sub AddRows(ByVal _p_StorageInHeader As StorageInHeader)
        If _p_StorageInHeader IsNot Nothing AndAlso _p_StorageInHeader.row_Products IsNot Nothing AndAlso _p_StorageInHeader.Active = True Then
            Me.StorageInHeader = _p_StorageInHeader
            Me.Products = _p_StorageInHeader.row_Products
            Me.QTT_Will = _p_StorageInHeader.row_QTT_WILL
            Me.PacketNumber = _p_StorageInHeader.row_PacketNumber
            Me.SerialNumber = _p_StorageInHeader.row_SerialNumber
            Me.Weight = _p_StorageInHeader.row_Weight
            Me.WeightMode = _p_StorageInHeader.row_WeightMode
            ' The index follows the header's current row count at this point: 0 rows gives 1, and
            ' 3 rows gives 3.
            If _p_StorageInHeader.StorageInRows.Count = 0 Then
                Me.RowIndex = 1
            Else
                Me.RowIndex = _p_StorageInHeader.StorageInRows.Count
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closes the gap this row leaves: each sibling with a higher RowIndex moves down by one. For
    ''' example, removing index 2 from 1,2,3,4 turns 3 and 4 into 2 and 3. The method needs
    ''' StorageInHeader to be set, and it does not detach or delete this row.
    ''' </summary>
    Public Sub RemoveRows()
        For Each _v_rows As StorageInRows In Me.StorageInHeader.StorageInRows
            If _v_rows.RowIndex > Me.RowIndex Then
                _v_rows.RowIndex -= 1
            End If
        Next
    End Sub
    'INDEX
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _RowIndex As Long

    ''' <summary>
    ''' Setting this reference places the row in the header's StorageInRows through the "StorageIn"
    ''' association.
    ''' </summary>
    <Association("StorageIn", GetType(StorageInHeader))> _
    Public Property StorageInHeader() As StorageInHeader
        Get
            Return _StorageInHeader
        End Get
        Set(ByVal value As StorageInHeader)
            SetPropertyValue("StorageInHeader", _StorageInHeader, value)
        End Set
    End Property
    Private _StorageInHeader As StorageInHeader
    ''' <summary>
    ''' Products is required. Together with Storage, it selects which StorageComputed total OnSaved
    ''' rebuilds.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    Private _Products As Products
    ''' <summary>
    ''' QTT is the base of QTTFree in OnSaved. AddRows leaves it at its current value and fills only
    ''' QTT_Will.
    ''' </summary>
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property
    Private _QTT As Double
    ''' <summary>
    ''' QTT_Will is summed into QTTReservedIn. AddRows fills it from the header's row_QTT_WILL.
    ''' </summary>
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Will", _QTT_Will, value)
        End Set
    End Property
    Private _QTT_Will As Double = 0
    ''' <summary>
    ''' QTT_Out and QTT_Out_Will are both subtracted from QTT for QTTFree. QTT_Out_Will is also
    ''' summed into QTTReservedOut.
    ''' </summary>
    Public Property QTT_Out() As Double
        Get
            Return _QTT_Out
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Out", _QTT_Out, value)
        End Set
    End Property
    Private _QTT_Out As Double = 0
    Public Property QTT_Out_Will() As Double
        Get
            Return _QTT_Out_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Out_Will", _QTT_Out_Will, value)
        End Set
    End Property
    Private _QTT_Out_Will As Double = 0
    ''' <summary>
    ''' The overstored quantities are not part of the totals OnSaved computes.
    ''' </summary>
    Public Property QTT_Overstored() As Double
        Get
            Return _QTT_Overstored
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Overstored", _QTT_Overstored, value)
        End Set
    End Property
    Private _QTT_Overstored As Double = 0
    Public Property QTT_Overstor() As Double
        Get
            Return _QTT_Overstor
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Overstor", _QTT_Overstor, value)
        End Set
    End Property
    Private _QTT_Overstor As Double = 0

    Public Property QTT_Overstored_Will() As Double
        Get
            Return _QTT_Overstored_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Overstored_Will", _QTT_Overstored_Will, value)
        End Set
    End Property
    Private _QTT_Overstored_Will As Double = 0
    Public Property QTT_Overstor_Will() As Double
        Get
            Return _QTT_Overstor_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Overstor_Will", _QTT_Overstor_Will, value)
        End Set
    End Property
    Private _QTT_Overstor_Will As Double = 0
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property
    Private _Active As Boolean = True

    Public Property OnStorno() As Boolean
        Get
            Return _OnStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("OnStorno", _OnStorno, value)
        End Set
    End Property
    Private _OnStorno As Boolean

    Public Property DeliveryNoteInRows() As DeliveryNoteInRows
        Get
            Return _DeliveryNoteInRows
        End Get
        Set(ByVal value As DeliveryNoteInRows)
            SetPropertyValue("DeliveryNoteInRows", _DeliveryNoteInRows, value)
        End Set
    End Property
    Private _DeliveryNoteInRows As DeliveryNoteInRows
    Public Property PacketNumber() As String
        Get
            Return _PacketNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PacketNumber", _PacketNumber, value)
        End Set
    End Property
    Private _PacketNumber As String
    Public Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SerialNumber", _SerialNumber, value)
        End Set
    End Property
    Private _SerialNumber As String
    Public Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Weight", _Weight, value)
        End Set
    End Property
    Private _Weight As Double
    Public Property WeightMode() As eWeightMode
        Get
            Return _WeightMode
        End Get
        Set(ByVal value As eWeightMode)
            SetPropertyValue("WeightMode", _WeightMode, value)
        End Set
    End Property
    Private _WeightMode As eWeightMode
    ''' <summary>
    ''' Storage is hidden from the UI and filled from the header by OnSaving. Together with
    ''' Products, it keys the StorageComputed total.
    ''' </summary>
    <Browsable(False)> _
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property
    Private _Storage As Storage
    Public Property StorageInRowsFrom() As StorageInRows
        Get
            Return _StorageInRowsFrom
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue("StorageInRowsFrom", _StorageInRowsFrom, value)
        End Set
    End Property
    Private _StorageInRowsFrom As StorageInRows

    Public Property AveragePriceInHUF() As Double
        Get
            Return _AveragePriceInHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AveragePriceInHUF", _AveragePriceInHUF, value)
        End Set
    End Property
    Private _AveragePriceInHUF As Double
    ''' <summary>
    ''' A new collection is built on each read, querying StorageOutRowsInRows whose StorageInRows is
    ''' this row. It is not an association collection, so adding to it does not link an item to this
    ''' row.
    ''' </summary>
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property StorageOutRowsInRows() As XPCollection(Of StorageOutRowsInRows)
        Get
            Return New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("StorageInRows=?", Me))
        End Get
    End Property
End Class
