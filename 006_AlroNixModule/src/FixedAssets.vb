' Keeps one fixed-asset record as a persistent XPO object: its group, a short name and
' description, purchase and end dates, a state, and who or what is using it. The first save of a
' new record stamps ObjectCreated with GeneralFunction.GetSQLTime and UserCreated with the current
' security user. Picking a UniqueObjects that carries a car fills in ShortName and DatePurchase
' from that car. This fill runs only while the session is neither loading nor saving objects. The
' class Appearance rule keeps the user fields and the audit fields read-only in views.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The criteria "1=1" is true for every object, so the listed items are disabled in all views; code
''' can still set them, as OnSaving does for ObjectCreated and UserCreated.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
<Appearance("Disable FixedAssets defaults", AppearanceItemType.ViewItem, "1=1", TargetItems:="HRPerson_Using;Customers_Using;CostHolder_Using;CostPlace_Using;ObjectCreated;UserCreated", Enabled:=False)> _
Public Class FixedAssets
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so the audit stamp is written once and
        ' later saves leave it unchanged.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is looked up by key in this object's own session, because XPO will
            ' not let an object reference a persistent object that belongs to another session.
            Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub


    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' ImmediatePostData makes the view post the new value at once, so the ShortName and
    ''' DatePurchase filled in by the setter appear right away.
    ''' </summary>
    <ImmediatePostData(True)> _
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
            ' Without this guard, loading a stored record would run the fill and overwrite the
            ' saved ShortName and DatePurchase with values taken from the car.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' With no car, or with Nothing, the earlier ShortName and DatePurchase stay as
                ' they were. Example: plate "ABC-123", mark "Ford" and type "Focus" give the
                ' ShortName "ABC-123, Ford Focus".
                If value IsNot Nothing AndAlso value.Cars IsNot Nothing Then
                    Me.ShortName = value.Cars.LicensePlateNumber & ", " & value.Cars.CarMarks.ShortName & " " & value.Cars.CarTypes.ShortName
                    ' .Date drops the time of day, so the purchase date is stored as midnight of
                    ' the day the car first went on the road.
                    Me.DatePurchase = value.Cars.DateFirstOnRoad.Date
                End If
            End If
        End Set
    End Property

    Private _FixedAssetsGroup1 As FixedAssetsGroup1
    ''' <summary>
    ''' A save that runs validation is rejected while no group is chosen.
    ''' </summary>
    <RuleRequiredField("FixedAssets-FixedAssetsGroup1", DefaultContexts.Save)> _
    Public Property FixedAssetsGroup1() As FixedAssetsGroup1
        Get
            Return _FixedAssetsGroup1
        End Get
        Set(ByVal value As FixedAssetsGroup1)
            SetPropertyValue("FixedAssetsGroup1", _FixedAssetsGroup1, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited length text, so long descriptions are not cut short.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _DatePurchase As Date
    Public Property DatePurchase() As Date
        Get
            Return _DatePurchase
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DatePurchase", _DatePurchase, value)
        End Set
    End Property

    Private _DateTerminal As Date
    Public Property DateTerminal() As Date
        Get
            Return _DateTerminal
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTerminal", _DateTerminal, value)
        End Set
    End Property

    Private _FixedAssetsState As eFixedAssetsState
    Public Property FixedAssetsState() As eFixedAssetsState
        Get
            Return _FixedAssetsState
        End Get
        Set(ByVal value As eFixedAssetsState)
            SetPropertyValue("FixedAssetsState", _FixedAssetsState, value)
        End Set
    End Property

    Private _HRPerson_Using As HRPerson
    Public Property HRPerson_Using() As HRPerson
        Get
            Return _HRPerson_Using
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson_Using", _HRPerson_Using, value)
        End Set
    End Property

    Private _Customers_Using As Customers
    Public Property Customers_Using() As Customers
        Get
            Return _Customers_Using
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers_Using", _Customers_Using, value)
        End Set
    End Property

    Private _CostHolder_Using As CostHolder
    Public Property CostHolder_Using() As CostHolder
        Get
            Return _CostHolder_Using
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder_Using", _CostHolder_Using, value)
        End Set
    End Property

    Private _CostPlace_Using As CostPlace
    Public Property CostPlace_Using() As CostPlace
        Get
            Return _CostPlace_Using
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace_Using", _CostPlace_Using, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps a cloned record from copying the creator stamp; the clone gets its own
    ''' stamp in OnSaving on its first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
End Class
