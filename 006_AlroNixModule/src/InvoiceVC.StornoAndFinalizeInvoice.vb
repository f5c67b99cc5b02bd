' Drives an invoice through its lifecycle from a view controller: reversing (storno) a final
' invoice, finalizing a draft, turning selected invoices into proformas, printing, and preparing
' the advance-proforma popup. Storno, finalize and proforma repeat one pattern. They take a number
' from the invoice type's number generator, copy customer, issuer and bank master data into the
' header's Saved_ fields, commit, call RecalculateInvoice, and commit again. Storno and proforma
' end by calling PrintInvoice, which picks a report by currency. Finalize and proforma carry On
' Error handlers that resume after null-reference and type-mismatch errors, so a missing related
' object skips only its own assignment.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Reports

Partial Public Class InvoiceVC
    Inherits ViewController

    ''' <summary>
    ''' Builds a reversing invoice that mirrors the given one with negated quantities, rolls back
    ''' the invoiced quantities on the linked order and delivery rows, unlinks contract rows from
    ''' the original rows, and prints the new invoice.
    ''' </summary>
    Public Sub StornoInvoice(ByVal _p_InvoiceHeader As InvoiceHeader)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim pIR As InvoiceRows
        Dim iR1 As InvoiceRows
        ' Loads every contract row that currently points at some invoice row; it is narrowed to
        ' the original invoice's rows further down.
        Dim xp_Invoice_Rows_Search As XPCollection(Of ContractRows) = New XPCollection(Of ContractRows)(os.Session, CriteriaOperator.Parse("IsNull(InvoiceRows)=false"))
        Dim crInvoiceRows1 As ContractRows

        ' Persistence validation is switched off under the empty key while the reversal is saved;
        ' the Finally block switches it back on even when a step throws.
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)
        Try

        Dim iH1 As InvoiceHeader = os.CreateObject(Of InvoiceHeader)()

        ' Both the new invoice and the original are flagged as storno, so the original is marked
        ' as reversed as well.
        iH1.IsStorno = True

        _p_InvoiceHeader.IsStorno = True

        iH1.BankInformation = _p_InvoiceHeader.BankInformation
        ' The reversal's ConnectInfo holds the original's document number, which ties the pair
        ' together.
        iH1.ConnectInfo = _p_InvoiceHeader.DocumentNumber
        iH1.CurrencyName = _p_InvoiceHeader.CurrencyName
        iH1.CurrencyRate = _p_InvoiceHeader.CurrencyRate
        iH1.Customers = _p_InvoiceHeader.Customers
        iH1.CustomersFrom = _p_InvoiceHeader.CustomersFrom
        ' The creation date comes from the database server's clock through the session, not from
        ' the local machine.
        iH1.DateCreated = GetSQLTime(os.Session)

        iH1.PaymentOption = _p_InvoiceHeader.PaymentOption
        iH1.DateExecution = _p_InvoiceHeader.DateExecution
        iH1.DatePayment = _p_InvoiceHeader.DatePayment
        ' The reversal gets a fresh number from the same generator the original's invoice type
        ' uses.
        iH1.DocumentNumber = _p_InvoiceHeader.InvoiceType.NumberGenerator.GetNewNumber(_p_InvoiceHeader.InvoiceType.NumberGenerator, "", "")
        iH1.HUNumberToText = _p_InvoiceHeader.HUNumberToText
        iH1.InvoiceType = _p_InvoiceHeader.InvoiceType
        iH1.IsEditable = False
        iH1.IsProforma = False
        iH1.QualityOption = _p_InvoiceHeader.QualityOption
        iH1.Saved_Customers_Address_City = _p_InvoiceHeader.Saved_Customers_Address_City
        iH1.Saved_Customers_Address_Country = _p_InvoiceHeader.Saved_Customers_Address_Country
        iH1.Saved_Customers_Address_StateProvince = _p_InvoiceHeader.Saved_Customers_Address_StateProvince
        iH1.Saved_Customers_Address_Street = _p_InvoiceHeader.Saved_Customers_Address_Street
        iH1.Saved_Customers_Address_ZipPostal = _p_InvoiceHeader.Saved_Customers_Address_ZipPostal
        iH1.Saved_Customers_Name = _p_InvoiceHeader.Saved_Customers_Name
        iH1.Saved_Customers_VATNumber = _p_InvoiceHeader.Saved_Customers_VATNumber
        iH1.Saved_Customers_VATNumberEU = _p_InvoiceHeader.Saved_Customers_VATNumberEU
        iH1.Saved_CustomersFrom_Address_City = _p_InvoiceHeader.Saved_CustomersFrom_Address_City
        iH1.Saved_CustomersFrom_Address_Country = _p_InvoiceHeader.Saved_CustomersFrom_Address_Country
        iH1.Saved_CustomersFrom_Address_StateProvince = _p_InvoiceHeader.Saved_CustomersFrom_Address_StateProvince
        iH1.Saved_CustomersFrom_Address_Street = _p_InvoiceHeader.Saved_CustomersFrom_Address_Street
        iH1.Saved_CustomersFrom_Address_ZipPostal = _p_InvoiceHeader.Saved_CustomersFrom_Address_ZipPostal
        iH1.Saved_CustomersFrom_Bank_AccountNumber = _p_InvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber
        iH1.Saved_CustomersFrom_Bank_IBAN = _p_InvoiceHeader.Saved_CustomersFrom_Bank_IBAN
        iH1.Saved_CustomersFrom_Bank_ShortName = _p_InvoiceHeader.Saved_CustomersFrom_Bank_ShortName
        iH1.Saved_CustomersFrom_Bank_SWIFT = _p_InvoiceHeader.Saved_CustomersFrom_Bank_SWIFT
        iH1.Saved_CustomersFrom_Name = _p_InvoiceHeader.Saved_CustomersFrom_Name
        iH1.Saved_CustomersFrom_VATNumber = _p_InvoiceHeader.Saved_CustomersFrom_VATNumber
        iH1.Saved_CustomersFrom_VATNumberEU = _p_InvoiceHeader.Saved_CustomersFrom_VATNumberEU
        iH1.ShipmentOption = _p_InvoiceHeader.ShipmentOption
        ' The original is saved here so that its storno flag is committed together with the new
        ' header.
        _p_InvoiceHeader.Save()
        iH1.Save()

        ' Each original row gets a counterpart on the reversal, in the same session as the view's
        ' object space.
        For Each pIR In _p_InvoiceHeader.InvoiceRows

            iR1 = New InvoiceRows(TryCast(View.ObjectSpace, XPObjectSpace).Session)
            iR1.Controlling = pIR.Controlling
            iR1.CostHolder = pIR.CostHolder
            iR1.CostPlace = pIR.CostPlace
            iR1.CustomsTariffs = pIR.CustomsTariffs
            iR1.Description = pIR.Description
            iR1.DiscountPriceDEV = pIR.DiscountPriceDEV
            iR1.DiscountPriceHUF = pIR.DiscountPriceHUF

            iR1.InvoiceRowtype = pIR.InvoiceRowtype
            iR1.JobNumberObjects = pIR.JobNumberObjects
            iR1.ListPriceDEV = pIR.ListPriceDEV
            iR1.ListPriceHUF = pIR.ListPriceHUF
            ' Quantity is negated, so a row of 3 units yields a reversal row of -3 and the
            ' recalculated totals come out negative.
            iR1.QTT = pIR.QTT * -1
            iR1.QualityOption = pIR.QualityOption
            iR1.RowIndex = pIR.RowIndex
            iR1.ShortName = pIR.ShortName
            iR1.UniqueObjects = pIR.UniqueObjects
            iR1.Units = pIR.Units
            iR1.VAT = pIR.VAT
            If pIR.ContractRows IsNot Nothing Then
                iR1.ContractRows = pIR.ContractRows
            End If

            ' The original row's quantity is taken back off each linked source row. An order row
            ' with QTT_Invoiced 5 and an invoice row of 3 ends at 2, which lets those 3 units be
            ' invoiced again.
            If pIR.OrderInRows IsNot Nothing Then
                iR1.OrderInRows = pIR.OrderInRows
                pIR.OrderInRows.QTT_Invoiced -= pIR.QTT
            End If
            If pIR.OrderInRowsOther IsNot Nothing Then
                iR1.OrderInRowsOther = pIR.OrderInRowsOther
                pIR.OrderInRowsOther.QTT_Invoiced -= pIR.QTT
            End If
            If pIR.DeliveryNoteOutRows IsNot Nothing Then
                iR1.DeliveryNoteOutRows = pIR.DeliveryNoteOutRows
                pIR.DeliveryNoteOutRows.QTT_Invoiced -= pIR.QTT
            End If
            ' The copied row is attached to the reversal header, not to the original.
            iR1.InvoiceHeader = iH1
            iR1.ChartOfAccounts = pIR.ChartOfAccounts
            iR1.InvoiceRows = pIR.InvoiceRows

            iR1.InvoiceRowsAdvance = pIR.InvoiceRowsAdvance
            iR1.OrderInRowsOther = pIR.OrderInRowsOther
            iR1.Save()
        Next
        ' Rows are committed before RecalculateInvoice runs, and its results are committed again
        ' afterwards.
        os.CommitChanges()
        iH1.RecalculateInvoice(iH1, os)
        os.CommitChanges()

        ' The matching contract rows are copied into a list first, so the loop that clears their
        ' link does not walk the filtered collection whose criterion it changes.
        Dim crInard As ArrayList = New ArrayList
        xp_Invoice_Rows_Search.Filter = New InOperator("InvoiceRows", _p_InvoiceHeader.InvoiceRows)
        For Each crInvoiceRows1 In xp_Invoice_Rows_Search
            crInard.Add(crInvoiceRows1)
        Next

        For Each crInvoiceRows1 In crInard
            ' Clearing the link frees those contract rows from the reversed invoice rows.
            crInvoiceRows1.InvoiceRows = Nothing
            crInvoiceRows1.Save()
        Next

        os.CommitChanges()
        ' Printing happens only after all changes are committed, so the report reads the stored
        ' reversal.
        PrintInvoice(iH1)
        Finally
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try

        ' This step is reached only when no exception escaped the Try block. A detail view is
        ' closed without a save prompt; a list view is refreshed to show the new invoice.
        If TypeOf View Is DetailView Then
            View.Close(False)
        Else
            View.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Turns a draft invoice into a final one using the given object space. It assigns the number,
    ''' dates and master-data snapshot, commits and recalculates, then hands the partners and
    ''' ConnectInfo to ReconfigurePCI in a new unit of work.
    ''' </summary>
    Public Sub FinalizeInvoice(ByVal _p_InvoiceHeader As InvoiceHeader, _View As View, _ocur As XPObjectSpace)

        ' Errors 91 (object reference not set) and 13 (type mismatch) resume at the next
        ' statement. A missing party, address or bank field just leaves that step undone. Any
        ' other error jumps to L1 and is raised to the caller.
        On Error GoTo L1

        ' For a corrigendum the sign of the net value decides the date. Rows of 2 × 1000 and 1 ×
        ' -500 give 1500, so the execution date is taken from the source invoice.
        If _View.Id = "InvoiceHeader_DetailView_Corrigendum" Then
            Dim priceCorrigendum As Double = 0
            For Each pIR As InvoiceRows In _p_InvoiceHeader.InvoiceRows
                ' The sum uses HUF prices when the currency's short name is "HUF" and DEV prices
                ' for any other currency.
                If _p_InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                    priceCorrigendum += pIR.PriceHUF * pIR.QTT
                Else
                    priceCorrigendum += pIR.PriceDEV * pIR.QTT
                End If

            Next
            If priceCorrigendum > 0 Then
                _p_InvoiceHeader.DateExecution = _p_InvoiceHeader.InvoiceHeader.DateExecution
            ElseIf priceCorrigendum < 0 Then

            End If

        End If

        ' An invoice with no rows is not finalized, and the object space's pending changes are
        ' rolled back.
        If _p_InvoiceHeader.InvoiceRows Is Nothing Then
            _ocur.Rollback()
            Exit Sub
        End If
        If _p_InvoiceHeader.InvoiceRows.Count <= 0 Then
            _ocur.Rollback()
            Exit Sub
        End If

        Dim uow_Finalize As UnitOfWork
        ' From here on the invoice is locked and no longer a proforma.
        _p_InvoiceHeader.IsEditable = False
        _p_InvoiceHeader.IsProforma = False


        ' Every finalized invoice takes its next number from its type's generator. The number
        ' lands in ConnectInfo first and is then copied to DocumentNumber.
        _p_InvoiceHeader.ConnectInfo = _p_InvoiceHeader.InvoiceType.NumberGenerator.GetNewNumber(_p_InvoiceHeader.InvoiceType.NumberGenerator, "", "")
        _p_InvoiceHeader.DocumentNumber = _p_InvoiceHeader.ConnectInfo
        ' A corrigendum keeps its own DocumentNumber but points ConnectInfo at the source invoice's number. That
        ' value is also what is passed on at the end of this method.
        If _p_InvoiceHeader.IsCorrigendum Then
            _p_InvoiceHeader.ConnectInfo = _p_InvoiceHeader.InvoiceHeader.DocumentNumber
        End If

        ' The creation date is read from the server through the current view's session, not
        ' through the passed object space.
        _p_InvoiceHeader.DateCreated = GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session)
        ' Payment date rules run in order. Continuous pay mode makes it equal to the execution
        ' date, and a PayDay of 0 leaves the existing value as it is. Otherwise PayDay is added to
        ' the date chosen by DatePaymentMode.
        If _p_InvoiceHeader.PaymentOption.PayMode = ePayMode.InContinuous Then
            _p_InvoiceHeader.DatePayment = _p_InvoiceHeader.DateExecution
        ElseIf _p_InvoiceHeader.PaymentOption.PayDay = 0 Then

        Else
            ' For example, an execution date on the 10th with PayDay 8 and mode eDateExecution
            ' gives a payment date on the 18th.
            Select Case _p_InvoiceHeader.DatePaymentMode
                Case eDatePaymentMode.eDateCreated
                    _p_InvoiceHeader.DatePayment = _p_InvoiceHeader.DateCreated.AddDays(_p_InvoiceHeader.PaymentOption.PayDay)
                Case eDatePaymentMode.eDateExecution
                    _p_InvoiceHeader.DatePayment = _p_InvoiceHeader.DateExecution.AddDays(_p_InvoiceHeader.PaymentOption.PayDay)
            End Select
        End If

        ' Advance-payment invoice types always pay on the execution date, overriding whatever the
        ' rules above set.
        If _p_InvoiceHeader.InvoiceType.InvoiceTypeBase = eInvoiceTypeBase.eAdvancePayment Then
            _p_InvoiceHeader.DatePayment = _p_InvoiceHeader.DateExecution
        End If

        ' An empty customer name is filled from FullName on the customer record itself, so the
        ' snapshot below is not left blank.
        If _p_InvoiceHeader.Customers.Name = "" Then _p_InvoiceHeader.Customers.Name = _p_InvoiceHeader.Customers.FullName

        ' These fields freeze the parties' names, addresses, VAT numbers and bank data as they are
        ' at finalization. Later edits to the master records then do not alter the finalized
        ' invoice.
        _p_InvoiceHeader.Saved_Customers_Name = _p_InvoiceHeader.Customers.Name.ToString
        _p_InvoiceHeader.Saved_Customers_Address_Country = _p_InvoiceHeader.Customers.Address1.Country.ToString
        _p_InvoiceHeader.Saved_Customers_Address_ZipPostal = _p_InvoiceHeader.Customers.Address1.ZipPostal.ToString
        _p_InvoiceHeader.Saved_Customers_Address_Street = _p_InvoiceHeader.Customers.Address1.Street.ToString
        _p_InvoiceHeader.Saved_Customers_Address_City = _p_InvoiceHeader.Customers.Address1.City.ToString
        _p_InvoiceHeader.Saved_Customers_Address_StateProvince = _p_InvoiceHeader.Customers.Address1.StateProvince.ToString
        _p_InvoiceHeader.Saved_Customers_VATNumber = _p_InvoiceHeader.Customers.VATNumber.ToString
        _p_InvoiceHeader.Saved_Customers_VATNumberEU = _p_InvoiceHeader.Customers.VATNumberEU.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Name = _p_InvoiceHeader.CustomersFrom.Name.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Address_Country = _p_InvoiceHeader.CustomersFrom.Address1.Country.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = _p_InvoiceHeader.CustomersFrom.Address1.ZipPostal.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Address_Street = _p_InvoiceHeader.CustomersFrom.Address1.Street.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Address_City = _p_InvoiceHeader.CustomersFrom.Address1.City.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Address_StateProvince = _p_InvoiceHeader.CustomersFrom.Address1.StateProvince.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_VATNumber = _p_InvoiceHeader.CustomersFrom.VATNumber.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_VATNumberEU = _p_InvoiceHeader.CustomersFrom.VATNumberEU.ToString
        ' The bank short-name snapshot is filled from the account's FullBankAccount value.
        _p_InvoiceHeader.Saved_CustomersFrom_Bank_ShortName = _p_InvoiceHeader.BankInformation.FullBankAccount.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Bank_IBAN = _p_InvoiceHeader.BankInformation.IBAN.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = _p_InvoiceHeader.BankInformation.SWIFT.ToString
        _p_InvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = _p_InvoiceHeader.BankInformation.AccountNumber.ToString

        ' Header changes are committed before RecalculateInvoice runs on the same object space,
        ' and its results are committed after it.
        _ocur.CommitChanges()

        _p_InvoiceHeader.RecalculateInvoice(_p_InvoiceHeader, _ocur)
        _ocur.CommitChanges()
        ' A separate unit of work on the same data layer is built for ReconfigurePCI, so its
        ' changes are kept apart from the view's object space.
        uow_Finalize = New UnitOfWork(_ocur.Session.DataLayer)

        ReconfigurePCI(uow_Finalize, _p_InvoiceHeader.CustomersFrom, _p_InvoiceHeader.Customers, ePartnerType.eReceivables, _p_InvoiceHeader.ConnectInfo)


        Exit Sub
