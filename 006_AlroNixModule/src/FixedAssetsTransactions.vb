' Persists one entry against a fixed asset. It links to a CustomersFrom, a FixedAssetsCard and a
' FixedAssets record, and holds a transaction type, execution and open dates, three Double amounts
' and a free-text description. Every setter goes through XPO's SetPropertyValue, so a change marks
' the object modified and raises change notification under the name string passed in. OnSaving
' stamps ObjectCreated and UserCreated once, on the first save of a new object, and later saves
' leave them untouched.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports System.Drawing
Imports DevExpress.ExpressApp.Editors
''' <summary>
''' CreatableItem(False) and NavigationItem(False) keep the class out of the New menu and the
''' navigation panel, even though DefaultClassOptions is also applied.
''' </summary>
<CreatableItem(False)>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class FixedAssetsTransactions
    Inherits BaseObject
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _FixedAssetsCard As FixedAssetsCard
    Public Property FixedAssetsCard() As FixedAssetsCard
        Get
            Return _FixedAssetsCard
        End Get
        Set(value As FixedAssetsCard)
            SetPropertyValue("FixedAssetsCard", _FixedAssetsCard, value)
        End Set
    End Property
    ''' <summary>
    ''' Row position starts at 0. Nothing in this class assigns it, so whoever creates the entry
    ''' sets the order.
    ''' </summary>
    Private _RowIndex As Long = 0
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _FixedAssets As FixedAssets
    Public Property FixedAssets() As FixedAssets
        Get
            Return _FixedAssets
        End Get
        Set(value As FixedAssets)
            SetPropertyValue("FixedAssets", _FixedAssets, value)
        End Set
    End Property
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _DateOpen As Date
    Public Property DateOpen() As Date
        Get
            Return _DateOpen
        End Get
        Set(value As Date)
            SetPropertyValue("DateOpen", _DateOpen, value)
        End Set
    End Property
    Private _FixedAssestsTransactionType As eFixedAssestsTransactionType
    Public Property FixedAssestsTransactionType() As eFixedAssestsTransactionType
        Get
            Return _FixedAssestsTransactionType
        End Get
        Set(value As eFixedAssestsTransactionType)
            SetPropertyValue("FixedAssestsTransactionType", _FixedAssestsTransactionType, value)
        End Set
    End Property
    ''' <summary>
    ''' The three amounts default to 0 and are independent fields. No total or cross-check between
    ''' them is computed in this class.
    ''' </summary>
    Private _AmountHUF As Double = 0
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    Private _AmountHUFSalvage As Double = 0
    Public Property AmountHUFSalvage() As Double
        Get
            Return _AmountHUFSalvage
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUFSalvage", _AmountHUFSalvage, value)
        End Set
    End Property
    Private _AmountHUFDevelopmentReserve As Double = 0
    Public Property AmountHUFDevelopmentReserve() As Double
        Get
            Return _AmountHUFDevelopmentReserve
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUFDevelopmentReserve", _AmountHUFDevelopmentReserve, value)
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps Description to an unlimited-length text column instead of XPO's default fixed
    ''' length.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the audit stamp from being copied when XAF clones the object, so a clone
    ''' gets its own stamp on its first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Initialize properties default values here.
    End Sub
    '系統中維護的時間都要拿Server的時間！並且要這時間都要於Create時，Insert到資料庫內。不應該Runtime時才拿，這樣才會與Server的時間一樣。
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Existing objects fall through the empty branch. The audit fields are therefore written
        ' only while Session.IsNewObject is still true, before the first commit.
        If (Not Session.IsNewObject(Me)) Then

        Else
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user comes from the security system rather than from this session. Only
            ' its key is taken, and the User is reloaded through this Session, because XPO
            ' references must belong to the session doing the save.
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If
    End Sub
End Class
