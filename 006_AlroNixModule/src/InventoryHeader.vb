' Imports System is the first line, and the file defines a persistent XPO business object for an
' inventory count document tied to a storage location. It carries a status, close dates, an
' inspector and a creator, an Excel import text and file, and a signed document. AfterConstruction
' opens every new header with status eOpen. On saving, a missing document number is drawn from the
' number generator of the required InventoryParameters, and a header saved for the first time is
' stamped with its creation time and user. Four aggregated collections hold the line records,
' which are deleted together with their header.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security


''' <summary>
''' Each "1=1" criterion is always true, so the six listed items are disabled in every view. Their
''' values therefore have to come from code, as AfterConstruction and OnSaving do for status,
''' number, creation time and user. CreatableItem(False) keeps the type out of the New-object list.
''' </summary>
<DefaultClassOptions(), NavigationItem("StorageTransactions"), CreatableItem(False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-ObjectCreated", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-UserCreated", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-InventoryStatus", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="InventoryStatus", Enabled:=False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-InventoryHeaderDateClose", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="InventoryHeaderDateClose", Enabled:=False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-Storage", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="Storage", Enabled:=False)> _
<ConditionalAppearance.Appearance("Disable InventoryHeader-DocumentNumber", ConditionalAppearance.AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)> _
Public Class InventoryHeader
    Inherits BaseObject

#Region " DocumentNumber & InventoryStatus & Storage & InventoryParameters & InventoryHeaderDateClose & UserCreated & ObjectCreated "

    ''' <summary>
    ''' Every setter below passes through SetPropertyValue, which stores the value, raises the
    ''' change notification and marks the object as modified for the session.
    ''' </summary>
    Private _DocumentNumber As String
    Private _Storage As Storage
    Private _InventoryStatus As eInventoryStatus
    Private _InventoryParameters As InventoryParameters
    Private _DateClose As DateTime
    Private _InventoryHeaderDateClose As DateTime
    Private _ObjectCreated As DateTime
    Private _UserCreated As User

    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal Value As String)
            ' This value is usually left empty until the first save, where OnSaving fills it. A
            ' number entered earlier is kept as it is.
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, Value)
        End Set
    End Property

    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal Value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, Value)
        End Set
    End Property

    Public Property InventoryStatus() As eInventoryStatus
        Get
            Return _InventoryStatus
        End Get
        Set(ByVal Value As eInventoryStatus)
            SetPropertyValue(Of eInventoryStatus)("InventoryStatus", _InventoryStatus, Value)
        End Set
    End Property
    ''' <summary>
    ''' Because of this Save-context rule, a header with no parameters cannot be saved. OnSaving
    ''' also reads the number generator from this object.
    ''' </summary>
    <RuleRequiredField("InventoryHeader -InventoryParameters ", DefaultContexts.Save)> _
    Public Property InventoryParameters() As InventoryParameters
        Get
            Return _InventoryParameters
        End Get
        Set(ByVal Value As InventoryParameters)
            SetPropertyValue(Of InventoryParameters)("InventoryParameters", _InventoryParameters, Value)
        End Set
    End Property
    ''' <summary>
    ''' DateClose is absent from the disabled-appearance list, so users can edit it, unlike
    ''' InventoryHeaderDateClose.
    ''' </summary>
    Public Property DateClose() As DateTime
        Get
            Return _DateClose
        End Get
        Set(value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property


    Public Property InventoryHeaderDateClose() As DateTime
        Get
            Return _InventoryHeaderDateClose
        End Get
        Set(value As Date)
            SetPropertyValue("InventoryHeaderDateClose", _InventoryHeaderDateClose, value)
        End Set
    End Property


    ''' <summary>
    ''' NonCloneable stops a cloned header from copying the creation time and user. The clone is a
    ''' new object, so OnSaving stamps its own values.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

#End Region

#Region " Excel Import "

    Private _ExcelProperty As String
    ''' <summary>
    ''' Size(-1) maps to an unlimited-length column. ImmediatePostData writes each edit to the
    ''' object at once, so dependent logic reacts before the editor loses focus.
    ''' </summary>
    <Size(-1), ImmediatePostData(True)> _
    Public Property ExcelProperty() As String
        Get
            Return _ExcelProperty
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("ExcelProperty", _ExcelProperty, Value)
        End Set
    End Property


    Private _ExcelFile As FileData
    ''' <summary>
    ''' The file is hidden in both views and can only be reached from code.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInListView(False)> _
    Public Property ExcelFile() As FileData
        Get
            Return _ExcelFile
        End Get
        Set(ByVal Value As FileData)
            SetPropertyValue(Of FileData)("ExcelFile", _ExcelFile, Value)
        End Set
    End Property

