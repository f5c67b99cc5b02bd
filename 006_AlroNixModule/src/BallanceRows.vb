' Defines a persistent header and its rows. A BallanceHeader names one CustomersFrom and up to two
' TrialBalanceHeader records, a current one and an earlier one, which BallanceVC displays and
' loads. It also holds spreadsheet content, either as XML text or as an attached file. The header
' takes its DateClose from GeneralFunction.GetSQLTime when constructed and records its creation
' time and user on the first save, while save-context rules require a CustomersFrom, a DateClose
' and a ShortName. Each BallanceRows belongs to one header through the BallanceHeader-BallanceRows
' association and carries an index, a type, a text field and two amounts.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' CreatableItem(False) keeps the class out of the New menu. DeferredDeletion is not specified
''' here, so the XPO default applies, unlike the ABRQuery classes, which set it to False.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class BallanceHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Taken from GeneralFunction.GetSQLTime on this object's Session rather than from the
        ' local clock. AfterConstruction runs only for newly created objects, not for loaded ones.
        DateClose = GeneralFunction.GetSQLTime(Session)
    End Sub

#Region "Business"
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Creation data is stamped only on the first save; later saves leave ObjectCreated and
        ' UserCreated unchanged.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The security user is re-fetched by key in this Session so that UserCreated refers to
            ' an object of the same session. BallanceVC filters the delete and report actions on
            ' UserCreated.Oid.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Hidden in list and lookup views. The association name must equal the one on
    ''' BallanceRows.BallanceHeader for XPO to join the two ends.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False), Association("BallanceHeader-BallanceRows", GetType(BallanceRows))>
    Public ReadOnly Property BallanceRows() As XPCollection(Of BallanceRows)
        Get
            Return GetCollection(Of BallanceRows)("BallanceRows")
        End Get
    End Property

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Required only in the Save context, so an empty value blocks saving but not editing.
    ''' </summary>
    <RuleRequiredField("BallanceHeader-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Earlier trial balance. BallanceVC shows it in the _Previous nested view and, when the report
    ''' action runs, loads it after the current one.
    ''' </summary>
    Private _TrialBalanceHeaderBefore As TrialBalanceHeader
    Public Property TrialBalanceHeaderBefore() As TrialBalanceHeader
        Get
            Return _TrialBalanceHeaderBefore
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue(Of TrialBalanceHeader)("TrialBalanceHeaderBefore", _TrialBalanceHeaderBefore, value)
        End Set
    End Property

    ''' <summary>
    ''' Current trial balance, shown in the _Current nested view. Either reference may be empty, and
    ''' the report action then skips it.
    ''' </summary>
    Private _TrialBalanceHeader As TrialBalanceHeader
    Public Property TrialBalanceHeader() As TrialBalanceHeader
        Get
            Return _TrialBalanceHeader
        End Get
        Set(ByVal value As TrialBalanceHeader)
            SetPropertyValue(Of TrialBalanceHeader)("TrialBalanceHeader", _TrialBalanceHeader, value)
        End Set
    End Property

    Private _DateClose As Date
    <RuleRequiredField("BallanceHeader-DateClose", DefaultContexts.Save)>
    Public Property DateClose() As Date
        Get
            Return _DateClose
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property

    Private _ShortName As String
    ''' <summary>
    ''' Stored in a 255-character column and required on save.
    ''' </summary>
    <Size(255), RuleRequiredField("BallanceHeader-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _SpreadXML As String
    ''' <summary>
    ''' Unlimited size maps to a column with no length limit, which suits large XML text.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property SpreadXML() As String
        Get
            Return _SpreadXML
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SpreadXML", _SpreadXML, value)
        End Set
    End Property

    ''' <summary>
    ''' FileData is a persistent object in its own right, so this is a reference to a separate
    ''' record.
    ''' </summary>
    Private _SpreadFileData As FileData
    Public Property SpreadFileData() As FileData
        Get
            Return _SpreadFileData
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("SpreadFileData", _SpreadFileData, value)
        End Set
    End Property

#End Region

End Class

''' <summary>
''' One row of a BallanceHeader. RowIndex is a plain Long; nothing here keeps it unique or ordered
''' within a header.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class BallanceRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage 
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code. 
    End Sub

#Region "Business"

#End Region

#Region "Properties"
    Private _BallanceHeader As BallanceHeader
    ''' <summary>
    ''' Owning end of BallanceHeader.BallanceRows; setting it adds the row to that header's
    ''' collection.
    ''' </summary>
    <Association("BallanceHeader-BallanceRows", GetType(BallanceHeader))>
    Public Property BallanceHeader() As BallanceHeader
        Get
            Return _BallanceHeader
        End Get
        Set(ByVal value As BallanceHeader)
            SetPropertyValue(Of BallanceHeader)("BallanceHeader", _BallanceHeader, value)
        End Set
    End Property

    Private _RowIndex As Long
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Private _BallanceRowType As eBallanceRowType
    Public Property BallanceRowType() As eBallanceRowType
        Get
            Return _BallanceRowType
        End Get
        Set(ByVal value As eBallanceRowType)
            SetPropertyValue(Of eBallanceRowType)("BallanceRowType", _BallanceRowType, value)
        End Set
    End Property

    Private _ShortName As String
    <Size(255)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _CalcField As String
    ''' <summary>
    ''' The column is limited to 900 characters, and no validation rule checks the length before
    ''' saving.
    ''' </summary>
    <Size(900)>
    Public Property CalcField() As String
        Get
            Return _CalcField
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("CalcField", _CalcField, value)
        End Set
    End Property

    ''' <summary>
    ''' The two Double amounts are independent; nothing here derives one from the other.
    ''' </summary>
    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Private _AmountDEV As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
        End Set
    End Property
#End Region
#Region "Calculated Property"

#End Region

End Class
