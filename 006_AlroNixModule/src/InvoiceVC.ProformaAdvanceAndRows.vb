' Handles invoice actions: creating an advance proforma from a popup, turning a proforma back into
' an editable invoice, building a proforma that deducts chosen advance rows, moving and deleting
' invoice rows, and finalizing an advance from a prefilled popup. The two create handlers copy
' popup or source values into objects of the view's object space through GetObject, then commit,
' call RecalculateInvoice, commit again and call PrintInvoice. The move and delete handlers treat
' RowIndex as running from 0 to Count - 1 within one header. Advance rows are tied to deducting
' rows through InvoiceRowsAdvance, which the proforma popup filter checks and
' aMakeEditableProforma clears. Both create handlers skip null-reference and type-mismatch errors,
' so missing customer or bank data only leaves snapshot fields empty.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.XtraPrinting
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Validation


Partial Public Class InvoiceVC
    Inherits DevExpress.ExpressApp.ViewController


    ''' <summary>
    ''' Builds a one-row proforma advance invoice from the popup's InvoiceAdvancePopup, saves it,
    ''' recalculates it, prints it and closes the view. The popup object is read from the popup
    ''' view's selection, and every referenced object is brought into the view's object space before
    ''' it is assigned.
    ''' </summary>
    Private Sub aCreateInvoice_Advance_Proforma_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateInvoice_Advance_Proforma.Execute
        Dim myObjectSpace As XPObjectSpace = View.ObjectSpace
        Dim myPopup As InvoiceAdvancePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceAdvancePopup)
        Dim myInvoice As InvoiceHeader = myObjectSpace.CreateObject(Of InvoiceHeader)()
        Dim myInvoiceRow As InvoiceRows = myObjectSpace.CreateObject(Of InvoiceRows)()
        ' The error handler takes effect only from here on, so a failure in the four lines above
        ' reaches the caller directly and validation is never switched off.
        On Error GoTo ahiba
        ' Deactivates persistence validation under the "" key so the commits below skip it. The
        ' same key is set back to True after printing and in the error handler; if either path
        ' missed it, the controller would stay inactive for this frame.
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)


        myInvoice.IsProforma = True
        myInvoice.IsEditable = False
        myInvoice.CurrencyName = myObjectSpace.GetObject(myPopup.CurrencyName)
        myInvoice.CurrencyRate = myObjectSpace.GetObject(myPopup.CurrencyRate)
        myInvoice.Customers = myObjectSpace.GetObject(myPopup.Customers)
        myInvoice.CustomersFrom = myObjectSpace.GetObject(myPopup.CustomersFrom)
        myInvoice.DateExecution = myObjectSpace.GetObject(myPopup.DateExecution)
        myInvoice.DatePayment = myObjectSpace.GetObject(myPopup.DatePayment)
        myInvoice.PaymentOption = myObjectSpace.GetObject(myPopup.PaymentOption)
        myInvoice.Description = myPopup.Description

        ' BankInformation is filled only for transfer payments. For other pay modes it stays
        ' unset, so the bank snapshot lines below raise error 91 and resume, leaving those saved
        ' bank fields empty.
        If myInvoice.PaymentOption.PayMode = ePayMode.InTransfer Then
            myInvoice.BankInformation = myObjectSpace.GetObject(myPopup.BankInformation)
        End If

        myInvoice.InvoiceType = myObjectSpace.GetObject(myPopup.InvoiceType)

        ' The proforma document number is drawn only when the invoice type has a proforma
        ' generator; otherwise DocumentNumberProforma stays unset.
        If myInvoice.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
            With myInvoice.InvoiceType.NumberGeneratorProforma
                myInvoice.DocumentNumberProforma = .GetNewNumber(myInvoice.InvoiceType.NumberGeneratorProforma, "", "")
            End With
        End If

        ' A HUF invoice stores only the HUF gross total. Any other currency stores both the
        ' foreign-currency total and the HUF total from the popup.
        If myInvoice.CurrencyName.ShortName = "HUF" Then
            myInvoice.TotalBruttoHUF = myObjectSpace.GetObject(myPopup.AmountHUF)
        Else
            myInvoice.TotalBruttoDEV = myPopup.AmountDEV
            myInvoice.TotalBruttoHUF = myPopup.AmountHUF
        End If

        'Mentett mezők feltöltése:
        myInvoice.Saved_Customers_Name = myInvoice.Customers.Name.ToString
        ' These snapshot fields keep the customer's name, address and tax numbers on the invoice
        ' itself, so later edits to the customer record do not change them. A missing Address1 or
        ' value raises error 91, which is skipped.
        myInvoice.Saved_Customers_Address_Country = myInvoice.Customers.Address1.Country.ToString
        myInvoice.Saved_Customers_Address_ZipPostal = myInvoice.Customers.Address1.ZipPostal.ToString
        myInvoice.Saved_Customers_Address_Street = myInvoice.Customers.Address1.Street.ToString
        myInvoice.Saved_Customers_Address_City = myInvoice.Customers.Address1.City.ToString
        myInvoice.Saved_Customers_Address_StateProvince = myInvoice.Customers.Address1.StateProvince.ToString
        myInvoice.Saved_Customers_VATNumber = myInvoice.Customers.VATNumber.ToString
        myInvoice.Saved_Customers_VATNumberEU = myInvoice.Customers.VATNumberEU.ToString

        myInvoice.Saved_CustomersFrom_Name = myInvoice.CustomersFrom.Name.ToString
        myInvoice.Saved_CustomersFrom_Address_ZipPostal = myInvoice.CustomersFrom.Address1.ZipPostal.ToString
        myInvoice.Saved_CustomersFrom_Address_Street = myInvoice.CustomersFrom.Address1.Street.ToString
        myInvoice.Saved_CustomersFrom_Address_City = myInvoice.CustomersFrom.Address1.City.ToString
        myInvoice.Saved_CustomersFrom_Address_StateProvince = myInvoice.CustomersFrom.Address1.StateProvince.ToString
        myInvoice.Saved_CustomersFrom_VATNumber = myInvoice.CustomersFrom.VATNumber.ToString
        myInvoice.Saved_CustomersFrom_VATNumberEU = myInvoice.CustomersFrom.VATNumberEU.ToString

        myInvoice.Saved_CustomersFrom_Bank_ShortName = myInvoice.BankInformation.FullBankAccount.ToString
        myInvoice.Saved_CustomersFrom_Bank_IBAN = myInvoice.BankInformation.IBAN.ToString
        myInvoice.Saved_CustomersFrom_Bank_SWIFT = myInvoice.BankInformation.SWIFT.ToString
        myInvoice.Saved_CustomersFrom_Bank_AccountNumber = myInvoice.BankInformation.AccountNumber.ToString

        ' The single row is attached to the new header. It carries quantity 1, so its list price
        ' is the whole net advance.
        myInvoiceRow.InvoiceHeader = myObjectSpace.GetObject(myInvoice)
        myInvoiceRow.QTT = 1
        myInvoiceRow.VAT = myObjectSpace.GetObject(myPopup.VAT)
        myInvoiceRow.ShortName = "Előleg"


        If myInvoice.CurrencyName.ShortName = "HUF" Then
            If myInvoiceRow.VAT IsNot Nothing Then
                ' The popup amount is gross, and the net price is backed out of it and rounded to
                ' a whole unit, with halves rounded away from zero. For example, 12700 at 27%
                ' gives 12700 / 127 * 100 = 10000, and 100 at 27% gives 78.74, which becomes 79.
                myInvoiceRow.ListPriceHUF = Math.Round(myPopup.AmountHUF / (100D + myInvoiceRow.VAT.KeyValuePercent) * 100D, 0, MidpointRounding.AwayFromZero)
            Else
                myInvoiceRow.ListPriceHUF = myPopup.AmountHUF
            End If
        Else
            If myInvoiceRow.VAT IsNot Nothing Then
                myInvoiceRow.ListPriceDEV = Math.Round(myPopup.AmountDEV / (100D + myInvoiceRow.VAT.KeyValuePercent) * 100D, 0, MidpointRounding.AwayFromZero)
                ' The HUF list price comes from the rounded foreign net price times the popup
                ' rate, not from AmountHUF. For example, 127 gross at 27% gives 100 net, and at a
                ' rate of 400 that gives 40000.
                myInvoiceRow.ListPriceHUF = myInvoiceRow.ListPriceDEV * myPopup.CurrencyRate
            Else
                ' Without a VAT key the gross popup amounts are used unchanged as list prices.
                myInvoiceRow.ListPriceDEV = myPopup.AmountDEV
                myInvoiceRow.ListPriceHUF = myPopup.AmountHUF
            End If
        End If

        ' Advance rows use the 'DB' unit; if none exists, one is created in the invoice's
        ' object space.
        myInvoiceRow.Units = myObjectSpace.FindObject(Of Units)(CriteriaOperator.Parse("ShortName = 'DB'"))
        ' A newly created unit is saved by the commit below together with the invoice, so later
        ' runs find it through the lookup above.
        If myInvoiceRow.Units Is Nothing Then
            Dim currUnits As Units = myObjectSpace.CreateObject(Of Units)()
            currUnits.ShortName = "DB"
            myInvoiceRow.Units = currUnits

        End If

        ' The popup description is copied onto both the header and the row, and the row's
        ' controlling, cost and job links come straight from the popup.
        myInvoiceRow.Description = myPopup.Description
        myInvoiceRow.Controlling = myObjectSpace.GetObject(myPopup.Controlling)
        myInvoiceRow.CostHolder = myObjectSpace.GetObject(myPopup.CostHolder)
        myInvoiceRow.CostPlace = myObjectSpace.GetObject(myPopup.CostPlace)

        myInvoiceRow.UniqueObjects = myObjectSpace.GetObject(myPopup.UniqueObjects)
        myInvoiceRow.JobNumberObjects = myObjectSpace.GetObject(myPopup.JobNumberObjects)

        ' The first commit stores the header and row. RecalculateInvoice then runs on the saved
        ' objects with this object space, and the second commit stores whatever it changed.
        myObjectSpace.CommitChanges()
        myInvoice.RecalculateInvoice(myInvoice, myObjectSpace)
        myObjectSpace.CommitChanges()
        ' Printing happens before validation is switched back on; an error raised while printing
        ' goes through the handler below, which also switches it back on.
        PrintInvoice(myInvoice)

        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)

        ' The view is closed only on success. The Return keeps control from falling into the error
        ' handler label.
        View.Close()
        Return

