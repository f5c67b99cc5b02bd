' Defines the persistent product master record for an XAF application built on XPO, with the small
' amount of logic that runs around saving it. AfterConstruction stamps a new product with a
' database-side creation time and the current user. OnSaving then fills the two default customer
' order references from the CustomersOrderPriority collection, taking rows in ascending RowIndex
' order. Products_BusinessDirectory is a computed, unsaved collection built on each read from the
' product's own MasterBusinessDirectory and from its product group's one, and
' RecursiveBusinessDirectory walks each subtree. Every other property stores its value through
' SetPropertyValue so that XPO tracks the change and raises notifications.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Xpo
Imports DevExpress.Data.Browsing
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils

''' <summary>
''' Product master record. The appearance rule's criteria "1=1" is always true, so ObjectCreated and
''' UserCreated are read-only in every view and can only be set from code.
''' </summary>
<DefaultClassOptionsAttribute(), NavigationItem("BusinessStocks")>
<Appearance("Disable ObjectCreated and UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated;UserCreated", Enabled:=False)>
Public Class Products
    Inherits BaseObject
    ''' <summary>
    ''' XPO constructs persistent objects through this session constructor, both when code creates a
    ''' new product and when rows are loaded, and the product then belongs to the given session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        ' Passing the session to the base class binds the object to it; the Session used in
        ' AfterConstruction and in Products_BusinessDirectory is this one.
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO runs AfterConstruction only for newly created objects, not for objects loaded from the
    ''' database, so these stamps are written once and never refreshed on later saves.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        ' The base implementation runs first so that BaseObject's own setup for a new object is
        ' finished before the stamps below are written.
        MyBase.AfterConstruction()

        ' The creation time comes from GeneralFunction.GetSQLTime on this object's session, not
        ' from DateTime.Now.
        Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
        ' The current user is looked up again by key in this object's own session, because XPO
        ' requires a referenced persistent object to belong to the same session as the object that
        ' references it.
        Me.UserCreated = Me.Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Me.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        ' This flag starts False for every new product and is hidden in both list and detail
        ' views, so users never edit it directly.
        Me.IsStoragEverUsed = False

    End Sub

    ''' <summary>
    ''' Fills the two default customer orders from the priority list, but only the slots that are
    ''' still empty; a value already set is never overwritten. Deleted objects are skipped so that
    ''' nothing is assigned while a deletion is saved.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        ' The base call comes first so that BaseObject's saving logic runs before the order slots
        ' are filled; the assignments below happen within the same save, so they are stored
        ' together with the rest of the object.
        MyBase.OnSaving()

        If Not IsDeleted Then
            ' A slot is filled only while it is Nothing. If the chosen priority row has no
            ' CustomersOrder, the slot stays Nothing and the same check runs again on the next
            ' save.
            If CustomersOrder01 Is Nothing Then
                ' Reading Count loads the collection if it has not been loaded yet. The check
                ' keeps the index 0 access below from failing with an out-of-range error when the
                ' product has no priority rows; with zero rows the slot simply stays empty.
                If Me.CustomersOrderPriority.Count > 0 Then
                    ' Ascending RowIndex sorting makes index 0 the row with the lowest RowIndex.
                    ' For example, rows with RowIndex 3, 1 and 2 give CustomersOrder01 the row
                    ' with RowIndex 1.
                    Me.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    ' Only the CustomersOrder reference of the first row is copied; the priority
                    ' row itself stays in the collection unchanged.
                    CustomersOrder01 = Me.CustomersOrderPriority(0).CustomersOrder
                End If
            End If
            ' This check is independent of CustomersOrder01. At least two priority rows are
            ' needed, and index 1 is the second-lowest RowIndex; in the example above that is the
            ' row with RowIndex 2.
            If CustomersOrder02 Is Nothing Then
                ' Index 1 needs at least two rows. With exactly one row, only CustomersOrder01 can
                ' be filled, and CustomersOrder02 stays Nothing until a later save finds a second
                ' row.
                If Me.CustomersOrderPriority.Count > 1 Then
                    ' The sort is added here as well because the first branch is skipped when
                    ' CustomersOrder01 is already set; without it, index 1 would follow whatever
                    ' order the collection was loaded in.
                    Me.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    ' With exactly two rows, RowIndex 5 and 2, this takes the row with RowIndex 5
                    ' while CustomersOrder01 takes RowIndex 2. Both slots can hold the same order
                    ' if two rows reference it.
                    CustomersOrder02 = Me.CustomersOrderPriority(1).CustomersOrder
                End If
            End If
        End If

    End Sub

    '_______________________________________
    Dim _ProductType As eProductType = eProductType.eNormal
    ''' <summary>
    ''' New products start as eNormal through the field initializer; for loaded products, XPO
    ''' replaces that value with the stored one.
    ''' </summary>
    Public Property ProductType() As eProductType
        Get
            Return _ProductType
        End Get
        Set(ByVal value As eProductType)
            ' SetPropertyValue compares the old and new values, writes the field only when they
            ' differ and then raises the change notification; the first argument is the property
            ' name used in that notification.
            SetPropertyValue("ProductType", _ProductType, value)
        End Set
    End Property
    '_______________________________________
    Dim _ProductsGroups As ProductsGroups
    ''' <summary>
    ''' Products_BusinessDirectory also reads this group. It adds the group's
    ''' MasterBusinessDirectory and its subtree after the product's own directory, so changing the
    ''' group changes that computed list on its next read.
    ''' </summary>
    Public Property ProductGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            ' Assigning a different group leaves this product's own MasterBusinessDirectory
            ' untouched; the two directory roots are kept separately.
            SetPropertyValue("ProductGroups", _ProductsGroups, value)
        End Set
    End Property
    '_______________________________________
    Dim _ProductNumber As String
    ''' <summary>
    ''' A product number is required on save and must be unique. InTransaction evaluates the
    ''' uniqueness criteria inside the current unit of work, so objects that are still unsaved there
    ''' are compared as well.
    ''' </summary>
    <RuleRequiredField("Products.ProductNumber.RuleRequiredField", DefaultContexts.Save), RuleUniqueValue("Products.ProductNumber.RuleUniqueValue", DefaultContexts.Save, CriteriaEvaluationBehavior:=CriteriaEvaluationBehavior.InTransaction)>
    <Size(255)>
    Public Property ProductNumber() As String
        Get
            Return _ProductNumber
        End Get
        Set(ByVal value As String)
            ' The required and unique rules are checked in the Save context, so a missing or
            ' duplicate number can be assigned here and is reported only when the object is saved.
            SetPropertyValue("ProductNumber", _ProductNumber, value)
        End Set
    End Property
    '_______________________________________
    Dim _ProductCode As String
    ''' <summary>
    ''' No Size attribute is given, so this column uses XPO's default string length instead of the
    ''' 255 characters set on ProductNumber and the name fields.
    ''' </summary>
    Public Property ProductCode() As String
        Get
            Return _ProductCode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ProductCode", _ProductCode, value)
        End Set
    End Property
    '_______________________________________
    Dim _ProductStrategyCode As String
    Public Property ProductStrategyCode() As String
        Get
            Return _ProductStrategyCode
        End Get
        Set(ByVal value As String)
            ' Like ProductCode, this code has no required or unique rule, so it may be empty or
            ' repeated across products.
            SetPropertyValue("ProductStrategyCode", _ProductStrategyCode, value)
        End Set
    End Property
    '_______________________________________
    Dim _ShortName As String
    ''' <summary>
    ''' The short name fields share a 255-character limit. The base field and its three language
    ''' variants are independent, and none falls back to another in this class.
    ''' </summary>
    <Size(255)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    '_______________________________________
    Dim _ShortName_Hu As String
    <Size(255)>
    Public Property ShortName_Hu() As String
        Get
            Return _ShortName_Hu
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_Hu", _ShortName_Hu, value)
        End Set
    End Property
    '_______________________________________
    Dim _ShortName_Gb As String
    <Size(255)>
    Public Property ShortName_Gb() As String
        Get
            Return _ShortName_Gb
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_gb", _ShortName_Gb, value)
        End Set
    End Property
    '_______________________________________
    Dim _ShortName_De As String
    <Size(255)>
    Public Property ShortName_De() As String
        Get
            Return _ShortName_De
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_De", _ShortName_De, value)
        End Set
    End Property
    '_______________________________________
    Dim _Description As String
    ''' <summary>
    ''' Size -1 maps to an unlimited text column, so long descriptions are not truncated at the
    ''' default string length.
    ''' </summary>
    <Size(-1)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    '_______________________________________
    Dim _Description_Hu As String
    ''' <summary>
    ''' Each language variant is a separate column; nothing here copies the base Description into
    ''' them or reads them in its place.
    ''' </summary>
    <Size(-1)>
    Public Property Description_Hu() As String
        Get
            Return _Description_Hu
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_Hu", _Description_Hu, value)
        End Set
    End Property
    '_______________________________________
    Dim _Description_Gb As String
    <Size(-1)>
    Public Property Description_Gb() As String
        Get
            Return _Description_Gb
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_gb", _Description_Gb, value)
        End Set
    End Property
    '_______________________________________
    Dim _Description_De As String
    <Size(-1)>
    Public Property Description_De() As String
        Get
            Return _Description_De
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_De", _Description_De, value)
        End Set
    End Property
    '_______________________________________
    Dim _Description_Private As String
    ''' <summary>
    ''' Like the language variants above, this is an unlimited text column.
    ''' </summary>
    <Size(-1)>
    Public Property Description_Private() As String
        Get
            Return _Description_Private
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_Private", _Description_Private, value)
        End Set
    End Property
    '_______________________________________
    Dim _VAT As VAT
    ''' <summary>
    ''' VAT, Units and CustomsTariff are references to other persistent objects, and Nothing is
    ''' allowed because no required rule is declared on them.
    ''' </summary>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property
    '_______________________________________
    Dim _Units As Units
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue("Units", _Units, value)
        End Set
    End Property
    '_______________________________________
    Dim _CustomsTariff As CustomsTariffs
    Public Property CustomsTariff() As CustomsTariffs
        Get
            Return _CustomsTariff
        End Get
        Set(ByVal value As CustomsTariffs)
            SetPropertyValue("CustomsTariff", _CustomsTariff, value)
        End Set
    End Property
    '_______________________________________
    Dim _NettoWeight As Double
    ''' <summary>
    ''' Weights are stored as Double with no rule tying them together; the class derives neither one
    ''' from the other.
    ''' </summary>
    Public Property NettoWeight() As Double
        Get
            Return _NettoWeight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NettoWeight", _NettoWeight, value)
        End Set
    End Property
    '_______________________________________
    Dim _GrossWeight As Double
    Public Property GrossWeight() As Double
        Get
            Return _GrossWeight
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("GrossWeight", _GrossWeight, value)
        End Set
    End Property
    '_______________________________________
    Dim _PacketUnitOut As Double
    ''' <summary>
    ''' The Out and In packet units are independent values, and no code in this class converts
    ''' between them.
    ''' </summary>
    Public Property PacketUnitOut() As Double
        Get
            Return _PacketUnitOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PacketUnitOut", _PacketUnitOut, value)
        End Set
    End Property
    '_______________________________________
    Dim _PacketUnitIn As Double
    Public Property PacketUnitIn() As Double
        Get
            Return _PacketUnitIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PacketUnitIn", _PacketUnitIn, value)
        End Set
    End Property
    '_______________________________________
    Dim _ListPriceOutHUF As Double
    ''' <summary>
    ''' List prices come in HUF and DEV pairs for both directions. CurrencyName is stored alongside
    ''' them, but no code here uses it to convert or check the DEV amounts.
    ''' </summary>
    Public Property ListPriceOutHUF() As Double
        Get
            Return _ListPriceOutHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceOutHUF", _ListPriceOutHUF, value)
        End Set
    End Property
    '_______________________________________
    Dim _ListPriceOutDEV As Double
    Public Property ListPriceOutDEV() As Double
        Get
            Return _ListPriceOutDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceOutDEV", _ListPriceOutDEV, value)
        End Set
    End Property
    '_______________________________________
    Dim _ListPriceInHUF As Double
    Public Property ListPriceInHUF() As Double
        Get
            Return _ListPriceInHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceInHUF", _ListPriceInHUF, value)
        End Set
    End Property
    '_______________________________________
    Dim _ListPriceInDEV As Double
    Public Property ListPriceInDEV() As Double
        Get
            Return _ListPriceInDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ListPriceInDEV", _ListPriceInDEV, value)
        End Set
    End Property
    '_______________________________________
    Dim _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("Currencyname", _CurrencyName, value)
        End Set
    End Property
    '_______________________________________
    Dim _CountryFrom As DevExpress.Persistent.BaseImpl.Country
    ''' <summary>
    ''' CountryFrom uses the Country class from the DevExpress base implementation library, not a
    ''' type of this module.
    ''' </summary>
    Public Property CountryFrom() As DevExpress.Persistent.BaseImpl.Country
        Get
            Return _CountryFrom
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Country)
            SetPropertyValue("CountryFrom", _CountryFrom, value)
        End Set
    End Property
    '_______________________________________
    Dim _DecimalIn As Long
    ''' <summary>
    ''' DecimalIn and DecimalOut are plain Long values that start at zero; this class does not apply
    ''' them to any of the Double prices or quantities.
    ''' </summary>
    Public Property DecimalIn() As Long
        Get
            Return _DecimalIn
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("DecimalIn", _DecimalIn, value)
        End Set
    End Property
    '_______________________________________
    Dim _DecimalOut As Long
    Public Property DecimalOut() As Long
        Get
            Return _DecimalOut
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("DecimalOut", _DecimalOut, value)
        End Set
    End Property
    '_______________________________________
    Dim _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps the creation stamps out of XAF cloning, so a cloned product keeps the
    ''' time and user that its own AfterConstruction set.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            ' Until AfterConstruction runs, the field holds DateTime.MinValue; after a load it
            ' holds the stored creation time.
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    '_______________________________________
    Dim _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' Also excluded from cloning, for the same reason as ObjectCreated.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    '_______________________________________
    Dim _Barcode As String
    ''' <summary>
    ''' Barcodes are limited to 50 characters, which is shorter than the 255 used by the code and
    ''' name fields.
    ''' </summary>
    <Size(50)>
    Public Property Barcode() As String
        Get
            ' Unlike ProductNumber, the barcode carries no required or unique rule, so several
            ' products may share a barcode or have none.
            Return _Barcode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Barcode", _Barcode, value)
        End Set
    End Property
    '_______________________________________
    Dim _MasterBusinessDirectory As BusinessDirectory
    ''' <summary>
    ''' This directory is the first root used by Products_BusinessDirectory; when it is Nothing,
    ''' that part of the list is skipped.
    ''' </summary>
    Public Property MasterBusinessDirectory() As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(ByVal value As BusinessDirectory)
            SetPropertyValue("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property
    '_______________________________________
    Dim _IsStoragEverUsed As Boolean
    ''' <summary>
    ''' Hidden from both views; only code can change this value.
    ''' </summary>
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    Public Property IsStoragEverUsed() As Boolean
        Get
            Return _IsStoragEverUsed
        End Get
        Set(ByVal value As Boolean)
            ' AfterConstruction passes False through this setter for new products. Because the
            ' field already defaults to False, SetPropertyValue sees no change at that point.
            SetPropertyValue("IsStoragEverUsed", _IsStoragEverUsed, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_01 As String = ""
    ''' <summary>
    ''' Parameter_01 to Parameter_10 are ten independent 255-character text columns. Each field has
    ''' an initializer, so a new product starts with a value instead of Nothing, and nothing in this
    ''' class reads them.
    ''' </summary>
    <Size(255)>
    Public Property Parameter_01() As String
        Get
            Return _Parameter_01
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_01", _Parameter_01, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_02 As String = ""
    <Size(255)>
    Public Property Parameter_02() As String
        Get
            Return _Parameter_02
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_02", _Parameter_02, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_03 As String = ""
    <Size(255)>
    Public Property Parameter_03() As String
        Get
            Return _Parameter_03
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_03", _Parameter_03, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_04 As String = ""
    <Size(255)>
    Public Property Parameter_04() As String
        Get
            Return _Parameter_04
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_04", _Parameter_04, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_05 As String = ""
    <Size(255)>
    Public Property Parameter_05() As String
        Get
            Return _Parameter_05
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_05", _Parameter_05, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_06 As String = ""
    <Size(255)>
    Public Property Parameter_06() As String
        Get
            Return _Parameter_06
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_06", _Parameter_06, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_07 As String = ""
    <Size(255)>
    Public Property Parameter_07() As String
        Get
            Return _Parameter_07
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_07", _Parameter_07, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_08 As String = ""
    <Size(255)>
    Public Property Parameter_08() As String
        Get
            Return _Parameter_08
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_08", _Parameter_08, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_09 As String = ""
    <Size(255)>
    Public Property Parameter_09() As String
        Get
            Return _Parameter_09
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_09", _Parameter_09, value)
        End Set
    End Property
    '_______________________________________
    Dim _Parameter_10 As String = ""
    <Size(255)>
    Public Property Parameter_10() As String
        Get
            Return _Parameter_10
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Parameter_10", _Parameter_10, value)
        End Set
    End Property
    '_______________________________________
    Dim _HRPersonResponsible As HRPerson
    ''' <summary>
    ''' The responsible and specialist references are both HRPerson. Nothing here prevents them from
    ''' pointing to the same person or requires either one to be set.
    ''' </summary>
    Public Property HRPersonResponsible() As HRPerson
        Get
            Return _HRPersonResponsible
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPersonResponsible", _HRPersonResponsible, value)
        End Set
    End Property
    '_______________________________________
    Dim _HRPersonSpecialist As HRPerson
    Public Property HRPersonSpecialist() As HRPerson
        Get
            Return _HRPersonSpecialist
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPersonSpecialist", _HRPersonSpecialist, value)
        End Set
    End Property
    '_______________________________________
    Dim _Picture_110x110 As Image
    ''' <summary>
    ''' ImageValueConverter converts the image to and from a byte representation for storage. The
    ''' size in the property name is not enforced here.
    ''' </summary>
    <ValueConverter(GetType(DevExpress.Xpo.Metadata.ImageValueConverter))>
    Public Property Picture_110x110() As System.Drawing.Image
        Get
            Return _Picture_110x110
        End Get
        Set(ByVal value As System.Drawing.Image)
            SetPropertyValue("Picture_110x110", _Picture_110x110, value)
        End Set
    End Property
    '_______________________________________
    Dim _Picture_240x220 As Image
    ''' <summary>
    ''' Each picture is stored in its own column through the same converter; this class never
    ''' derives the smaller pictures from Picture_FullSize.
    ''' </summary>
    <ValueConverter(GetType(DevExpress.Xpo.Metadata.ImageValueConverter))>
    Public Property Picture_240x220() As System.Drawing.Image
        Get
            Return _Picture_240x220
        End Get
        Set(ByVal value As System.Drawing.Image)
            SetPropertyValue("Picture_240x220", _Picture_240x220, value)
        End Set
    End Property
    '_______________________________________
    Dim _Picture_FullSize As Image
    <ValueConverter(GetType(DevExpress.Xpo.Metadata.ImageValueConverter))>
    Public Property Picture_FullSize() As System.Drawing.Image
        Get
            Return _Picture_FullSize
        End Get
        Set(ByVal value As System.Drawing.Image)
            SetPropertyValue("Picture_FullSize", _Picture_FullSize, value)
        End Set
    End Property
    '_______________________________________
    Dim _ProductsGroupsWEB As ProductsGroupsWEB
    ''' <summary>
    ''' This web grouping is kept apart from ProductGroups; only ProductGroups feeds
    ''' Products_BusinessDirectory.
    ''' </summary>
    Public Property ProductsGroupsWEB() As ProductsGroupsWEB
        Get
            Return _ProductsGroupsWEB
        End Get
        Set(ByVal value As ProductsGroupsWEB)
            SetPropertyValue("ProductsGroupsWEB", _ProductsGroupsWEB, value)
        End Set
    End Property
    '_______________________________________
    Dim _Producer As Customers
    ''' <summary>
    ''' The producer is typed as a Customers record, so producers are picked from the same records
    ''' as customers.
    ''' </summary>
    Public Property Producer() As Customers
        Get
            Return _Producer
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Producer", _Producer, value)
        End Set
    End Property
    '_______________________________________
    Dim _ADRPackingUnit As eADRPackingUnit
    ''' <summary>
    ''' Because no initializer is given, the ADR packing unit, like DangerClass below, starts at the
    ''' enum's zero value, unlike ProductType.
    ''' </summary>
    Public Property ADRPackingUnit() As eADRPackingUnit
        Get
            Return _ADRPackingUnit
        End Get
        Set(ByVal value As eADRPackingUnit)
            SetPropertyValue("ADRPackingUnit", _ADRPackingUnit, value)
        End Set
    End Property
    '_______________________________________
    Dim _UNNumber As String
    Public Property UNNumber() As String
        Get
            Return _UNNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("UNNumber", _UNNumber, value)
        End Set
    End Property
    '_______________________________________
    Dim _UNNumberDescription As String
    ''' <summary>
    ''' The UN number description allows 800 characters, more than any other bounded text column in
    ''' this class, while UNNumber itself uses the default length.
    ''' </summary>
    <Size(800)>
    Public Property UNNumberDescription() As String
        Get
            Return _UNNumberDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("UNNumberDescription", _UNNumberDescription, value)
        End Set
    End Property
    '_______________________________________
    Dim _Agent As String
    Public Property Agent() As String
        Get
            Return _Agent
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Agent", _Agent, value)
        End Set
    End Property
    '_______________________________________
    Dim _DangerLabel As Double
    ''' <summary>
    ''' DangerLabel is stored as a Double rather than as text or an enum, and it defaults to zero.
    ''' </summary>
    Public Property DangerLabel() As Double
        Get
            Return _DangerLabel
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("DangerLabel", _DangerLabel, value)
        End Set
    End Property
    '_______________________________________
    Dim _DangerClass As eDangerClass
    Public Property DangerClass() As eDangerClass
        Get
            Return _DangerClass
        End Get
        Set(ByVal value As eDangerClass)
            SetPropertyValue("DangerClass", _DangerClass, value)
        End Set
    End Property
    '_______________________________________
    Dim _PGNumber As String
    Public Property PGNumber() As String
        Get
            Return _PGNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PGNumber", _PGNumber, value)
        End Set
    End Property
    '_______________________________________
    Dim _FastCode As String
    ''' <summary>
    ''' FastCode and PLUCode have no size, required or unique rule, so they use the default string
    ''' length and may repeat across products.
    ''' </summary>
    Public Property FastCode() As String
        Get
            Return _FastCode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FastCode", _FastCode, value)
        End Set
    End Property
    '_______________________________________
    Dim _PLUCode As String
    Public Property PLUCode() As String
        Get
            Return _PLUCode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PLUCode", _PLUCode, value)
        End Set
    End Property
    '_______________________________________
    Dim _Empties As Products
    ''' <summary>
    ''' Empties refers to another Products record, so a product can point to another product, or to
    ''' itself.
    ''' </summary>
    Public Property Empties() As Products
        Get
            Return _Empties
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Empties", _Empties, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF01 As Double
    ''' <summary>
    ''' The ten gross price columns are plain stored values; this class computes none of them from
    ''' the list prices or from VAT.
    ''' </summary>
    Public Property PriceColumnBruttoHUF01() As Double
        Get
            Return _PriceColumnBruttoHUF01
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF01", _PriceColumnBruttoHUF01, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF02 As Double
    Public Property PriceColumnBruttoHUF02() As Double
        Get
            Return _PriceColumnBruttoHUF02
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF02", _PriceColumnBruttoHUF02, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF03 As Double
    Public Property PriceColumnBruttoHUF03() As Double
        Get
            Return _PriceColumnBruttoHUF03
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF03", _PriceColumnBruttoHUF03, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF04 As Double
    Public Property PriceColumnBruttoHUF04() As Double
        Get
            Return _PriceColumnBruttoHUF04
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF04", _PriceColumnBruttoHUF04, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF05 As Double
    Public Property PriceColumnBruttoHUF05() As Double
        Get
            Return _PriceColumnBruttoHUF05
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF05", _PriceColumnBruttoHUF05, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF06 As Double
    Public Property PriceColumnBruttoHUF06() As Double
        Get
            Return _PriceColumnBruttoHUF06
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF06", _PriceColumnBruttoHUF06, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF07 As Double
    Public Property PriceColumnBruttoHUF07() As Double
        Get
            Return _PriceColumnBruttoHUF07
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF07", _PriceColumnBruttoHUF07, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF08 As Double
    Public Property PriceColumnBruttoHUF08() As Double
        Get
            Return _PriceColumnBruttoHUF08
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF08", _PriceColumnBruttoHUF08, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF09 As Double
    Public Property PriceColumnBruttoHUF09() As Double
        Get
            Return _PriceColumnBruttoHUF09
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF09", _PriceColumnBruttoHUF09, value)
        End Set
    End Property
    '_______________________________________
    Dim _PriceColumnBruttoHUF10 As Double
    Public Property PriceColumnBruttoHUF10() As Double
        Get
            Return _PriceColumnBruttoHUF10
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PriceColumnBruttoHUF10", _PriceColumnBruttoHUF10, value)
        End Set
    End Property
    '_______________________________________
    Dim _CustomersOrder01 As CustomersOrder
    ''' <summary>
    ''' Hidden in the detail view because OnSaving fills it from CustomersOrderPriority when it is
    ''' empty.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property CustomersOrder01() As CustomersOrder
        Get
            Return _CustomersOrder01
        End Get
        Set(ByVal value As CustomersOrder)
            ' A value assigned here before saving is kept, because OnSaving fills only an empty
            ' slot.
            SetPropertyValue("CustomersOrder01", _CustomersOrder01, value)
        End Set
    End Property
    '_______________________________________
    Dim _CustomersOrder02 As CustomersOrder
    ''' <summary>
    ''' Filled by OnSaving from the second priority row, only when at least two rows exist.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property CustomersOrder02() As CustomersOrder
        Get
            Return _CustomersOrder02
        End Get
        Set(ByVal value As CustomersOrder)
            SetPropertyValue("CustomersOrder02", _CustomersOrder02, value)
        End Set
    End Property
    '_______________________________________
    <VisibleInListView(False)>
    <Association("Products-CustomersOrderPriority", GetType(CustomersOrderPriority))>
    Public ReadOnly Property CustomersOrderPriority() As XPCollection(Of CustomersOrderPriority)
        Get
            ' OnSaving adds a RowIndex sort to this collection, so code that reads it after a save
            ' sees it in that order.
            Return GetCollection(Of CustomersOrderPriority)("CustomersOrderPriority")
        End Get
    End Property
    '_______________________________________
    <VisibleInListView(False)>
    <Aggregated()>
    <Association("Products-ProductsDocumentations", GetType(ProductsDocumentations))>
    Public ReadOnly Property ProductsDocumentations() As XPCollection(Of ProductsDocumentations)
        Get
            ' Aggregated makes the documentation rows part of this product, so XPO deletes them
            ' with it and XAF edits them inside the product's view. The association name must
            ' match the one declared on the ProductsDocumentations side.
            Return GetCollection(Of ProductsDocumentations)("ProductsDocumentations")
        End Get
    End Property
    '_______________________________________
    Public ReadOnly Property Products_BusinessDirectory() As XPCollection(Of BusinessDirectory)
        Get
            ' Computed on every read and never persisted. The criteria "1=2" matches no rows, so
            ' the collection starts empty and holds only the directories added below.
            Dim _XPCollection As New XPCollection(Of BusinessDirectory)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("1=2"))

            ' The product's own directory and its subtree come first, followed by the product
            ' group's directory and its subtree. When neither is set, the result is empty.
            If Not MasterBusinessDirectory Is Nothing Then
                ' The master directory is added in both branches; the Children count decides only
                ' whether its nested directories are walked.
                If MasterBusinessDirectory.Children.Count > 0 Then
                    ' Adding the master before the recursive call places it ahead of its whole
                    ' subtree in the result.
                    _XPCollection.Add(MasterBusinessDirectory)
                    ' The walk starts from the master's NestedBusinessDirectory collection rather
                    ' than from the master itself, which is why the master is added separately
                    ' first.
                    RecursiveBusinessDirectory(_XPCollection, MasterBusinessDirectory.NestedBusinessDirectory)
                Else
                    ' A master with no Children is added alone, and its NestedBusinessDirectory is
                    ' never read.
                    _XPCollection.Add(MasterBusinessDirectory)
                End If
            End If

            ' Both the group and its master directory may be Nothing; each level is checked before
            ' it is used.
            If Not ProductGroups Is Nothing Then
                If Not ProductGroups.MasterBusinessDirectory Is Nothing Then
                    If ProductGroups.MasterBusinessDirectory.Children.Count > 0 Then
                        ' The group's directory comes after the product's own entries. For a
                        ' product with directory P and group directory G, the result reads P, P's
                        ' subtree, G, G's subtree.
                        _XPCollection.Add(ProductGroups.MasterBusinessDirectory)
                        RecursiveBusinessDirectory(_XPCollection, ProductGroups.MasterBusinessDirectory.NestedBusinessDirectory)
                    Else
                        ' A group directory without Children contributes only itself, the same as
                        ' in the product branch above.
                        _XPCollection.Add(ProductGroups.MasterBusinessDirectory)
                    End If
                End If
            End If

            ' Each read returns a new collection, so adding to or removing from it changes neither
            ' the directories nor this product.
            Return _XPCollection
        End Get
    End Property
    ''' <summary>
    ''' Depth-first walk that appends each directory before its nested ones. For example, nested A
    ''' and D, where A contains B, are added as A, B, D. Descent happens only when Children.Count is
    ''' above zero, and even then it follows NestedBusinessDirectory.
    ''' </summary>
    Private Sub RecursiveBusinessDirectory(ByVal _BusinessDirectoryList As XPCollection(Of BusinessDirectory), ByVal _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
        ' Recursion depth equals how deeply the directories are nested below the starting one;
        ' each level walks its own NestedBusinessDirectory collection in the order that collection
        ' returns.
        For Each Item In _NestedBusinessDirectory
            If Item.Children.Count > 0 Then
                ' Appending the parent before recursing gives pre-order, so a directory always
                ' comes before everything found beneath it.
                _BusinessDirectoryList.Add(Item)
                Call RecursiveBusinessDirectory(_BusinessDirectoryList, Item.NestedBusinessDirectory)
            Else
                ' A directory whose Children count is zero is appended without reading its
                ' NestedBusinessDirectory.
                _BusinessDirectoryList.Add(Item)
            End If
        Next
    End Sub

End Class
