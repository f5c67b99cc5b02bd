' Garages is an Immovables subtype, stored through XPO, that keeps a garage's floor, type, areas,
' prices and note and links the garage into a shared UniqueObjects name tree. Setting
' PriceNettoHUF or PriceNettoDEV from the UI recomputes both brutto prices through
' RecalculatePriceBrutto. Loading and saving leave the stored prices as they are. When a new
' garage is first saved with a UniqueTag other than "*", OnSaving calls MakeUniqueObjects_Garages
' before the base save. That method needs ImmovableGroups and Floor to be set already.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
<NavigationItem("RealEstateStocks")> _
Public Class Garages
    Inherits Immovables

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Every new garage is typed eGarage on creation. Loaded objects keep their stored type,
        ' because AfterConstruction runs only for new objects.
        ImmovablesTypes = eImmovablesTypes.eGarage
    End Sub

    Protected Overrides Sub OnSaving()
        ' The tree is built only for objects not yet in the database, so resaving an existing
        ' garage never renames its UniqueObjects node. A "*" tag skips the tree completely.
        If Session.IsNewObject(Me) Then
            If UniqueTag <> "*" Then MakeUniqueObjects_Garages()
        End If
        MyBase.OnSaving()
    End Sub

    Protected Sub RecalculatePriceBrutto()
        ' Each brutto value is netto times 1.25, rounded to a whole number away from zero. For
        ' example, a netto of 1002 gives 1252.5, which is stored as 1253 rather than the
        ' banker's-rounded 1252.
        PriceBruttoHUF = Math.Round(PriceNettoHUF * 1.25, MidpointRounding.AwayFromZero)
        PriceBruttoDEV = Math.Round(PriceNettoDEV * 1.25, MidpointRounding.AwayFromZero)
    End Sub


    Public Property Floor() As Floors
        Get
            Return _Floor
        End Get
        Set(value As Floors)
            SetPropertyValue("Floor", _Floor, value)
        End Set
    End Property
    Dim _Floor As Floors

    Public Property GarageType() As String
        Get
            Return _GarageType
        End Get
        Set(value As String)
            SetPropertyValue("GarageType", _GarageType, value)
        End Set
    End Property
    Dim _GarageType As String

    Public Property AreaNetto() As Double
        Get
            Return _AreaNetto
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNetto", _AreaNetto, value)
        End Set
    End Property
    Dim _AreaNetto As Double

    Public Property AreaNettoForCostRecord() As Double
        Get
            Return _AreaNettoForCostRecord
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNettoForCostRecord", _AreaNettoForCostRecord, value)
        End Set
    End Property
    Dim _AreaNettoForCostRecord As Double = 0.0

    Public Property PriceBruttoHUF() As Double
        Get
            Return _PriceBruttoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoHUF", _PriceBruttoHUF, value)
        End Set
    End Property
    Dim _PriceBruttoHUF As Double

    <ImmediatePostData(True)>
    Public Property PriceNettoHUF() As Double
        Get
            Return _PriceNettoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoHUF", _PriceNettoHUF, value)
            ' The guard stops values read from or written to the database from triggering a
            ' recalculation that would overwrite the stored brutto prices. ImmediatePostData sends
            ' each UI edit at once, so the new brutto shows straight away.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property
    Dim _PriceNettoHUF As Double

    Public Property PriceBruttoDEV() As Double
        Get
            Return _PriceBruttoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoDEV", _PriceBruttoDEV, value)
        End Set
    End Property
    Dim _PriceBruttoDEV As Double

    <ImmediatePostData(True)>
    Public Property PriceNettoDEV() As Double
        Get
            Return _PriceNettoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoDEV", _PriceNettoDEV, value)
            ' This uses the same guard as PriceNettoHUF. A change to either netto recomputes both
            ' brutto prices, so a hand-entered brutto in the other currency is replaced too.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBrutto()
            End If
        End Set
    End Property
    Dim _PriceNettoDEV As Double

    <Size(SizeAttribute.Unlimited)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property
    Dim _Note As String

    ''' <summary>
    ''' This is the collection side of the Garages-Container association, and it is hidden from list
    ''' views.
    ''' </summary>
    <Association("Garages-Container", GetType(Container)), VisibleInListView(False)>
    Public ReadOnly Property Container() As XPCollection(Of Container)
        Get
            Return GetCollection(Of Container)("Container")
        End Get
    End Property

    ''' <summary>
    ''' An empty tag fails validation on save. "*" passes the rule but makes OnSaving skip the name
    ''' tree.
    ''' </summary>
    <RuleRequiredField("Garages-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue("UniqueTag", _UniqueTag, value)
        End Set
    End Property
    Dim _UniqueTag As String


    ''' <summary>
    ''' Finds or creates five UniqueObjects nodes by Name. With ImmovableGroups.UniqueTag "A",
    ''' Floor.UniqueTag "F1" and UniqueTag "07", the nodes are "A"; "A-X" and "A--F1" under "A";
    ''' "A--F1-X" under "A--F1"; and the leaf "A-F107" under "A--F1". Only the leaf is assigned to
    ''' this garage. Existing nodes are reused, and a Nothing ImmovableGroups or Floor throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub MakeUniqueObjects_Garages()
        Dim OwnerName As String = ImmovableGroups.UniqueTag
        Dim RealParent As String = ImmovableGroups.UniqueTag & "-X"
        Dim ThisParent As UniqueObjects
        Dim RealParentHeaderObject As UniqueObjects

        'Ha nincs az OwnerName alatt vezetı hivatkozás, hozzáadjuk az adott Parentre:
        ThisParent = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", OwnerName))
        If ThisParent Is Nothing Then
            ThisParent = New UniqueObjects(Session)
            ThisParent.Name = OwnerName
            ThisParent.Save()
        End If

        RealParentHeaderObject = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", RealParent))
        If RealParentHeaderObject Is Nothing Then
            RealParentHeaderObject = New UniqueObjects(Session)
            RealParentHeaderObject.Name = RealParent
            RealParentHeaderObject.Parent = ThisParent
            RealParentHeaderObject.Save()
        End If

        Dim SearchCode As String = OwnerName & "--" & Floor.UniqueTag
        Dim RealParentHeader As String = OwnerName & "--" & Floor.UniqueTag & "-X"
        Dim ThisParentRealHeader As UniqueObjects
        Dim SearchCodeRowNumberHeader As UniqueObjects

        ThisParentRealHeader = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", SearchCode))
        If ThisParentRealHeader Is Nothing Then
            ThisParentRealHeader = New UniqueObjects(Session)
            ThisParentRealHeader.Name = SearchCode
            ThisParentRealHeader.Parent = ThisParent
            ThisParentRealHeader.Save()
        End If

        SearchCodeRowNumberHeader = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", RealParentHeader))
        If SearchCodeRowNumberHeader Is Nothing Then
            SearchCodeRowNumberHeader = New UniqueObjects(Session)
            SearchCodeRowNumberHeader.Name = RealParentHeader
            SearchCodeRowNumberHeader.Parent = ThisParentRealHeader
            SearchCodeRowNumberHeader.Save()
        End If

        ' The leaf name uses a single dash and joins the floor tag and UniqueTag with no
        ' separator.
        Dim ThisSearchCode As String = ImmovableGroups.UniqueTag & "-" & Floor.UniqueTag & UniqueTag
        Dim ThisSearchCodeObject As UniqueObjects
        ThisSearchCodeObject = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", ThisSearchCode))
        If ThisSearchCodeObject Is Nothing Then
            ThisSearchCodeObject = New UniqueObjects(Session)
            ThisSearchCodeObject.Name = ThisSearchCode
            ThisSearchCodeObject.Parent = ThisParentRealHeader
            ThisSearchCodeObject.Save()
        End If
        Me.UniqueObjects = ThisSearchCodeObject

    End Sub

    ''' <summary>
    ''' These four offer prices are not persisted, start at 0 in every instance, and are hidden from
    ''' list and lookup views.
    ''' </summary>
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUF() As Double = 0.0
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property OfferListPriceNettoHUFRent() As Double = 0.0
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUF() As Double = 0.0
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property OfferListPriceBruttoHUFRent() As Double = 0.0

End Class
