' Office unit that extends the base real-estate record with floor, stairway, locality list, area
' figures and sale prices. Changing an area cascades through setters: areas give the saleable
' area, which gives net sale and rent prices, which give gross prices. Each step is skipped while
' the session loads or saves. On saving, OnSaving totals the locality rows into the area and gross
' HUF fields. For a new office whose tag is not "*", it then finds or creates a chain of
' UniqueObjects named from the group, stairway, floor and office tags, and links the office to the
' last one.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem("RealEstateStocks")> _
Public Class Offices
    Inherits Immovables

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub

    Dim _Floor As Floors
    Dim _Stairway As Stairways
    Dim _RoomString As String

    ''' <summary>
    ''' With no locality rows, all three totals become 0, e.g. rows of 30 and 20 with unit price
    ''' 1000 give AreaNetto 50 and PriceBruttoHUF 50000. Writing the fields directly bypasses the
    ''' setters, so no change notification is raised and AreaNettoForSale is not recomputed here.
    ''' PriceBruttoDEV is left untouched.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        _AreaNetto = 0
        _AreaNettoUnder190 = 0
        _PriceBruttoHUF = 0

        For Each obj As LocalityLists In LocalityLists
            _AreaNetto += obj.AreaNetto
            _AreaNettoUnder190 += obj.AreaUnder190
            _PriceBruttoHUF += (obj.AreaNetto * _AreaPriceNettoHUF)
        Next

        ' Hierarchy building runs only for a record being inserted. A tag of "*" opts out and
        ' leaves UniqueObjects as it is.
        If Session.IsNewObject(Me) Then 'Ha új a rekord
            If UniqueTag <> "*" Then
                MakeUniqueObjects_Offices()
            End If
        End If

    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not loaded ones, so the type
    ''' marker is set once and a stored value is kept on load.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        ImmovablesTypes = eImmovablesTypes.eOffice
    End Sub

    <DataSourceCriteria("ImmovablesGroups = '@This.ImmovableGroups'")> _
    Public Property Floor() As Floors
        Get
            Return _Floor
        End Get
        Set(value As Floors)
            SetPropertyValue("Floor", _Floor, value)
        End Set
    End Property

    <DataSourceCriteria("ImmovablesGroups = '@This.ImmovableGroups'")> _
    Public Property Stairway() As Stairways
        Get
            Return _Stairway
        End Get
        Set(value As Stairways)
            SetPropertyValue("Stairway", _Stairway, value)

        End Set
    End Property


    ''' <summary>
    ''' These rows are the only input of the area and gross HUF totals computed in OnSaving.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("Offices-LocalityLists", GetType(LocalityLists))> _
    Public ReadOnly Property LocalityLists() As XPCollection(Of LocalityLists)
        Get
            Return GetCollection(Of LocalityLists)("LocalityLists")
        End Get
    End Property

    ''' <summary>
    ''' Field initializers also run for loaded objects, but the stored value then replaces NotSet.
    ''' </summary>
    Dim _WindowDirection As eWindowDirection = eWindowDirection.NotSet
    Public Property WindowDirection() As eWindowDirection
        Get
            Return _WindowDirection
        End Get
        Set(value As eWindowDirection)
            SetPropertyValue("WindowDirection", _WindowDirection, value)
        End Set
    End Property

    Dim _AreaPriceNettoHUF As Double
    Public Property AreaPriceNettoHUF() As Double
        Get
            Return _AreaPriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("AreaPriceNettoHUF", _AreaPriceNettoHUF, value)
        End Set
    End Property

    Dim _AreaPriceNettoDEV As Double
    Public Property AreaPriceNettoDEV() As Double
        Get
            Return _AreaPriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("AreaPriceNettoDEV", _AreaPriceNettoDEV, value)
        End Set
    End Property

    Dim _Direction As eIDirection = eIDirection.NotSet
    Public Property Direction() As eIDirection
        Get
            Return _Direction
        End Get
        Set(value As eIDirection)
            SetPropertyValue("Direction", _Direction, value)
        End Set
    End Property

    Dim _PriceBruttoHUF As Double 'Csak kiszámolódik
    Public Property PriceBruttoHUF() As Double
        Get
            Return _PriceBruttoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoHUF", _PriceBruttoHUF, value)

        End Set
    End Property

    Dim _PriceBruttoDEV As Double 'Csak kiszámolódik
    Public Property PriceBruttoDEV() As Double
        Get
            Return _PriceBruttoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoDEV", _PriceBruttoDEV, value)

        End Set
    End Property

    Dim _PriceNettoDEV As Double
    ''' <summary>
    ''' ImmediatePostData makes the editor post the value at once, so the gross prices computed from
    ''' it refresh in the open view.
    ''' </summary>
    <ImmediatePostData>
    Public Property PriceNettoDEV() As Double
        Get
            Return _PriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoDEV", _PriceNettoDEV, value)
            ' Skipped during load and save so stored gross prices are not replaced. A change in
            ' either currency recomputes both gross sale prices.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    Dim _PriceNettoHUF As Double
    <ImmediatePostData>
    Public Property PriceNettoHUF() As Double
        Get
            Return _PriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoHUF", _PriceNettoHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    Dim _AreaNetto As Double = 0
    Public Property AreaNetto() As Double
        Get
            Return _AreaNetto
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNetto", _AreaNetto, value)
            ' AreaNetto, AreaNettoUnder190 and AreaTerrace all feed RecalculateAreaNettoForSale,
            ' so a change to any of them moves every price derived from the saleable area.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    Dim _AreaNettoUnder190 As Double = 0
    Public Property AreaNettoUnder190() As Double
        Get
            Return _AreaNettoUnder190
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNettoUnder190", _AreaNettoUnder190, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    Dim _AreaNettoForSale As Double = 0
    ''' <summary>
    ''' Rent prices are recomputed first, using this new area through the base class's Offices cast,
    ''' and then net sale prices. Their setters then cascade into the gross values.
    ''' </summary>
    <ImmediatePostData>
    Public Property AreaNettoForSale() As Double
        Get
            Return _AreaNettoForSale
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNettoForSale", _AreaNettoForSale, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePriceRent()
                RecalculatePrice()
            End If
        End Set
    End Property

    ''' <summary>
    ''' No recalculation is attached to this area; it is stored as entered.
    ''' </summary>
    Dim _AreaNettoForCostRecord As Double = 0
    Public Property AreaNettoForCostRecord() As Double
        Get
            Return _AreaNettoForCostRecord
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNettoForCostRecord", _AreaNettoForCostRecord, value)
        End Set
    End Property

    Dim _IsTerrace As Boolean
    Public Property IsTerrace() As Boolean
        Get
            Return _IsTerrace
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsTerrace", _IsTerrace, value)
        End Set
    End Property

    Dim _AreaTerrace As Double = 0
    Public Property AreaTerrace() As Double
        Get
            Return _AreaTerrace
        End Get
        Set(value As Double)
            SetPropertyValue("AreaTerrace", _AreaTerrace, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    Dim _Note As String
    ''' <summary>
    ''' Size(-1) maps the string to an unlimited-length column.
    ''' </summary>
    <Size(-1)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property

    Dim _UniqueTag As String
    ''' <summary>
    ''' The Save-context rule requires a tag. It becomes the last part of the leaf UniqueObjects
    ''' name, and "*" skips building that hierarchy.
    ''' </summary>
    <RuleRequiredField("Offices-UniqueTag", DefaultContexts.Save)> _
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(value As String)
            SetPropertyValue("UniqueTag", _UniqueTag, value)
        End Set
    End Property

    ''' <summary>
    ''' Both net sale prices are the saleable area × per-area net price, rounded to whole numbers,
    ''' e.g. 108 × 2000 = 216000. Assigning through the properties triggers RecalculatePriceBrutto.
    ''' </summary>
    Protected Sub RecalculatePrice()
        PriceNettoHUF = Math.Round(AreaNettoForSale * AreaPriceNettoHUF, 0, MidpointRounding.AwayFromZero)
        PriceNettoDEV = Math.Round(AreaNettoForSale * AreaPriceNettoDEV, 0, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' For example, 216000 × 1.25 = 270000. The DEV price follows the same rule independently.
    ''' </summary>
    Protected Sub RecalculatePriceBrutto()
        PriceBruttoHUF = Math.Round(PriceNettoHUF * 1.25, 0, MidpointRounding.AwayFromZero)
        PriceBruttoDEV = Math.Round(PriceNettoDEV * 1.25, 0, MidpointRounding.AwayFromZero)
    End Sub

    Protected Sub RecalculateAreaNettoForSale()
        ' Area under 190 and terrace area count at half weight, rounded to two decimals with
        ' midpoints away from zero, e.g. 100 + 10/2 + 6/2 = 108.00.
        AreaNettoForSale = Math.Round(AreaNetto + AreaNettoUnder190 / 2 + AreaTerrace / 2, 2, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Requires ImmovableGroups, Stairway and Floor to be set; a Nothing reference there raises
    ''' NullReferenceException. Each node is looked up by exact Name and created and saved only if
    ''' missing, so repeated runs reuse existing nodes. With group "A", stairway "1", floor "2" and
    ''' office tag "05", the names are A, A-X, A-1, A-1-X, A-1-2, A-1-2-X and A-1-205.
    ''' </summary>
    Public Sub MakeUniqueObjects_Offices()
        Dim GroupName_L1 As String = ImmovableGroups.UniqueTag
        ' Each level has a "-X" sibling name whose node is parented under that level's plain node,
        ' not under the "-X" node above it.
        Dim GroupName_L1_B1 As String = ImmovableGroups.UniqueTag & "-X"
        Dim GroupName_L2_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L1))
        If GroupName_L2_Parent Is Nothing Then
            GroupName_L2_Parent = New UniqueObjects(Session)
            GroupName_L2_Parent.Name = GroupName_L1
            GroupName_L2_Parent.Save()
        End If

        Dim GroupName_L2_B1 As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L1_B1))
        If GroupName_L2_B1 Is Nothing Then
            GroupName_L2_B1 = New UniqueObjects(Session)
            GroupName_L2_B1.Name = GroupName_L1_B1
            GroupName_L2_B1.Parent = GroupName_L2_Parent
            GroupName_L2_B1.Save()
        End If

        ' The stairway-level node hangs under the group node, and its "-X" variant hangs under the
        ' stairway node.
        Dim GroupName_L3 As String = GroupName_L1 & "-" & _Stairway.UniqueTag
        Dim GroupName_L3_B1 As String = GroupName_L1 & "-" & Stairway.UniqueTag & "-X"
        Dim GroupName_L3_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L3))
        If GroupName_L3_Parent Is Nothing Then
            GroupName_L3_Parent = New UniqueObjects(Session)
            GroupName_L3_Parent.Name = GroupName_L3
            GroupName_L3_Parent.Parent = GroupName_L2_Parent
            GroupName_L3_Parent.Save()
        End If

        Dim GroupName_L3_B1_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L3_B1))
        If GroupName_L3_B1_Parent Is Nothing Then
            GroupName_L3_B1_Parent = New UniqueObjects(Session)
            GroupName_L3_B1_Parent.Name = GroupName_L3_B1
            GroupName_L3_B1_Parent.Parent = GroupName_L3_Parent
            GroupName_L3_B1_Parent.Save()
        End If

        ' The floor-level node hangs under the stairway node, and its "-X" variant hangs under the
        ' floor node.
        Dim GroupName_L4 As String = GroupName_L1 & "-" & _Stairway.UniqueTag & "-" & Floor.UniqueTag
        Dim GroupName_L4_B1 As String = GroupName_L1 & "-" & _Stairway.UniqueTag & "-" & Floor.UniqueTag & "-X"
        Dim GroupName_L4_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L4))
        If GroupName_L4_Parent Is Nothing Then
            GroupName_L4_Parent = New UniqueObjects(Session)
            GroupName_L4_Parent.Name = GroupName_L4
            GroupName_L4_Parent.Parent = GroupName_L3_Parent
            GroupName_L4_Parent.Save()
        End If

        Dim GroupName_L4_B1_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L4_B1))
        If GroupName_L4_B1_Parent Is Nothing Then
            GroupName_L4_B1_Parent = New UniqueObjects(Session)
            GroupName_L4_B1_Parent.Name = GroupName_L4_B1
            GroupName_L4_B1_Parent.Parent = GroupName_L4_Parent
            GroupName_L4_B1_Parent.Save()
        End If

        'UniqueTags
        Dim GroupName_L5_Current As String = ImmovableGroups.UniqueTag & "-" & Stairway.UniqueTag & "-" & Floor.UniqueTag & _UniqueTag
        ' The leaf name joins the office tag to the floor tag with no separator, e.g. "A-1-2" &
        ' "05" gives "A-1-205", and the node is parented under the plain floor node.
        Dim GroupName_L5_Parent As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", GroupName_L5_Current))
        If GroupName_L5_Parent Is Nothing Then
            GroupName_L5_Parent = New UniqueObjects(Session)
            GroupName_L5_Parent.Name = GroupName_L5_Current
            GroupName_L5_Parent.Parent = GroupName_L4_Parent
            GroupName_L5_Parent.Save()
        End If
        ' Only the leaf node is linked to this office. Because lookups go by name, two offices
        ' producing the same leaf name share one UniqueObjects.
        Me.UniqueObjects = GroupName_L5_Parent

    End Sub

    ''' <summary>
    ''' The four offer-list values are not stored and use plain fields without change notification.
    ''' Each instance starts them at 0, and they keep their values only while the object lives.
    ''' </summary>
    Private _OfferListPriceNettoHUF As Double = 0
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property OfferListPriceNettoHUF() As Double
        Get
            Return _OfferListPriceNettoHUF
        End Get
        Set(value As Double)
            _OfferListPriceNettoHUF = value
        End Set
    End Property

    Private _OfferListPriceNettoHUFRent As Double = 0
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property OfferListPriceNettoHUFRent() As Double
        Get
            Return _OfferListPriceNettoHUFRent
        End Get
        Set(value As Double)
            _OfferListPriceNettoHUFRent = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUF As Double = 0
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property OfferListPriceBruttoHUF() As Double
        Get
            Return _OfferListPriceBruttoHUF
        End Get
        Set(value As Double)
            _OfferListPriceBruttoHUF = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUFRent As Double = 0
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)> _
    Public Property OfferListPriceBruttoHUFRent() As Double
        Get
            Return _OfferListPriceBruttoHUFRent
        End Get
        Set(value As Double)
            _OfferListPriceBruttoHUFRent = value
        End Set
    End Property
End Class
