' Defines the operation and operation-group business objects, a view controller that bulk-creates
' or updates customer qualification records, and several non-persistent popup parameter objects.
' Each of the controller's two popup actions builds a CustomersQualificationPopUp in a fresh
' object space and flags which side is fixed by the list it was started from. On accept, the one
' customer or operation picked in the popup is re-fetched into the list view's object space. Then,
' for every selected row, the matching CustomersQualification is found or created, only the ticked
' values are copied in, and all changes are committed together. Errors in either step are shown in
' a message box and not rethrown.
Imports System.ComponentModel
Imports System.Linq
Imports System.SystemException
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Xpo
Imports System.Windows.Forms

''' <summary>
''' Persistent group of operations holding only a short name; Operations rows point to it.
''' NavigationItem(False) and CreatableItem(False) keep it out of the navigation bar and the New
''' menu despite DefaultClassOptions.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class OperationGroups
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' Or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises change notification, so XPO marks the
            ' object modified and bound editors refresh; assigning the field directly would bypass
            ' both.
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

End Class

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class Operations
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' Or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Reference to the owning group, stored by XPO as a key to an OperationGroups row; may be
    ''' Nothing.
    ''' </summary>
    Dim _OperationGroups As OperationGroups
    Public Property OperationGroups() As OperationGroups
        Get
            Return _OperationGroups
        End Get
        Set(ByVal value As OperationGroups)
            SetPropertyValue("OperationGroups", _OperationGroups, value)
        End Set
    End Property

    Dim _ShortName As String
    ''' <summary>
    ''' Widens the column to 255 characters; OperationGroups.ShortName has no Size attribute and
    ''' keeps XPO's default string length.
    ''' </summary>
    <Size(255)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property


End Class

