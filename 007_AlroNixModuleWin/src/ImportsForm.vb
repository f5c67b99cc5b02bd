' Defines two persistent business objects and a small form. XLSImports holds a reference to an
' uploaded file record. SQLImports stores server, user and password strings, a CustomersFrom
' choice, a date range and an Override flag, and exposes read-only collections queried through its
' own session. BankInformation depends on CustomersFrom, so it reflects whatever value is set when
' it is read. ImportsForm hides its status label on load and shows it when a message is assigned
' through SetMessage.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Persistent.Base
<DefaultClassOptions> _
<NavigationItem("SQL Imports")> _
Public Class XLSImports
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(session As DevExpress.Xpo.Session)
        MyBase.New(session)

    End Sub
    Dim _XLSFileName As DevExpress.Persistent.BaseImpl.FileData
    Public Property XLSFileName As DevExpress.Persistent.BaseImpl.FileData
        Get
            Return _XLSFileName
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.FileData)
            ' SetPropertyValue stores the value in the backing field and raises the change
            ' notification XPO uses to track the object as modified; assigning the field directly
            ' would skip that.
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.FileData)("XLSFileName", _XLSFileName, value)

        End Set
    End Property
End Class
<DefaultClassOptions> _
<NavigationItem("SQL Imports")> _
Public Class SQLImports
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ''' <summary>
    ''' The session given here is the one the collection properties below query through, so they see
    ''' only objects reachable in that session.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)

    End Sub

    Dim _SQLServer As String
    Public Property SQLServer As String
        Get
            Return _SQLServer
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLServer", _SQLServer, value)
        End Set
    End Property

    Dim _SQLUser As String
    Public Property SQLUser As String
        Get
            Return _SQLUser
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLUser", _SQLUser, value)
        End Set
    End Property

    Dim _SQLPassword As String
    Public Property SQLPassword As String
        Get
            Return _SQLPassword
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLPassword", _SQLPassword, value)
        End Set
    End Property

    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' Both dates hold Date.MinValue until they are assigned.
    ''' </summary>
    Dim _DateFrom As Date
    Dim _DateTo As Date

    Public Property DateFrom As Date
        Get
            Return _DateFrom
        End Get
        Set(value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    Public Property DateTo As Date
        Get
            Return _DateTo
        End Get
        Set(value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts False, so a new record has the flag off until it is set.
    ''' </summary>
    Dim _Override As Boolean = False
    Public Property Override As Boolean
        Get
            Return _Override
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Override", _Override, value)
        End Set
    End Property

    <DevExpress.Persistent.Base.VisibleInListView(False)> _
    Public ReadOnly Property BankInformation As DevExpress.Xpo.XPCollection(Of BankInformation)
        Get
            ' Builds a fresh collection on every read. It keeps rows whose related liquid-assets
            ' entry has a CustomerFrom equal to this object's current CustomersFrom. The empty
            ' SortProperty array requests no explicit ordering.
            Return New DevExpress.Xpo.XPCollection(Of BankInformation)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssests.CustomerFrom=?", Me.CustomersFrom), New DevExpress.Xpo.SortProperty(-1) {})

        End Get
    End Property
    <DevExpress.Persistent.Base.VisibleInListView(False)> _
    Public ReadOnly Property LiquidAssets_Cassa As DevExpress.Xpo.XPCollection(Of LiquidAssets)
        Get
            ' Keeps only rows whose LiquidAssetsType is one of the three listed codes; the two
            ' properties below each select one other code, so the three sets do not overlap.
            Return New DevExpress.Xpo.XPCollection(Of LiquidAssets)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssetsType in (0,2,4)"), New DevExpress.Xpo.SortProperty(-1) {})
        End Get
    End Property
    <DevExpress.Persistent.Base.VisibleInListView(False)> _
    Public ReadOnly Property LiquidAssets_Compensation As DevExpress.Xpo.XPCollection(Of LiquidAssets)
        Get
            Return New DevExpress.Xpo.XPCollection(Of LiquidAssets)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssetsType=3"), New DevExpress.Xpo.SortProperty(-1) {})
        End Get
    End Property
    <DevExpress.Persistent.Base.VisibleInListView(False)> _
    Public ReadOnly Property LiquidAssets_SpecTran As DevExpress.Xpo.XPCollection(Of LiquidAssets)
        Get
            Return New DevExpress.Xpo.XPCollection(Of LiquidAssets)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssetsType=5"), New DevExpress.Xpo.SortProperty(-1) {})
        End Get
    End Property

End Class
Partial Public Class ImportsForm
    Inherits DevExpress.XtraEditors.XtraForm

    Public WriteOnly Property SetMessage(_Message As String)
        Set(value)
            ' Setting the text also makes the label visible, undoing the hiding done at load.
            LabelControl2.Text = value
            LabelControl2.Visible = True
        End Set
    End Property
    Private Sub ImportsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Hidden at load so the label stays out of view until SetMessage is assigned.
        LabelControl2.Visible = False
    End Sub
End Class
