' Persists the header of a fixed-asset usage document. It links to a FixedAssetsUsingParameters
' record, an HRPerson, Customers, a CostHolder and a CostPlace, and carries usage and move types,
' an execution date and a document number, while FixedAssetsUsingRows holds its lines. Setters go
' through SetPropertyValue, so XPO tracks each change. On the first save, OnSaving stamps creation
' time and user and draws DocumentNumber from the parameters' NumberGenerator, using the year of
' DateExecution. For that reason, FixedAssetsUsingParameters and DateExecution need to be set
' before the header is first saved.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports System.ServiceModel

<CreatableItem(False)>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class FixedAssetsUsingHeader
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
    Private _FixedAssetsUsingParameters As FixedAssetsUsingParameters
    Public Property FixedAssetsUsingParameters() As FixedAssetsUsingParameters
        Get
            Return _FixedAssetsUsingParameters
        End Get
        Set(value As FixedAssetsUsingParameters)
            SetPropertyValue("FixedAssetsUsingParameters", _FixedAssetsUsingParameters, value)
        End Set
    End Property
    Private _FixedAssetsUsingType As eFixedAssetsUsingType
    Public Property FixedAssetsUsingType() As eFixedAssetsUsingType
        Get
            Return _FixedAssetsUsingType
        End Get
        Set(value As eFixedAssetsUsingType)
            SetPropertyValue("FixedAssetsUsingType", _FixedAssetsUsingType, value)
        End Set
    End Property
    Private _HRPerson As HRPerson
    Public Property HRperson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue("HRperson", _HRPerson, value)
        End Set
    End Property
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostPlace As CostPlace
    ''' <summary>
    ''' The property is named CostPalce while its field and type are CostPlace. The string passed to
    ''' SetPropertyValue must stay equal to the property name, so renaming one means renaming both,
    ''' and the persisted column name follows the property.
    ''' </summary>
    Public Property CostPalce() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(value As CostPlace)
            SetPropertyValue("CostPalce", _CostPlace, value)
        End Set
    End Property

    ''' <summary>
    ''' DocumentNumber is overwritten on the first save of a new header, so a value entered before
    ''' then does not survive.
    ''' </summary>
    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DateExecution As Date

    ''' <summary>
    ''' Only the year of DateExecution reaches the number generator. An unset Date is Date.MinValue,
    ''' which yields year "1".
    ''' </summary>
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Private _FixedAssetsUsingMoveType As eFixedAssetsUsingMoveType
    Public Property FixedAssetsUsingMoveType() As eFixedAssetsUsingMoveType
        Get
            Return _FixedAssetsUsingMoveType
        End Get
        Set(value As eFixedAssetsUsingMoveType)
            SetPropertyValue("FixedAssetsUsingMoveType", _FixedAssetsUsingMoveType, value)
        End Set
    End Property
    Private _ObjectCreated As Date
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
        ' The number is assigned in the same new-object branch as the audit stamp, so edits to an
        ' existing header never renumber it.
        If (Not Session.IsNewObject(Me)) Then

        Else
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
            ' FixedAssetsUsingParameters and its NumberGenerator are dereferenced with no null
            ' check, so both must be set before the first save, or a NullReferenceException aborts
            ' it. The generator is passed to its own GetNewNumber together with the year as text
            ' and an empty string, and the result is converted with CStr.
            Me.DocumentNumber = CStr(Me.FixedAssetsUsingParameters.NumberGenerator.GetNewNumber(Me.FixedAssetsUsingParameters.NumberGenerator, Year(Me.DateExecution).ToString, ""))
        End If
    End Sub
    ''' <summary>
    ''' Shares its association name with FixedAssetsUsingRows.FixedAssetsUsingHeader, so XPO keeps
    ''' both ends in step, and setting a row's header adds that row here. The collection is hidden
    ''' from list and lookup views.
    ''' </summary>
    <Association("FixedAssetsUsingHeader-FixedAssetsUsingRows", GetType(FixedAssetsUsingRows)), DevExpress.Persistent.Base.VisibleInListView(False), DevExpress.Persistent.Base.VisibleInLookupListView(False)>
    Public ReadOnly Property FixedAssetsUsingRows() As XPCollection(Of FixedAssetsUsingRows)
        Get
            ' GetCollection returns the XPO-managed collection for the association. The property
            ' itself is read-only, so rows are added through the collection or by setting each
            ' row's header.
            Return GetCollection(Of FixedAssetsUsingRows)("FixedAssetsUsingRows")
        End Get
    End Property
End Class
