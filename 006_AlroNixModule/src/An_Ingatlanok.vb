' Defines the persistent real-estate records and the lookup and attachment records they refer to.
' Apartments and Container both extend Immovables. Editing an area or a unit price sets off a
' chain of recalculations: an area change recomputes the saleable area, which recomputes the net
' prices, which recompute the gross prices. Each step is skipped while the session is loading or
' saving. When a new Apartments or Container is saved, it finds or creates a tree of UniqueObjects
' nodes. The node names are built from the UniqueTag values of its ImmovableGroups, Stairway,
' Floor and its own tag, and the record is linked to the leaf node.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Data.Filtering
Imports AlroNix.[Module].CustomControlAttributes

''' <summary>
''' Persistent apartment record shown under the RealEstateStocks navigation group. Areas and
''' per-area prices feed its computed net and gross prices.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateStocks")>
Public Class Apartments
    Inherits Immovables
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Builds the UniqueObjects tree only for objects not yet stored, so later saves of an existing
    ''' apartment never rename or re-link its node. The hierarchy is built before the base class's
    ''' own saving logic runs.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        If Session.IsNewObject(Me) Then
            ' A UniqueTag of "*" skips node creation entirely, leaving UniqueObjects untouched.
            If UniqueTag <> "*" Then
                MakeUniqueObjects_Apartments()
            End If
        End If

        MyBase.OnSaving()
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for loaded ones, so the type
    ''' marker is set once and then read back from storage.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place your initialization code here.
        ImmovablesTypes = eImmovablesTypes.eApartment

    End Sub
    ''' <summary>
    ''' Net price is saleable area times unit price, rounded to whole units. For example, 69 × 1000
    ''' gives 69000. Assigning PriceNettoHUF and PriceNettoDEV through their setters in turn
    ''' triggers RecalculatePriceBrutto.
    ''' </summary>
    Protected Sub RecalculatePrice()
        PriceNettoHUF = Math.Round(AreaNettoForSale * AreaPriceNettoHUF, 0, MidpointRounding.AwayFromZero)
        PriceNettoDEV = Math.Round(AreaNettoForSale * AreaPriceNettoDEV, 0, MidpointRounding.AwayFromZero)
    End Sub
    ''' <summary>
    ''' Gross price is net × 1.25 rounded half away from zero. For example, 69000 gives 86250, and a
    ''' net of 2 gives 2.5, which rounds to 3 rather than the banker's 2.
    ''' </summary>
    Protected Sub RecalculatePriceBrutto()
        PriceBruttoHUF = Math.Round(PriceNettoHUF * 1.25, 0, MidpointRounding.AwayFromZero)
        PriceBruttoDEV = Math.Round(PriceNettoDEV * 1.25, 0, MidpointRounding.AwayFromZero)
    End Sub
    ''' <summary>
    ''' Saleable area counts AreaNetto in full and AreaNettoUnder190 and AreaTerrace at half,
    ''' rounded to two decimals. For example, 60 + 10/2 + 8/2 = 69. The setter of AreaNettoForSale
    ''' then recomputes the prices.
    ''' </summary>
    Protected Sub RecalculateAreaNettoForSale()
        AreaNettoForSale = Math.Round(AreaNetto + AreaNettoUnder190 / 2 + AreaTerrace / 2, 2, MidpointRounding.AwayFromZero)
    End Sub
    ''' <summary>
    ''' Required on save by the validation rule. MakeUniqueObjects_Apartments also reads
    ''' Floor.UniqueTag without a null check.
    ''' </summary>
    Private _Floor As Floors
    <RuleRequiredField("Apartments-Floors", DefaultContexts.Save)>
    Public Property Floor() As Floors
        Get
            Return _Floor
        End Get
        Set(ByVal value As Floors)
            SetPropertyValue(Of Floors)(NameOf(Floor), _Floor, value)
        End Set
    End Property
    ''' <summary>
    ''' Required on save. Its UniqueTag forms the second segment of every node name below the group
    ''' node.
    ''' </summary>
    Private _Stairway As Stairways
    <RuleRequiredField("Apartments-Stairway", DefaultContexts.Save)>
    Public Property Stairway() As Stairways
        Get
            Return _Stairway
        End Get
        Set(ByVal value As Stairways)
            SetPropertyValue(Of Stairways)(NameOf(Stairway), _Stairway, value)
        End Set
    End Property
    ''' <summary>
    ''' Collection side of the Apartments-LocalityLists association. XPO fills it from the linked
    ''' LocalityLists objects, and it is hidden from list views.
    ''' </summary>
    <Association("Apartments-LocalityLists", GetType(LocalityLists)), VisibleInListView(False)>
    Public ReadOnly Property LocalityLists() As XPCollection(Of LocalityLists)
        Get
            Return GetCollection(Of LocalityLists)(NameOf(LocalityLists))
        End Get
    End Property

    Private _WindowDirection As eWindowDirection
    Public Property WindowDirection() As eWindowDirection
        Get
            Return _WindowDirection
        End Get
        Set(ByVal value As eWindowDirection)
            SetPropertyValue(Of eWindowDirection)(NameOf(WindowDirection), _WindowDirection, value)
        End Set
    End Property

    ''' <summary>
    ''' Unit price per area. ImmediatePostData posts each edit at once, so the net price, and
    ''' through it the gross price, refresh in the open view.
    ''' </summary>
    Private _AreaPriceNettoHUF As Double
    <ImmediatePostData>
    Public Property AreaPriceNettoHUF() As Double
        Get
            Return _AreaPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaPriceNettoHUF), _AreaPriceNettoHUF, value)
            ' The guard keeps values read from storage, or written during a save, exactly as
            ' stored. Without it, loading would recompute derived prices in whatever order
            ' properties happen to be assigned.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePrice()
            End If
        End Set
    End Property

    Private _AreaPriceNettoDEV As Double
    Public Property AreaPriceNettoDEV() As Double
        Get
            Return _AreaPriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaPriceNettoDEV), _AreaPriceNettoDEV, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePrice()
            End If
        End Set
    End Property

    Private _Direction As eIDirection
    Public Property Direction() As eIDirection
        Get
            Return _Direction
        End Get
        Set(ByVal value As eIDirection)
            SetPropertyValue(Of eIDirection)(NameOf(Direction), _Direction, value)
        End Set
    End Property

    ''' <summary>
    ''' Has no recalculation of its own. It is overwritten whenever PriceNettoHUF changes outside
    ''' loading and saving, so a hand-entered value lasts only until the next net change.
    ''' </summary>
    Private _PriceBruttoHUF As Double
    Public Property PriceBruttoHUF() As Double
        Get
            Return _PriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceBruttoHUF), _PriceBruttoHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Can be set directly or by RecalculatePrice. Either way, outside loading and saving it
    ''' recomputes both gross prices.
    ''' </summary>
    Private _PriceNettoHUF As Double
    <ImmediatePostData>
    Public Property PriceNettoHUF() As Double
        Get
            Return _PriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceNettoHUF), _PriceNettoHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    Private _PriceBruttoDEV As Double
    Public Property PriceBruttoDEV() As Double
        Get
            Return _PriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceBruttoDEV), _PriceBruttoDEV, value)
        End Set
    End Property

    Private _PriceNettoDEV As Double
    ''' <summary>
    ''' Same cascade as PriceNettoHUF: a change refreshes both gross prices, not only the DEV one.
    ''' </summary>
    <ImmediatePostData>
    Public Property PriceNettoDEV() As Double
        Get
            Return _PriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceNettoDEV), _PriceNettoDEV, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field initializer gives new objects 0, so the saleable-area formula never sees an unset
    ''' value.
    ''' </summary>
    Private _AreaNetto As Double = 0
    <ImmediatePostData, Description("Terület négyzetméterben")>
    Public Property AreaNetto() As Double
        Get
            Return _AreaNetto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNetto), _AreaNetto, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counted at half weight in the saleable area, as is AreaTerrace.
    ''' </summary>
    Private _AreaNettoUnder190 As Double = 0
    <ImmediatePostData>
    Public Property AreaNettoUnder190() As Double
        Get
            Return _AreaNettoUnder190
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNettoUnder190), _AreaNettoUnder190, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The middle link of the chain. It is set by RecalculateAreaNettoForSale, or edited by hand,
    ''' and then drives both net prices.
    ''' </summary>
    Private _AreaNettoForSale As Double = 0
    <ImmediatePostData>
    Public Property AreaNettoForSale() As Double
        Get
            Return _AreaNettoForSale
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNettoForSale), _AreaNettoForSale, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePrice()
                ' RecalculatePriceRent is not defined in this class, so it is inherited from
                ' Immovables or above.
                RecalculatePriceRent()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as entered and not touched by any recalculation in this class.
    ''' </summary>
    Private _AreaNettoForCostRecord As Double = 0
    Public Property AreaNettoForCostRecord() As Double
        Get
            Return _AreaNettoForCostRecord
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNettoForCostRecord), _AreaNettoForCostRecord, value)

        End Set
    End Property
    ''' <summary>
    ''' A plain flag. RecalculateAreaNettoForSale counts AreaTerrace whether or not this is set.
    ''' </summary>
    Private _IsTerrace As Boolean
    Public Property IsTerrace() As Boolean
        Get
            Return _IsTerrace
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)(NameOf(IsTerrace), _IsTerrace, value)
        End Set
    End Property
    Private _AreaTerrace As Double = 0
    <ImmediatePostData>
    Public Property AreaTerrace() As Double
        Get
            Return _AreaTerrace
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaTerrace), _AreaTerrace, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculateAreaNettoForSale()
            End If
        End Set
    End Property

    Private _Note As String
    ''' <summary>
    ''' Size(-1) maps Note to an unlimited-length text column instead of the default string size.
    ''' </summary>
    <Size(-1)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Note), _Note, value)
        End Set
    End Property

    Private _RoomString As String
    Public Property RoomString() As String
        Get
            Return _RoomString
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(RoomString), _RoomString, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save. It is appended directly, with no separator, to the floor tag in the leaf
    ''' node name.
    ''' </summary>
    Private _UniqueTag As String
    <RuleRequiredField("Apartments-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(UniqueTag), _UniqueTag, value)
        End Set
    End Property
    ''' <summary>
    ''' Builds a three-level find-or-create tree of UniqueObjects and links this apartment to the
    ''' leaf. With group "G", stairway "A", floor "2" and tag "05", the nodes are "G" and "G-X",
    ''' then "G-A" and "G-A-X", then "G-A-2" and "G-A-2-X", and finally the leaf "G-A-205". Each
    ''' "-X" node is a child of the node named without it. ImmovableGroups, Stairway and Floor are
    ''' dereferenced unchecked, so any of them being Nothing throws NullReferenceException.
    ''' </summary>
    Public Sub MakeUniqueObjects_Apartments()
        Dim ParentTag As String = ImmovableGroups.UniqueTag
        Dim Parent_XTag As String = ImmovableGroups.UniqueTag & "-" & "X"

        ' Looks up the node by exact Name and creates it only when absent. Apartments sharing a
        ' group therefore reuse one root node instead of creating duplicates.
        Dim u0 As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ParentTag))
        If u0 Is Nothing Then
            u0 = New UniqueObjects(Session)
            u0.Name = ParentTag
            u0.Save()
        End If
        Dim u0_X As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", Parent_XTag))
        If u0_X Is Nothing Then
            u0_X = New UniqueObjects(Session)
            u0_X.Name = Parent_XTag
            u0_X.Parent = u0
            u0_X.Save()
        End If

        '--C
        Dim ParentTag_C As String = ParentTag & "-" & _Stairway.UniqueTag
        Dim Parent_XTag_C As String = ParentTag & "-" & Stairway.UniqueTag & "-" & "X"

        ' The stairway-level node hangs under the group root u0, not under "G-X".
        Dim u0_C As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ParentTag_C))
        If u0_C Is Nothing Then
            u0_C = New UniqueObjects(Session)
            u0_C.Name = ParentTag_C
            u0_C.Parent = u0
            u0_C.Save()
        End If
        Dim u0_X_C As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", Parent_XTag_C))
        If u0_X_C Is Nothing Then
            u0_X_C = New UniqueObjects(Session)
            u0_X_C.Name = Parent_XTag_C
            u0_X_C.Parent = u0_C
            u0_X_C.Save()
        End If

        '--B
        Dim ParentTag_B As String = ParentTag & "-" & _Stairway.UniqueTag & "-" & Floor.UniqueTag
        Dim Parent_XTag_B As String = ParentTag & "-" & _Stairway.UniqueTag & "-" & Floor.UniqueTag & "-" & "X"

        ' The floor-level node is a child of the stairway node, giving the chain group → stairway
        ' → floor.
        Dim u0_B As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ParentTag_B))
        If u0_B Is Nothing Then
            u0_B = New UniqueObjects(Session)
            u0_B.Name = ParentTag_B
            u0_B.Parent = u0_C
            u0_B.Save()
        End If
        Dim u0_X_B As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", Parent_XTag_B))
        If u0_X_B Is Nothing Then
            u0_X_B = New UniqueObjects(Session)
            u0_X_B.Name = Parent_XTag_B
            u0_X_B.Parent = u0_B
            u0_X_B.Save()
        End If

        ' The floor tag and the apartment's own tag are joined without a hyphen. For example,
        ' floor "2" and tag "05" give "G-A-205", so different floor and tag pairs can yield the
        ' same name and share one leaf.
        Dim ImmoGrpTag As String = ImmovableGroups.UniqueTag & "-" & Stairway.UniqueTag & "-" & Floor.UniqueTag & _UniqueTag
        Dim s As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ImmoGrpTag))
        If s Is Nothing Then
            s = New UniqueObjects(Session)
            s.Name = ImmoGrpTag
            s.Parent = u0_B
            s.Save()
        End If
        ' Points this record at the leaf, whether found or newly created. Apartments whose leaf
        ' names coincide therefore share a node.
        UniqueObjects = s


    End Sub
    ''' <summary>
    ''' The Oid key as a string, hidden from detail, list and lookup views.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInLookupListView(False), VisibleInListView(False)>
    Public ReadOnly Property Immovables_Oid As String
        Get
            Return Oid.ToString
        End Get
    End Property


    ''' <summary>
    ''' NonPersistent values with plain field setters. They are neither stored nor change-notified,
    ''' and they hold offer-list figures only for the lifetime of the loaded object.
    ''' </summary>
    Private _OfferListPriceNettoHUF As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUF() As Double
        Get
            Return _OfferListPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            _OfferListPriceNettoHUF = value
        End Set
    End Property

    Private _OfferListPriceNettoHUFRent As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUFRent() As Double
        Get
            Return _OfferListPriceNettoHUFRent
        End Get
        Set(ByVal value As Double)
            _OfferListPriceNettoHUFRent = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUF As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUF() As Double
        Get
            Return _OfferListPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            _OfferListPriceBruttoHUF = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUFRent As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUFRent() As Double
        Get
            Return _OfferListPriceBruttoHUFRent
        End Get
        Set(ByVal value As Double)
            _OfferListPriceBruttoHUFRent = value
        End Set
    End Property
