' Builds read-only aggregate views of contract product rows for display. Each shared function runs
' an XPQuery on the given session and keeps only rows whose header's contract template has
' PartnerType 1. It groups those rows and projects anonymous objects whose QTT_Free is the summed
' QTT minus the summed QTT_Out. CustomQueryProperties names the projected members, so the lists
' must match the anonymous type's member names.
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports AlroNix.DataObjects
Imports DevExpress.Xpo.Metadata

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ContractProductLINQ
	Inherits BaseObject

	Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
		' Place your initialization code here.
	End Sub


	<CustomQueryProperties("DisplayableProperties", "ProductNumber;ShortName;Unit;QTT_Free")>
	Public Shared Function ContractProductsRowsGroup(ByVal s As Session) As IQueryable

		Dim xpq As New XPQuery(Of ContractProductRows)(s)


		' The product Oid is part of the grouping key, so products that share a number, name and
		' unit stay in separate rows. Example: rows with QTT 10 and 5 and QTT_Out 3 and 0 give a
		' QTT_Free of 12.
		Return (From e In xpq Where e.ContractProductHeader.ContractTemplate.PartnerType = 1 Group e By e.Products.Oid, e.Products.ProductNumber, e.Products.ShortName, UnitShortName = e.Products.Units.ShortName Into gg = Group Select New With {.ProductNumber = ProductNumber,
				   .ShortName = ShortName,
				   .Unit = UnitShortName,
				   .QTT_Free = gg.Sum(Function(inv) inv.QTT) - gg.Sum(Function(inv) inv.QTT_Out)})

	End Function


	<CustomQueryProperties("DisplayableProperties", "FullName;ProductNumber;ShortName;Unit;QTT_Free")>
	Public Shared Function ContractProductsRowsCustomersGroup(ByVal s As Session) As IQueryable

		Dim xpq As New XPQuery(Of ContractProductRows)(s)


		' The grouping uses the customer's FullName rather than an object key, so customers that
		' share a full name fall into one row per product.
		Return (From e In
	   xpq Where e.ContractProductHeader.ContractTemplate.PartnerType = 1 Group e By e.ContractProductHeader.Customers.FullName, e.Products.ProductNumber, e.Products.ShortName, UnitShortName = e.Products.Units.ShortName Into gg = Group Select New With {.FullName = FullName,
						.ProductNumber = ProductNumber,
						 .ShortName = ShortName,
						.Unit = UnitShortName,
						.QTT_Free = gg.Sum(Function(inv) inv.QTT) - gg.Sum(Function(inv) inv.QTT_Out)})

	End Function

End Class