#End Region

    Private _InventoryInspector As HRPerson
    ''' <summary>
    ''' The inspector and the creator are both required before saving.
    ''' </summary>
    <RuleRequiredField("InventoryHeader - InventoryInspector ", DefaultContexts.Save)> _
    Public Property InventoryInspector() As HRPerson
        Get
            Return _InventoryInspector
        End Get
        Set(ByVal Value As HRPerson)
            SetPropertyValue(Of HRPerson)("InventoryInspector", _InventoryInspector, Value)
        End Set
    End Property

    Private _InventoryCreator As HRPerson
    <RuleRequiredField("InventoryHeader - InventoryCreator ", DefaultContexts.Save)> _
    Public Property InventoryCreator() As HRPerson
        Get
            Return _InventoryCreator
        End Get
        Set(ByVal Value As HRPerson)
            SetPropertyValue(Of HRPerson)("InventoryCreator", _InventoryCreator, Value)
        End Set
    End Property

    Private _InventorySignedDocument As FileData
    Public Property InventorySignedDocument() As FileData
        Get
            Return _InventorySignedDocument
        End Get
        Set(ByVal Value As FileData)
            SetPropertyValue(Of FileData)("InventorySignedDocument", _InventorySignedDocument, Value)
        End Set
    End Property

#Region " Initialize "

    ''' <summary>
    ''' XPO calls this constructor for loaded objects as well as new ones, so defaults belong in
    ''' AfterConstruction.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not for loaded ones, so eOpen is a
    ''' default for new headers and never overwrites a stored status.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'place your initialization code here.
        Me.InventoryStatus = AlroNix.Module.eInventoryStatus.eOpen

    End Sub

#End Region


#Region " OnSaving "


    ''' <summary>
    ''' The base call runs first, then the document number is assigned, then the creation stamps;
    ''' all of this happens before the data is written.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Both Nothing and "" trigger generation. The generator is passed to its own GetNewNumber
        ' together with two empty strings, and the result is converted with CStr.
        If String.IsNullOrEmpty(Me.DocumentNumber) Then
            Me.DocumentNumber = CStr(Me.InventoryParameters.NumberGenerator.GetNewNumber(Me.InventoryParameters.NumberGenerator, "", ""))
        End If

        ' IsNewObject is true only until the first commit, so the creation time and user are
        ' written once and kept on later saves.
        If (Me.Session.IsNewObject(Me)) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            ' The current user is fetched again by key in this session, because XPO references
            ' must point to objects owned by the same session.
            Dim CurrentUserKey As Object = Me.Session.GetKeyValue(SecuritySystem.CurrentUser)
            Me.UserCreated = Me.Session.GetObjectByKey(Of User)(CurrentUserKey)
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Aggregated ties the lines' lifetime to the header and lets them be edited inside the
    ''' header's detail view. The association name must match the one on
    ''' InventorySC.InventoryHeader.
    ''' </summary>
    <Association("InventoryHeader-InventorySC", GetType(InventorySC)), Aggregated(), VisibleInListView(False)> _
    Public ReadOnly Property InventorySC() As XPCollection(Of InventorySC)
        Get
            Return GetCollection(Of InventorySC)("InventorySC")
        End Get
    End Property

    <Association("InventoryHeader-InventorySIR", GetType(InventorySIR)), Aggregated(), VisibleInListView(False)> _
    Public ReadOnly Property InventorySIR() As XPCollection(Of InventorySIR)
        Get
            Return GetCollection(Of InventorySIR)("InventorySIR")
        End Get
    End Property

    <Association("InventoryHeader-InventoryPDA", GetType(InventoryPDA)), Aggregated(), VisibleInListView(False)> _
    Public ReadOnly Property InventoryPDA() As XPCollection(Of InventoryPDA)
        Get
            Return GetCollection(Of InventoryPDA)("InventoryPDA")
        End Get
    End Property

    ''' <summary>
    ''' Like the three collections above, these lines are aggregated into the header and stay out of
    ''' the list view.
    ''' </summary>
    <Association("InventoryHeader-InventoryDifferent", GetType(InventoryDifferent)), Aggregated(), VisibleInListView(False)> _
    Public ReadOnly Property InventoryDifferent() As XPCollection(Of InventoryDifferent)
        Get
            Return GetCollection(Of InventoryDifferent)("InventoryDifferent")
        End Get
    End Property

End Class
