' Gathers storage information about one product in a non-persistent object. ProductFinderInfo
' builds a label and value list from the product's fields, plus any running promotion. The other
' two lists load the product's storage-out and stock-in records from the database. Products must
' be set before any of the three is read, since every list is built from it at read time.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
Public Class StorageMoveInfo  ' For storing info
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The only input of the object. Each list below is recomputed from its current value on every
    ''' read.
    ''' </summary>
    Private _Products As Products
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductFinderInfo As XPCollection(Of ProductFinderInfo)
        Get
            ' The criteria 1=2 never matches, so the collection starts empty and holds only the
            ' rows added below, in memory. Each read of the property builds a new list.
            Dim oList As XPCollection(Of ProductFinderInfo) = New XPCollection(Of ProductFinderInfo)(Session, XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "1=2"), New SortProperty() {})

            Dim oProductFinderInfo As ProductFinderInfo

            oProductFinderInfo = New ProductFinderInfo(Session)
            ' GetMemberCaption returns the caption the application model gives this Products
            ' member. The labels therefore follow the model's captions and localization rather
            ' than the property names.
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "ProductGroups")
            ' Reference fields fall back to the fixed placeholder text when they are unset. Plain
            ' string fields further down are copied as they are, empty or not.
            If Not _Products.ProductGroups Is Nothing Then
                oProductFinderInfo.InfoString = _Products.ProductGroups.ShortName
            Else
                oProductFinderInfo.InfoString = "Nincs beállítva!"
            End If
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "Description")
            oProductFinderInfo.InfoString = _Products.Description
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "ProductNumber")
            oProductFinderInfo.InfoString = _Products.ProductNumber
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "ShortName")
            oProductFinderInfo.InfoString = _Products.ShortName
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "PacketUnitIn")
            ' Numeric values are turned to text with the current culture's formatting.
            oProductFinderInfo.InfoString = _Products.PacketUnitIn.ToString
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "ProductStrategyCode")
            oProductFinderInfo.InfoString = _Products.ProductStrategyCode
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "Units")
            If Not _Products.Units Is Nothing Then
                oProductFinderInfo.InfoString = _Products.Units.ShortName
            Else
                oProductFinderInfo.InfoString = "Nincs beállítva!"
            End If
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "CustomsTariff")
            If Not _Products.CustomsTariff Is Nothing Then
                oProductFinderInfo.InfoString = _Products.CustomsTariff.CustomsTariffNumber
            Else
                oProductFinderInfo.InfoString = "Nincs beállítva!"
            End If
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "GrossWeight")
            oProductFinderInfo.InfoString = CStr(_Products.GrossWeight)
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "ListPriceOutHUF")
            oProductFinderInfo.InfoString = _Products.ListPriceOutHUF.ToString
            oList.Add(oProductFinderInfo)

            oProductFinderInfo = New ProductFinderInfo(Session)
            oProductFinderInfo.PropertyName = CaptionHelper.GetMemberCaption((GetType(Products)), "VAT")
            If Not _Products.VAT Is Nothing Then
                oProductFinderInfo.InfoString = _Products.VAT.ShortName
            Else
                oProductFinderInfo.InfoString = "Nincs beállítva!"
            End If
            oList.Add(oProductFinderInfo)

            '------------- Akció info

            Dim oPricingActionRows As PricingActionRows
            ' Looks for a promotion row of this product whose header is active and whose date
            ' range includes the current moment, with both ends inclusive. FindObject returns a
            ' single object, so if several promotions overlap, only one is shown.
            oPricingActionRows = Session.FindObject(Of PricingActionRows)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "Products=? and PricingActionHeader.IsActive=1 and PricingActionHeader.DateFrom<=Now() and PricingActionHeader.DateTo>=Now()", _Products))

            ' With no running promotion, the list ends after the VAT row; otherwise one extra row
            ' is added last.
            If Not oPricingActionRows Is Nothing Then
                oProductFinderInfo = New ProductFinderInfo(Session)
                oProductFinderInfo.PropertyName = "Akció!"

                ' The value spans three lines: the promotion price with thousands grouping and no
                ' decimals, the promotion name, then the date range. Example: a price of 12345.6
                ' formats as 12,346 under an English culture, followed by the header name and the
                ' From - To short dates.
                oProductFinderInfo.InfoString = Format(oPricingActionRows.ListPriceHUF, "#,##0") + vbNewLine + oPricingActionRows.PricingActionHeader.ShortName + vbNewLine + oPricingActionRows.PricingActionHeader.DateFrom.ToShortDateString + " - " + oPricingActionRows.PricingActionHeader.DateTo.ToShortDateString

                oList.Add(oProductFinderInfo)
            End If

            Return oList
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property StorageOutCirculation As XPCollection(Of StorageOutCirculation)
        Get
            ' Loads every StorageOutCirculation whose Products reference equals the current
            ' product; a new collection is built on each read.
            Return New XPCollection(Of StorageOutCirculation)(Session, XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "Products=?", Me.Products), New SortProperty() {})
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property StorageMoveEvents As XPCollection(Of StorageMoveEvents)
        Get
            ' Stock movements are matched through a path: the event's StorageInRows row must point
            ' at the current product.
            Return New XPCollection(Of StorageMoveEvents)(Session, XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "StorageInRows.Products=?", Me.Products), New SortProperty() {})
        End Get
    End Property

End Class
