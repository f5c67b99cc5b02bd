' Defines a persistent group for cost records, placed under a main group through a two-sided XPO
' association. Each group carries settings for cost-record mode, base mode, cost place, cost
' holder, controlling and a decimal-place count. Every property writes through SetPropertyValue,
' so XPO tracks changes and notifies bound views. The only logic is in OnSaving, which stamps the
' creation time and the creating user once, on the first save of a new object.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports system.Data
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Shown in navigation under the RealEstateStocks group but left out of the New-object menu by
''' CreatableItem(False), so instances come from other views or from code.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("RealEstateStocks")> _
<CreatableItem(False)> _
Public Class ImmovablesCostRecordGroup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Stamps the audit fields once. The base call runs first, and the early exit means saving an
    ''' existing record again never overwrites ObjectCreated or UserCreated.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Not Session.IsNewObject(Me) Then Exit Sub
        ObjectCreated = GeneralFunction.GetSQLTime(Session)
        ' The current security user is fetched again by its key inside this object's own Session,
        ' because an XPO reference must point to an object loaded in the same session as its
        ' owner.
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End Sub

    ''' <summary>
    ''' Many side of the association. The name string must match the one on the collection in
    ''' ImmovablesCostRecordMainGroup for XPO to pair the two ends.
    ''' </summary>
    Private _ImmovablesCostRecordMainGroup As ImmovablesCostRecordMainGroup
    <Association("ImmovablesCostRecordMainGroup-ImmovablesCostRecordGroup", GetType(ImmovablesCostRecordMainGroup))>
    Public Property ImmovablesCostRecordMainGroup() As ImmovablesCostRecordMainGroup
        Get
            Return _ImmovablesCostRecordMainGroup
        End Get
        Set(ByVal value As ImmovablesCostRecordMainGroup)
            SetPropertyValue("ImmovablesCostRecordMainGroup", _ImmovablesCostRecordMainGroup, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _eCostRecordMode As eCostRecordMode
    Public Property eCostRecordMode As eCostRecordMode
        Get
            Return _eCostRecordMode
        End Get
        Set(ByVal value As eCostRecordMode)
            SetPropertyValue("eCostRecordMode", _eCostRecordMode, value)
        End Set
    End Property

      Private _CostRecordBaseMode As eCostRecordBaseMode
    Public Property CostRecordBaseMode As eCostRecordBaseMode
        Get
            Return _CostRecordBaseMode
        End Get
        Set(ByVal value As eCostRecordBaseMode)
            SetPropertyValue("CostRecordBaseMode", _CostRecordBaseMode, value)
        End Set
    End Property

    Private _CostPlace As CostPlace
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _Controlling As Controlling
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property

    ''' <summary>
    ''' Excluded from cloning along with UserCreated. A copied group is a new object, so OnSaving
    ''' gives it fresh audit values on its first save instead of the source's.
    ''' </summary>
    Private _ObjectCreated As DateTime
    <NonCloneable()> _
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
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
    ''' New instances start at 2, and a loaded record takes its stored value instead.
    ''' </summary>
    Private _DecimalPlace As Integer = 2
    Public Property DecimalPlace As Integer
        Get
            Return _DecimalPlace
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("DecimalPlace", _DecimalPlace, value)
        End Set
    End Property


End Class
