' Builds a final invoice from a selected incoming order when the user confirms a popup, whose
' ORI_Invoice_Popup object supplies dates, currency, rate, payment option, bank and descriptions.
' The handler runs its checks first: payment approval, that some row still has a quantity to
' invoice, and that no unnumbered proforma invoice is already linked to the order. Only after
' those checks does it create the header. It then adds invoice rows in a fixed order: product rows
' taken either from delivery note rows or from order rows, then the order's other rows, then
' offsets for the advance invoices picked in the popup. Everything stays pending in the view's
' object space until the commits at the end, so an early exit or a rollback leaves the database
' untouched. One method-wide error handler decides which runtime errors are skipped and which
' abort the whole run.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.Xpo
Imports DevExpress.Utils

Partial Class OrderInVC
    Inherits ViewController

    ''' <summary>
    ''' Chooses where product invoice rows come from: eDeliveryNoteOutRows when the order has at
    ''' least one delivery note row, otherwise eOrderInRows. The same value drives both the
    ''' pre-check loop and the row-building loop, so the two always look at the same source.
    ''' </summary>
    Enum eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows
        eOrderInRows = 0
        eDeliveryNoteOutRows = 1
    End Enum

    ''' <summary>
    ''' Runs when the popup is confirmed. Every popup value is read from the first selected object
    ''' of the popup view, cast to ORI_Invoice_Popup. The order is the first selected object of the
    ''' current view, so only one order is invoiced per run.
    ''' </summary>
    Private Sub aGenerateInvoiceFromOrderInFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateInvoiceFromOrderInFinal.Execute
        Dim o_XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objInvoice As InvoiceHeader = Nothing
        Dim objOrderIn As OrderInHeader = Nothing
        Dim objCurrencyRate As Double
        Dim numbergenerator As NumberGenerator
        Dim objInvoiceRow As InvoiceRows

        Dim eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eOrderInRows
        Dim objOrderInRows As OrderInRows
        Dim objOrderInRowsOther As OrderInRowsOther
        Dim objDeliveryNoteOutRows As DeliveryNoteOutRows


        ' This handler stays active for the whole method, including the checks, row building,
        ' commits and refresh. Any runtime error therefore goes through the label at the end,
        ' which either resumes at the next statement or aborts.
        On Error GoTo err_aGenerateInvoiceFromOrderInFinal
        ' The invoice is created only after all the checks below have passed.
        objOrderIn = o_XPObjectSpace.GetObject(Of OrderInHeader)(View.SelectedObjects(0))

        objCurrencyRate = o_XPObjectSpace.GetObject(Of Double)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyRate)

        ' Approval applies only when the chosen payment option has PayMode set. The order then has
        ' to need approval and also lack permission before creation is refused. PayMode off, or an
        ' order that needs no approval, goes straight on.
        If o_XPObjectSpace.GetObject(Of PaymentOption)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption).PayMode Then
            If objOrderIn.SubjectToApproval(objOrderIn, o_XPObjectSpace) Then
                If Not objOrderIn.PermissionAllowed Then
                    MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "PermissionNotAllowedToCreateInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

                    Exit Sub

                End If

            End If


        End If

        Dim blnNeedFinalInvoice As Boolean = False

        ' Example: an order with three delivery note rows uses eDeliveryNoteOutRows. An order
        ' whose delivery note collection is empty or Nothing falls back to eOrderInRows.
        If Not objOrderIn.DeliveryNoteOutRows Is Nothing Then

            If objOrderIn.DeliveryNoteOutRows.Count > 0 Then

                eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eDeliveryNoteOutRows

            Else

                eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eOrderInRows

            End If

        Else

            eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eOrderInRows

        End If


        If eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eDeliveryNoteOutRows Then

            For Each objDeliveryNoteOutRows In objOrderIn.DeliveryNoteOutRows


                ' Quantities are rounded to four decimals before the test, so a leftover such as
                ' 0.00004 counts as zero and does not by itself justify an invoice. The loop stops
                ' at the first row that qualifies.
                If Math.Round(objDeliveryNoteOutRows.QTT_Will, 4, MidpointRounding.AwayFromZero) > 0 Then

                    blnNeedFinalInvoice = True

                    Exit For

                End If

            Next

        Else

            For Each objOrderInRows In objOrderIn.OrderInRows


                If Math.Round(objOrderInRows.QTT_Process, 4, MidpointRounding.AwayFromZero) > 0 Then

                    blnNeedFinalInvoice = True

                    Exit For

                End If

            Next

        End If

        ' Other rows are checked in both modes. A single pending other row is enough to make an
        ' invoice worth creating even when no product row qualifies.
        For Each objOrderInRowsOther In objOrderIn.OrderInRowsOther


            If Math.Round(objOrderInRowsOther.QTT_Process, 4, MidpointRounding.AwayFromZero) > 0 Then

                blnNeedFinalInvoice = True

                Exit For

            End If

        Next

        If Not blnNeedFinalInvoice Then

            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "NoSelectionforFinalInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

            Exit Sub

        End If

        ' First check all invoices
        blnNeedFinalInvoice = True

        For Each objInvoiceRow In objOrderIn.InvoiceRows


            ' A single linked invoice row whose header is proforma and still has no DocumentNumber
            ' blocks the run. That stops a second proforma being created beside one that has not
            ' yet been numbered.
            If objInvoiceRow.InvoiceHeader.IsProforma And String.IsNullOrEmpty(objInvoiceRow.InvoiceHeader.DocumentNumber) Then

                blnNeedFinalInvoice = False

                Exit For

            End If


        Next

        If Not blnNeedFinalInvoice Then


            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "YesProformaInOrderInHeader")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

            Exit Sub

        End If


        ' proceed further

        objInvoice = o_XPObjectSpace.CreateObject(Of InvoiceHeader)()
        ' The new invoice starts as a proforma that is not editable. Only the proforma number is
        ' assigned here, and DocumentNumber is left empty.
        objInvoice.IsProforma = True
        objInvoice.IsEditable = False
        objInvoice.CustomersFrom = objOrderIn.CustomersFrom
        objInvoice.Customers = objOrderIn.Customers
        objInvoice.InvoiceType = objOrderIn.OrderInParameters.InvoiceType

        ' The proforma number is drawn only when the invoice type has a generator. Without one,
        ' DocumentNumberProforma stays unset.
        If Not objInvoice.InvoiceType.NumberGeneratorProforma Is Nothing Then

            numbergenerator = objInvoice.InvoiceType.NumberGeneratorProforma

            objInvoice.DocumentNumberProforma = numbergenerator.GetNewNumber(numbergenerator, "", "")

        End If

        ' These values come from the popup, so the dates, texts, bank, currency and payment option
        ' on the invoice are whatever the user entered there, not copies from the order.
        objInvoice.DateCreated = o_XPObjectSpace.GetObject(Of Date)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateCreated)
        objInvoice.DateExecution = o_XPObjectSpace.GetObject(Of Date)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateExecution)
        objInvoice.Description = o_XPObjectSpace.GetObject(Of String)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).Description)
        objInvoice.DescriptionHeader = o_XPObjectSpace.GetObject(Of String)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).Description_Header)
        objInvoice.BankInformation = o_XPObjectSpace.GetObject(Of BankInformation)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).BankInformation)
        objInvoice.CurrencyName = o_XPObjectSpace.GetObject(Of CurrencyName)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyName)
        objInvoice.CurrencyRate = o_XPObjectSpace.GetObject(Of Double)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyRate)
        objInvoice.PaymentOption = o_XPObjectSpace.GetObject(Of PaymentOption)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption)
        objInvoice.DatePayment = o_XPObjectSpace.GetObject(Of Date)(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DatePayment)

        ' These assignments copy plain strings from the customer and supplier, so the invoice
        ' keeps the names, addresses and VAT numbers as they are now even if the partner records
        ' change later.
        objInvoice.Saved_Customers_Name = objOrderIn.Customers.Name.ToString
        objInvoice.Saved_Customers_Address_Country = objOrderIn.Customers.Address1.Country.ToString
        objInvoice.Saved_Customers_Address_ZipPostal = objOrderIn.Customers.Address1.ZipPostal.ToString
        objInvoice.Saved_Customers_Address_Street = objOrderIn.Customers.Address1.Street.ToString
        objInvoice.Saved_Customers_Address_City = objOrderIn.Customers.Address1.City.ToString
        objInvoice.Saved_Customers_Address_StateProvince = objOrderIn.Customers.Address1.StateProvince.ToString
        objInvoice.Saved_Customers_VATNumber = objOrderIn.Customers.VATNumber.ToString
        objInvoice.Saved_Customers_VATNumberEU = objOrderIn.Customers.VATNumberEU.ToString

        objInvoice.Saved_CustomersFrom_Name = objOrderIn.CustomersFrom.Name.ToString
        objInvoice.Saved_CustomersFrom_Address_ZipPostal = objOrderIn.CustomersFrom.Address1.ZipPostal.ToString
        objInvoice.Saved_CustomersFrom_Address_Street = objOrderIn.CustomersFrom.Address1.Street.ToString
        objInvoice.Saved_CustomersFrom_Address_City = objOrderIn.CustomersFrom.Address1.City.ToString
        objInvoice.Saved_CustomersFrom_Address_StateProvince = objOrderIn.CustomersFrom.Address1.StateProvince.ToString
        objInvoice.Saved_CustomersFrom_VATNumber = objOrderIn.CustomersFrom.VATNumber.ToString
        objInvoice.Saved_CustomersFrom_VATNumberEU = objOrderIn.CustomersFrom.VATNumberEU.ToString
        ' The supplier's bank snapshot comes from the BankInformation picked in the popup, not
        ' from the supplier record itself.
        objInvoice.Saved_CustomersFrom_Bank_ShortName = objInvoice.BankInformation.FullBankAccount.ToString
        objInvoice.Saved_CustomersFrom_Bank_IBAN = objInvoice.BankInformation.IBAN.ToString
        objInvoice.Saved_CustomersFrom_Bank_SWIFT = objInvoice.BankInformation.SWIFT.ToString
        objInvoice.Saved_CustomersFrom_Bank_AccountNumber = objInvoice.BankInformation.AccountNumber.ToString

        ' Save only registers the header in the object space. Nothing reaches the database until
        ' CommitChanges, which is why the later Rollback can still discard it.
        objInvoice.Save()

        ' Sorting all three source collections by RowIndex makes the loops below visit rows in
        ' their on-screen order. The new invoice rows are then numbered in that same order.
        objOrderIn.OrderInRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        objOrderIn.OrderInRowsOther.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        objOrderIn.DeliveryNoteOutRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))

        ' A single counter numbers every new row across product rows, other rows and advance rows,
        ' starting at 0. Because it is a Short, more than 32767 rows would overflow into the
        ' handler's rollback branch.
        Dim intRowIndex As Short = 0

        If eInvoiceRows_Mode = eInvoiceRows_Mode_DeliveryNoteOutRows_Or_OrderInRows.eOrderInRows Then


            For Each objOrderInRows In objOrderIn.OrderInRows


                ' Unlike the pre-check above, this compares the raw quantity, so any positive
                ' QTT_Process, however small, qualifies here.
                If objOrderInRows.QTT_Process > 0 Then


                    ' A row is invoiced only if the processed amount still fits within the ordered
                    ' quantity. Example: QTT 10, QTT_Invoiced 6 and QTT_Process 3 give 10 - 9 = 1,
                    ' so the row is added and QTT_Invoiced becomes 9. With QTT_Process 5 the
                    ' result is -1 and the row is skipped.
                    If objOrderInRows.QTT - (objOrderInRows.QTT_Process + objOrderInRows.QTT_Invoiced) >= 0 Then


                        ' new line
                        objInvoiceRow = o_XPObjectSpace.CreateObject(Of InvoiceRows)()

                        objInvoiceRow.InvoiceHeader = objInvoice
                        objInvoiceRow.OrderInRows = objOrderInRows

                        objInvoiceRow.QTT = objOrderInRows.QTT_Process
                        ' QTT_Invoiced is increased only after the fit test has passed. A skipped
                        ' row keeps its invoiced amount unchanged.
                        objOrderInRows.QTT_Invoiced = objOrderInRows.QTT_Invoiced + objOrderInRows.QTT_Process

                        ' For a forint invoice, only the HUF prices are copied and the DEV fields
                        ' stay at their defaults. For any other currency, the DEV prices are
                        ' copied and the HUF prices are worked out with the popup rate. Example:
                        ' DiscountPriceDEV 12.5 at rate 400 gives DiscountPriceHUF 5000.
                        If objInvoice.CurrencyName.ShortName = "HUF" Then


                            objInvoiceRow.DiscountPriceHUF = objOrderInRows.DiscountPriceHUF
                            objInvoiceRow.ListPriceHUF = objOrderInRows.ListPriceHUF

                        Else

                            objInvoiceRow.DiscountPriceDEV = objOrderInRows.DiscountPriceDEV
                            objInvoiceRow.DiscountPriceHUF = objOrderInRows.DiscountPriceDEV * objCurrencyRate
                            objInvoiceRow.ListPriceDEV = objOrderInRows.ListPriceDEV
                            objInvoiceRow.ListPriceHUF = objOrderInRows.ListPriceDEV * objCurrencyRate

                        End If

                        objInvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                        objInvoiceRow.VAT = objOrderInRows.VAT
                        ' Units, name, description and customs tariff come from the ordered
                        ' product, not from the order row.
                        objInvoiceRow.Units = objOrderInRows.Products.Units
                        objInvoiceRow.ShortName = objOrderInRows.Products.ShortName
                        objInvoiceRow.Description = objOrderInRows.Products.Description
                        objInvoiceRow.CustomsTariffs = objOrderInRows.Products.CustomsTariff
                        ' The controlling default for product rows is applied only when the order
                        ' has parameters and a default is set. Otherwise Controlling is left
                        ' empty.
                        If Not objOrderIn.OrderInParameters Is Nothing Then


                            If Not objOrderIn.OrderInParameters.Controlling_Rows_Default Is Nothing Then

                                objInvoiceRow.Controlling = objOrderIn.OrderInParameters.Controlling_Rows_Default

                            End If

                        End If

                        ' The row takes the current counter value and the counter then moves on,
                        ' so numbering has no gaps across all row kinds.
                        objInvoiceRow.RowIndex = intRowIndex

                        intRowIndex += 1


                    End If


                End If

            Next

        Else


            For Each objDeliveryNoteOutRows In objOrderIn.DeliveryNoteOutRows

                ' Delivery note rows use QTT_Will as the amount to invoice. That amount is rounded
                ' to four decimals here, just as in the pre-check.
                If Math.Round(objDeliveryNoteOutRows.QTT_Will, 4, MidpointRounding.AwayFromZero) > 0 Then

                    ' Both sides are rounded to four decimals before comparing, so tiny
                    ' floating-point leftovers do not push a row over its limit. Example: QTT 5
                    ' with QTT_Will 2 and QTT_Invoiced 3 gives 5 - 5 = 0, which still passes.
                    If Math.Round(objDeliveryNoteOutRows.QTT, 4, MidpointRounding.AwayFromZero) - Math.Round(objDeliveryNoteOutRows.QTT_Will + objDeliveryNoteOutRows.QTT_Invoiced, 4, MidpointRounding.AwayFromZero) >= 0 Then

                        objInvoiceRow = o_XPObjectSpace.CreateObject(Of InvoiceRows)()

                        objInvoiceRow.InvoiceHeader = objInvoice
                        ' The order row is reached through the storage-out chain of the delivery
                        ' note row. Prices, VAT and product data all come from that order row.
                        objInvoiceRow.OrderInRows = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows
                        objInvoiceRow.QTT = objDeliveryNoteOutRows.QTT_Will
                        ' The invoiced amount is added twice: once on the order row behind the
                        ' delivery note and once on the delivery note row itself. This keeps both
                        ' counters in step for later runs.
                        objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Invoiced = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Invoiced + objDeliveryNoteOutRows.QTT_Will

                        objDeliveryNoteOutRows.QTT_Invoiced = objDeliveryNoteOutRows.QTT_Invoiced + objDeliveryNoteOutRows.QTT_Will

                        If objInvoice.CurrencyName.ShortName = "HUF" Then


                            objInvoiceRow.DiscountPriceHUF = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceHUF
                            objInvoiceRow.ListPriceHUF = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceHUF

                        Else

                            objInvoiceRow.DiscountPriceDEV = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV
                            objInvoiceRow.DiscountPriceHUF = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV * objCurrencyRate
                            objInvoiceRow.ListPriceDEV = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV
                            objInvoiceRow.ListPriceHUF = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV * objCurrencyRate

                        End If

                        objInvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                        objInvoiceRow.VAT = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.VAT
                        objInvoiceRow.Units = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Units
                        objInvoiceRow.ShortName = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ShortName
                        objInvoiceRow.Description = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Description
                        objInvoiceRow.CustomsTariffs = objDeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.CustomsTariff
                        ' Linking the delivery note row lets its invoiced amount be traced back to
                        ' this invoice row. Rows built in eOrderInRows mode have no such link.
                        objInvoiceRow.DeliveryNoteOutRows = objDeliveryNoteOutRows
                        If Not objOrderIn.OrderInParameters Is Nothing Then


                            If Not objOrderIn.OrderInParameters.Controlling_Rows_Default Is Nothing Then

                                objInvoiceRow.Controlling = objOrderIn.OrderInParameters.Controlling_Rows_Default

                            End If

                        End If
                        objInvoiceRow.RowIndex = intRowIndex

                        intRowIndex += 1


                    End If

                End If

            Next

        End If


        ' Other rows are added in both modes, after the product rows, so their RowIndex values
        ' follow on from the last product row.
        For Each objOrderInRowsOther In objOrderIn.OrderInRowsOther


            If objOrderInRowsOther.QTT_Process > 0 Then

                ' The same fit rule as for order rows applies: QTT minus the sum of QTT_Process
                ' and QTT_Invoiced must not be negative.
                If objOrderInRowsOther.QTT - (objOrderInRowsOther.QTT_Process + objOrderInRowsOther.QTT_Invoiced) >= 0 Then

                    ' new line
                    objInvoiceRow = o_XPObjectSpace.CreateObject(Of InvoiceRows)()
                    objInvoiceRow.InvoiceHeader = objInvoice
                    objInvoiceRow.OrderInRowsOther = objOrderInRowsOther
                    objInvoiceRow.QTT = objOrderInRowsOther.QTT_Process
                    objOrderInRowsOther.QTT_Invoiced = objOrderInRowsOther.QTT_Invoiced + objOrderInRowsOther.QTT_Process
                    If objInvoice.CurrencyName.ShortName = "HUF" Then


                        objInvoiceRow.DiscountPriceHUF = objOrderInRowsOther.DiscountPriceHUF
                        objInvoiceRow.ListPriceHUF = objOrderInRowsOther.ListPriceHUF

                    Else

                        objInvoiceRow.DiscountPriceDEV = objOrderInRowsOther.DiscountPriceDEV
                        objInvoiceRow.DiscountPriceHUF = objOrderInRowsOther.DiscountPriceDEV * objCurrencyRate
                        objInvoiceRow.ListPriceDEV = objOrderInRowsOther.ListPriceDEV
                        objInvoiceRow.ListPriceHUF = objOrderInRowsOther.ListPriceDEV * objCurrencyRate

                    End If

                    objInvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                    objInvoiceRow.VAT = objOrderInRowsOther.VAT
                    ' Other rows carry their own units, name, description, tariff and cost
                    ' assignments, because they have no product to copy these from.
                    objInvoiceRow.Units = objOrderInRowsOther.Units
                    objInvoiceRow.UniqueObjects = objOrderInRowsOther.UniqueObjects
                    objInvoiceRow.CostHolder = objOrderInRowsOther.CostHolder
                    objInvoiceRow.CostPlace = objOrderInRowsOther.CostPlace
                    objInvoiceRow.QualityOption = objOrderInRowsOther.QualityOption
                    objInvoiceRow.Description = objOrderInRowsOther.Description
                    objInvoiceRow.ShortName = objOrderInRowsOther.ShortName
                    objInvoiceRow.CustomsTariffs = objOrderInRowsOther.CustomsTariffs
                    If Not objOrderIn.OrderInParameters Is Nothing Then


                        ' Other rows use their own controlling default, separate from the one
                        ' applied to product rows.
                        If Not objOrderIn.OrderInParameters.Controlling_OtherRows_Default Is Nothing Then

                            objInvoiceRow.Controlling = objOrderIn.OrderInParameters.Controlling_OtherRows_Default

                        End If

                    End If

                    objInvoiceRow.RowIndex = intRowIndex

                    intRowIndex += 1


                End If


            End If

        Next


        ' A zero counter means no row passed its fit test, even though the pre-check found pending
        ' quantities. Rollback drops the pending header together with any invoiced-quantity
        ' changes before the message is shown.
        If intRowIndex = 0 Then

            o_XPObjectSpace.Rollback()
            MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "NoSelectionforFinalInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))

            Exit Sub

        End If

        ' előleg számla kezelése
        ' Figyelem, az előleg sorokat nem lehet akárhogy kezelni
        ' Karbantartásnál csak az előleg összegét lehet módosítani - a számlafej módosításával
        ' az efölötti kezelés igencsak okosat igényel

        Dim objInvHead As InvoiceHeader
        Dim objInvRow As InvoiceRows

        ' If the popup view is not a DetailView, the FindItem call raises error 91. The handler
        ' resumes past it, the editor stays Nothing, and no advances are applied.
        Dim objListPropertyEditor As ListPropertyEditor = TryCast(TryCast(e.PopupWindow.View, DetailView).FindItem("InvoiceAdvance"), ListPropertyEditor)
        If Not objListPropertyEditor Is Nothing Then

            ' Every row of every advance invoice the user selected in the InvoiceAdvance list
            ' becomes one row on the new invoice.
            For Each objInvHead In objListPropertyEditor.ListView.SelectedObjects

                For Each objInvRow In objInvHead.InvoiceRows

                    objInvoiceRow = o_XPObjectSpace.CreateObject(Of InvoiceRows)()
                    objInvoiceRow.InvoiceHeader = objInvoice
                    ' GetObject brings the advance row and its references into this object space,
                    ' so the new row can point at them and be committed together with the rest.
                    objInvoiceRow.InvoiceRowsAdvance = o_XPObjectSpace.GetObject(Of InvoiceRows)(objInvRow)
                    objInvoiceRow.QTT = -1 ' mivel az összeset beszámítju!
                    ' Discount prices are zeroed and the advance row's list prices are copied.
                    ' Paired with a quantity of -1, the new row carries the negated list price of
                    ' the advance.
                    objInvoiceRow.DiscountPriceDEV = 0
                    objInvoiceRow.DiscountPriceHUF = 0
                    objInvoiceRow.ListPriceDEV = o_XPObjectSpace.GetObject(Of Double)(objInvRow.ListPriceDEV)
                    objInvoiceRow.ListPriceHUF = o_XPObjectSpace.GetObject(Of Double)(objInvRow.ListPriceHUF)
                    objInvoiceRow.InvoiceRowtype = eInvoiceRowType.FromOrder
                    objInvoiceRow.VAT = o_XPObjectSpace.GetObject(Of VAT)(objInvRow.VAT)
                    objInvoiceRow.Units = o_XPObjectSpace.GetObject(Of Units)(objInvRow.Units)
                    objInvoiceRow.UniqueObjects = o_XPObjectSpace.GetObject(Of UniqueObjects)(objInvRow.UniqueObjects)
                    objInvoiceRow.CostHolder = o_XPObjectSpace.GetObject(Of CostHolder)(objInvRow.CostHolder)
                    objInvoiceRow.CostPlace = o_XPObjectSpace.GetObject(Of CostPlace)(objInvRow.CostPlace)
                    objInvoiceRow.QualityOption = o_XPObjectSpace.GetObject(Of QualityOption)(objInvRow.QualityOption)
                    ' The description embeds the advance invoice's DocumentNumber, so each offset
                    ' row names the invoice it comes from.
                    objInvoiceRow.Description = "ELŐLEG BESZÁMÍTÁSA A " & objInvRow.InvoiceHeader.DocumentNumber & " SZÁMLA ALAPJÁN"
                    objInvoiceRow.ShortName = "ELŐLEG BESZÁMÍTÁSA"
                    objInvoiceRow.CustomsTariffs = o_XPObjectSpace.GetObject(Of CustomsTariffs)((objInvRow.CustomsTariffs))
                    If Not objOrderIn.OrderInParameters Is Nothing Then


                        ' Advance offset rows use their own controlling default, separate from
                        ' product and other rows.
                        If Not objOrderIn.OrderInParameters.Controlling_InvoiceAdvance_Default Is Nothing Then

                            objInvoiceRow.Controlling = objOrderIn.OrderInParameters.Controlling_InvoiceAdvance_Default

                        End If

                    End If

                    objInvoiceRow.RowIndex = intRowIndex

                    intRowIndex += 1


                Next

            Next

        End If
        ' előleg számla kezelés vége


        '  új logika:

        ' Commit changes without invoice total recalculation - it is not necessary, but very time consuming
        ' so the invoicing is being faster
        o_XPObjectSpace.CommitChanges()
        ' Then, recalculate invoice totals
        objInvoice.RecalculateInvoice(objInvoice, o_XPObjectSpace)
        ' Finally, commit changes
        o_XPObjectSpace.CommitChanges()

        ' UI refresh - teljes nézeten

        Dim objRefreshViewController As RefreshController
        ' Triggering the frame's refresh action reloads the view, so the new invoice and the
        ' updated invoiced quantities become visible.
        objRefreshViewController = Frame.GetController(Of RefreshController)()
        objRefreshViewController.RefreshAction.DoExecute()

        ' Exit Sub is needed here; without it, a normal run would fall through into the error
        ' handler.
        Exit Sub
err_aGenerateInvoiceFromOrderInFinal:

        ' Error 91 and error 13 resume at the next statement, so a missing reference or a type
        ' mismatch only skips that one assignment. A customer without Address1, for example, still
        ' gets an invoice with those Saved_ fields left unset. Error 5 becomes a
        ' UserFriendlyException. Any other error number rolls back the pending changes and becomes
        ' a UserFriendlyException.
        If Err.Number = 91 Then

            '0 bejegyzés
            Resume Next

        ElseIf Err.Number = 13 Then

            'típus eltérés
            Resume Next

        ElseIf Err.Number = 5 Then

            ' Error 5 is raised without a rollback, so objects already created in this run stay
            ' pending in the object space.
            Throw New UserFriendlyException(Err.Description)

        Else

            ' Rollback discards the invoice header, the rows and the invoiced-quantity changes
            ' still pending, and the error is then shown to the user as a UserFriendlyException.
            o_XPObjectSpace.Rollback()
            Throw New UserFriendlyException(Err.Description)

        End If

    End Sub

End Class
