' Defines the persistent documents for issuing stock out of a storage, for a DevExpress XPO and
' XAF application. A StorageOutHeader owns its StorageOutRows through the "StorageOut"
' association, and each row owns its StorageOutRowsInRows links through the "StorageOutIn"
' association. The header stamps CreateDate when it is first constructed, and fills in the
' document number, creation time and creating user when it is saved. The Storage and StorageTo
' setters copy a storage's CustomersFrom into Customers for InventoryTransfer moves. The
' non-persistent row_ fields act as an entry buffer for the next row and are checked only in the
' "aToTable_StorageOut_Context" validation context. StorageOutCirculation is a separate record
' holding twelve monthly figures and a total per storage, product and year.
Imports System
Imports System.ComponentModel

Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The appearance rules drive the detail view. IsEditable = False locks every item, hides the Item1
''' layout item and hides all the row_ entry fields. DocumentNumber is always disabled because its
''' criteria 1=1 is always true. Item3 stays hidden until Storage, DocumentNumber, CustomersFrom,
''' StorageMoveType and Customers are all set, and DocumentNumber is normally filled only in
''' OnSaving. StorageTo is shown and Customers is disabled only when MoveType is 6. row_OutMode 0
''' shows the row_StorageComputed picker; any other value shows the row_StorageInRows picker.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem("StorageTransactions")> _
<Appearance("Disable properties when IsEditable = False", TargetItems:="*", Criteria:="IsEditable = False", Enabled:=False, Context:="DetailView")> _
<Appearance("Disable DocumentNumber all time StorageOutHeader", TargetItems:="DocumentNumber", Criteria:="1=1", Enabled:=False, Context:="DetailView")> _
<Appearance("Hide Row Data", AppearanceItemType.LayoutItem, "IsEditable = False", TargetItems:="Item1", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide Item3 StorageOutHeader", AppearanceItemType.LayoutItem, "IsNull(Storage) Or IsNull(DocumentNumber) Or IsNull(CustomersFrom) Or IsNull(StorageMoveType) Or IsNull(Customers)", TargetItems:="Item3", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable Storage, CustomersFrom, StorageMoveType when IsFinalized=True", TargetItems:="Storage;CustomersFrom;StorageMoveType", Criteria:="IsFinalized=True", Enabled:=False)> _
<Appearance("Hide StorageTo property when StorageMoveType.MoveType<>6", TargetItems:="StorageTo", Criteria:="StorageMoveType.MoveType<>6", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Disable Customers property when StorageMoveType.MoveType=6", TargetItems:="Customers", Criteria:="StorageMoveType.MoveType=6", Enabled:=False)> _
<Appearance("Hide row_StorageInRows properties when row_OutMode=0", TargetItems:="row_StorageInRows", Criteria:="row_OutMode=0", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide row_StorageComputed properties when row_OutMode<>0", TargetItems:="row_StorageComputed", Criteria:="row_OutMode<>0", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide row_ properties when IsEditable=False", TargetItems:="row_OutMode;row_QTT;row_QTT_Will;row_StorageComputed;row_StorageInRows", Criteria:="IsEditable=False", Visibility:=ViewItemVisibility.Hide)> _
Public Class StorageOutHeader
    Inherits BaseObject  '/////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT



    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for loaded ones, so
    ''' CreateDate is taken from GeneralFunction.GetSQLTime once and is then kept across later
    ''' loads.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        CreateDate = GeneralFunction.GetSQLTime(Session)
    End Sub
    ''' <summary>
    ''' Assigns a number only while DocumentNumber is still empty, so a number typed in or assigned
    ''' earlier is never replaced on a later save. The code reads _Storage.NumberGeneratorOut, so
    ''' Storage must be set; the Save rule on Storage requires that.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If String.IsNullOrEmpty(DocumentNumber) Then
            ' Writing the backing field directly bypasses SetPropertyValue, so no property-changed
            ' notification is raised for the generated number. The generator object is passed to
            ' its own GetNewNumber together with two empty strings.
            _DocumentNumber = _Storage.NumberGeneratorOut.GetNewNumber(_Storage.NumberGeneratorOut, "", "")
        End If
        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT +++
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' Loads the current security user by its key inside this object's own Session, so the
            ' stored reference belongs to the same session as the header.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT ---
    End Sub

    Private _StorageMoveType As StorageMoveType
    ''' <summary>
    ''' ImmediatePostData posts every change at once, so the MoveType-based appearance rules and the
    ''' Storage and StorageTo setters see the new move type straight away. The lookup lists only
    ''' move types whose Storage matches this header's Storage.
    ''' </summary>
    <ImmediatePostData()> _
    <RuleRequiredField("StorageOutHeader-StorageMoveType", DefaultContexts.Save)> _
    <DataSourceCriteria("Storage='@This.Storage'")> _
    Public Property StorageMoveType() As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue("StorageMoveType", _StorageMoveType, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    <ImmediatePostData()> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Private _Storage As Storage
    ''' <summary>
    ''' Required on save. The lookup is limited to storages sharing this header's CustomersFrom.
    ''' </summary>
    <ImmediatePostData()> _
    <RuleRequiredField("", DefaultContexts.Save)> _
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
            ' Propagation runs only for user or code edits, not while XPO is loading or saving
            ' objects, so reading a stored header never overwrites its saved Customers. The
            ' non-short-circuit And evaluates both flags, which is harmless here.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.StorageMoveType IsNot Nothing Then
                    ' Only InventoryTransfer moves copy the storage's owner into Customers, and
                    ' only when StorageMoveType is already set. Picking the storage first and the
                    ' move type afterwards copies nothing. Example: with move type
                    ' InventoryTransfer and a storage whose CustomersFrom is C, Customers becomes
                    ' C.
                    If Me.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                        If value IsNot Nothing Then
                            Me.Customers = value.CustomersFrom
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Private _StorageTo As Storage
    ''' <summary>
    ''' This field is required on save only when MoveType is 6, and it is hidden otherwise. Its
    ''' lookup uses the same CustomersFrom filter as Storage.
    ''' </summary>
    <ImmediatePostData()> _
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")> _
    <RuleRequiredField("StorageOutHeader - StorageTo", DefaultContexts.Save, TargetCriteria:="StorageMoveType.MoveType=6")> _
    Public Property StorageTo() As Storage
        Get
            Return _StorageTo
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("StorageTo", _StorageTo, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.StorageMoveType IsNot Nothing AndAlso Me.StorageMoveType.MoveType = eMoveType.InventoryTransfer Then
                    ' Unlike the Storage setter, clearing StorageTo also clears Customers. Because
                    ' both setters write Customers, whichever of Storage or StorageTo was set last
                    ' decides its value for a transfer.
                    If value Is Nothing Then
                        Me.Customers = Nothing
                    Else
                        Me.Customers = value.CustomersFrom
                    End If
                End If
            End If
        End Set
    End Property


    Private _CreateDate As Date
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("CreateDate", _CreateDate, value)
        End Set
    End Property

    ''' <summary>
    ''' New headers start active.
    ''' </summary>
    Private _Active As Boolean = True
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT +++
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    ''' <summary>
    ''' Dim at class level declares a Private field.
    ''' </summary>
    Dim _ObjectCreated As Date

    ''' <summary>
    ''' Not copied by cloning, for the same reason as ObjectCreated; it is set together with it in
    ''' OnSaving.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Dim _UserCreated As User
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT ---


    Private _IsStorno As Boolean = False
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property


    ''' <summary>
    ''' Starts True. Setting it to False makes the appearance rules disable the whole detail view
    ''' and hide the row_ entry fields, and it limits the row_QTT_Will range rule to editable
    ''' headers.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    Private _IsFinalized As Boolean = False
    ''' <summary>
    ''' Hidden from the UI. When True, the appearance rules lock Storage, CustomersFrom and
    ''' StorageMoveType.
    ''' </summary>
    <Browsable(False)> _
    Public Property IsFinalized() As Boolean
        Get
            Return _IsFinalized
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsFinalized", _IsFinalized, value)
        End Set
    End Property

    Private _RecipeExecutionSimple As RecipeExecutionSimple
    Public Property RecipeExecutionSimple() As RecipeExecutionSimple
        Get
            Return _RecipeExecutionSimple
        End Get
        Set(ByVal value As RecipeExecutionSimple)
            SetPropertyValue("RecipeExecutionSimple", _RecipeExecutionSimple, value)
        End Set
    End Property

    Private _WorkSheet_Header As WorkSheet_Header
    ''' <summary>
    ''' The lookup offers only worksheets with the same CustomersFrom and Customers as this header
    ''' and whose WorkSheetState is not 1.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and Customers='@This.Customers' and WorkSheetState<>1")> _
    Public Property WorkSheet_Header() As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(ByVal value As WorkSheet_Header)
            SetPropertyValue("WorkSheet_Header", _WorkSheet_Header, value)
        End Set
    End Property

    Private _StoragePDACollectionHeader As StoragePDACollectionHeader
    Public Property StoragePDACollectionHeader() As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(ByVal value As StoragePDACollectionHeader)
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property

    Private _ConnectInfo As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property

#Region "row_ field"
    ''' <summary>
    ''' The row_ members are NonPersistent, so they are never stored and start at their defaults
    ''' each time a header is loaded. ImmediatePostData on row_OutMode swaps the visible source
    ''' picker as soon as the mode changes.
    ''' </summary>
    Private _row_OutMode As eOutMode
    <NonPersistent()> _
    <ImmediatePostData()> _
    Public Property row_OutMode() As eOutMode
        Get
            Return _row_OutMode
        End Get
        Set(ByVal value As eOutMode)
            SetPropertyValue("row_OutMode", _row_OutMode, value)
        End Set
    End Property
    <NonPersistent()> _
    <VisibleInListView(False)> _
    Public Property row_QTT() As Double
        Get
            Return _row_QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Row_QTT", _row_QTT, value)
        End Set
    End Property
    Private _row_QTT As Double
    ''' <summary>
    ''' The range rule requires a value of at least 0.0001, but only in the
    ''' "aToTable_StorageOut_Context" context and only while IsEditable is True, so a normal save
    ''' never checks it.
    ''' </summary>
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRange("StorageOutHeader-row_QTT_Will", "aToTable_StorageOut_Context", 0.0001, Double.MaxValue, TargetCriteria:="IsEditable=True")> _
    Public Property row_QTT_Will() As Double
        Get
            Return _row_QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Row_QTT_Will", _row_QTT_Will, value)
        End Set
    End Property
    Private _row_QTT_Will As Double

    Private _row_StorageComputed As StorageComputed
    ''' <summary>
    ''' Required in the entry context only when row_OutMode is 0. The lookup lists computed stock of
    ''' this header's Storage.
    ''' </summary>
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <DataSourceCriteria("Storage = '@This.Storage'")> _
    <ImmediatePostData()> _
    <RuleRequiredField("StorageOutHeader-row_StorageComputed", "aToTable_StorageOut_Context", TargetCriteria:="row_OutMode=0")> _
    Public Property row_StorageComputed() As StorageComputed
        Get
            Return _row_StorageComputed
        End Get
        Set(ByVal value As StorageComputed)
            SetPropertyValue("Row_StorageComputed", _row_StorageComputed, value)
        End Set
    End Property

    Private _row_StorageInRows As StorageInRows
    ''' <summary>
    ''' Required in the entry context for any row_OutMode other than 0. The lookup lists only
    ''' incoming rows of the same storage that still have quantity left; for example, a row with QTT
    ''' 10 and QTT_Out 10 is excluded, while one with QTT_Out 7 is offered.
    ''' </summary>
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <DataSourceCriteria("StorageInHeader.Storage = '@This.Storage' and QTT>QTT_Out")> _
    <RuleRequiredField("StorageOutHeader-row_StorageInRows", "aToTable_StorageOut_Context", TargetCriteria:="row_OutMode<>0")> _
    Public Property row_StorageInRows() As StorageInRows
        Get
            Return _row_StorageInRows
        End Get
        Set(ByVal value As StorageInRows)
            SetPropertyValue("row_StorageInRows", _row_StorageInRows, value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This is the owning side of "StorageOut"; it pairs with StorageOutRows.StorageOutHeader, and
    ''' XPO keeps both ends in sync.
    ''' </summary>
    <Association("StorageOut", GetType(StorageOutRows)), VisibleInListView(False)> _
    Public ReadOnly Property StorageOutRows() As XPCollection(Of StorageOutRows)
        Get
            Return GetCollection(Of StorageOutRows)("StorageOutRows")
        End Get
    End Property

    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property StorageOutRowsInRows() As XPCollection(Of StorageOutRowsInRows)
        Get
            ' The criteria 1=2 is never true, so the collection loads nothing from the database
            ' and holds only what the loops add. It is rebuilt on every read and never cached.
            ' Example: two rows with 3 and 1 links yield 4 items.
            Dim newXPCollection = New XPCollection(Of StorageOutRowsInRows)(Session, CriteriaOperator.Parse("1=2"))
            For Each oStorageOutRows As StorageOutRows In Me.StorageOutRows
                For Each oStorageOutRowsInRows As StorageOutRowsInRows In oStorageOutRows.StorageOutRowsInRows
                    newXPCollection.Add(oStorageOutRowsInRows)
                Next
            Next
            Return newXPCollection
        End Get
    End Property
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property StorageInRows() As XPCollection(Of StorageInRows)
        Get
            ' Built the same way as StorageOutRowsInRows, but it collects the incoming row that
            ' each link points to rather than the link itself.
            Dim newXPCollection = New XPCollection(Of StorageInRows)(Session, CriteriaOperator.Parse("1=2"))
            For Each oStorageOutRows As StorageOutRows In Me.StorageOutRows
                For Each oStorageOutRowsInRows As StorageOutRowsInRows In oStorageOutRows.StorageOutRowsInRows
                    newXPCollection.Add(oStorageOutRowsInRows.StorageInRows)
                Next
            Next
            Return newXPCollection
        End Get
    End Property
End Class

''' <summary>
''' The class is hidden from navigation and cannot be created from the UI, so rows are expected to
''' be created in code for a header.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class StorageOutRows
    Inherits BaseObject '/////////////////////////////////////////////////////////////////////////// CHANGEBASEOBJECT

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' New rows start with zero quantities, no reversal flag and RowIndex -1, so a row that has not
    ''' been positioned yet is distinguishable from index 0.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.

        QTT = 0
        QTT_Will = 0
        QTT_To_DeliveryOut = 0
        OnStorno = False
        RowIndex = -1

    End Sub
    ''' <summary>
    ''' All three quantities are rounded to 4 decimals just before each save, with midpoints going
    ''' away from zero. Example: 0.12346 is stored as 0.1235 and -0.12346 as -0.1235.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        QTT = Math.Round(QTT, 4, MidpointRounding.AwayFromZero)
        QTT_To_DeliveryOut = Math.Round(QTT_To_DeliveryOut, 4, MidpointRounding.AwayFromZero)
        QTT_Will = Math.Round(QTT_Will, 4, MidpointRounding.AwayFromZero)

    End Sub
    ''' <summary>
    ''' Closes the gap left by this row by shifting every later sibling down one place; this row's
    ''' own index is untouched. Example: with indices 0,1,2,3 and this row at 1, the rows at 2 and 3
    ''' become 1 and 2. StorageOutHeader must be set, and the row still has to be removed
    ''' separately.
    ''' </summary>
    Sub RemoveRows()
        Dim oSO As StorageOutRows
        For Each oSO In StorageOutHeader.StorageOutRows
            If oSO.RowIndex > Me.RowIndex Then
                oSO.RowIndex -= 1L
            End If
        Next
    End Sub

    Private _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _StorageOutHeader As StorageOutHeader
    ''' <summary>
    ''' This is the child end of "StorageOut". Setting it adds the row to that header's
    ''' StorageOutRows collection.
    ''' </summary>
    <Association("StorageOut", GetType(StorageOutHeader))> _
    Public Property StorageOutHeader() As StorageOutHeader
        Get
            Return _StorageOutHeader
        End Get
        Set(ByVal value As StorageOutHeader)
            SetPropertyValue("StorageOutHeader", _StorageOutHeader, value)
        End Set
    End Property

    Private _StorageComputed As StorageComputed
    ''' <summary>
    ''' The lookup lists only computed stock of the parent header's storage.
    ''' </summary>
    <DataSourceCriteria("Storage = '@This.StorageOutHeader.Storage'")> _
    Public Property StorageComputed() As StorageComputed
        Get
            Return _StorageComputed
        End Get
        Set(ByVal value As StorageComputed)
            SetPropertyValue("StorageComputed", _StorageComputed, value)
        End Set
    End Property

    Private _OrderInRows As OrderInRows
    Public Property OrderInRows() As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(ByVal value As OrderInRows)
            SetPropertyValue("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    Private _QTT As Double
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property

    Private _QTT_Will As Double
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property QTT_Will() As Double
        Get
            Return _QTT_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Will", _QTT_Will, value)
        End Set
    End Property

    Private _QTT_To_DeliveryOut As Double
    Public Property QTT_To_DeliveryOut() As Double
        Get
            Return _QTT_To_DeliveryOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_To_DeliveryOut", _QTT_To_DeliveryOut, value)
        End Set
    End Property

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _OnStorno As Boolean = False
    Public Property OnStorno() As Boolean
        Get
            Return _OnStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("OnStorno", _OnStorno, value)
        End Set
    End Property

    ''' <summary>
    ''' The owning end of "StorageOutIn". The header's StorageOutRowsInRows and StorageInRows
    ''' collections are built by walking this collection for every row.
    ''' </summary>
    <Association("StorageOutIn", GetType(StorageOutRowsInRows))> _
    <VisibleInListView(False)> _
    Public ReadOnly Property StorageOutRowsInRows() As XPCollection(Of StorageOutRowsInRows)
        Get
            Return GetCollection(Of StorageOutRowsInRows)("StorageOutRowsInRows")
        End Get
    End Property

End Class


''' <summary>
''' One record per CirculationType, Storage, Products and YearExecution, holding Month01 through
''' Month12 and a Total. Nothing in this class sums the months into Total; every value is stored
''' exactly as it is set. The class is hidden from navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class StorageOutCirculation
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CirculationType As eCirculationType
    Public Property CirculationType() As eCirculationType
        Get
            Return _CirculationType
        End Get
        Set(value As eCirculationType)
            SetPropertyValue("CirculationType", _CirculationType, value)
        End Set
    End Property
    Private _Storage As Storage
    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _YearExecution As Long
    Public Property YearExecution() As Long
        Get
            Return _YearExecution
        End Get
        Set(value As Long)
            SetPropertyValue("YearExecution", _YearExecution, value)
        End Set
    End Property

    Private _Month01 As Double
    Public Property Month01() As Double
        Get
            Return _Month01
        End Get
        Set(value As Double)
            SetPropertyValue("Month01", _Month01, value)
        End Set
    End Property

    Private _Month02 As Double
    Public Property Month02() As Double
        Get
            Return _Month02
        End Get
        Set(value As Double)
            SetPropertyValue("Month02", _Month02, value)
        End Set
    End Property

    Private _Month03 As Double
    Public Property Month03() As Double
        Get
            Return _Month03
        End Get
        Set(value As Double)
            SetPropertyValue("Month03", _Month03, value)
        End Set
    End Property

    Private _Month04 As Double
    Public Property Month04() As Double
        Get
            Return _Month04
        End Get
        Set(value As Double)
            SetPropertyValue("Month04", _Month04, value)
        End Set
    End Property

    Private _Month05 As Double
    Public Property Month05() As Double
        Get
            Return _Month05
        End Get
        Set(value As Double)
            SetPropertyValue("Month05", _Month05, value)
        End Set
    End Property

    Private _Month06 As Double
    Public Property Month06() As Double
        Get
            Return _Month06
        End Get
        Set(value As Double)
            SetPropertyValue("Month06", _Month06, value)
        End Set
    End Property

    Private _Month07 As Double
    Public Property Month07() As Double
        Get
            Return _Month07
        End Get
        Set(value As Double)
            SetPropertyValue("Month07", _Month07, value)
        End Set
    End Property

    Private _Month08 As Double
    Public Property Month08() As Double
        Get
            Return _Month08
        End Get
        Set(value As Double)
            SetPropertyValue("Month08", _Month08, value)
        End Set
    End Property

    Private _Month09 As Double
    Public Property Month09() As Double
        Get
            Return _Month09
        End Get
        Set(value As Double)
            SetPropertyValue("Month09", _Month09, value)
        End Set
    End Property

    Private _Month10 As Double
    Public Property Month10() As Double
        Get
            Return _Month10
        End Get
        Set(value As Double)
            SetPropertyValue("Month10", _Month10, value)
        End Set
    End Property

    Private _Month11 As Double
    Public Property Month11() As Double
        Get
            Return _Month11
        End Get
        Set(value As Double)
            SetPropertyValue("Month11", _Month11, value)
        End Set
    End Property

    Private _Month12 As Double
    Public Property Month12() As Double
        Get
            Return _Month12
        End Get
        Set(value As Double)
            SetPropertyValue("Month12", _Month12, value)
        End Set
    End Property

    Private _Total As Double
    Public Property Total() As Double
        Get
            Return _Total
        End Get
        Set(value As Double)
            SetPropertyValue("Total", _Total, value)
        End Set
    End Property

End Class
