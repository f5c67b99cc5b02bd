' Two non-persistent popup objects that collect input in dialogs. In the inventory popup, choosing
' InventoryParameters copies its Storage into the popup, the user cannot edit Storage directly,
' and DateClose starts at the value read through the session when the object is built. The PDA
' popup holds one StoragePDACollectionHeader and builds a query for that header's rows on demand.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The appearance criterion "1=1" is always true, so the Storage editor stays disabled and its
''' value normally comes from the chosen InventoryParameters.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
<Appearance("Disable CreateInventoryHeader_PopUp-Storage", AppearanceItemType.ViewItem, "1=1", Enabled:=false, TargetItems:="Storage")> _
Public Class CreateInventoryHeader_PopUp
    Inherits BaseObject


    Dim _InventoryParameters As InventoryParameters
    ''' <summary>
    ''' ImmediatePostData sends the new value as soon as it is picked, so the Storage copied in the
    ''' setter shows in the view without leaving the field.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property InventoryParameters As InventoryParameters
        Get
            Return _InventoryParameters
        End Get
        Set(ByVal value As InventoryParameters)
            SetPropertyValue("InventoryParameters", _InventoryParameters, value)
            ' The copy only runs when the property is set outside object loading and saving.
            ' Clearing InventoryParameters to Nothing leaves the current Storage unchanged.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And value IsNot Nothing Then
                Me.Storage = value.Storage
            End If
        End Set
    End Property

    Dim _Storage As Storage
    ''' <summary>
    ''' Saving fails if Storage is empty, which happens when no InventoryParameters with a storage
    ''' has been chosen.
    ''' </summary>
    <RuleRequiredField("CreateInventoryHeader_PopUp-Storage", DefaultContexts.Save)> _
    Public Property Storage As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property

    Dim _DateClose As Date
    Public Property DateClose As Date
        Get
            Return _DateClose
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property

    Dim _InventoryInspector As HRPerson
    Public Property InventoryInspector As HRPerson
        Get
            Return _InventoryInspector
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("InventoryInspector", _InventoryInspector, value)
        End Set
    End Property

    Dim _InventoryCreator As HRPerson
    Public Property InventoryCreator As HRPerson
        Get
            Return _InventoryCreator
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("InventoryCreator", _InventoryCreator, value)
        End Set
    End Property


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' DateClose defaults to the time GeneralFunction.GetSQLTime returns for this session, so
        ' the popup opens with the close date already set.
        Me.DateClose = GeneralFunction.GetSQLTime(Session)
    End Sub


End Class


<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
Public Class StorageInRowsFromPDACollectionPopup
    Inherits BaseObject


    Dim _StoragePDACollectionHeader As StoragePDACollectionHeader
    Public Property StoragePDACollectionHeader As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(ByVal value As StoragePDACollectionHeader)
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property

    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property StoragePDACollectionRows As XPCollection(Of StoragePDACollectionRows)
        Get
            ' A new query runs on every read, so it follows the header chosen last. With no header
            ' set, the collection is empty.
            If StoragePDACollectionHeader Is Nothing Then
                Return New XPCollection(Of StoragePDACollectionRows)(Session, False)
            End If
            ' The "?" placeholder is bound to the header's Oid, so only rows whose
            ' StoragePDACollectionHeader has that Oid are returned.
            Return New XPCollection(Of StoragePDACollectionRows)(Session, CriteriaOperator.Parse("StoragePDACollectionHeader.Oid=?", StoragePDACollectionHeader.Oid))
        End Get
    End Property

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub


End Class