End Class

''' <summary>
''' Persistent container record. Unlike Apartments, it has no area-based price computation: only
''' net-to-gross.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateStocks")>
Public Class Container
    Inherits Immovables
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code to the AfterConstruction method.
    End Sub
    ''' <summary>
    ''' Runs only for new objects, so the stored type marker of a loaded container is kept.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place your initialization code here.
        ImmovablesTypes = eImmovablesTypes.eContainer
    End Sub

    ''' <summary>
    ''' Same rule as Apartments: only new objects, and a UniqueTag of "*" skips the node tree.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        If Session.IsNewObject(Me) Then
            If UniqueTag <> "*" Then
                MakeUniqueObjects_Container()
            End If
        End If

        MyBase.OnSaving()
    End Sub
    ''' <summary>
    ''' Same × 1.25 rounding as in Apartments. For example, a net of 10 gives 12.5, which rounds to
    ''' 13.
    ''' </summary>
    Protected Sub RecalculatePriceBrutto()
        PriceBruttoHUF = Math.Round(PriceNettoHUF * 1.25, 0, MidpointRounding.AwayFromZero)
        PriceBruttoDEV = Math.Round(PriceNettoDEV * 1.25, 0, MidpointRounding.AwayFromZero)
    End Sub
    ''' <summary>
    ''' Reference side of the Garages-Container association, so assigning it also updates the
    ''' collection on the linked Garages object.
    ''' </summary>
    Private _Garages As Garages
    <Association("Garages-Container", GetType(Garages))>
    Public Property Garages() As Garages
        Get
            Return _Garages
        End Get
        Set(ByVal value As Garages)
            SetPropertyValue(Of Garages)(NameOf(Garages), _Garages, value)
        End Set
    End Property

    ''' <summary>
    ''' Not marked required here, yet MakeUniqueObjects_Container reads Floor.UniqueTag unchecked,
    ''' so saving a new container with no floor and a tag other than "*" throws.
    ''' </summary>
    Private _Floor As Floors
    Public Property Floor() As Floors
        Get
            Return _Floor
        End Get
        Set(ByVal value As Floors)
            SetPropertyValue(Of Floors)(NameOf(Floor), _Floor, value)
        End Set
    End Property

    ''' <summary>
    ''' A plain stored value. Unlike Apartments.AreaNetto, it triggers no recalculation.
    ''' </summary>
    Private _AreaNetto As Double
    Public Property AreaNetto() As Double
        Get
            Return _AreaNetto
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNetto), _AreaNetto, value)
        End Set
    End Property
    Private _AreaNettoForCostRecord As Double = 0
    Public Property AreaNettoForCostRecord() As Double
        Get
            Return _AreaNettoForCostRecord
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(AreaNettoForCostRecord), _AreaNettoForCostRecord, value)

        End Set
    End Property

    Private _PriceBruttoHUF As Double
    <ImmediatePostData>
    Public Property PriceBruttoHUF() As Double
        Get
            Return _PriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceBruttoHUF), _PriceBruttoHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Editing the net price here recomputes both gross prices outside loading and saving. Gross
    ''' prices can still be typed in directly.
    ''' </summary>
    Private _PriceNettoHUF As Double
    <ImmediatePostData>
    Public Property PriceNettoHUF() As Double
        Get
            Return _PriceNettoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceNettoHUF), _PriceNettoHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    Private _PriceBruttoDEV As Double
    <ImmediatePostData>
    Public Property PriceBruttoDEV() As Double
        Get
            Return _PriceBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceBruttoDEV), _PriceBruttoDEV, value)
        End Set
    End Property

    Private _PriceNettoDEV As Double
    <ImmediatePostData>
    Public Property PriceNettoDEV() As Double
        Get
            Return _PriceNettoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)(NameOf(PriceNettoDEV), _PriceNettoDEV, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property

    Private _Note As String
    <Size(-1)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Note), _Note, value)
        End Set
    End Property

    Private _UniqueTag As String
    <RuleRequiredField("Container-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(UniqueTag), _UniqueTag, value)
        End Set
    End Property
    ''' <summary>
    ''' Two-level variant of the Apartments tree with no stairway. With group "G", floor "2" and tag
    ''' "05", the nodes are "G" and "G-X", then "G--2" and "G--2-X", and finally the leaf "G-205".
    ''' The floor node's name carries two consecutive hyphens, while the leaf uses one.
    ''' </summary>
    Public Sub MakeUniqueObjects_Container()
        Dim ParentTag As String = ImmovableGroups.UniqueTag
        Dim Parent_XTag As String = ImmovableGroups.UniqueTag & "-" & "X"

        Dim u0 As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ParentTag))
        If u0 Is Nothing Then
            u0 = New UniqueObjects(Session)
            u0.Name = ParentTag
            u0.Save()
        End If
        Dim u0_X As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", Parent_XTag))
        If u0_X Is Nothing Then
            u0_X = New UniqueObjects(Session)
            u0_X.Name = Parent_XTag
            u0_X.Parent = u0
            u0_X.Save()
        End If

        '--C
        Dim ParentTag_C As String = ParentTag & "-" & "-" & Floor.UniqueTag
        Dim Parent_XTag_C As String = ParentTag & "-" & "-" & Floor.UniqueTag & "-" & "X"

        ' The floor-level node is parented to the group root u0.
        Dim u0_C As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ParentTag_C))
        If u0_C Is Nothing Then
            u0_C = New UniqueObjects(Session)
            u0_C.Name = ParentTag_C
            u0_C.Parent = u0
            u0_C.Save()
        End If
        Dim u0_X_C As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", Parent_XTag_C))
        If u0_X_C Is Nothing Then
            u0_X_C = New UniqueObjects(Session)
            u0_X_C.Name = Parent_XTag_C
            u0_X_C.Parent = u0_C
            u0_X_C.Save()
        End If

        ' The leaf name omits the double hyphen and joins the floor and container tags directly,
        ' so it never equals the floor node's name, though it still hangs beneath that node.
        Dim ImmoGrpTag As String = ImmovableGroups.UniqueTag & "-" & Floor.UniqueTag & _UniqueTag
        Dim s As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ImmoGrpTag))
        If s Is Nothing Then
            s = New UniqueObjects(Session)
            s.Name = ImmoGrpTag
            s.Parent = u0_C
            s.Save()
        End If
        UniqueObjects = s


    End Sub

    ''' <summary>
    ''' Transient offer-list figures, neither persisted nor change-notified, like those on
    ''' Apartments.
    ''' </summary>
    Private _OfferListPriceNettoHUF As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUF() As Double
        Get
            Return _OfferListPriceNettoHUF
        End Get
        Set(ByVal value As Double)
            _OfferListPriceNettoHUF = value
        End Set
    End Property

    Private _OfferListPriceNettoHUFRent As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUFRent() As Double
        Get
            Return _OfferListPriceNettoHUFRent
        End Get
        Set(ByVal value As Double)
            _OfferListPriceNettoHUFRent = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUF As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUF() As Double
        Get
            Return _OfferListPriceBruttoHUF
        End Get
        Set(ByVal value As Double)
            _OfferListPriceBruttoHUF = value
        End Set
    End Property

    Private _OfferListPriceBruttoHUFRent As Double
    <NonPersistent, VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUFRent() As Double
        Get
            Return _OfferListPriceBruttoHUFRent
        End Get
        Set(ByVal value As Double)
            _OfferListPriceBruttoHUFRent = value
        End Set
    End Property
End Class

''' <summary>
''' Lookup record for floors. It cannot be created from the navigation or New menus. Its UniqueTag
''' supplies the floor segment of UniqueObjects names.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class Floors
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code to the AfterConstruction method.
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save, because both MakeUniqueObjects methods concatenate it into node names.
    ''' </summary>
    Private _UniqueTag As String
    <RuleRequiredField("Floors-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(UniqueTag), _UniqueTag, value)
        End Set
    End Property

    ''' <summary>
    ''' Reference side of the ImmovablesGroups-Floors association, tying each floor to one group.
    ''' </summary>
    Private _ImmovablesGroups As ImmovablesGroups
    <Association("ImmovablesGroups-Floors", GetType(ImmovablesGroups))>
    Public Property ImmovablesGroups() As ImmovablesGroups
        Get
            Return _ImmovablesGroups
        End Get
        Set(ByVal value As ImmovablesGroups)
            SetPropertyValue(Of ImmovablesGroups)(NameOf(ImmovablesGroups), _ImmovablesGroups, value)
        End Set
    End Property

End Class

''' <summary>
''' Lookup record for stairways, structured like Floors. Its UniqueTag forms the stairway segment of
''' apartment node names.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class Stairways
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code to the AfterConstruction method.
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save, because MakeUniqueObjects_Apartments concatenates it into node names.
    ''' </summary>
    Private _UniqueTag As String
    <RuleRequiredField("Stairways-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(UniqueTag), _UniqueTag, value)
        End Set
    End Property

    Private _ImmovablesGroups As ImmovablesGroups
    <Association("ImmovablesGroups-Stairways", GetType(ImmovablesGroups))>
    Public Property ImmovablesGroups() As ImmovablesGroups
        Get
            Return _ImmovablesGroups
        End Get
        Set(ByVal value As ImmovablesGroups)
            SetPropertyValue(Of ImmovablesGroups)(NameOf(ImmovablesGroups), _ImmovablesGroups, value)
        End Set
    End Property
End Class

''' <summary>
''' Lookup record classifying attachments by short name and description. It is not creatable from
''' the navigation or New menus.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class DocumentAttachmentsType
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code to the AfterConstruction method.
    End Sub
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(Description), _Description, value)
        End Set
    End Property

End Class

''' <summary>
''' A file attachment that can be tied to an Immovables record, an ImmovablesGroups record, or both,
''' through two separate associations. The file content itself is handled by FileAttachmentBase.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class DocumentAttachments
    Inherits FileAttachmentBase
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code to the AfterConstruction method.
    End Sub

    ''' <summary>
    ''' The property name and the backing field name differ. SetPropertyValue is given NameOf of the
    ''' property, so change notifications use the property's name.
    ''' </summary>
    Private _DocumentAttachmentsType As DocumentAttachmentsType
    Public Property DocumentAttachementType() As DocumentAttachmentsType
        Get
            Return _DocumentAttachmentsType
        End Get
        Set(ByVal value As DocumentAttachmentsType)
            SetPropertyValue(Of DocumentAttachmentsType)(NameOf(DocumentAttachementType), _DocumentAttachmentsType, value)
        End Set
    End Property

    ''' <summary>
    ''' Reference side of the Immovables-DocumentAttachments association. Setting it adds this
    ''' attachment to that record's collection.
    ''' </summary>
    Private _Immovables As Immovables
    <Association("Immovables-DocumentAttachments", GetType(Immovables))>
    Public Property Immovables() As Immovables
        Get
            Return _Immovables
        End Get
        Set(ByVal value As Immovables)
            SetPropertyValue(Of Immovables)(NameOf(Immovables), _Immovables, value)
        End Set
    End Property

    ''' <summary>
    ''' Reference side of the ImmovablesGroups-DocumentAttachments association, independent of the
    ''' Immovables link.
    ''' </summary>
    Private _ImmovablesGroups As ImmovablesGroups
    <Association("ImmovablesGroups-DocumentAttachments", GetType(ImmovablesGroups))>
    Public Property ImmovablesGroups() As ImmovablesGroups
        Get
            Return _ImmovablesGroups
        End Get
        Set(ByVal value As ImmovablesGroups)
            SetPropertyValue(Of ImmovablesGroups)(NameOf(ImmovablesGroups), _ImmovablesGroups, value)
        End Set
    End Property


End Class