''' <summary>
''' Hosts the two popup actions that write CustomersQualification rows, one started from an
''' Operations list and one from a Customers list.
''' </summary>
Public Class Operation_VC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the actions exist before the controller joins
        ' the container; the container then disposes the controller along with itself.
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Must follow InitializeComponent, because the actions it registers are only created
        ' there; unregistered actions would not be shown by XAF.
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not when called with
        ' disposing False.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCustomersQualitificationFromOperation = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCustomersQualitificationFromCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCustomersQualitificationFromOperation
        '
        Me.aCustomersQualitificationFromOperation.AcceptButtonCaption = Nothing
        Me.aCustomersQualitificationFromOperation.CancelButtonCaption = Nothing
        Me.aCustomersQualitificationFromOperation.Caption = "aCustomersQualitificationFromOperation"
        Me.aCustomersQualitificationFromOperation.ConfirmationMessage = Nothing
        Me.aCustomersQualitificationFromOperation.Id = "aCustomersQualitificationFromOperation"
        Me.aCustomersQualitificationFromOperation.ImageName = Nothing
        Me.aCustomersQualitificationFromOperation.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomersQualitificationFromOperation.Shortcut = Nothing
        Me.aCustomersQualitificationFromOperation.Tag = Nothing
        Me.aCustomersQualitificationFromOperation.TargetObjectsCriteria = Nothing
        Me.aCustomersQualitificationFromOperation.TargetObjectType = GetType(AlroNix.[Module].Operations)
        Me.aCustomersQualitificationFromOperation.TargetViewId = ""
        Me.aCustomersQualitificationFromOperation.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aCustomersQualitificationFromOperation.ToolTip = Nothing
        Me.aCustomersQualitificationFromOperation.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aCustomersQualitificationFromCustomers
        '
        Me.aCustomersQualitificationFromCustomers.AcceptButtonCaption = Nothing
        Me.aCustomersQualitificationFromCustomers.CancelButtonCaption = Nothing
        Me.aCustomersQualitificationFromCustomers.Caption = "aCustomersQualitificationFromCustomers"
        Me.aCustomersQualitificationFromCustomers.ConfirmationMessage = Nothing
        Me.aCustomersQualitificationFromCustomers.Id = "aCustomersQualitificationFromCustomers"
        Me.aCustomersQualitificationFromCustomers.ImageName = Nothing
        Me.aCustomersQualitificationFromCustomers.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCustomersQualitificationFromCustomers.Shortcut = Nothing
        Me.aCustomersQualitificationFromCustomers.Tag = Nothing
        Me.aCustomersQualitificationFromCustomers.TargetObjectsCriteria = Nothing
        Me.aCustomersQualitificationFromCustomers.TargetObjectType = GetType(AlroNix.[Module].Customers)
        Me.aCustomersQualitificationFromCustomers.TargetViewId = "Customers_ListView_Qualification"
        Me.aCustomersQualitificationFromCustomers.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aCustomersQualitificationFromCustomers.ToolTip = Nothing
        Me.aCustomersQualitificationFromCustomers.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    ''' <summary>
    ''' Shown only in Operations list views and, through RequireMultipleObjects, enabled only while
    ''' at least one row is selected; its handlers apply one chosen customer to every selected
    ''' operation.
    ''' </summary>
    Friend WithEvents aCustomersQualitificationFromOperation As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    ''' <summary>
    ''' Restricted to the Customers list view with id Customers_ListView_Qualification; its handlers
    ''' apply one chosen operation to every selected customer.
    ''' </summary>
    Friend WithEvents aCustomersQualitificationFromCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    Private Sub aCustomersQualitificationFromOperation_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCustomersQualitificationFromOperation.CustomizePopupWindowParams
        Try
            ' The popup object lives in its own object space, separate from the list view's, so
            ' editing it never touches the list's pending changes.
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim po As CustomersQualificationPopUp = os.CreateObject(Of CustomersQualificationPopUp)()
            ' Setting this flag fires the appearance rule that disables the Operations editor,
            ' because the operations come from the list selection and the user only picks a
            ' customer.
            po.FromOperations = True
            e.View = Application.CreateDetailView(os, "CustomersQualificationPopUp_DetailView", False, po)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aCustomersQualitificationFromOperation_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCustomersQualitificationFromOperation.Execute
        Try
            ' Works in the list view's object space so new and changed qualifications are saved
            ' together with, and visible to, that view.
            Dim os As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            ' The popup detail view shows a single object, which is read back as the first
            ' selected object.
            Dim po As CustomersQualificationPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CustomersQualificationPopUp)
            Dim cst As Customers = Nothing
            ' The customer chosen in the popup belongs to the popup's object space; XPO objects
            ' cannot be mixed across object spaces, so it is re-loaded by Oid into the view's
            ' space before being assigned.
            If po.Customers IsNot Nothing Then cst = os.GetObjectByKey(Of Customers)(po.Customers.Oid)
            ' Thrown before the loop, so when no customer was picked nothing is created; the
            ' message ends up in the message box below.
            If cst Is Nothing Then Throw New Exception("*Nincs kiválasztva minősítendő ügyfél!")
            For Each o As Operations In Me.View.SelectedObjects
                ' Looking up the existing pair first means a repeated run updates that record
                ' instead of adding a second one for the same customer and operation.
                Dim oCQ As CustomersQualification = os.FindObject(Of CustomersQualification)(CriteriaOperator.Parse("Customers=? AND Operations=?", cst, o))
                If oCQ Is Nothing Then
                    oCQ = os.CreateObject(Of CustomersQualification)()
                    oCQ.Customers = cst
                    oCQ.Operations = o
                End If
                ' Each value is copied only when its Change_ checkbox is ticked, so unticked
                ' fields keep their stored value, or the new object's default. Example:
                ' Change_Price True with Price 1200 and all other flags False sets only Price to
                ' 1200 on every selected operation's record.
                If po.Change_Price Then oCQ.Price = po.Price
                If po.Change_Quality Then oCQ.Quality = po.Quality
                If po.Change_Speed Then oCQ.Speed = po.Speed
                If po.Change_Other1 Then oCQ.Other1 = po.Other1
                If po.Change_Other2 Then oCQ.Other2 = po.Other2
                If po.Change_Other3 Then oCQ.Other3 = po.Other3
            Next
            ' One commit after the loop saves all rows at once; an exception anywhere before it
            ' skips the commit.
            os.CommitChanges()
        Catch ex As Exception
            ' Exceptions are reported in a dialog rather than passed on, so the action completes
            ' as far as XAF is concerned.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Operations-side handler: FromCustomers disables the Customers editor, leaving
    ''' the user to pick an operation.
    ''' </summary>
    Private Sub aCustomersQualitificationFromCustomersQualitification_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCustomersQualitificationFromCustomers.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim po As CustomersQualificationPopUp = os.CreateObject(Of CustomersQualificationPopUp)()
            po.FromCustomers = True
            e.View = Application.CreateDetailView(os, "CustomersQualificationPopUp_DetailView", False, po)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aCustomersQualitificationFromCustomersQualitification_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCustomersQualitificationFromCustomers.Execute
        Try
            Dim os As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim po As CustomersQualificationPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CustomersQualificationPopUp)
            Dim op As Operations = Nothing
            ' Re-loads the chosen operation by Oid into the view's object space for the same
            ' cross-object-space reason as the customer in the other handler.
            If po.Operations IsNot Nothing Then op = os.GetObjectByKey(Of Operations)(po.Operations.Oid)
            If op Is Nothing Then Throw New Exception("*Nincs kiválasztott művelet!")
            ' Each selected customer is paired with the single chosen operation; find-or-create
            ' and the flagged copy work exactly as in the Operations-side handler.
            For Each c As Customers In Me.View.SelectedObjects
                Dim oCQ As CustomersQualification = os.FindObject(Of CustomersQualification)(CriteriaOperator.Parse("Customers=? AND Operations=?", c, op))
                If oCQ Is Nothing Then
                    oCQ = os.CreateObject(Of CustomersQualification)()
                    oCQ.Customers = c
                    oCQ.Operations = op
                End If
                If po.Change_Price Then oCQ.Price = po.Price
                If po.Change_Quality Then oCQ.Quality = po.Quality
                If po.Change_Speed Then oCQ.Speed = po.Speed
                If po.Change_Other1 Then oCQ.Other1 = po.Other1
                If po.Change_Other2 Then oCQ.Other2 = po.Other2
                If po.Change_Other3 Then oCQ.Other3 = po.Other3
            Next
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' Non-persistent parameter object for the qualification popup; the Appearance rules disable the
''' Customers or Operations editor depending on which From flag the controller set.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
<Appearance("CustomertQualificationPopUp - Disable FromCustomers and FromOperations", AppearanceItemType.ViewItem, "1=1", TargetItems:="FromOperations;FromOperations", Visibility:=ViewItemVisibility.Show)> _
<Appearance("CustomertQualificationPopUp - Disable Customers when FromCustomers=True", AppearanceItemType.ViewItem, "FromCustomers=True", TargetItems:="Customers", Visibility:=ViewItemVisibility.Show, Enabled:=False)> _
<Appearance("CustomertQualificationPopUp - Disable Operations when FromOperations=True", AppearanceItemType.ViewItem, "FromOperations=True", TargetItems:="Operations", Visibility:=ViewItemVisibility.Show, Enabled:=False)> _
Public Class CustomersQualificationPopUp
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' Or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        ' Explicitly clears every checkbox and both From flags so a new popup starts with nothing
        ' marked for copying and neither editor disabled until the controller sets a flag.
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        Change_Price = False
        Change_Speed = False
        Change_Quality = False
        Change_Other1 = False
        Change_Other2 = False
        Change_Other3 = False

        FromCustomers = False
        FromOperations = False
    End Sub

    Dim _FromCustomers As Boolean
    ''' <summary>
    ''' Hidden from views and set only in code; ImmediatePostData makes a change re-evaluate the
    ''' appearance rules at once.
    ''' </summary>
    <ImmediatePostData()> _
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public Property FromCustomers() As Boolean
        Get
            Return _FromCustomers
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("FromCustomers", _FromCustomers, value)
        End Set
    End Property

    Dim _FromOperations As Boolean
    <ImmediatePostData()> _
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public Property FromOperations() As Boolean
        Get
            Return _FromOperations
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("FromOperations", _FromOperations, value)
        End Set
    End Property

    ''' <summary>
    ''' Customer picked when the popup was opened from the Operations list; it belongs to the
    ''' popup's object space and is re-fetched by Oid before use.
    ''' </summary>
    Dim _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Operation picked when the popup was opened from the Customers list; handled the same way as
    ''' Customers.
    ''' </summary>
    Dim _Operations As Operations
    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue("Operations", _Operations, value)
        End Set
    End Property

    ''' <summary>
    ''' Each Change_ flag gates its paired value below; Execute copies that value only when the flag
    ''' is True.
    ''' </summary>
    Dim _Change_Price As Boolean
    Public Property Change_Price() As Boolean
        Get
            Return _Change_Price
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Price", _Change_Price, value)
        End Set
    End Property

    ''' <summary>
    ''' Long value copied unchanged into CustomersQualification.Price when Change_Price is ticked;
    ''' Speed, Quality and Other1 to Other3 follow the same pairing.
    ''' </summary>
    Dim _Price As Long
    Public Property Price() As Long
        Get
            Return _Price
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Price", _Price, value)
        End Set
    End Property

    Dim _Change_Speed As Boolean
    Public Property Change_Speed() As Boolean
        Get
            Return _Change_Speed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Speed", _Change_Speed, value)
        End Set
    End Property

    Dim _Speed As Long
    Public Property Speed() As Long
        Get
            Return _Speed
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Speed", _Speed, value)
        End Set
    End Property

    Dim _Change_Quality As Boolean
    Public Property Change_Quality() As Boolean
        Get
            Return _Change_Quality
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Quality", _Change_Quality, value)
        End Set
    End Property

    Dim _Quality As Long
    Public Property Quality() As Long
        Get
            Return _Quality
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Quality", _Quality, value)
        End Set
    End Property

    Dim _Change_Other1 As Boolean
    Public Property Change_Other1() As Boolean
        Get
            Return _Change_Other1
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Other1", _Change_Other1, value)
        End Set
    End Property

    Dim _Other1 As Long
    Public Property Other1() As Long
        Get
            Return _Other1
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Other1", _Other1, value)
        End Set
    End Property

    Dim _Change_Other2 As Boolean
    Public Property Change_Other2() As Boolean
        Get
            Return _Change_Other2
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Other2", _Change_Other2, value)
        End Set
    End Property

    Dim _Other2 As Long
    Public Property Other2() As Long
        Get
            Return _Other2
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Other2", _Other2, value)
        End Set
    End Property


    Dim _Change_Other3 As Boolean
    Public Property Change_Other3() As Boolean
        Get
            Return _Change_Other3
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Change_Other3", _Change_Other3, value)
        End Set
    End Property

    Dim _Other3 As Long
    Public Property Other3() As Long
        Get
            Return _Other3
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("Other3", _Other3, value)
        End Set
    End Property