L1:
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        Err.Raise(Err.Number, Err.Source, Err.Description)


    End Sub

    ''' <summary>
    ''' Marks each selected invoice as a locked proforma, sets its payment date and proforma number,
    ''' snapshots master data and recalculates it. A single selected invoice is then printed.
    ''' </summary>
    Private Sub aCreateProforma_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateProforma.Execute
        Dim lInvoice As InvoiceHeader
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' Pending edits in the view are saved first, before the error handler below is armed, so a
        ' failure while saving propagates normally.
        If Frame.GetController(Of ModificationsController).SaveAction.Enabled Then Frame.GetController(Of ModificationsController).SaveAction.DoExecute()

        ' As in FinalizeInvoice, errors 91 and 13 resume at the next statement and any other error
        ' is raised again.
        On Error GoTo L0
        Dim numberGnr As NumberGenerator
        For Each lInvoice In e.SelectedObjects
            ' Same payment-date rules as finalization, but advance-payment types get no
            ' execution-date override here.
            If lInvoice.PaymentOption.PayMode = ePayMode.InContinuous Then
                lInvoice.DatePayment = lInvoice.DateExecution
            ElseIf lInvoice.PaymentOption.PayDay = 0 Then

            Else
                Select Case lInvoice.DatePaymentMode
                    Case eDatePaymentMode.eDateExecution
                        lInvoice.DatePayment = lInvoice.DateExecution.AddDays(lInvoice.PaymentOption.PayDay)
                    Case eDatePaymentMode.eDateCreated
                        lInvoice.DatePayment = lInvoice.DateCreated.AddDays(lInvoice.PaymentOption.PayDay)
                End Select
            End If

            ' A proforma number is drawn only when the invoice type has a proforma generator;
            ' otherwise DocumentNumberProforma keeps its current value.
            If lInvoice.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                numberGnr = lInvoice.InvoiceType.NumberGeneratorProforma
                lInvoice.DocumentNumberProforma = numberGnr.GetNewNumber(numberGnr, "", "")
            End If

            lInvoice.IsProforma = True
            lInvoice.IsEditable = False
            'Save masters data 
            lInvoice.Saved_Customers_Name = lInvoice.Customers.Name.ToString
            lInvoice.Saved_Customers_Address_Country = lInvoice.Customers.Address1.Country.ToString
            lInvoice.Saved_Customers_Address_ZipPostal = lInvoice.Customers.Address1.ZipPostal.ToString
            lInvoice.Saved_Customers_Address_Street = lInvoice.Customers.Address1.Street.ToString
            lInvoice.Saved_Customers_Address_City = lInvoice.Customers.Address1.City.ToString
            lInvoice.Saved_Customers_Address_StateProvince = lInvoice.Customers.Address1.StateProvince.ToString
            lInvoice.Saved_Customers_VATNumber = lInvoice.Customers.VATNumber.ToString
            lInvoice.Saved_Customers_VATNumberEU = lInvoice.Customers.VATNumberEU.ToString

            lInvoice.Saved_CustomersFrom_Name = lInvoice.CustomersFrom.Name.ToString
            lInvoice.Saved_CustomersFrom_Address_Country = lInvoice.CustomersFrom.Address1.Country.ToString
            lInvoice.Saved_CustomersFrom_Address_ZipPostal = lInvoice.CustomersFrom.Address1.ZipPostal.ToString
            lInvoice.Saved_CustomersFrom_Address_Street = lInvoice.CustomersFrom.Address1.Street.ToString
            lInvoice.Saved_CustomersFrom_Address_City = lInvoice.CustomersFrom.Address1.City.ToString
            lInvoice.Saved_CustomersFrom_Address_StateProvince = lInvoice.CustomersFrom.Address1.StateProvince.ToString
            lInvoice.Saved_CustomersFrom_VATNumber = lInvoice.CustomersFrom.VATNumber.ToString
            lInvoice.Saved_CustomersFrom_VATNumberEU = lInvoice.CustomersFrom.VATNumberEU.ToString
            lInvoice.Saved_CustomersFrom_Bank_ShortName = lInvoice.BankInformation.FullBankAccount.ToString
            lInvoice.Saved_CustomersFrom_Bank_IBAN = lInvoice.BankInformation.IBAN.ToString
            lInvoice.Saved_CustomersFrom_Bank_SWIFT = lInvoice.BankInformation.SWIFT.ToString
            lInvoice.Saved_CustomersFrom_Bank_AccountNumber = lInvoice.BankInformation.AccountNumber.ToString


            ' Each invoice is committed, recalculated and committed again inside the loop, so
            ' earlier invoices stay saved if a later one fails.
            os.CommitChanges()
            lInvoice.RecalculateInvoice(lInvoice, os)
            os.CommitChanges()

        Next


        os.CommitChanges()
        ' Only a single-invoice selection is previewed, and a detail view is then closed.
        If e.SelectedObjects.Count = 1 Then
            lInvoice = TryCast(e.SelectedObjects.Item(0), InvoiceHeader)
            PrintInvoice(lInvoice)
            If TypeOf View Is DetailView Then
                View.Close()
            End If
        End If

        Exit Sub
