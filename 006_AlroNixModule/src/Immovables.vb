' Persistent base record for a real-estate unit, linking it to a group, address, owner, lessor,
' images and a UniqueObjects entry that supplies its display name. Rent prices are kept in two
' currencies, HUF and DEV, as net and gross totals and per-area rates. Setters of net values
' trigger recalculations that derive gross as net × 1.25, rounded to whole numbers. They skip this
' while the session is loading or saving, so stored values are taken as they are.
' RecalculatePriceRent multiplies the subclass's AreaNettoForSale by the per-area rent rate for
' Apartments and Offices, and Offices calls it whenever that area changes.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' DefaultProperty points captions and lookups at DisplayName, so a unit is shown by its linked
''' UniqueObjects name.
''' </summary>
<DefaultClassOptions, NavigationItem("RealEstateStocks"), DefaultProperty("DisplayName")> _
Public Class Immovables
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Net rent totals are AreaNettoForSale × per-area net rate, rounded to whole numbers with
    ''' midpoints away from zero, e.g. 45.5 × 3 = 136.5 → 137. Assigning the totals goes through
    ''' their setters, which call RecalculatePriceBruttoRent, so the gross totals follow. For any
    ''' other type only the per-area gross rates are updated.
    ''' </summary>
    Sub RecalculatePriceRent()

        ' The type test comes first, so the TryCast cannot yield Nothing here. The cast is needed
        ' because AreaNettoForSale is not a member of this class.
        If TypeOf Me Is Apartments Then
            Dim obj As Apartments = TryCast(Me, Apartments)
            obj.PriceNettoHUFRent = Math.Round(obj.AreaNettoForSale * obj.PriceAreaNettoHUFRent, 0, MidpointRounding.AwayFromZero)
            obj.PriceNettoDEVRent = Math.Round(obj.AreaNettoForSale * obj.PriceAreaNettoDEVRent, 0, MidpointRounding.AwayFromZero)
        End If

        If TypeOf Me Is Offices Then
            Dim obj As Offices = TryCast(Me, Offices)
            obj.PriceNettoHUFRent = Math.Round(obj.AreaNettoForSale * obj.PriceAreaNettoHUFRent, 0, MidpointRounding.AwayFromZero)
            obj.PriceNettoDEVRent = Math.Round(obj.AreaNettoForSale * obj.PriceAreaNettoDEVRent, 0, MidpointRounding.AwayFromZero)
        End If

        ' The per-area gross rate is the net rate × 1.25, rounded to a whole number, e.g. 1002 ×
        ' 1.25 = 1252.5 → 1253. These setters trigger nothing further.
        PriceAreaBruttoHUFRent = Math.Round(PriceAreaNettoHUFRent * 1.25, 0, MidpointRounding.AwayFromZero)
        PriceAreaBruttoDEVRent = Math.Round(PriceAreaNettoDEVRent * 1.25, 0, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Both gross rent totals are recomputed whichever net currency changed, e.g. net 137 × 1.25 =
    ''' 171.25 → 171. The HUF and DEV net rent setters both call this.
    ''' </summary>
    Private Sub RecalculatePriceBruttoRent()
        PriceBruttoHUFRent = Math.Round(PriceNettoHUFRent * 1.25, 0, MidpointRounding.AwayFromZero)
        PriceBruttoDEVRent = Math.Round(PriceNettoDEVRent * 1.25, 0, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' XPO pairs this collection with the DocumentAttachments side through the association name, so
    ''' that name must match on both ends. GetCollection returns the collection XPO maintains for
    ''' it.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("Immovables-DocumentAttachments", GetType(DocumentAttachments))> _
    Public ReadOnly Property DocumentAttachments() As XPCollection(Of DocumentAttachments)
        Get
            Return GetCollection(Of DocumentAttachments)("DocumentAttachments")
        End Get
    End Property

    Dim _ImmovableGroups As ImmovablesGroups
    ''' <summary>
    ''' The Save-context rule makes validation refuse a save without a group.
    ''' Offices.MakeUniqueObjects_Offices reads the group's UniqueTag.
    ''' </summary>
    <RuleRequiredField("Immovables-ImmovableGroups", DefaultContexts.Save)> _
    Public Property ImmovableGroups() As ImmovablesGroups
        Get
            Return _ImmovableGroups
        End Get
        Set(value As ImmovablesGroups)
            SetPropertyValue("ImmovableGroups", _ImmovableGroups, value)
        End Set
    End Property

    Dim _ImmovableSoldState As eImmovableSoldState
    Public Property ImmovableSoldState() As eImmovableSoldState
        Get
            Return _ImmovableSoldState
        End Get
        Set(value As eImmovableSoldState)
            SetPropertyValue("ImmovableSoldState", _ImmovableSoldState, value)
        End Set
    End Property

    Dim _ImmovablesRentState As eImmovablesRentState
    Public Property ImmovablesRentState() As eImmovablesRentState
        Get
            Return _ImmovablesRentState
        End Get
        Set(value As eImmovablesRentState)
            SetPropertyValue("ImmovablesRentState", _ImmovablesRentState, value)
        End Set
    End Property

    Dim _ImmovableTypes As eImmovablesTypes
    Public Property ImmovablesTypes() As eImmovablesTypes
        Get
            Return _ImmovableTypes
        End Get
        Set(value As eImmovablesTypes)
            SetPropertyValue("ImmovablesTypes", _ImmovableTypes, value)
        End Set
    End Property

    Dim _LotNumber As String
    Public Property LotNumber() As String
        Get
            Return _LotNumber
        End Get
        Set(value As String)
            SetPropertyValue("LotNumber", _LotNumber, value)
        End Set
    End Property

    Dim _Address As Address
    Public Property Address() As Address
        Get
            Return _Address
        End Get
        Set(value As Address)
            SetPropertyValue("Address", _Address, value)
        End Set
    End Property

    ''' <summary>
    ''' The image setters ignore reassignment of the same instance and otherwise call
    ''' SetPropertyValue, which raises the change notification. NonCloneable keeps the images out of copies.
    ''' </summary>
    Dim _ImagePicture1 As Image
    <ValueConverter(GetType(ImageValueConverter))> _
    <NonCloneable()> _
    Public Property ImagePicture1() As Image
        Get
            Return _ImagePicture1
        End Get
        Set(value As Image)
            If _ImagePicture1 Is value Then
                Return
            End If
            SetPropertyValue("ImagePicture1", _ImagePicture1, value)
        End Set
    End Property

    Dim _ImagePicture2 As Image
    <ValueConverter(GetType(ImageValueConverter))> _
    <NonCloneable()> _
    Public Property ImagePicture2() As Image
        Get
            Return _ImagePicture2
        End Get
        Set(value As Image)
            If _ImagePicture2 Is value Then
                Return
            End If
            SetPropertyValue("ImagePicture2", _ImagePicture2, value)
        End Set
    End Property

    Dim _ImagePicture3 As Image
    <ValueConverter(GetType(ImageValueConverter))> _
    <NonCloneable()> _
    Public Property ImagePicture3() As Image

        Get
            Return _ImagePicture3
        End Get
        Set(value As Image)
            If _ImagePicture3 Is value Then
                Return
            End If
            SetPropertyValue("ImagePicture3", _ImagePicture3, value)
        End Set
    End Property

    Dim _CustomersOwner As Customers
    Public Property CustomersOwner() As Customers
        Get
            Return _CustomersOwner
        End Get
        Set(value As Customers)
            SetPropertyValue("CustomersOwner", _CustomersOwner, value)
        End Set
    End Property

    Dim _CustomersLessor As Customers
    Public Property CustomersLessor() As Customers
        Get
            Return _CustomersLessor
        End Get
        Set(value As Customers)
            SetPropertyValue("CustomersLessor", _CustomersLessor, value)
        End Set
    End Property

    Dim _CanforSale As Boolean
    ''' <summary>
    ''' NonCloneable on the two availability flags means a copy starts with both False.
    ''' </summary>
    <NonCloneable()> _
    Public Property CanForSale() As Boolean
        Get
            Return _CanforSale
        End Get
        Set(value As Boolean)
            SetPropertyValue("CanForSale", _CanforSale, value)
        End Set
    End Property

    Dim _CanForRent As Boolean
    <NonCloneable()> _
    Public Property CanForRent() As Boolean
        Get
            Return _CanForRent
        End Get
        Set(value As Boolean)
            SetPropertyValue("CanForRent", _CanForRent, value)
        End Set
    End Property


    Dim _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' Because the link is NonCloneable, a copy has no UniqueObjects and DisplayName is empty until
    ''' a new link is set. Offices assigns the link on the first save.
    ''' </summary>
    <NonCloneable()> _
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read and not stored. It returns the linked UniqueObjects name, or an empty
    ''' string when no link is set.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            If _UniqueObjects IsNot Nothing Then
                Return _UniqueObjects.Name
            Else
                Return ""
            End If
        End Get
    End Property

    Dim _PriceNettoHUFRent As Double
    Public Property PriceNettoHUFRent() As Double
        Get
            Return _PriceNettoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoHUFRent", _PriceNettoHUFRent, value)
            ' While the session loads or saves, values come from or go to the database.
            ' Recomputing then would overwrite stored gross totals with derived ones, so it is
            ' skipped.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBruttoRent()
            End If
        End Set
    End Property

    Dim _PriceBruttoHUFRent As Double
    Public Property PriceBruttoHUFRent() As Double
        Get
            Return _PriceBruttoHUFRent
        End Get
        Set(value As Double)
            ' This setter triggers nothing, so a gross total can be entered by hand. The next
            ' change to the matching net total overwrites it.
            SetPropertyValue("PriceBruttoHUFRent", _PriceBruttoHUFRent, value)

        End Set
    End Property

    Dim _PriceNettoDEVRent As Double
    Public Property PriceNettoDEVRent() As Double
        Get
            Return _PriceNettoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceNettoDEVRent", _PriceNettoDEVRent, value)
            ' Same guard as the HUF setter. A change in either currency recomputes both gross
            ' totals.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                RecalculatePriceBruttoRent()
            End If
        End Set
    End Property

    Dim _PriceBruttoDEVRent As Double
    Public Property PriceBruttoDEVRent() As Double
        Get
            Return _PriceBruttoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoDEVRent", _PriceBruttoDEVRent, value)
        End Set
    End Property

    Dim _PriceAreaNettoHUFRent As Double
    Public Property PriceAreaNettoHUFRent() As Double
        Get
            Return _PriceAreaNettoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceAreaNettoHUFRent", _PriceAreaNettoHUFRent, value)
            ' Both currencies' rent totals and per-area gross rates are recomputed from here. A
            ' zero rate skips recalculation, so earlier totals stay as they were instead of
            ' dropping to zero.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If value <> 0 Then
                    RecalculatePriceRent()
                End If
            End If
        End Set
    End Property

    Dim _PriceAreaBruttoHUFRent As Double
    Public Property PriceAreaBruttoHUFRent() As Double
        Get
            Return _PriceAreaBruttoHUFRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceAreaBruttoHUFRent", _PriceAreaBruttoHUFRent, value)
        End Set
    End Property

    Dim _PriceAreaBruttoDEVRent As Double
    Public Property PriceAreaBruttoDEVRent() As Double
        Get
            Return _PriceAreaBruttoDEVRent
        End Get
        Set(value As Double)
            SetPropertyValue("PriceAreaBruttoDEVRent", _PriceAreaBruttoDEVRent, value)
        End Set
    End Property

    Dim _PriceAreaNettoDEVRent As Double
    Public Property PriceAreaNettoDEVRent() As Double
        Get
            Return _PriceAreaNettoDEVRent
        End Get
        Set(value As Double)
            ' This setter does not recalculate. A new DEV rate reaches PriceNettoDEVRent and
            ' PriceAreaBruttoDEVRent only the next time RecalculatePriceRent runs, from the HUF
            ' rate setter or an Offices area change.
            SetPropertyValue("PriceAreaNettoDEVRent", _PriceAreaNettoDEVRent, value)
        End Set
    End Property


    Dim _Ownership1 As String
    Public Property Ownership1() As String
        Get
            Return _Ownership1
        End Get
        Set(value As String)
            SetPropertyValue("Ownership1", _Ownership1, value)
        End Set
    End Property

    Dim _Ownership2 As String
    Public Property Ownership2() As String
        Get
            Return _Ownership2
        End Get
        Set(value As String)
            SetPropertyValue("Ownership2", _Ownership2, value)
        End Set
    End Property


    'Lastcontractrows csak a lekérdezéshez kell
    Dim _Last_ContractsRows As ContractRows
    Public Property Last_ContractsRows() As ContractRows
        Get
            Return _Last_ContractsRows
        End Get
        Set(value As ContractRows)
            SetPropertyValue("Last_ContractsRows", _Last_ContractsRows, value)
        End Set
    End Property


End Class