' Error 91 is a null object reference and 13 a type mismatch; both resume at the next statement,
' so a missing customer address, bank record or payment option leaves that field unset instead of
' stopping the invoice. Any other error switches persistence validation back on and is passed on.
ahiba:      If Err.Number = 91 Then Resume Next
        If Err.Number = 13 Then ' Type mismatch.
            Resume Next
        End If
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        Throw Err.GetException()
    End Sub

    ''' <summary>
    ''' Clears the proforma and non-editable flags of the selected invoice and deletes its rows that
    ''' deduct an advance. Nothing happens at all when any row is linked to a contract row.
    ''' </summary>
    Private Sub aMakeEditableProforma_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMakeEditableProforma.Execute
        Dim myOs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myInvoice As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim irCurrenInvoiceRow As InvoiceRows
        Dim bIsctrOnCurrentInvoice As Boolean = False
        Dim alFinalInvoiceRowsToBeDeleted As ArrayList = New ArrayList

        ' A selection that is not an InvoiceHeader ends the action with no change.
        If myInvoice Is Nothing Then Return
        alFinalInvoiceRowsToBeDeleted.Clear()

        ' A single row with ContractRows set is enough to block the whole action, and no message
        ' is shown.
        For Each irCurrenInvoiceRow In myInvoice.InvoiceRows
            If irCurrenInvoiceRow.ContractRows IsNot Nothing Then
                bIsctrOnCurrentInvoice = True
            End If
        Next

        If Not bIsctrOnCurrentInvoice Then
            ' Megszüntetjük a Proforma státuszt
            ' Ha vannak előlegek, akkor az InvoiceRow.InvoiceRowsAdvance = Null legyen
            ' majd a Z lejegyzéseket torkoljuk
            myInvoice.IsEditable = True
            myInvoice.IsProforma = False

            ' Itt ellenőrizzük, hogy van-e előlegre vagy más proformára való hivatkozás?
            ' Ha van, akkor törlöd azt, minthogy a proforma nem proforma, így óhatatlanl törlendő lesz!
            For Each irCurrenInvoiceRow In myInvoice.InvoiceRows
                ' For each deducting row, the referenced advance row's own InvoiceRowsAdvance is
                ' cleared and the deducting row is queued for deletion. Deletion waits until after
                ' the loop, so the InvoiceRows collection does not change while it is being
                ' enumerated.
                If irCurrenInvoiceRow.InvoiceRowsAdvance IsNot Nothing Then
                    irCurrenInvoiceRow.InvoiceRowsAdvance.InvoiceRowsAdvance = Nothing
                    alFinalInvoiceRowsToBeDeleted.Add(irCurrenInvoiceRow)
                    irCurrenInvoiceRow.Save()
                End If
            Next
            ' The flag changes and unlinked advances are committed before the delete. If the
            ' delete or its commit then fails, the invoice is already editable and the links
            ' already cleared.
            myInvoice.Save()
            myOs.CommitChanges()

            ' The queued rows are deleted in one call and committed separately. An empty list
            ' leaves the invoice's rows as they are.
            myOs.Delete(alFinalInvoiceRowsToBeDeleted)
            myOs.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Supplies the popup list of advance rows that the selected proforma can deduct. The list runs
    ''' in a new object space, so the Execute handler must map the chosen rows back with GetObject.
    ''' </summary>
    Private Sub aCreateInvoice_Final_Proforma_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateInvoice_Final_Proforma.CustomizePopupWindowParams
        Dim myOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim myProforma As InvoiceHeader = TryCast(Me.View.SelectedObjects(0), InvoiceHeader)

        Dim csAdvance As CollectionSource
        csAdvance = New CollectionSource(myOs, GetType(InvoiceRows))

        With csAdvance
            .BeginUpdateCriteria()
            ' The three ? placeholders are filled in order by the proforma's customer, its
            ' CustomersFrom and its currency short name. Candidate rows must sit on a
            ' non-editable, non-storno, non-proforma invoice whose type base is 0 or 1, and must
            ' not reference an advance themselves.
            .Criteria.Clear()
            'Első filter: a proformahoz tartozó specifkációs adatok, egyezzen meg az lényeges adatokban ahhoz, másrészt a cél számalap MÁS státuszú legyen!
            .Criteria("First") = CriteriaOperator.Parse("InvoiceHeader.Customers=? And InvoiceHeader.CustomersFrom=? And InvoiceHeader.InvoiceType.InvoiceTypeBase in (0,1) And IsNull(InvoiceRowsAdvance)=True And InvoiceHeader.IsEditable=False And InvoiceHeader.IsStorno=False And InvoiceHeader.IsProforma=False And InvoiceHeader.CurrencyName.ShortName=?", myOs.GetObject(myProforma.Customers), myOs.GetObject(myProforma.CustomersFrom), myOs.GetObject(myProforma.CurrencyName.ShortName))
            .EndUpdateCriteria()
        End With

        Dim lvAdvance As ListView
        ' The named list view model is used with isRoot False, since the view lives inside the
        ' popup window.
        lvAdvance = Application.CreateListView("InvoiceRows_ListView_Advanced", csAdvance, False)
        e.View = lvAdvance
    End Sub

    ''' <summary>
    ''' Adds one deducting row to the selected proforma for each advance row chosen in the popup,
    ''' marks the header as proforma, fills its snapshot fields, recalculates, commits and prints.
    ''' </summary>
    Private Sub aCreateInvoice_Final_Proforma_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateInvoice_Final_Proforma.Execute
        Dim myOs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim myProformaInvoiceHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim irProforma As InvoiceRows
        Dim irAdvance As InvoiceRows

        'Nagy nyomorék okok miatt előfordult, hogy nem lett generálva az azonosító, mert elfelejtődött az előlgel generáló mező:
        If myProformaInvoiceHeader.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
            With myProformaInvoiceHeader.InvoiceType.NumberGeneratorProforma
                myProformaInvoiceHeader.DocumentNumberProforma = .GetNewNumber(myProformaInvoiceHeader.InvoiceType.NumberGeneratorProforma, "", "")
            End With
        End If
        myProformaInvoiceHeader.IsProforma = True
        myProformaInvoiceHeader.IsEditable = False

        ' Errors in the number generation and flag lines above are not covered by this handler and
        ' propagate directly.
        On Error GoTo inv_err
        'Mentett mezők feltöltése:
        myProformaInvoiceHeader.Saved_Customers_Name = myProformaInvoiceHeader.Customers.Name.ToString
        myProformaInvoiceHeader.Saved_Customers_Address_Country = myProformaInvoiceHeader.Customers.Address1.Country.ToString
        myProformaInvoiceHeader.Saved_Customers_Address_ZipPostal = myProformaInvoiceHeader.Customers.Address1.ZipPostal.ToString
        myProformaInvoiceHeader.Saved_Customers_Address_Street = myProformaInvoiceHeader.Customers.Address1.Street.ToString
        myProformaInvoiceHeader.Saved_Customers_Address_City = myProformaInvoiceHeader.Customers.Address1.City.ToString
        myProformaInvoiceHeader.Saved_Customers_Address_StateProvince = myProformaInvoiceHeader.Customers.Address1.StateProvince.ToString
        myProformaInvoiceHeader.Saved_Customers_VATNumber = myProformaInvoiceHeader.Customers.VATNumber.ToString
        myProformaInvoiceHeader.Saved_Customers_VATNumberEU = myProformaInvoiceHeader.Customers.VATNumberEU.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Name = myProformaInvoiceHeader.CustomersFrom.Name.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = myProformaInvoiceHeader.CustomersFrom.Address1.ZipPostal.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Address_Street = myProformaInvoiceHeader.CustomersFrom.Address1.Street.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Address_City = myProformaInvoiceHeader.CustomersFrom.Address1.City.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Address_StateProvince = myProformaInvoiceHeader.CustomersFrom.Address1.StateProvince.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_VATNumber = myProformaInvoiceHeader.CustomersFrom.VATNumber.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_VATNumberEU = myProformaInvoiceHeader.CustomersFrom.VATNumberEU.ToString

        myProformaInvoiceHeader.Saved_CustomersFrom_Bank_ShortName = myProformaInvoiceHeader.BankInformation.FullBankAccount.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Bank_IBAN = myProformaInvoiceHeader.BankInformation.IBAN.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = myProformaInvoiceHeader.BankInformation.SWIFT.ToString
        myProformaInvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = myProformaInvoiceHeader.BankInformation.AccountNumber.ToString

        ' The popup rows belong to the popup's own object space. Each one is passed through
        ' GetObject before it is linked, so the new rows reference instances of this object space.
        For Each irAdvance In e.PopupWindow.View.SelectedObjects
            irProforma = myOs.CreateObject(Of InvoiceRows)()
            irProforma.InvoiceHeader = myProformaInvoiceHeader
            ' The quantity is negated, so the new row repeats the advance's prices with the
            ' opposite sign. For example, an advance with QTT 1 gives a row with QTT -1.
            irProforma.QTT = irAdvance.QTT * -1
            ' This link is what aMakeEditableProforma follows when it removes deducting rows.
            irProforma.InvoiceRowsAdvance = myOs.GetObject(irAdvance)
            irProforma.ContractRows = myOs.GetObject(irAdvance.ContractRows)

            irProforma.Controlling = myOs.GetObject(irAdvance.Controlling)
            irProforma.CostHolder = myOs.GetObject(irAdvance.CostHolder)
            irProforma.CostPlace = myOs.GetObject(irAdvance.CostPlace)
            irProforma.CustomsTariffs = myOs.GetObject(irAdvance.CustomsTariffs)
            irProforma.Description = myOs.GetObject(irAdvance.Description)
            irProforma.DiscountPriceDEV = myOs.GetObject(irAdvance.DiscountPriceDEV)
            irProforma.DiscountPriceHUF = myOs.GetObject(irAdvance.DiscountPriceHUF)
            irProforma.InvoiceRowtype = myOs.GetObject(irAdvance.InvoiceRowtype)
            irProforma.JobNumberObjects = myOs.GetObject(irAdvance.JobNumberObjects)
            irProforma.ListPriceDEV = myOs.GetObject(irAdvance.ListPriceDEV)
            irProforma.ListPriceHUF = myOs.GetObject(irAdvance.ListPriceHUF)
            irProforma.QualityOption = myOs.GetObject(irAdvance.QualityOption)
            irProforma.ShortName = myOs.GetObject(irAdvance.ShortName)
            irProforma.UniqueObjects = myOs.GetObject(irAdvance.UniqueObjects)
            irProforma.Units = myOs.GetObject(irAdvance.Units)
            irProforma.VAT = myOs.GetObject(irAdvance.VAT)
        Next irAdvance


        ' Same order as the advance creation: commit, recalculate, commit again, then print.
        myOs.CommitChanges()

        myProformaInvoiceHeader.RecalculateInvoice(myProformaInvoiceHeader, myOs)
        myOs.CommitChanges()
        PrintInvoice(myProformaInvoiceHeader) 'Számla nyomtatás, függetlenül attól,h miféle biszbaszoval jött létre!
        Return

