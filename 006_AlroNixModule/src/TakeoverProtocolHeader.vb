' Persistent header of a takeover protocol, listed under the BusinessTransactions navigation
' group. Its appearance rules lock each reference once it is filled, keep the stamp and status
' fields read-only, and disable everything when IsEditable is False or IsStorno is True. The same
' two conditions also hide the row actions and the row_ properties. New instances start editable.
' On save, an empty document number is taken from the protocol type's number generator, and new
' records get a creation time and user. The rows tab stays hidden until the document number, both
' customer references and the protocol type are all set.
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions()> _
<NavigationItem("BusinessTransactions")> _
<Appearance("Disable ObjectCreated TakeoverProtocolHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("Disable UserCreated TakeoverProtocolHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<Appearance("Disable IsEditable TakeoverProtocolHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="IsEditable", Enabled:=False)> _
<Appearance("Disable IsStorno TakeoverProtocolHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="IsStorno", Enabled:=False)> _
<Appearance("Disable DocumentNumber TakeoverProtocolHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)> _
<Appearance("Disable all property, when IsEditable=False TakeoverProtocolHeader", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="*", Enabled:=False)> _
<Appearance("Disable all property, when IsStorno=False TakeoverProtocolHeader", AppearanceItemType.ViewItem, "IsStorno=True", TargetItems:="*", Enabled:=False)> _
<Appearance("Disable CustomersFrom, when not empty TakeoverProtocolHeader", AppearanceItemType.ViewItem, "IsNull(CustomersFrom)=False", TargetItems:="CustomersFrom", Enabled:=False)> _
<Appearance("Disable Customers, when not empty TakeoverProtocolHeader", AppearanceItemType.ViewItem, "IsNull(Customers)=False", TargetItems:="Customers", Enabled:=False)> _
<Appearance("Disable TakeoverProtocolType, when not empty TakeoverProtocolHeader", AppearanceItemType.ViewItem, "IsNull(TakeoverProtocolType)=False", TargetItems:="TakeoverProtocolType", Enabled:=False)> _
<Appearance("Hide TakeoverProtocolRowsTab TakeoverProtocolHeader", AppearanceItemType.LayoutItem, "IsNull(DocumentNumber) Or IsNull(CustomersFrom) Or IsNull(Customers) Or IsNull(TakeoverProtocolType)", TargetItems:="TakeoverProtocolRowsTab", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TakeoverProtocolHeader aToTable_TPR when IsEditable = False", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aToTable_TPR", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TakeoverProtocolHeader aToTableD_TPR when IsEditable = False", AppearanceItemType.Action, "IsEditable = False", TargetItems:="aToTableD_TPR", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TakeoverProtocolHeader aToTable_TPR when IsStorno = True", AppearanceItemType.Action, "IsStorno = True", TargetItems:="aToTable_TPR", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TakeoverProtocolHeader aToTableD_TPR when IsStorno = True", AppearanceItemType.Action, "IsStorno = True", TargetItems:="aToTableD_TPR", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide TakeoverProtocolHeader all row properties", AppearanceItemType.LayoutItem, "IsEditable = False OR IsStorno = True", TargetItems:="row_Installation;row_UniqueObjects", Visibility:=ViewItemVisibility.Hide)> _
Partial Public Class TakeoverProtocolHeader
   Inherits BaseObject

#Region " Konstruktor, AfterConstruction "

   ''' <summary>
   ''' This session-bound constructor is needed by XPO for both new and loaded objects, so setup for
   ''' new records is placed in AfterConstruction instead.
   ''' </summary>
   Public Sub New(ByVal session As Session)
      MyBase.New(session)
   End Sub
   Public Overrides Sub AfterConstruction()
      MyBase.AfterConstruction()
      ' AfterConstruction runs only for newly created objects, so a new protocol starts editable,
      ' while a loaded one keeps its stored value.
      Me.IsEditable = True
   End Sub

#End Region

#Region " OnSaving "

   ''' <summary>
   ''' A number is generated only while DocumentNumber is empty, so later saves keep the existing
   ''' number. This step needs TakeoverProtocolType and its NumberGenerator to be set, and the type
   ''' is required by a save-context rule.
   ''' </summary>
   Protected Overrides Sub OnSaving()
      MyBase.OnSaving()
      'A lekérdezés csak akkor dob értéket a rekord MENTÉSEKOR, ha a dokumentum szám üres!!!
      If String.IsNullOrEmpty(Me.DocumentNumber) Then
         'Aktuális szám növelése
         Me.DocumentNumber = CType(Me.TakeoverProtocolType.NumberGenerator.GetNewNumber(Me.TakeoverProtocolType.NumberGenerator, "", ""), String)
      End If
      'Aktuális idő és aktuális user lekérdezése és beállítása
      If Me.Session.IsNewObject(Me) Then
         ' The creation stamps are written only while the object is still new in its session, so
         ' later saves leave ObjectCreated and UserCreated unchanged.
         Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
         ' The current user is looked up again by key in this object's own session, so the stored
         ' reference belongs to the same session as the header.
         Me.UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
      End If
   End Sub

#End Region

#Region " Properties "

   ''' <summary>
   ''' Customers is required when saving, and an appearance rule disables it once it holds a value.
   ''' </summary>
   <RuleRequiredField("TakeoverProtocolHeader-Customers", DefaultContexts.Save)>
   Public Property Customers As Customers
      Get
         Return _Customers
      End Get
      Set(ByVal value As Customers)
         SetPropertyValue("Customers", _Customers, value)
      End Set
   End Property
   ''' <summary>
   ''' DocumentNumber is always disabled in the UI and is filled by OnSaving. While it is null, the
   ''' rows tab stays hidden.
   ''' </summary>
   Public Property DocumentNumber As String
      Get
         Return _DocumentNumber
      End Get
      Set(ByVal value As String)
         SetPropertyValue("DocumentNumber", _DocumentNumber, value)
      End Set
   End Property
   ''' <summary>
   ''' The lookup offers only types whose CustomersFrom matches this header's CustomersFrom, so
   ''' CustomersFrom has to be chosen first. Once set, the type is locked.
   ''' </summary>
   <DataSourceCriteria("CustomersFrom='@This.CustomersFrom'"), _
   RuleRequiredField("TakeoverProtocolHeader-TakeoverProtocolType", DefaultContexts.Save)>
   Public Property TakeoverProtocolType As TakeoverProtocolType
      Get
         Return _TakeoverProtocolType
      End Get
      Set(ByVal value As TakeoverProtocolType)
         SetPropertyValue("TakeoverProtocolType", _TakeoverProtocolType, value)
      End Set
   End Property
   ''' <summary>
   ''' DateExecution has to be set before a save passes validation.
   ''' </summary>
   <RuleRequiredField("TakeoverProtocolHeader-DateExecution", DefaultContexts.Save)>
   Public Property DateExecution As Date
      Get
         Return _DateExecution
      End Get
      Set(ByVal value As Date)
         SetPropertyValue("DateExecution", _DateExecution, value)
      End Set
   End Property
   ''' <summary>
   ''' CustomersFrom is required when saving and becomes read-only once filled. Changing it would
   ''' change which protocol types the lookup offers.
   ''' </summary>
   <RuleRequiredField("TakeoverProtocolHeader-CustomersFrom", DefaultContexts.Save)>
   Public Property CustomersFrom As CustomersFrom
      Get
         Return _CustomersFrom
      End Get
      Set(ByVal value As CustomersFrom)
         SetPropertyValue("CustomersFrom", _CustomersFrom, value)
      End Set
   End Property
   ''' <summary>
   ''' ObjectCreated is excluded from cloning, so a copy is stamped afresh by OnSaving when it is
   ''' first saved.
   ''' </summary>
   <NonCloneable()> _
   Public Property ObjectCreated As Date
      Get
         Return _ObjectCreated
      End Get
      Set(ByVal value As Date)
         SetPropertyValue("ObjectCreated", _ObjectCreated, value)
      End Set
   End Property
   ''' <summary>
   ''' UserCreated is not cloned, for the same reason as ObjectCreated, and is always disabled in
   ''' the UI.
   ''' </summary>
   <NonCloneable()> _
   Public Property UserCreated As User
      Get
         Return _UserCreated
      End Get
      Set(ByVal value As User)
         SetPropertyValue("UserCreated", _UserCreated, value)
      End Set
   End Property
   ''' <summary>
   ''' When IsEditable is False, every view item is disabled and both row actions and the row_
   ''' layout items are hidden. Its own item is always disabled, so it is changed only from code.
   ''' </summary>
   Public Property IsEditable As Boolean
      Get
         Return _IsEditable
      End Get
      Set(ByVal value As Boolean)
         SetPropertyValue("IsEditable", _IsEditable, value)
      End Set
   End Property
   ''' <summary>
   ''' When IsStorno is True, the same locks apply as for a non-editable header. It is False by
   ''' default and is disabled in the UI.
   ''' </summary>
   Public Property IsStorno As Boolean
      Get
         Return _IsStorno
      End Get
      Set(ByVal value As Boolean)
         SetPropertyValue("IsStorno", _IsStorno, value)
      End Set
   End Property
   ''' <summary>
   ''' row_Installation is not stored in the database, and its lookup lists the installations from
   ''' RowInstallationCollection.
   ''' </summary>
   <NonPersistent()> _
   <VisibleInListView(False)> _
   <DataSourceProperty("RowInstallationCollection")> _
   Public Property row_Installation As Installation
      Get
         Return _row_Installation
      End Get
      Set(ByVal value As Installation)
         SetPropertyValue("row_Installation", _row_Installation, value)
      End Set
   End Property
   ''' <summary>
   ''' row_UniqueObjects is not stored either, and it is hidden under the same conditions as
   ''' row_Installation.
   ''' </summary>
   <NonPersistent()> _
   <VisibleInListView(False)> _
   Public Property row_UniqueObjects As UniqueObjects
      Get
         Return _row_UniqueObjects
      End Get
      Set(ByVal value As UniqueObjects)
         SetPropertyValue("row_UniqueObjects", _row_UniqueObjects, value)
      End Set
   End Property
   ''' <summary>
   ''' This is the one-to-many side of the TakeOverProtocol association, and its rows are shown on
   ''' the tab that appears only when the header fields are complete.
   ''' </summary>
   <Association("TakeOverProtocol", GetType(TakeoverProtocolRows)), _
   VisibleInListView(False)> _
   Public ReadOnly Property TakeOverProtocolRows As XPCollection(Of TakeoverProtocolRows)
      Get
         Return GetCollection(Of TakeoverProtocolRows)("TakeOverProtocolRows")
      End Get
   End Property

#End Region

#Region " Code "

   <VisibleInListView(False)> _
     <Browsable(False)> _
     Private ReadOnly Property RowInstallationCollection As XPCollection(Of Installation)
      Get
         ' The list holds installations with no TakeoverProtocolRows reference, plus every
         ' installation whose type is virtual even if it is already referenced. A new collection
         ' is built on each read.
         Return New XPCollection(Of Installation)(Session, CriteriaOperator.Parse("isnull(TakeoverProtocolRows)=True or (InstallationType.IsVirtual=True)"))
      End Get
   End Property
#End Region

#Region " Variables "

   ' Fields...
   Private _CustomersFrom As CustomersFrom
   Private _DocumentNumber As String
   Private _TakeoverProtocolType As TakeoverProtocolType
   Private _DateExecution As Date
   Private _Customers As Customers
   Private _ObjectCreated As Date
   Private _UserCreated As User
   ''' <summary>
   ''' These initializers give new objects the same defaults that AfterConstruction sets, and values
   ''' loaded from the database replace them.
   ''' </summary>
   Private _IsEditable As Boolean = True
   Private _IsStorno As Boolean = False
   Private _row_Installation As Installation
   Private _row_UniqueObjects As UniqueObjects

#End Region

End Class
