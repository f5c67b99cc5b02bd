' A persistent row tying one territorial entry (city, lot, block, area, owner state, rent due
' date) to an APCSheetHeader through a two-way association. Every setter goes through
' SetPropertyValue, so XPO tracks each change for saving. The Products lookup is limited by
' TerritorialProducts, which reads the header's APCSheetByProducts rows and loads only the
' products they reference.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), CreatableItem(False), NavigationItem(False), DefaultProperty("LotNumber")>
Public Class APCSheetByTerritorial
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for newly created objects, not for rows loaded from the
        ' database, so stored Involved values are never overwritten here.
        Involved = True
    End Sub

    ' Fields...
    Private _APCSheetHeader As APCSheetHeader
    Private _RowIndex As Long
    Private _Involved As Boolean
    Private _City As String
    Private _LotNumber As String
    Private _BlockNumber As String
    Private _Area As Double
    Private _Products As Products
    Private _OwnerState As eOwnerState
    Private _DueDateRent As Date
    ''' <summary>
    ''' The association name must match the one on the header's collection side, since XPO pairs
    ''' both ends by that name.
    ''' </summary>
    <Association("APCSheetHeader-APCSheetByTerritorial", GetType(APCSheetHeader)), VisibleInListView(False)>
    Public Property APCSheetHeader As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(value As APCSheetHeader)
            SetPropertyValue(Of APCSheetHeader)("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Public Property Involved As Boolean
        Get
            Return _Involved
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("Involved", _Involved, value)
        End Set
    End Property
    <Size(255)>
    Public Property City As String
        Get
            Return _City
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("City", _City, value)
        End Set
    End Property
    <Size(255)>
    Public Property LotNumber As String
        Get
            Return _LotNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("LotNumber", _LotNumber, value)
        End Set
    End Property
    <Size(255)>
    Public Property BlockNumber As String
        Get
            Return _BlockNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("BlockNumber", _BlockNumber, value)
        End Set
    End Property
    Public Property Area As Double
        Get
            Return _Area
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("Area", _Area, value)
        End Set
    End Property
    ''' <summary>
    ''' The editor offers only the products returned by TerritorialProducts, so choices follow the
    ''' products already listed on the same header.
    ''' </summary>
    <DataSourceProperty("TerritorialProducts")>
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property
    Public Property OwnerState As eOwnerState
        Get
            Return _OwnerState
        End Get
        Set(value As eOwnerState)
            SetPropertyValue(Of eOwnerState)("OwnerState", _OwnerState, value)
        End Set
    End Property
    Public Property DueDateRent As Date
        Get
            Return _DueDateRent
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("DueDateRent", _DueDateRent, value)
        End Set
    End Property
    <Browsable(False)>
    Public ReadOnly Property TerritorialProducts As XPCollection(Of Products)
        Get
            Dim collection As XPCollection(Of Products) = Nothing
            ' Without a header there is no product list to filter by, so the property returns
            ' Nothing.
            If Me.APCSheetHeader Is Nothing Then
                Exit Property
            End If
            ' This guard is needed because zero rows would turn "Oid in(" into "Oid in" after the
            ' trailing-character removal, and then "Oid in)", which is not a valid criteria
            ' string.
            If Me.APCSheetHeader.APCSheetByProducts.Count <= 0 Then
                Exit Property
            End If
            ' One "?" placeholder is added per product row; for three rows the string becomes "Oid
            ' in(?,?,?," and then "Oid in(?,?,?)" after the last comma is cut and ")" appended.
            Dim str As String = "Oid in("
            Dim values As New List(Of Object)
            For Each product As APCSheetByProducts In Me.APCSheetHeader.APCSheetByProducts
                str = str & "?,"
                ' Assumes each product row has Products set; a repeated product just repeats its
                ' Oid in the IN list, which does not change the result.
                values.Add(product.Products.Oid)
            Next
            str = str.Remove(str.Length - 1, 1)
            str = str & ")"
            ' The Oid values bind to the "?" placeholders in order, and the collection uses this
            ' object's Session so the products belong to the same unit of work.
            collection = New XPCollection(Of Products)(Session, CriteriaOperator.Parse(str, values.ToArray()))
            Return collection
        End Get
    End Property
End Class
