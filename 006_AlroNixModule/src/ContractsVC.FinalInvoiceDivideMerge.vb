' Contract-row actions for an XAF view controller: turning a contract row into a proforma final
' invoice, splitting one contract row in two, merging several into one, opening linked invoice,
' registry and certificate documents, adding a row to the master contract, reopening a signed
' contract, and offering a contract-data popup. Each popup action works in two steps: a
' CustomizePopupWindowParams handler builds a parameter object in its own new object space, and
' the matching Execute handler reads that object from the popup view and writes results into the
' view's own object space. The other handlers act directly on the view's selected objects, and
' most read only the first of them, so at least one row must be selected.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Data
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Notifications
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI

Partial Public Class ContractsVC
    Inherits DevExpress.ExpressApp.ViewController


    ''' <summary>
    ''' Builds one proforma InvoiceHeader from the first selected contract row. It adds one positive
    ''' row for the contract row, then one negative row for each advance invoice row picked in the
    ''' popup's InvoiceRows list. It reads the ContractRowsToFinalInvoice object built by the
    ''' CustomizePopupWindowParams handler below. Its fields come from the popup's object space, so
    ''' they are pulled into this view's object space with GetObject before being assigned.
    ''' </summary>
    Private Sub aCreateFinalInvoiceFromContract_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateFinalInvoiceFromContract.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim aContractRows As ContractRows = TryCast(View.SelectedObjects(0), ContractRows)
        Dim aContractRowsToFinalInvoice As ContractRowsToFinalInvoice = e.PopupWindow.View.SelectedObjects(0)
        Dim aDV As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
        _noselect = True

        ' On error 91 or 13 the handler resumes at the next statement, so a missing customer
        ' address field or bank value leaves that field unset instead of stopping the invoice. Any
        ' other error shows its description and ends the handler without committing.
        On Error GoTo ErrorCatch

        Dim inr As InvoiceHeader
        inr = os.CreateObject(Of InvoiceHeader)()

        inr.PaymentOption = aContractRows.PaymentOption
        inr.ShipmentOption = aContractRows.ShipmentOption


        ' Advance contract rows take the template's advance invoice type. Every other row type
        ' uses the template's normal invoice type. The type chosen here also decides which
        ' proforma number generator is used.
        If aContractRows.ContractRowsType = eContractRowsType.eAdvance Then
            inr.InvoiceType = aContractRows.Contracts.ContractTemplate.InvoiceTypeAdvanced
        Else
            inr.InvoiceType = aContractRows.Contracts.ContractTemplate.InvoiceType
        End If

        'Numgen kiosztása-------------------------------------------
        Dim aNumberGenerator As NumberGenerator
        ' A proforma number is drawn only when the invoice type has a proforma generator, but the
        ' invoice is marked proforma either way.
        If inr.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
            aNumberGenerator = inr.InvoiceType.NumberGeneratorProforma
            inr.DocumentNumberProforma = aNumberGenerator.GetNewNumber(aNumberGenerator, "", "")
        End If
        inr.IsProforma = True
        'Numgen kiosztása vége---------------------------------------------
        inr.IsEditable = False
        inr.CustomersFrom = aContractRows.Contracts.CustomersFrom
        inr.Customers = aContractRows.Contracts.Customers
        inr.Description = os.GetObject(aContractRowsToFinalInvoice.Description)
        inr.CurrencyName = aContractRows.CurrencyName
        inr.CurrencyRate = os.GetObject(aContractRowsToFinalInvoice.CurrencyRate)
        inr.BankInformation = os.GetObject(aContractRowsToFinalInvoice.BankInformation)

        ' These Saved_ fields copy the customer, supplier and bank details as they stand now, so
        ' the invoice keeps them even if the master records change later.
        inr.Saved_Customers_Name = aContractRows.Contracts.Customers.Name.ToString
        inr.Saved_Customers_Address_Country = aContractRows.Contracts.Customers.Address1.Country.ToString
        inr.Saved_Customers_Address_ZipPostal = aContractRows.Contracts.Customers.Address1.ZipPostal.ToString
        inr.Saved_Customers_Address_Street = aContractRows.Contracts.Customers.Address1.Street.ToString
        inr.Saved_Customers_Address_City = aContractRows.Contracts.Customers.Address1.City.ToString
        inr.Saved_Customers_Address_StateProvince = aContractRows.Contracts.Customers.Address1.StateProvince.ToString
        inr.Saved_Customers_VATNumber = aContractRows.Contracts.Customers.VATNumber.ToString
        inr.Saved_Customers_VATNumberEU = aContractRows.Contracts.Customers.VATNumberEU.ToString

        inr.Saved_CustomersFrom_Name = aContractRows.Contracts.CustomersFrom.Name.ToString
        inr.Saved_CustomersFrom_Address_ZipPostal = aContractRows.Contracts.CustomersFrom.Address1.ZipPostal.ToString
        inr.Saved_CustomersFrom_Address_Street = aContractRows.Contracts.CustomersFrom.Address1.Street.ToString
        inr.Saved_CustomersFrom_Address_City = aContractRows.Contracts.CustomersFrom.Address1.City.ToString
        inr.Saved_CustomersFrom_Address_StateProvince = aContractRows.Contracts.CustomersFrom.Address1.StateProvince.ToString
        inr.Saved_CustomersFrom_VATNumber = aContractRows.Contracts.CustomersFrom.VATNumber.ToString
        inr.Saved_CustomersFrom_VATNumberEU = aContractRows.Contracts.CustomersFrom.VATNumberEU.ToString
        inr.Saved_CustomersFrom_Bank_ShortName = inr.BankInformation.FullBankAccount.ToString
        inr.Saved_CustomersFrom_Bank_IBAN = inr.BankInformation.IBAN.ToString
        inr.Saved_CustomersFrom_Bank_SWIFT = inr.BankInformation.SWIFT.ToString
        inr.Saved_CustomersFrom_Bank_AccountNumber = inr.BankInformation.AccountNumber.ToString


        ' Milestone rows take the execution date entered in the popup. Other rows keep the date
        ' stored on the contract row.
        If aContractRows.ContractRowsType = eContractRowsType.eMileStone Then
            inr.DateExecution = aContractRowsToFinalInvoice.DateExecution
        Else
            inr.DateExecution = aContractRows.DateExecution
        End If

        ' Continuous payment makes the due date equal to the execution date. Otherwise PayDay days
        ' are added to either the creation date or the execution date, e.g. PayDay 30 gives the
        ' execution date plus 30 days.
        If inr.PaymentOption.PayMode = ePayMode.InContinuous Then
            inr.DatePayment = inr.DateExecution
        Else
            If inr.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                inr.DatePayment = inr.DateCreated.AddDays(inr.PaymentOption.PayDay)
            Else
                inr.DatePayment = inr.DateExecution.AddDays(inr.PaymentOption.PayDay)
            End If
        End If

        inr.CurrencyName = aContractRows.CurrencyName

        Dim aNewRow As InvoiceRows

        aNewRow = os.CreateObject(Of InvoiceRows)()
        aNewRow.Description = aContractRows.Description
        aNewRow.QTT = aContractRows.QTT
        aNewRow.QualityOption = aContractRows.QualityOption
        aNewRow.VAT = aContractRows.VAT
        aNewRow.Units = aContractRows.Units
        aNewRow.ShortName = aContractRows.ShortName
        ' For a non-HUF row, the HUF list price is recomputed from the foreign net price and the
        ' popup's rate, rounded to 2 decimals away from zero, e.g. 1000.00 × 385.5 = 385500.00. A
        ' HUF row copies its stored HUF net price unchanged.
        If inr.CurrencyName.ShortName <> "HUF" Then
            aNewRow.ListPriceHUF = Math.Round(aContractRows.NettoPriceDEV * aContractRowsToFinalInvoice.CurrencyRate, 2, MidpointRounding.AwayFromZero)
        Else
            aNewRow.ListPriceHUF = aContractRows.NettoPriceHUF
        End If
        aNewRow.ListPriceDEV = aContractRows.NettoPriceDEV

        aNewRow.ContractRows = aContractRows
        aNewRow.InvoiceHeader = inr
        aNewRow.CostHolder = aContractRows.CostHolder
        aNewRow.CostPlace = aContractRows.CostPlace
        aNewRow.JobNumberObjects = aContractRows.JobNumberObjects
        aNewRow.UniqueObjects = aContractRows.UniqueObjects
        aNewRow.Controlling = aContractRows.Controlling

        ' Links the contract row back to its invoice row. The open-invoice action below follows
        ' this same link.
        aContractRows.InvoiceRows = aNewRow

        ' Each selected advance row becomes a deduction row: the quantity is negated (2 becomes
        ' -2), the row points to the advance row through InvoiceRowsAdvance, and its description
        ' is prefixed with the advance invoice's document number. The advance row is late-bound
        ' through Object, so every member access here is resolved at run time.
        For Each aFInvRow As Object In aDV.ListView.SelectedObjects
            aNewRow = os.CreateObject(Of InvoiceRows)()
            aNewRow.InvoiceHeader = inr
            aNewRow.QTT = aFInvRow.QTT * -1
            aNewRow.InvoiceRowsAdvance = os.GetObject(aFInvRow)
            aNewRow.ContractRows = os.GetObject(aFInvRow.ContractRows)
            aNewRow.CustomsTariffs = os.GetObject(aFInvRow.CustomsTariffs)
            aNewRow.Description = aFInvRow.InvoiceHeader.DocumentNumber & " " & Format(os.GetObject(aFInvRow.Description), "")
            aNewRow.DiscountPriceDEV = os.GetObject(aFInvRow.DiscountPriceDEV)
            aNewRow.DiscountPriceHUF = os.GetObject(aFInvRow.DiscountPriceHUF)
            aNewRow.InvoiceRowtype = os.GetObject(aFInvRow.InvoiceRowtype)
            aNewRow.ListPriceDEV = os.GetObject(aFInvRow.ListPriceDEV)
            aNewRow.ListPriceHUF = os.GetObject(aFInvRow.ListPriceHUF)
            aNewRow.QualityOption = os.GetObject(aFInvRow.QualityOption)
            aNewRow.ShortName = os.GetObject(aFInvRow.ShortName)
            aNewRow.Units = os.GetObject(aFInvRow.Units)
            aNewRow.VAT = os.GetObject(aFInvRow.VAT)
            aNewRow.Controlling = os.GetObject(aFInvRow.Controlling)
            aNewRow.CostHolder = os.GetObject(aFInvRow.CostHolder)
            aNewRow.CostPlace = os.GetObject(aFInvRow.CostPlace)
            aNewRow.JobNumberObjects = os.GetObject(aFInvRow.JobNumberObjects)
            aNewRow.UniqueObjects = os.GetObject(aFInvRow.UniqueObjects)
        Next
        ' Rows are committed first so RecalculateInvoice sees them, then committed again to store
        ' the recalculated totals. aNewRow is the last row created, and its header is always inr,
        ' whether or not the loop ran.
        os.CommitChanges()
        aNewRow.InvoiceHeader.RecalculateInvoice(aNewRow.InvoiceHeader, os)
        os.CommitChanges()
        View.Close()
        Exit Sub
ErrorCatch:
        If Err.Number = 91 Then Resume Next
        If Err.Number = 13 Then Resume Next
        MsgBox(Err.Description)



    End Sub

    ''' <summary>
    ''' Prepares the final-invoice popup. The parameter object lives in a fresh object space, is
    ''' bound to the selected contract row, and starts with the database server's current time as
    ''' its execution date. Passing False creates it as a non-root detail view.
    ''' </summary>
    Private Sub aCreateFinalInvoiceFromContract_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateFinalInvoiceFromContract.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aContractRowsToFinalInvoice As ContractRowsToFinalInvoice = os.CreateObject(Of ContractRowsToFinalInvoice)()
        aContractRowsToFinalInvoice.ContractRows = os.GetObject(TryCast(View.SelectedObjects(0), ContractRows))
        aContractRowsToFinalInvoice.DateExecution = GeneralFunction.GetSQLTime(os.Session)
        e.View = Application.CreateDetailView(os, "ContractRowsToFinalInvoice_DetailView", False, aContractRowsToFinalInvoice)
    End Sub

    ''' <summary>
    ''' Prepares the divide popup. The parameter object is created in a separate object space and
    ''' committed at once, so it is already stored before the popup opens.
    ''' </summary>
    Private Sub aDivideContractRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDivideContractRows.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim oNOS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aContractRows As ContractRows = Me.View.SelectedObjects(0)
        Dim aContractRowsDividePopup As ContractRowsDividePopup = oNOS.CreateObject(Of ContractRowsDividePopup)()
        aContractRowsDividePopup.ContractRows = oNOS.GetObject(aContractRows)
        oNOS.CommitChanges()
        e.View = Application.CreateDetailView(oNOS, aContractRowsDividePopup)
    End Sub

    ''' <summary>
    ''' Splits the selected contract row. A new row receives a share of the price, taken either as a
    ''' percentage or as a fixed amount, and that share is subtracted from the original row.
    ''' </summary>
    Private Sub aDivideContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDivideContractRows.Execute
        Dim os As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim aContractRowsDividePopup As ContractRowsDividePopup = e.PopupWindow.View.SelectedObjects(0)
        ' Reloads the original contract row by its key into the view's object space, so the edits
        ' and the new row are committed together by this view.
        Dim aContractRows As ContractRows = os.GetObjectByKey(Of ContractRows)(os.GetObject(Of Guid)(aContractRowsDividePopup.ContractRows.Oid))
        Dim aNewContractRows As ContractRows = os.CreateObject(Of ContractRows)()

        aNewContractRows.Contracts = aContractRows.Contracts
        ' Percent share: for example, a HUF net of 100000 at 25 percent gives 25000, rounded to
        ' whole units. For a non-HUF row, the foreign net is split the same way and the HUF value
        ' is then rebuilt from that share times the row's rate.
        If aContractRowsDividePopup.Percent > 0.0 Then
            aNewContractRows.NettoPriceHUF = Math.Round(aContractRows.NettoPriceHUF * (aContractRowsDividePopup.Percent / 100), 0, MidpointRounding.AwayFromZero)

            If aContractRows.CurrencyName.ShortName <> "HUF" Then
                aNewContractRows.NettoPriceDEV = Math.Round(aContractRows.NettoPriceDEV * (aContractRowsDividePopup.Percent / 100), 0, MidpointRounding.AwayFromZero)
                aNewContractRows.NettoPriceHUF = Math.Round(aNewContractRows.NettoPriceDEV * aContractRows.CurrencyRate, 0, MidpointRounding.AwayFromZero)
            End If

        End If

        ' A fixed amount entered in the popup overrides the percent result, because it is applied
        ' afterwards. A foreign amount is applied only to non-HUF rows, and its HUF value is the
        ' amount times the rate without rounding.
        If aContractRowsDividePopup.AmountHUF > 0.0 Then
            aNewContractRows.NettoPriceHUF = aContractRowsDividePopup.AmountHUF
        End If
        If aContractRowsDividePopup.AmountDEV > 0.0 Then

            If aContractRows.CurrencyName.ShortName <> "HUF" Then
                aNewContractRows.NettoPriceDEV = aContractRowsDividePopup.AmountDEV
                aNewContractRows.NettoPriceHUF = aNewContractRows.NettoPriceDEV * aContractRows.CurrencyRate
            End If

        End If
        ' Every other descriptive and accounting field is copied, so the two parts stay identical
        ' apart from price.
        aNewContractRows.ContractRowsType = aContractRows.ContractRowsType
        aNewContractRows.Controlling = aContractRows.Controlling
        aNewContractRows.CostHolder = aContractRows.CostHolder
        aNewContractRows.CostPlace = aContractRows.CostPlace
        aNewContractRows.CurrencyName = aContractRows.CurrencyName
        aNewContractRows.CurrencyRate = aContractRows.CurrencyRate
        aNewContractRows.DateExecution = aContractRows.DateExecution
        aNewContractRows.Description = aContractRows.Description
        aNewContractRows.JobNumberObjects = aContractRows.JobNumberObjects
        aNewContractRows.MileStone = aContractRows.MileStone
        aNewContractRows.PaymentOption = aContractRows.PaymentOption
        aNewContractRows.QTT = aContractRows.QTT
        aNewContractRows.QualityOption = aContractRows.QualityOption
        aNewContractRows.RowGroup1 = aContractRows.RowGroup1
        aNewContractRows.RowGroup2 = aContractRows.RowGroup2
        aNewContractRows.ShipmentOption = aContractRows.ShipmentOption
        aNewContractRows.ShortName = aContractRows.ShortName
        aNewContractRows.UniqueObjects = aContractRows.UniqueObjects
        aNewContractRows.Units = aContractRows.Units
        aNewContractRows.VAT = aContractRows.VAT
        ' For HUF rows only the HUF net is reduced. For other currencies only the foreign net is
        ' reduced, and the original's HUF value is left as it was.
        If aContractRows.CurrencyName.ShortName = "HUF" Then
            aContractRows.NettoPriceHUF -= aNewContractRows.NettoPriceHUF
        Else
            aContractRows.NettoPriceDEV -= aNewContractRows.NettoPriceDEV
        End If

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Merges the selected contract rows into a single new row whose net prices are the sums of all
    ''' selected rows. The originals are then deleted.
    ''' </summary>
    Private Sub aMergeContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMergeContractRows.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim op As ContractRows
        Dim st As ContractRows
        Dim dHUF As Double = 0
        Dim dDEV As Double = 0
        Dim lsame As Boolean = True

        If View.SelectedObjects.Count > 0 Then

            ' The first selected row is the reference that every other row is compared with, and
            ' it also supplies the field values for the merged row.
            op = TryCast(View.SelectedObjects(0), ContractRows)


            For Each st In View.SelectedObjects
                If View.SelectedObjects(0) Is st Then Continue For
                ' Rows match only if they share the same contract, controlling and cost objects,
                ' job number, unique object, payment option, VAT, currency and execution date.
                ' Reference fields are compared by identity with Is. A single mismatch blocks the
                ' whole merge.
                If (st.Contracts Is op.Contracts) _
                And (st.Controlling Is op.Controlling) _
                And (st.UniqueObjects Is op.UniqueObjects) _
                And (st.CostPlace Is op.CostPlace) _
                And (st.CostHolder Is op.CostHolder) _
                And (st.JobNumberObjects Is op.JobNumberObjects) _
                And (st.PaymentOption Is op.PaymentOption) _
                And (st.VAT Is op.VAT) _
                And (st.DateExecution = op.DateExecution) _
                And (st.CurrencyName Is op.CurrencyName) Then

                Else
                    lsame = False
                End If
            Next

            If lsame Then
                ' The sum includes the reference row itself, e.g. rows of 100 and 250 give a
                ' merged net of 350.
                For Each st In View.SelectedObjects
                    dDEV = dDEV + st.NettoPriceDEV
                    dHUF = dHUF + st.NettoPriceHUF
                Next

                Dim newCR As ContractRows
                newCR = os.CreateObject(Of ContractRows)()

                newCR.Contracts = op.Contracts
                newCR.NettoPriceDEV = dDEV
                newCR.NettoPriceHUF = dHUF
                newCR.ContractRowsType = op.ContractRowsType
                newCR.Controlling = op.Controlling
                newCR.CostHolder = op.CostHolder
                newCR.CostPlace = op.CostPlace
                newCR.CurrencyName = op.CurrencyName
                newCR.CurrencyRate = op.CurrencyRate
                newCR.DateExecution = op.DateExecution
                newCR.Description = op.Description
                newCR.JobNumberObjects = op.JobNumberObjects
                newCR.MileStone = op.MileStone
                newCR.PaymentOption = op.PaymentOption
                newCR.QTT = op.QTT
                newCR.QualityOption = op.QualityOption
                newCR.RowGroup1 = op.RowGroup1
                newCR.RowGroup2 = op.RowGroup2
                newCR.ShipmentOption = op.ShipmentOption
                newCR.ShortName = op.ShortName
                newCR.UniqueObjects = op.UniqueObjects
                newCR.Units = op.Units
                newCR.VAT = op.VAT

                ' All selected rows, the reference included, are deleted once their values have
                ' been copied into the new row.
                os.Delete(View.SelectedObjects)
            Else
                ' A mismatch undoes any pending changes in this object space and raises an
                ' exception that carries the user message.
                os.Rollback()
                Throw New Exception("*Nem lehet összevonni a kiválasztott sorokat!")
            End If

        End If
        ' Runs even when nothing is selected, in which case it commits whatever changes are
        ' already pending in the view.
        os.CommitChanges()
    End Sub

    Private Sub aOpenRegistryInvoiceFromContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenRegistryInvoiceFromContractRows.Execute

        ' If the row has no linked registry row, every failing line is skipped and ViewAttachments receives
        ' Nothing for the missing values.
        On Error Resume Next

        Dim aContractRows As ContractRows = Me.View.SelectedObjects(0)
        ' The registry header is reached through RegistryRowsFinancialControlling. Each of these
        ' three values becomes Nothing when any link in that chain is missing.
        Dim aCustomersFrom As CustomersFrom = aContractRows.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom
        Dim aCustomers As Customers = aContractRows.RegistryRowsFinancialControlling.RegistryHeader.Customers
        Dim aDocumentNumber As String = aContractRows.RegistryRowsFinancialControlling.RegistryHeader.DocumentNumber

        ViewAttachments.ViewAttachments(Me.View.ObjectSpace, Frame, aCustomersFrom, aCustomers, aDocumentNumber, "", Nothing)

    End Sub

    Private Sub aOpenInvoiceFromContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenInvoiceFromContractRows.Execute

        ' If the row has no linked invoice row, the failing lines are skipped and ViewAttachments receives
        ' Nothing for the missing values.
        On Error Resume Next

        Dim aContractRows As ContractRows = Me.View.SelectedObjects(0)
        Dim aCustomersFrom As CustomersFrom = aContractRows.InvoiceRows.InvoiceHeader.CustomersFrom
        Dim aCustomers As Customers = aContractRows.InvoiceRows.InvoiceHeader.Customers
        Dim aDocumentNumber As String = aContractRows.InvoiceRows.InvoiceHeader.DocumentNumber
        Dim aDocumentNumberProforma As String = aContractRows.InvoiceRows.InvoiceHeader.DocumentNumberProforma

        ViewAttachments.ViewAttachments(Me.View.ObjectSpace, Frame, aCustomersFrom, aCustomers, aDocumentNumber, aDocumentNumberProforma, Nothing)

    End Sub

    ''' <summary>
    ''' Opens a preview of the certificate-of-contract report for the selected row. The report
    ''' layout is the one set on the contract template, filtered to this certificate's document
    ''' number.
    ''' </summary>
    Private Sub aOpenCOCFromContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenCOCFromContractRows.Execute

        ' If any link from the row to the template's report is missing, the statements that fail
        ' are skipped, the variables remain Nothing, and the check below ends the handler.
        On Error Resume Next

        Dim aContract As ContractRows = Me.View.SelectedObjects(0)
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim aCertificateofContractHeader As CertificateofContractHeader = aContract.CertificateofContractRows.CertificateofContractHeader
        ' The final True makes FindObject also consider report objects that are pending in this
        ' object space and not yet committed.
        Dim ReportData As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", aCertificateofContractHeader.Contracts.ContractTemplate.COC_ReportData.Oid), True)
        If ReportData Is Nothing Or aCertificateofContractHeader Is Nothing Then Exit Sub
        Frame.GetController(Of ReportServiceController).ShowPreview(ReportData, CriteriaOperator.Parse("CertificateofContractHeader.DocumentNumber =?", aCertificateofContractHeader.DocumentNumber), True)

    End Sub

    ''' <summary>
    ''' Adds a contract row to the master contract of this nested list view. The new row is created
    ''' in a separate object space, so it can be edited and saved from its own detail view.
    ''' </summary>
    Private Sub aNewContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aNewContractRows.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim nos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aContract As Contracts
        ' The master contract is read through the list's PropertyCollectionSource, so this handler
        ' works only when the list is shown as a property of a contract.
        aContract = os.GetObjectByKey(Of Contracts)(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject.Oid)

        Dim aNewContractRows As ContractRows
        aNewContractRows = nos.CreateObject(Of ContractRows)()
        aNewContractRows.Contracts = nos.GetObject(aContract)

        ' The new row's currency is set from the contract's currency when the contract has one.
        If aContract.CurrencyName IsNot Nothing Then
            aNewContractRows.CurrencyName = nos.GetObject(aContract.CurrencyName)
        End If

        ' True makes the new detail view a root view, so it handles the save of the separate
        ' object space.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(nos, "ContractRows_DetailView", True, aNewContractRows)
    End Sub

    ''' <summary>
    ''' Returns a signed contract to the Preparation state. Checks run in order: a missing selection
    ''' is rejected before the state check.
    ''' </summary>
    Private Sub aBackToEditableSignedContract_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToEditableSignedContract.Execute
        Try
            Dim os As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
            Dim ocon As Contracts = TryCast(Me.View.SelectedObjects(0), Contracts)

            If ocon Is Nothing Then Throw New Exception("*Nics kiválasztott szerződés!")
            If Not ocon.State = State.Signed Then Throw New Exception("*A kiválasztott szerződés nem aláírt állapotban van!")

            ocon.State = State.Preparation
            os.CommitChanges()


        Catch ex As Exception
            ' Both rule failures and any error from the commit are shown as a critical message
            ' box, with a localized caption, instead of being passed on.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the contract-data popup with a blank ContractModifyData object in its own object
    ''' space, shown through the ContractModifyData_DetailView layout as a non-root view.
    ''' </summary>
    Private Sub aModifyContractData_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aModifyContractData.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aContractModifyData As ContractModifyData = os.CreateObject(Of ContractModifyData)()
        e.View = Application.CreateDetailView(os, "ContractModifyData_DetailView", False, aContractModifyData)

    End Sub
End Class
