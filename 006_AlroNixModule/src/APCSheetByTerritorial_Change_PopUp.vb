' Non-persistent popup model that collects a city, lot and block number, ownership state and rent
' due date for territorial data of one APC sheet. The code that opens the popup sets
' APCSheetHeader, which is hidden from the form. TerritorialProducts then reads that header's
' product rows and loads the Products they reference as a lookup list. XPO creates no table for
' this class, so nothing here is saved by itself.
Imports System.Collections.Generic
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByTerritorial_Change_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _APCSheetHeader As APCSheetHeader
    <Browsable(False)>
    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal value As APCSheetHeader)
            SetPropertyValue("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property

    Private _City As String
    <Size(255)>
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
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

    Private _OwnerState As eOwnerState
    Public Property OwnerState() As eOwnerState
        Get
            Return _OwnerState
        End Get
        Set(ByVal value As eOwnerState)
            SetPropertyValue("OwnerState", _OwnerState, value)
        End Set
    End Property

    Private _DueDateRent As Date
    Public Property DueDateRent() As Date
        Get
            Return _DueDateRent
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DueDateRent", _DueDateRent, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing instead of an empty collection when no header is set or the header has no
    ''' product rows, so consumers must handle Nothing.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TerritorialProducts As XPCollection(Of Products)
        Get
            Dim tmpList As XPCollection(Of Products) = Nothing
            If Not Me.APCSheetHeader Is Nothing Then
                If Me.APCSheetHeader.APCSheetByProducts.Count > 0 Then
                    Dim select1 As String
                    ' Builds an In criterion from each product row's product Oid. For example, two
                    ' rows give Oid in('<oid1>','<oid2>') once the trailing comma is dropped.
                    ' Every product row must reference a product, since its Oid is read directly,
                    ' and a product used twice simply appears twice in the list.
                    select1 = "Oid in("
                    For Each APCSheetByProducts As APCSheetByProducts In Me.APCSheetHeader.APCSheetByProducts
                        select1 = select1 + "'" + APCSheetByProducts.Products.Oid.ToString + "',"
                    Next
                    ' The Count check above guarantees at least one entry, so there is always a
                    ' trailing comma to remove here.
                    select1 = select1.Remove(select1.Length - 1, 1)
                    select1 = select1 + ")"
                    ' The collection is bound to this object's session and loads from the database
                    ' when it is first enumerated.
                    tmpList = New XPCollection(Of Products)(Session, CriteriaOperator.Parse(select1))
                End If
            End If
            Return tmpList
        End Get
    End Property
End Class
