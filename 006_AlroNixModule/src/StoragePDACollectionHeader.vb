' Models a collection document that owns its StoragePDACollectionRows and refers to a
' StoragePDAParameters record, a StorageInHeader and a StorageOutHeader. On construction it stamps
' the creator, the creation time and the eOpen status. On its first save it draws DocumentNumber
' from the parameters' NumberGenerator. Appearance rules keep the stamped fields read-only at all
' times, and they freeze the whole document, including the row insert and delete actions, while
' StoragePDACollectionHeaderStatus=1 holds.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance

<DeferredDeletion(False)> _
<NavigationItem("PDA")> _
<DefaultProperty("DocumentNumber")> _
<DefaultClassOptions()> _
<AppearanceAttribute("StoragePDACollectionHeader - Disable ObjectCreated, UserCreated, DocumentNumber", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated;UserCreated;DocumentNumber", Enabled:=False)> _
<AppearanceAttribute("StoragePDACollectionHeader - Disable all properties, when StoragePDACollectionHeaderStatus=1", AppearanceItemType.ViewItem, "StoragePDACollectionHeaderStatus=1", TargetItems:="*", Enabled:=False)> _
<AppearanceAttribute("StoragePDACollectionHeader - Disable aInsertStoragePDARows, when StoragePDACollectionHeaderStatus=1", AppearanceItemType.Action, "StoragePDACollectionHeaderStatus=1", TargetItems:="aInsertStoragePDARows", Enabled:=False)> _
<AppearanceAttribute("StoragePDACollectionHeader - Disable aDeleteStoragePDARows, when StoragePDACollectionHeaderStatus=1", AppearanceItemType.Action, "StoragePDACollectionHeaderStatus=1", TargetItems:="aDeleteStoragePDARows", Enabled:=False)> _
Public Class StoragePDACollectionHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Dim _StoragePDACollectionHeaderStatus As eStoragePDACollectionHeaderStatus
    Public Property StoragePDACollectionHeaderStatus() As eStoragePDACollectionHeaderStatus
        Get
            Return _StoragePDACollectionHeaderStatus
        End Get
        Set(ByVal value As eStoragePDACollectionHeaderStatus)
            SetPropertyValue("StoragePDACollectionHeaderStatus", _StoragePDACollectionHeaderStatus, value)
        End Set
    End Property
    Dim _StoragePDACollectionType As eStoragePDACollectionType
    ''' <summary>
    ''' Change notifications use the property name StorageCollectionType, not the field's name.
    ''' </summary>
    Public Property StorageCollectionType() As eStoragePDACollectionType
        Get
            Return _StoragePDACollectionType
        End Get
        Set(ByVal value As eStoragePDACollectionType)
            SetPropertyValue("StorageCollectionType", _StoragePDACollectionType, value)
        End Set
    End Property
    Dim _StoragePDAParameters As StoragePDAParameters
    ''' <summary>
    ''' A header cannot be saved without parameters, and OnSaving needs them to number the document.
    ''' </summary>
    <RuleRequiredField("StoragePDACollectionHeader-StoragePDAParameters", DefaultContexts.Save)> _
    Public Property StoragePDAParameters() As StoragePDAParameters
        Get
            Return _StoragePDAParameters
        End Get
        Set(ByVal value As StoragePDAParameters)
            SetPropertyValue("StoragePDAParameters", _StoragePDAParameters, value)
        End Set
    End Property
    Dim _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable leaves this stamp out when XAF clones the object.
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
    Dim _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Dim _StorageInHeader As StorageInHeader
    Public Property StorageInHeader() As StorageInHeader
        Get
            Return _StorageInHeader
        End Get
        Set(ByVal value As StorageInHeader)
            SetPropertyValue("StorageInHeader", _StorageInHeader, value)
        End Set
    End Property
    Dim _StorageOutHeader As StorageOutHeader
    Public Property StorageOutHeader() As StorageOutHeader
        Get
            Return _StorageOutHeader
        End Get
        Set(ByVal value As StorageOutHeader)
            SetPropertyValue("StorageOutHeader", _StorageOutHeader, value)
        End Set
    End Property
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    <Aggregated, Association("StoragePDACollectionHeader-StoragePDACollectionRows")> _
    Public ReadOnly Property StoragePDACollectionRows() As XPCollection(Of StoragePDACollectionRows)
        Get
            Return GetCollection(Of StoragePDACollectionRows)("StoragePDACollectionRows")
        End Get
    End Property
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The creation time comes from GetSQLTime. The creator is the current security user
        ' reloaded by key into this session, so the reference belongs to the same session as the
        ' header.
        ObjectCreated = GetSQLTime(Session)
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        ' New documents always start as eOpen. Nothing in this class changes the status
        ' afterwards.
        StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Numbering happens only on the first save, so an existing header keeps its number when
        ' edited. The call goes through StoragePDAParameters and its NumberGenerator, and the Save
        ' rules on both classes require those to be set.
        If Session.IsNewObject(Me) Then
            DocumentNumber = CStr(StoragePDAParameters.NumberGenerator.GetNewNumber(StoragePDAParameters.NumberGenerator, "", ""))
        End If
    End Sub
End Class
