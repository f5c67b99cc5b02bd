' A non-persistent XPO object that holds the fields a user fills in a popup for a new plot: city,
' lot and block numbers, area, owner state, rent due date and an optional product. Every setter
' goes through SetPropertyValue, so each change raises a notification the view can react to.
' AfterConstruction turns NeedProducts on, and the class-level Appearance rule reads that flag to
' show or hide the Products editor. The Products lookup is filled from TerritorialProducts, which
' queries the object's own Session.
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Non-persistent popup for entering a new land plot. The Products field is hidden whenever
''' NeedProducts is False.
''' </summary>
<DefaultClassOptions(), DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("APCSheetHeader - Hide Products if NeedProducts = False", AppearanceItemType.ViewItem, "NeedProducts = False", TargetItems:="Products", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class APCSheetByTerritorial_New_PopUp
    Inherits BaseObject
    ''' <summary>
    ''' XPO builds the object inside a Session, and TerritorialProducts later reuses that same
    ''' Session to load its lookup list.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The product choice is shown by default.
        NeedProducts = True
    End Sub

    Private _City As String
    ''' <summary>
    ''' Size(255) sets the maximum text length the string editor accepts.
    ''' </summary>
    <Size(255)>
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises a change notification only when it
            ' differs from the old one. The name string must match the property name.
            SetPropertyValue("City", _City, value)
        End Set
    End Property

    Private _LotNumber As String
    <Size(255)>
    Public Property LotNumber() As String
        Get
            Return _LotNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LotNumber", _LotNumber, value)
        End Set
    End Property

    Private _BlockNumber As String
    <Size(255)>
    Public Property BlockNumber() As String
        Get
            Return _BlockNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BlockNumber", _BlockNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' With no range check, Area stays 0 when left unset and may also be negative.
    ''' </summary>
    Private _Area As Double
    Public Property Area() As Double
        Get
            Return _Area
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Area", _Area, value)
        End Set
    End Property

    Private _Products As ProductsFunding
    ''' <summary>
    ''' Lookup values come from TerritorialProducts.
    ''' </summary>
    <DataSourceProperty("TerritorialProducts")>
    Public Property Products() As ProductsFunding
        Get
            Return _Products
        End Get
        Set(ByVal value As ProductsFunding)
            ' Any ProductsFunding can be assigned from code. The DataSourceProperty only limits
            ' what the lookup editor offers.
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    Private _OwnerState As eOwnerState
    ''' <summary>
    ''' Until a value is set, this holds the enum's zero value.
    ''' </summary>
    Public Property OwnerState() As eOwnerState
        Get
            Return _OwnerState
        End Get
        Set(ByVal value As eOwnerState)
            SetPropertyValue("OwnerState", _OwnerState, value)
        End Set
    End Property

    Private _DueDateRent As Date
    ''' <summary>
    ''' Left unset, this holds the Date default, whose year is 1.
    ''' </summary>
    Public Property DueDateRent() As Date
        Get
            Return _DueDateRent
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DueDateRent", _DueDateRent, value)
        End Set
    End Property

    Private _NeedProducts As Boolean
    ''' <summary>
    ''' Hidden from views, so this flag can change only from code.
    ''' </summary>
    <Browsable(False)>
    Public Property NeedProducts() As Boolean
        Get
            Return _NeedProducts
        End Get
        Set(ByVal value As Boolean)
            ' The Appearance criterion "NeedProducts = False" refers to this property by name, so
            ' renaming it breaks the hide rule.
            SetPropertyValue("NeedProducts", _NeedProducts, value)
        End Set
    End Property
    ''' <summary>
    ''' Returns every ProductsFunding in the session with no filter.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TerritorialProducts As XPCollection(Of ProductsFunding)
        Get
            ' A new collection is created on every read, so each access queries the Session again
            ' and nothing is cached.
            Return New XPCollection(Of ProductsFunding)(Session)
        End Get
    End Property
End Class