L0:
        If Err.Number = 91 Then
            Resume Next

        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        Err.Raise(Err.Number, Err.Source, Err.Description)


    End Sub


    Private Sub aCheckConnectInfo_Execute(sender As Object, e As SimpleActionExecuteEventArgs)
        Dim l As GLRows

        l = View.ObjectSpace.CreateObject(Of GLRows)()

        Dim i As InvoiceHeader = Nothing
    End Sub
    ''' <summary>
    ''' Opens a report preview filtered to the given invoice. "HUF" invoices use the type's
    ''' ReportData, and any other currency uses ReportData_DEV. Nothing is shown when the chosen
    ''' report is not set.
    ''' </summary>
    Public Sub PrintInvoice(ByVal _InvoiceHeader As InvoiceHeader)

        Dim cCurrencyName As CurrencyName = _InvoiceHeader.CurrencyName
        If _InvoiceHeader IsNot Nothing Then
            Dim reportDataHUF As ReportData = _InvoiceHeader.InvoiceType.ReportData
            Dim reportDataDEV As ReportData = _InvoiceHeader.InvoiceType.ReportData_DEV
            Dim reportDataEU As ReportData = _InvoiceHeader.InvoiceType.ReportData_DEV_EU

            If Not If(cCurrencyName.ShortName = "HUF", reportDataHUF, reportDataDEV) Is Nothing Then
                If cCurrencyName.ShortName = "HUF" Then
                    ' The criteria limits the report's data source to this invoice header.
                    Frame.GetController(Of ReportServiceController).ShowPreview(reportDataHUF, CriteriaOperator.Parse("InvoiceHeader=?", _InvoiceHeader), True)
                Else
                    Frame.GetController(Of ReportServiceController).ShowPreview(reportDataDEV, CriteriaOperator.Parse("InvoiceHeader=?", _InvoiceHeader), True)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Supplies the popup view for the advance-proforma action.
    ''' </summary>
    Private Sub aCreateInvoice_Advance_Proforma_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateInvoice_Advance_Proforma.CustomizePopupWindowParams
        Dim isObjectSpace1 As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        ' The popup object is created in a new object space, separate from the view's, so its
        ' edits do not enter the current view's changes.
        Dim isObjectSpace2 As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim aaiPopup As InvoiceAdvancePopup = isObjectSpace2.CreateObject(Of InvoiceAdvancePopup)()

        ' The detail view is created with isRoot False on the new object space and becomes the
        ' popup's content.
        e.View = Application.CreateDetailView(isObjectSpace2, "InvoiceAdvancePopup_DetailView", False, aaiPopup)


    End Sub

End Class