' Null-reference and type-mismatch errors resume at the next statement, as in the advance handler.
' Validation is never switched off here, so nothing needs to be switched back on before
' rethrowing.
inv_err:    If Err.Number = 91 Then Resume Next
        If Err.Number = 13 Then Resume Next
        Throw Err.GetException()
    End Sub

    ''' <summary>
    ''' Swaps the selected row of the detail view's InvoiceRows list with the row whose RowIndex is
    ''' one lower.
    ''' </summary>
    Private Sub aUp_InvoiceRow_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader = TryCast(View.CurrentObject, InvoiceHeader)
        ' The row list is read from the detail view's InvoiceRows list property editor, so the
        ' action needs a DetailView showing that property.
        Dim EditorLpe As ListPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("InvoiceRows"), ListPropertyEditor)

        Dim InvoiceRows_SelectRow As InvoiceRows
        Dim InvoiceRows_ChangeRow As InvoiceRows = Nothing

        ' Any failure while reading the first selected row, such as an empty selection, is
        ' replaced by the message exception.
        Try
            InvoiceRows_SelectRow = TryCast(EditorLpe.ListView.SelectedObjects(0), InvoiceRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' Index 0 is the top row and cannot move up. For example, selecting index 3 swaps it with
        ' the row at index 2, giving them 2 and 3.
        If InvoiceRows_SelectRow.RowIndex > 0 Then


            For Each currentRow As InvoiceRows In InvoiceHeader.InvoiceRows
                If currentRow.RowIndex = InvoiceRows_SelectRow.RowIndex - 1 Then
                    InvoiceRows_ChangeRow = currentRow
                    Exit For
                End If
            Next

            ' If no row has the index just above, as with a gap in the numbering, nothing is
            ' swapped, but the commit and refresh still run.
            If InvoiceRows_ChangeRow IsNot Nothing Then
                InvoiceRows_SelectRow.RowIndex -= 1
                InvoiceRows_ChangeRow.RowIndex += 1
                InvoiceRows_ChangeRow.Save()
                InvoiceRows_SelectRow.Save()
            End If


            os.CommitChanges()
            View.Refresh()

        End If

    End Sub


    ''' <summary>
    ''' Mirror of the move-up handler, swapping the selected row with the row whose RowIndex is one
    ''' higher.
    ''' </summary>
    Private Sub aDown_InvoiceRow_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader = TryCast(View.CurrentObject, InvoiceHeader)
        Dim EditorLpe As ListPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("InvoiceRows"), ListPropertyEditor)

        Dim InvoiceRows_SelectRow As InvoiceRows
        Dim InvoiceRows_ChangeRow As InvoiceRows = Nothing

        Try
            InvoiceRows_SelectRow = TryCast(EditorLpe.ListView.SelectedObjects(0), InvoiceRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' The bottom row is taken to be at Count - 1. With 5 rows, index 4 cannot move down, while
        ' index 3 swaps with 4.
        If InvoiceRows_SelectRow.RowIndex < InvoiceHeader.InvoiceRows.Count - 1 Then


            For Each currentRow As InvoiceRows In InvoiceHeader.InvoiceRows
                If currentRow.RowIndex = InvoiceRows_SelectRow.RowIndex + 1 Then
                    InvoiceRows_ChangeRow = currentRow
                    Exit For
                End If
            Next

            If InvoiceRows_ChangeRow IsNot Nothing Then
                InvoiceRows_SelectRow.RowIndex += 1
                InvoiceRows_ChangeRow.RowIndex -= 1
                InvoiceRows_ChangeRow.Save()
                InvoiceRows_SelectRow.Save()
            End If


            os.CommitChanges()
            View.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected rows and closes the gaps they leave in RowIndex, using the header of
    ''' the first selected row for the renumbering.
    ''' </summary>
    Private Sub aDeleteSelectedInvoiceRows_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDeleteSelectedInvoiceRows.Execute
        Dim myObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentWw As InvoiceHeader = CType(e.SelectedObjects(0).InvoiceHeader, InvoiceHeader)

        Dim alTemp As ArrayList = New ArrayList

        ' Each selected row lowers by 1 every row of the header above its current index. Since
        ' earlier passes have already shifted later selected rows, the result stays contiguous.
        ' For example, deleting 1 and 3 from 0 to 4 leaves the remaining rows at 0, 1 and 2.
        For Each ocurrentObject As Object In e.SelectedObjects
            Dim ocurrentToDeleteRow As InvoiceRows = CType(ocurrentObject, InvoiceRows)

            For Each invRows As InvoiceRows In currentWw.InvoiceRows
                If (invRows.RowIndex > ocurrentToDeleteRow.RowIndex) Then
                    invRows.RowIndex -= 1
                End If
            Next
        Next

        ' The rows are collected for deletion only after renumbering, so the renumbering loop
        ' still sees them.
        For Each ocurrentObject As Object In e.SelectedObjects
            Dim ocurrentToDeleteObject As InvoiceRows = CType(ocurrentObject, InvoiceRows)
            alTemp.Add(ocurrentToDeleteObject)
        Next

        ' The deletion and renumbering stay pending in the view's object space, since this handler
        ' makes no commit.
        myObjectSpace.Delete(alTemp)
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the prefilled InvoiceAdvancePopup for finalizing an advance invoice. The popup lives
    ''' in a new object space, so every reference is copied in through popOs.GetObject.
    ''' </summary>
    Private Sub aFinalizeInvoiceAdvance_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aFinalizeInvoiceAdvance.CustomizePopupWindowParams
        Dim myOs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim popOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim currentInvoice As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim currentAdvance As InvoiceRows
        Dim popup As InvoiceAdvancePopup = popOs.CreateObject(Of InvoiceAdvancePopup)()
        popup.IsEditable = False
        popup.CustomersFrom = popOs.GetObject(currentInvoice.CustomersFrom)
        popup.Customers = popOs.GetObject(currentInvoice.Customers)
        popup.InvoiceType = popOs.GetObject(currentInvoice.InvoiceType)
        popup.CurrencyName = popOs.GetObject(currentInvoice.CurrencyName)
        popup.CurrencyRate = currentInvoice.CurrencyRate
        popup.AmountHUF = currentInvoice.TotalBruttoHUF
        popup.AmountDEV = currentInvoice.TotalBruttoDEV
        popup.PaymentOption = popOs.GetObject(currentInvoice.PaymentOption)
        popup.Description = currentInvoice.Description
        popup.BankInformation = popOs.GetObject(currentInvoice.BankInformation)
        ' Each row overwrites the same popup fields, so the popup shows the cost, job, unique
        ' object and VAT values of the last row.
        For Each currentAdvance In currentInvoice.InvoiceRows
            popup.Controlling = popOs.GetObject(currentAdvance.Controlling)
            popup.CostHolder = popOs.GetObject(currentAdvance.CostHolder)
            popup.CostPlace = popOs.GetObject(currentAdvance.CostPlace)
            popup.JobNumberObjects = popOs.GetObject(currentAdvance.JobNumberObjects)
            popup.UniqueObjects = popOs.GetObject(currentAdvance.UniqueObjects)
            popup.VAT = popOs.GetObject(currentAdvance.VAT)
        Next
        ' The popup shows the named detail view model on its own object space, with isRoot False.
        e.View = Application.CreateDetailView(popOs, "InvoiceAdvancePopup_DetailView", False, popup)

    End Sub

    ''' <summary>
    ''' Applies the edited popup to the selected invoice by repricing its rows and updating its
    ''' dates and payment option, then finalizes and prints it and closes or refreshes the view.
    ''' </summary>
    Private Sub aFinalizeInvoiceAdvance_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aFinalizeInvoiceAdvance.Execute
        Dim myObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim currentInvoice As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim currentAdvance As InvoiceRows
        ' The popup object is mapped into the view's object space. If it is not an
        ' InvoiceAdvancePopup, nothing changes.
        Dim currentAdvancePopup As InvoiceAdvancePopup = TryCast(myObjectSpace.GetObject(e.PopupWindow.View.SelectedObjects(0)), InvoiceAdvancePopup)

        If currentAdvancePopup IsNot Nothing Then
            ' Every row gets its net price backed out of the full popup amount, as in the creation
            ' handler. An invoice with two rows therefore ends up with two rows that each carry
            ' the whole amount.
            For Each currentAdvance In currentInvoice.InvoiceRows
                currentAdvance.Controlling = myObjectSpace.GetObject(currentAdvancePopup.Controlling)
                If currentInvoice.CurrencyName.ShortName = "HUF" Then
                    If currentAdvance.VAT IsNot Nothing Then
                        ' For example, a popup amount of 25400 at 27% gives 25400 / 127 * 100 =
                        ' 20000.
                        currentAdvance.ListPriceHUF = Math.Round(currentAdvancePopup.AmountHUF / (100D + currentAdvance.VAT.KeyValuePercent) * 100D, 0, MidpointRounding.AwayFromZero)
                    Else
                        currentAdvance.ListPriceHUF = myObjectSpace.GetObject(currentAdvancePopup.AmountHUF)
                    End If
                Else
                    ' In foreign currency ListPriceDEV is recalculated and ListPriceHUF follows it
                    ' at the invoice's rate.
                    If currentAdvance.VAT IsNot Nothing Then
                        currentAdvance.ListPriceDEV = Math.Round(currentAdvancePopup.AmountDEV / (100D + currentAdvance.VAT.KeyValuePercent) * 100D, 0, MidpointRounding.AwayFromZero)
                    Else
                        currentAdvance.ListPriceDEV = myObjectSpace.GetObject(currentAdvancePopup.AmountDEV)
                    End If
                    currentAdvance.ListPriceHUF = currentAdvance.ListPriceDEV * currentInvoice.CurrencyRate
                End If
            Next
            currentInvoice.Description = currentAdvancePopup.Description
            currentInvoice.DateExecution = currentAdvancePopup.DateExecution
            currentInvoice.PaymentOption = myObjectSpace.GetObject(currentAdvancePopup.PaymentOption)
            ' The payment date is copied from the execution date, so the popup's DatePayment is
            ' not used here.
            currentInvoice.DatePayment = currentInvoice.DateExecution
            ' FinalizeInvoice receives the view and object space and runs before printing.
            FinalizeInvoice(currentInvoice, View, myObjectSpace)
            PrintInvoice(currentInvoice)

            ' A detail view is closed, while a list view stays open and is refreshed to show the
            ' changes.
            If TypeOf View Is DetailView Then
                View.Close(False)
            Else
                View.Refresh()
            End If

        End If
    End Sub


End Class