End Class

''' <summary>
''' Non-persistent popup parameters holding a validity date and an operation, and listing that
''' operation's customer qualifications.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
<Appearance("OfferAskInCreateOfferAskOutFromCustomersPopUp - Disable Operations", AppearanceItemType.ViewItem, "1=1", TargetItems:="Operations", Visibility:=ViewItemVisibility.Show)> _
Public Class OfferAskInCreateOfferAskOutFromCustomersPopUp
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Dim _DateValid As DateTime
    Public Property DateValid() As DateTime
        Get
            Return _DateValid
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateValid", _DateValid, value)
        End Set
    End Property

    Dim _Operations As Operations
    Public Property Operations() As Operations
        Get
            Return _Operations
        End Get
        Set(ByVal value As Operations)
            SetPropertyValue("Operations", _Operations, value)
        End Set
    End Property

    Public ReadOnly Property CustomersQualification() As XPCollection(Of CustomersQualification)
        Get
            ' A new collection is built on every read, filtered by the current Operations value,
            ' so after the operation changes the next read returns only its qualifications; it is
            ' loaded through this object's own Session.
            Return New XPCollection(Of CustomersQualification)(Session, CriteriaOperator.Parse("Operations=?", Me.Operations))
        End Get
    End Property

End Class

''' <summary>
''' Non-persistent popup that lists order headers belonging to one CRM opportunity.
''' </summary>
<DefaultClassOptions()> _
<NonPersistent()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ImportOrderInRowsPopUp
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Dim _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' Hidden from every view and from property grids, so it is expected to be set in code before
    ''' the popup is shown.
    ''' </summary>
    <Browsable(False)> _
    <VisibleInListView(False)> _
    <VisibleInDetailView(False)> _
    <ImmediatePostData()> _
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    <ImmediatePostData()> _
    Public ReadOnly Property OrderInHeader() As XPCollection(Of OrderInHeader)
        Get
            ' A new collection on each read, filtered to headers whose CRM_Opportunities equals
            ' the current value, loaded through this object's Session.
            Return New XPCollection(Of OrderInHeader)(Session, DevExpress.Xpo.XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "CRM_Opportunities=?", Me.CRM_Opportunities))
        End Get
    End Property

End Class

''' <summary>
''' Non-persistent holder of parameters for regenerating values of an incoming offer.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<NonPersistent()> _
<CreatableItem(False)> _
Public Class OfferIn_RegenerateDEV_Popup
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Auto-implemented properties skip SetPropertyValue, so changes to them raise no change
    ''' notification and nothing reacts to an edit until the values are read.
    ''' </summary>
    Public Property CurrencyName As CurrencyName

    Public Property CurrencyRate As Double

    Public Property DateExecution As Date

    Public Property PriceMode As ePriceMode

End Class
