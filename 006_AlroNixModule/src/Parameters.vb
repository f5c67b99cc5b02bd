' Defines a view controller and the persistent XPO business classes behind the financial-stock
' screens. When a detail view's controls have been created, the controller looks for an item named
' CustomersFrom and fills it from the database, but only when there is a single candidate. The
' other classes store their data through SetPropertyValue or OnChanged. InstallmentPayment and
' BankImportHeader record a creation time and user on their first save. BankImportHeader,
' BankImportHeaderSum and BankImportHeaderSumDetail form a three-level tree linked by named
' associations, and the sum level also looks up its GLBank and GLRows by criteria each time those
' properties are read.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports System.Drawing
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Reflection
Imports DevExpress.XtraEditors
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Runs only on detail views. Once their controls exist, it sets the current object's CustomersFrom
''' to the only CustomersFrom record, provided the database holds exactly one.
''' </summary>
Public Class CustomersFromVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(Container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's own parameterless constructor, so InitializeComponent,
        ' action registration and the DetailView target are all set up before the container takes
        ' the component.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub
    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer container only on an explicit Dispose, where disposing is True,
        ' and only if InitializeComponent has created it. The base class cleanup runs in every
        ' case.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows.Forms Class Composition Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    ''' <summary>
    ''' Holds the active view cast to DetailView. It is assigned in OnActivated and read by the
    ''' ControlsCreated handler, which therefore depends on activation having happened first.
    ''' </summary>
    Private detailViewCore As DetailView = Nothing

    Public Sub New()
        MyBase.New
        InitializeComponent()
        ' Hands the designer container to the controller for action registration.
        ' InitializeComponent only creates an empty container, so no actions come from it here.
        RegisterActions(components)
        ' Because the controller targets only DetailView, OnActivated is never called with another
        ' view type, and that is what lets the CType cast in OnActivated succeed.
        TargetViewType = ViewType.DetailView
        ' Write your initialization code here.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The handler is attached before detailViewCore is assigned. This does no harm, because
        ' ControlsCreated fires later, after OnActivated has finished.
        AddHandler View.ControlsCreated, AddressOf View_ControlsCreated
        detailViewCore = CType(View, DetailView)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub
    ''' <summary>
    ''' Finds the CustomersFrom view item, loads every CustomersFrom object and assigns a default
    ''' only when there is exactly one. With zero records the loop body never runs, with one record
    ''' it runs once and assigns it, and with two or more the method leaves early so the edited
    ''' value stays as it was.
    ''' </summary>
    Private Sub View_ControlsCreated(ByVal sender As Object, ByVal e As EventArgs)
        ' Any runtime error in this handler, such as a missing object space or a failed late-bound
        ' assignment, is skipped and execution continues at the next statement, so no exception
        ' reaches the view.
        On Error Resume Next
        ' TryCast returns Nothing instead of throwing when the view's object space is not
        ' XPO-based.
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ViewEditor As ViewItem = detailViewCore.FindItem("CustomersFrom")

        If ViewEditor IsNot Nothing Then
            ' The collection is built on the view's own session, so the object assigned below
            ' belongs to the same session as the object being edited.
            Dim xpc As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(objectSpace.Session)
            If xpc.Count > 1 Then
                Exit Sub
            End If
            ' The assignment to CurrentObject is late-bound and is resolved at run time against
            ' the edited object's CustomersFrom property.
            For Each SrcView As CustomersFrom In xpc
                '这里是设置一个默认的值.
                ViewEditor.CurrentObject.CustomersFrom = SrcView
            Next

        End If
    End Sub
End Class
''' <summary>
''' A persistent settings object that is listed under the FinancialStock navigation group and hidden
''' from the New menu. It holds report template references, numbered toleration days and costs,
''' email queue parameters, and foreground and background colours.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), CreatableItem(False)>
Public Class AssetsHandlingParameter
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Each setter in this region goes through SetPropertyValue, which stores the value and raises
    ''' change notification. That marks the object as modified for XAF and refreshes bound editors.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' The class holds six ReportData references, three plain and three with an EN suffix, plus one
    ''' more for the late-charges document. Each is simply a persisted reference, and nothing in
    ''' this class chooses between them.
    ''' </summary>
    Private _ReportData As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property

    Private _ReportData2 As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData2() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData2
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData2", _ReportData2, value)
        End Set
    End Property
    Private _ReportData3 As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData3() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData3
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData3", _ReportData3, value)
        End Set
    End Property

    Private _ReportDataEN As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportDataEN() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportDataEN
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportDataEN", _ReportDataEN, value)
        End Set
    End Property

    Private _ReportData2EN As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData2EN() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData2EN
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData2EN", _ReportData2EN, value)
        End Set
    End Property
    Private _ReportData3EN As DevExpress.Persistent.BaseImpl.ReportData
    Public Property ReportData3EN() As DevExpress.Persistent.BaseImpl.ReportData
        Get
            Return _ReportData3EN
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.ReportData)
            SetPropertyValue("ReportData3EN", _ReportData3EN, value)
        End Set
    End Property

    Private _ReportData_LateChargesDocument As ReportData
    Public Property ReportData_LateChargesDocument() As ReportData
        Get
            Return _ReportData_LateChargesDocument
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData_LateChargesDocument", _ReportData_LateChargesDocument, value)
        End Set
    End Property



    ''' <summary>
    ''' The toleration days are stored as Int64. No check links the numbered days to each other or
    ''' to the numbered costs, so any value, including a negative one, is accepted.
    ''' </summary>
    Private _TolerationDay1 As Int64
    Public Property TolerationDay1() As Int64
        Get
            Return _TolerationDay1
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("TolerationDay1", _TolerationDay1, value)
        End Set
    End Property
    Private _TolerationDay2 As Int64
    Public Property TolerationDay2() As Int64
        Get
            Return _TolerationDay2
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("TolerationDay2", _TolerationDay2, value)
        End Set
    End Property
    Private _TolerationDay3 As Int64
    Public Property TolerationDay3() As Int64
        Get
            Return _TolerationDay3
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("TolerationDay3", _TolerationDay3, value)
        End Set
    End Property

    ''' <summary>
    ''' The three costs are plain Double values, stored as entered with no rounding or range check.
    ''' </summary>
    Private _Cost1HUF As Double
    Public Property Cost1HUF() As Double
        Get
            Return _Cost1HUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Cost1HUF", _Cost1HUF, value)
        End Set
    End Property

    Private _Cost2HUF As Double
    Public Property Cost2HUF() As Double
        Get
            Return _Cost2HUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Cost2HUF", _Cost2HUF, value)
        End Set
    End Property
    Private _Cost3HUF As Double
    Public Property Cost3HUF() As Double
        Get
            Return _Cost3HUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Cost3HUF", _Cost3HUF, value)
        End Set
    End Property
    ''' <summary>
    ''' A reference to another persistent object, saved as a foreign key alongside this record.
    ''' </summary>
    Private _EMailSendQueueParameters As EMailSendQueueParameters
    Public Property EMailSendQueueParameters() As EMailSendQueueParameters
        Get
            Return _EMailSendQueueParameters
        End Get
        Set(value As EMailSendQueueParameters)
            SetPropertyValue("EMailSendQueueParameters", _EMailSendQueueParameters, value)
        End Set
    End Property

    ''' <summary>
    ''' The Integer field is the persisted column, named ForeColor0 by the Persistent attribute. The
    ''' Color property is NonPersistent, so XPO never has to map the Color type itself. The default
    ''' of -1 has all 32 bits set, so FromArgb(-1) gives alpha 255 and red, green and blue 255,
    ''' which is opaque white until a colour is chosen.
    ''' </summary>
    <Persistent("ForeColor0")> Private _ForeColor0 As Integer = -1
    <NonPersistent> Public Property ForeColor0() As Color
        Get
            Return System.Drawing.Color.FromArgb(_ForeColor0)
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' ToArgb packs alpha, red, green and blue into one Integer. A named colour such as
            ' Color.Red therefore comes back from the getter with equal ARGB values but no longer
            ' as a named colour.
            _ForeColor0 = value.ToArgb()
            ' The backing field is an Integer while the property is a Color, so the change is
            ' announced by name through OnChanged rather than through SetPropertyValue.
            OnChanged("ForeColor0")
        End Set
    End Property
    <Persistent("ForeColor1")> Private _ForeColor1 As Integer = -1
    <NonPersistent> Public Property ForeColor1() As Color
        Get
            Return System.Drawing.Color.FromArgb(_ForeColor1)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColor1 = value.ToArgb()
            OnChanged("ForeColor1")
        End Set
    End Property
    <Persistent("ForeColor2")> Private _ForeColor2 As Integer = -1
    <NonPersistent> Public Property ForeColor2() As Color
        Get
            Return System.Drawing.Color.FromArgb(_ForeColor2)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColor2 = value.ToArgb()
            OnChanged("ForeColor2")
        End Set
    End Property
    <Persistent("ForeColor3")> Private _ForeColor3 As Integer = -1
    <NonPersistent> Public Property ForeColor3() As Color
        Get
            Return System.Drawing.Color.FromArgb(_ForeColor3)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColor3 = value.ToArgb()
            OnChanged("ForeColor3")
        End Set
    End Property

    ''' <summary>
    ''' The background colours use the same Integer-backed scheme as the foreground colours, and
    ''' their default of -1 likewise reads back as opaque white.
    ''' </summary>
    <Persistent("BackColor0")> Private _BackColor0 As Integer = -1
    <NonPersistent> Public Property BackColor0() As Color
        Get
            Return System.Drawing.Color.FromArgb(_BackColor0)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BackColor0 = value.ToArgb()
            OnChanged("BackColor0")
        End Set
    End Property
    <Persistent("BackColor1")> Private _BackColor1 As Integer = -1
    <NonPersistent> Public Property BackColor1() As Color
        Get
            Return System.Drawing.Color.FromArgb(_BackColor1)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BackColor1 = value.ToArgb()
            OnChanged("BackColor1")
        End Set
    End Property
    <Persistent("BackColor2")> Private _BackColor2 As Integer = -1
    <NonPersistent> Public Property BackColor2() As Color
        Get
            Return System.Drawing.Color.FromArgb(_BackColor2)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BackColor2 = value.ToArgb()
            OnChanged("BackColor2")
        End Set
    End Property
    <Persistent("BackColor3")> Private _BackColor3 As Integer = -1
    <NonPersistent> Public Property BackColor3() As Color
        Get
            Return System.Drawing.Color.FromArgb(_BackColor3)
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BackColor3 = value.ToArgb()
            OnChanged("BackColor3")
        End Set
    End Property
#End Region 'Properties

End Class
''' <summary>
''' A payment row linked to an InvoiceHeader. It holds a date, HUF and DEV amounts, a note and an
''' active flag, and it is stamped with a creation time and user on its first save.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem(False), CreatableItem(False)>
Public Class InstallmentPayment
 Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only before the object's first commit, so later saves keep the
        ' original creation time and user.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            If SecuritySystem.CurrentUser IsNot Nothing Then
                ' The current user is fetched again by key inside this object's Session, so the
                ' stored reference belongs to the session that saves it. Writing the field
                ' directly bypasses change notification for UserCreated. When nobody is logged on,
                ' the field stays Nothing.
                _UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If
        End If
    End Sub

#Region "Properties"
    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

    Private _DatePayment As DateTime
    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property
    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    Private _AmountDEV As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _NoteRow As String
    ''' <summary>
    ''' Size(-1) maps NoteRow to an unlimited-length text column instead of the default string size.
    ''' </summary>
    <Size(-1)>
    Public Property NoteRow() As String
        Get
            Return _NoteRow
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRow", _NoteRow, value)
        End Set
    End Property
    Private _Active As Boolean
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Active", _Active, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable leaves this stamp out when the object is cloned, so a clone receives its own
    ''' creation time and user when it is first saved.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
#End Region 'Properties
End Class

''' <summary>
''' Holds one late-charge computation row for an invoice header: a date, balances, debit and credit,
''' each as a HUF and DEV pair, plus a note and a percent. Because DeferredDeletion is False, a
''' delete removes the database row outright instead of only marking it deleted.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class LateCharges

 Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
#Region "Properties"
    Private _InvoiceHeader As InvoiceHeader
    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    ''' <summary>
    ''' Each figure is stored as a HUF and DEV pair. Nothing in this class keeps the two values in
    ''' step or derives one from the other.
    ''' </summary>
    Private _CapitalBalanceHUF As Double
    Public Property CapitalBalanceHUF() As Double
        Get
            Return _CapitalBalanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CapitalBalanceHUF", _CapitalBalanceHUF, value)
        End Set
    End Property
    Private _CapitalBalanceDEV As Double
    Public Property CapitalBalanceDEV() As Double
        Get
            Return _CapitalBalanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CapitalBalanceDEV", _CapitalBalanceDEV, value)
        End Set
    End Property


    Private _LateChargesBalanceHUF As Double
    Public Property LateChargesBalanceHUF() As Double
        Get
            Return _LateChargesBalanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("LateChargesBalanceHUF", _LateChargesBalanceHUF, value)
        End Set
    End Property
    Private _LateChargesBalanceDEV As Double
    Public Property LateChargesBalanceDEV() As Double
        Get
            Return _LateChargesBalanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("LateChargesBalanceDEV", _LateChargesBalanceDEV, value)
        End Set
    End Property


    Private _CostBalanceHUF As Double
    Public Property CostBalanceHUF() As Double
        Get
            Return _CostBalanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CostBalanceHUF", _CostBalanceHUF, value)
        End Set
    End Property
    Private _CostBalanceDEV As Double
    Public Property CostBalanceDEV() As Double
        Get
            Return _CostBalanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CostBalanceDEV", _CostBalanceDEV, value)
        End Set
    End Property

    Private _DebitHUF As Double
    Public Property DebitHUF() As Double
        Get
            Return _DebitHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DebitHUF", _DebitHUF, value)
        End Set
    End Property
    Private _DebitDEV As Double
    Public Property DebitDEV() As Double
        Get
            Return _DebitDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DebitDEV", _DebitDEV, value)
        End Set
    End Property

    Private _CreditHUF As Double
    Public Property CreditHUF() As Double
        Get
            Return _CreditHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CreditHUF", _CreditHUF, value)
        End Set
    End Property
    Private _CreditDEV As Double
    Public Property CreditDEV() As Double
        Get
            Return _CreditDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CreditDEV", _CreditDEV, value)
        End Set
    End Property


    Private _CostNote As String
    Public Property CostNote() As String
        Get
            Return _CostNote
        End Get
        Set(value As String)
            SetPropertyValue("CostNote", _CostNote, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored as a plain Double with no range check.
    ''' </summary>
    Private _CurrentLateChargesPercent As Double
    Public Property CurrentLateChargesPercent() As Double
        Get
            Return _CurrentLateChargesPercent
        End Get
        Set(value As Double)
            SetPropertyValue("CurrentLateChargesPercent", _CurrentLateChargesPercent, value)
        End Set
    End Property
#End Region 'Properties
End Class
''' <summary>
''' A persistent setting that pairs an eLCCountMode value with a Double. XPO stores the enum as its
''' underlying integer.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem("FinancialStock"), CreatableItem(False)>
Public Class LateChargesCountMode
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
#Region "Properties"
    Private _LCCountMode As eLCCountMode
    Public Property LCCountMode() As eLCCountMode
        Get
            Return _LCCountMode
        End Get
        Set(ByVal value As eLCCountMode)
            SetPropertyValue("LCCountMode", _LCCountMode, value)
        End Set
    End Property
    ''' <summary>
    ''' A plain Double with no check against the selected LCCountMode.
    ''' </summary>
    Private _LCValue As Double
    Public Property LCValue() As Double
        Get
            Return _LCValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("LCValue", _LCValue, value)
        End Set
    End Property
#End Region 'Properties

End Class
''' <summary>
''' The top of the bank import tree: a header owns sum rows, and each sum row owns detail rows. The
''' appearance criterion "1=1" is true for every object, so the UserCreated and ObjectCreated
''' editors are always disabled and are filled only by OnSaving.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem(False), CreatableItem(False)>
<Appearance("Disable UserCreated-BankImportHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("Disable ObjectCreated-BankImportHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
Public Class BankImportHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The same first-save stamping as InstallmentPayment, except that UserCreated is set
        ' through its property, so change notification is raised for it.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#Region "Properties"
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' A reference to a FileData object attached to the header.
    ''' </summary>
    Private _FileData As FileData
    Public Property FileData() As FileData
        Get
            Return _FileData
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue("FileData", _FileData, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property


    ''' <summary>
    ''' GetCollection returns the many side of the association, holding the sums whose
    ''' BankImportHeader points to this object. The association name must match the one on
    ''' BankImportHeaderSum.BankImportHeader exactly for the two ends to pair.
    ''' </summary>
    <Association("BankImportHeader-BankImportHeaderSum"), VisibleInListView(False)>
    Public ReadOnly Property BankImportHeaderSum() As XPCollection(Of BankImportHeaderSum)
        Get
            Return GetCollection(Of BankImportHeaderSum)("BankImportHeaderSum")
        End Get
    End Property
#End Region 'Properties
End Class
''' <summary>
''' One sum row under a BankImportHeader, with open and close dates and amounts, an account, a
''' currency and a document number. It owns detail rows and exposes its linked GLBank and that
''' bank's GLRows. Because DeferredDeletion is False, deleted rows are physically removed.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class BankImportHeaderSum
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub


#Region "Properties"

    ''' <summary>
    ''' This end pairs with BankImportHeader.BankImportHeaderSum. Setting the property also places
    ''' the sum in that header's collection.
    ''' </summary>
    Private _BankImportHeader As BankImportHeader
    <Association("BankImportHeader-BankImportHeaderSum")>
    Public Property BankImportHeader() As BankImportHeader
        Get
            Return _BankImportHeader
        End Get
        Set(ByVal value As BankImportHeader)
            SetPropertyValue(Of BankImportHeader)("BankImportHeader", _BankImportHeader, value)
        End Set
    End Property
    Private _DateOpen As DateTime
    Public Property DateOpen() As DateTime
        Get
            Return _DateOpen
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateOpen", _DateOpen, value)
        End Set
    End Property
    Private _DateClose As DateTime
    Public Property DateClose() As DateTime
        Get
            Return _DateClose
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property
    Private _AccountNumber As String
    Public Property AccountNumber() As String
        Get
            Return _AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
        End Set
    End Property
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    Private _AmountOpen As Double
    Public Property AmountOpen() As Double
        Get
            Return _AmountOpen
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountOpen", _AmountOpen, value)
        End Set
    End Property
    Private _AmountClose As Double
    Public Property AmountClose() As Double
        Get
            Return _AmountClose
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountClose", _AmountClose, value)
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
    Private _LiquidAssets As LiquidAssets
    Public Property LiquidAssets() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(value As LiquidAssets)
            SetPropertyValue("LiquidAssets", _LiquidAssets, value)
        End Set
    End Property


    ''' <summary>
    ''' The association name pairs this collection with
    ''' BankImportHeaderSumDetail.BankImportHeaderSum. Details added here get their reference set to
    ''' this sum.
    ''' </summary>
    <Association("BankImportHeaderSum-BankImportHeaderSumDetail"), VisibleInListView(False)>
    Public ReadOnly Property BankImportHeaderSumDetail() As XPCollection(Of BankImportHeaderSumDetail)
        Get
            Return GetCollection(Of BankImportHeaderSumDetail)("BankImportHeaderSumDetail")
        End Get
    End Property
    Public ReadOnly Property GLBank() As GLBank
        Get
            ' Runs a query on every read for the GLBank whose BankImportHeaderSum reference has
            ' this object's Oid. FindObject returns the first match or Nothing, and the result is
            ' not cached.
            Return Session.FindObject(Of GLBank)(CriteriaOperator.Parse("BankImportHeaderSum.Oid=?", Oid))
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property GLRows() As XPCollection(Of GLRows)
        Get
            ' Returns Nothing when no GLBank is linked. Otherwise it returns a new collection of
            ' the GLRows whose GLHeader has that GLBank's Oid. The GLBank getter is evaluated
            ' twice, so each read of this property runs two lookups. The collection is not an
            ' association, so adding to it does not link rows to this sum.
            Dim ReturnValue As XPCollection(Of GLRows)
            If Me.GLBank Is Nothing Then Return Nothing
            ReturnValue = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("GLHeader.Oid=?", Me.GLBank.Oid))
            Return ReturnValue
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property BankImportNameParameters() As XPCollection(Of BankImportNameParameters)
        Get
            Dim ReturnValue As XPCollection(Of BankImportNameParameters)
            ' An unfiltered collection of every BankImportNameParameters in the session. It is
            ' identical for every sum and is rebuilt on each read.
            ReturnValue = New XPCollection(Of BankImportNameParameters)(Session)
            Return ReturnValue
        End Get
    End Property

#End Region 'Properties
End Class
''' <summary>
''' A single statement line under a BankImportHeaderSum, holding a note, an account number, a
''' partner text, and debit and credit amounts.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem(False), CreatableItem(False)>
Public Class BankImportHeaderSumDetail
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

#Region "Properties"

    ''' <summary>
    ''' A plain reference with no association. Nothing here keeps it equal to the header of the
    ''' BankImportHeaderSum this detail belongs to.
    ''' </summary>
    Private _BankImportHeader As BankImportHeader
    Public Property BankImportHeader() As BankImportHeader
        Get
            Return _BankImportHeader
        End Get
        Set(ByVal value As BankImportHeader)
            SetPropertyValue(Of BankImportHeader)("BankImportHeader", _BankImportHeader, value)
        End Set
    End Property
    Private _BankImportHeaderSum As BankImportHeaderSum
    <Association("BankImportHeaderSum-BankImportHeaderSumDetail")>
    Public Property BankImportHeaderSum() As BankImportHeaderSum
        Get
            Return _BankImportHeaderSum
        End Get
        Set(ByVal value As BankImportHeaderSum)
            SetPropertyValue(Of BankImportHeaderSum)("BankImportHeaderSum", _BankImportHeaderSum, value)
        End Set
    End Property
    Private _NoteRow As String
    ''' <summary>
    ''' Size(255) caps the column, so longer notes do not fit the stored field.
    ''' </summary>
    <Size(255)>
    Public Property NoteRow() As String
        Get
            Return _NoteRow
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRow", _NoteRow, value)
        End Set
    End Property


    Private _AccountNumber As String
    Public Property AccountNumber() As String
        Get
            Return _AccountNumber
        End Get
        Set(value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
        End Set
    End Property

    Private _PartnerString As String
    <Size(255)>
    Public Property PartnerString() As String
        Get
            Return _PartnerString
        End Get
        Set(value As String)
            SetPropertyValue("PartnerString", _PartnerString, value)
        End Set
    End Property
    ''' <summary>
    ''' Debit and credit are separate Doubles. Nothing here requires that only one of them is
    ''' non-zero.
    ''' </summary>
    Private _DebitAmount As Double
    Public Property DebitAmount() As Double
        Get
            Return _DebitAmount
        End Get
        Set(value As Double)
            SetPropertyValue("DebitAmount", _DebitAmount, value)
        End Set
    End Property
    Private _CreditAmount As Double
    Public Property CreditAmount() As Double
        Get
            Return _CreditAmount
        End Get
        Set(value As Double)
            SetPropertyValue("CreditAmount", _CreditAmount, value)
        End Set
    End Property

#End Region 'Properties
End Class
''' <summary>
''' Links a note text to a ChartOfAccounts entry and a Controlling entry. BankImportHeaderSum lists
''' all of these rows through its BankImportNameParameters property.
''' </summary>
<DefaultClassOptionsAttribute, NavigationItem("FinancialStocks")>
Public Class BankImportNameParameters
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

#Region "Properties"
    Private _NoteRow As String
    Public Property NoteRow() As String
        Get
            Return _NoteRow
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRow", _NoteRow, value)
        End Set
    End Property
    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The DataSourceCriteria limits the editor's lookup list to entries whose IsParent is False.
    ''' It does not stop code from assigning a parent entry directly.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Private _Controlling As Controlling
    ''' <summary>
    ''' The same leaf-only lookup filter as ChartOfAccounts. It applies only to the choices shown in
    ''' editors.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property

#End Region 'Properties
End Class
