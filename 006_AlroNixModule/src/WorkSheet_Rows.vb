' Stores one worksheet row as a persistent XPO business object that is linked to its
' WorkSheet_Header and holds grouping, naming, quantity, type and optional reference data. Every
' property keeps its value in a private field and writes through SetPropertyValue, so the owning
' session tracks the change and raises change notifications. No code links the properties to one
' another or checks their values.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports System.Reflection
Imports Newtonsoft.Json
Imports System.Windows.Forms

''' <summary>
''' The UI options hide rows from the navigation panel and the New menu, so users cannot open or
''' create a row there on its own.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class WorkSheet_Rows
    Inherits BaseObject

    ''' <summary>
    ''' Backing fields are changed only through the property setters; assigning them directly would
    ''' skip XPO change tracking.
    ''' </summary>
    Private _WorkSheet_Header As WorkSheet_Header
    Private _RowIndex As Long
    Private _RowGroup1 As String
    Private _RowGroup2 As String
    Private _ShortName As String
    Private _Description As String
    Private _Quantity As Double
    Private _Units As Units
    Private _WorkType As eWorkType
    Private _WorkRowType As eWorkRowType
    Private _Services As Services
    Private _RecipeFromOther As RecipeFromOther

    ''' <summary>
    ''' XPO objects belong to the session passed in here, and the row is loaded and saved through
    ''' that session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO pairs this reference end with the opposite end that has the same association name, so
    ''' the name string must stay identical on both sides.
    ''' </summary>
    <Association("WorkSheet_Header-WorkSheet_Rows", GetType(WorkSheet_Header))>
    Public Property WorkSheet_Header As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(ByVal value As WorkSheet_Header)
            ' The name passed to SetPropertyValue must match the property name, because change
            ' notifications and tracking use this string.
            SetPropertyValue(Of WorkSheet_Header)("WorkSheet_Header", _WorkSheet_Header, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing here keeps RowIndex unique or contiguous within a header, so any ordering depends on
    ''' the values that callers assign.
    ''' </summary>
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property

    Public Property RowGroup1 As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property

    Public Property RowGroup2 As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Public Property Quantity As Double
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Double)
            ' Any Double is accepted, including zero and negative numbers, because the setter does
            ' no range check.
            SetPropertyValue(Of Double)("Quantity", _Quantity, value)
        End Set
    End Property

    Public Property Units As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property

    Public Property WorkType As eWorkType
        Get
            Return _WorkType
        End Get
        Set(ByVal value As eWorkType)
            SetPropertyValue(Of eWorkType)("WorkType", _WorkType, value)
        End Set
    End Property

    Public Property WorkRowType As eWorkRowType
        Get
            Return _WorkRowType
        End Get
        Set(ByVal value As eWorkRowType)
            SetPropertyValue(Of eWorkRowType)("WorkRowType", _WorkRowType, value)
        End Set
    End Property

    ''' <summary>
    ''' Services and RecipeFromOther are optional references to other persistent objects and may be
    ''' Nothing.
    ''' </summary>
    Public Property Services As Services
        Get
            Return _Services
        End Get
        Set(ByVal value As Services)
            SetPropertyValue(Of Services)("Services", _Services, value)
        End Set
    End Property

    Public Property RecipeFromOther As RecipeFromOther
        Get
            Return _RecipeFromOther
        End Get
        Set(ByVal value As RecipeFromOther)
            SetPropertyValue(Of RecipeFromOther)("RecipeFromOther", _RecipeFromOther, value)
        End Set
    End Property
End Class
