' Tracks the selected objects in contract and contract-row list views, guards contract-row
' deletion, and drives three popup actions: cloning contract rows on a schedule, generating
' proforma invoices from selected rows, and preparing a contract clone dialog. The
' SelectionChanged handlers copy the view's selected objects into the shared _selection list
' unless _noselect is set. The invoice and contract-clone parameter handlers set _noselect, so
' later selection changes cannot overwrite the list while their popup is open. Every Cancel
' handler and the invoice Execute clear the flag again. Parameter objects are shown in detail
' views, and Execute handlers read them back from e.PopupWindow.View.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Validation

Imports System.Windows.Forms
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo

Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Editors
Imports AlroNix.[Module].BusinessObjects

Partial Public Class ContractsVC
    Inherits ViewController



    ''' <summary>
    ''' Runs before a contract row is deleted and refuses the delete while dependent records still
    ''' point at the row; which links count depends on whether the contract template is for payables
    ''' or receivables.
    ''' </summary>
    Public Sub DeleteAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim osp As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim obj As ContractRows = TryCast(View.CurrentObject, ContractRows)

        If obj IsNot Nothing Then
            If obj.Contracts.ContractTemplate.PartnerType = ePartnerType.ePayabels Then
                ' Both e.Cancel and the exception are set, so the delete stops and the message
                ' reaches the user; either a linked certificate or a linked financial-controlling
                ' registry row blocks it.
                If obj.CertificateofContractRows IsNot Nothing Then e.Cancel = True : Throw New Exception("*Ehhez a szerződési sorhoz aktív teljesítési igazolás van rendelve !")
                If obj.RegistryRowsFinancialControlling IsNot Nothing Then e.Cancel = True : Throw New Exception("*Ehhez a szerződési sorhoz aktív számla igazolás van rendelve !")
            ElseIf obj.Contracts.ContractTemplate.PartnerType = ePartnerType.eReceivables Then
                ' InvoiceRows is the link written at the end of
                ' aGenerateInvoicefromContractsRows_Execute, so a receivable row that has been
                ' invoiced cannot be deleted here.
                If obj.InvoiceRows IsNot Nothing Then e.Cancel = True : Throw New Exception("*Ehhez a szerződési sorhoz aktív számla van rendelve !")
                If obj.InvoiceRowsAdvance IsNot Nothing Then e.Cancel = True : Throw New Exception("*Ehhez a szerződési sorhoz aktív számla van rendelve !")

                Dim invoiceregistry As RegistryRowsFinancialControlling
                Dim ContractRowsInvoiceFinancialControllingCollection As XPCollection(Of RegistryRowsFinancialControlling)
                ' Finds registry rows that re-invoice this contract row and clears that reference
                ' in the view's own session, so they stop pointing at the row being removed.
                ContractRowsInvoiceFinancialControllingCollection = New XPCollection(Of RegistryRowsFinancialControlling)(osp.Session, CriteriaOperator.Parse("ReInvoice_ContractRows.Oid=?", obj.Oid))
                For Each invoiceregistry In ContractRowsInvoiceFinancialControllingCollection
                    invoiceregistry.ReInvoice_ContractRows = Nothing
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds _selection from the current selection, but only for the listed invoice list views,
    ''' any view whose Id starts with "Contracts_ListView_", and the final-invoice rows view; other
    ''' views leave it untouched.
    ''' </summary>
    Private Sub view_SelectionChanged(sender As Object, e As EventArgs)
        If View Is Nothing Then Return
        If View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Or View.Id = "ContractRows_ListView_Invoice_MileStone" Or View.Id = "ContractRows_ListView_Invoice_Advance" Or View.Id = "ContractRows_ListView_Invoice_CustomRate" Or View.Id = "ContractProductRows_ListView_Invoice" Then
            If Not _noselect Then
                _selection.Clear()
                ' The typed For Each casts each selected object to ContractRows, so an object of
                ' another type in these views raises a cast error.
                For Each obj As ContractRows In View.SelectedObjects
                    _selection.Add(obj)
                Next
            End If
        End If
        ' Like matches any view Id beginning with "Contracts_ListView_", so every such contracts
        ' list view feeds Contracts objects into _selection.
        If View.Id Like "Contracts_ListView_*" Then
            If Not _noselect Then
                _selection.Clear()
                For Each obj As Contracts In View.SelectedObjects
                    _selection.Add(obj)
                Next
            End If
        End If
        If View.Id = "ContractRowsToFinalInvoice_InvoiceRows_ListView" Then
            If Not _noselect Then
                _selection.Clear()
                For Each obj As InvoiceRows In View.SelectedObjects
                    _selection.Add(obj)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Narrower variant that only reacts to contracts list views; both conditions are evaluated
    ''' because And does not short-circuit.
    ''' </summary>
    Private Sub view_SelectionChanged2(sender As Object, e As EventArgs)
        If View.Id Like "Contracts_ListView_*" And Not _noselect Then
            _selection.Clear()
            For Each obj As Contracts In View.SelectedObjects
                _selection.Add(obj)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Clears _noselect so selection tracking resumes after the popup closes without running.
    ''' </summary>
    Private Sub aCloneContractsRows_Cancel(sender As Object, e As System.EventArgs) Handles aCloneContractsRows.Cancel
        _noselect = False
    End Sub


    ''' <summary>
    ''' Builds the clone-schedule parameter object in a fresh object space and shows it. The
    ''' defaults are monthly on the e1 day with Monday as the weekday, and ActionCount 1 produces a
    ''' single copy per selected row.
    ''' </summary>
    Private Sub aCloneContractsRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCloneContractsRows.CustomizePopupWindowParams
        Dim osp As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aView As ContractRowsCloneView
        aView = osp.CreateObject(Of ContractRowsCloneView)()

        aView.DayOfExecution = eDayOfMonth.e1
        aView.ActionFrequency = eActionFrequency.eMonthly
        aView.DayOfExecutionInWeek = eDayOfWeek.eMonday

        aView.ActionCount = 1

        e.View = Application.CreateDetailView(osp, "ContractRowsCloneView_DetailView", False, aView)
    End Sub

    ''' <summary>
    ''' Creates aRow.ActionCount copies of every selected contract row, each copy dated a number of
    ''' periods after its source row's DateExecution according to the chosen frequency.
    ''' </summary>
    Private Sub aCloneContractsRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCloneContractsRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' Clones are written through a separate UnitOfWork on the same data layer, so they are
        ' committed apart from the view's unsaved changes; this is why the parent view is
        ' refreshed afterwards.
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim ContractRows1, ContractRows2, ContractRows3 As ContractRows
        Dim Ido As DateTime
        Dim newIdo As DateTime
        Dim tt As Long

        Dim aRow As ContractRowsCloneView = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractRowsCloneView)
        For Each ContractRows3 In e.SelectedObjects
            ' Selected objects belong to the view's session, so each is reloaded into the unit of
            ' work by Oid before its properties are copied.
            ContractRows1 = uow.GetObjectByKey(Of ContractRows)(ContractRows3.Oid)
            ' Runs ActionCount times per source row; a count of zero or less creates no copies.
            For i As Long = 1 To aRow.ActionCount
                ContractRows2 = New ContractRows(uow)
                ' Ido is taken once per source row, so copy i is offset i periods from the source
                ' date rather than from the previous copy.
                If i = 1 Then Ido = ContractRows1.DateExecution
                ContractRows2.Contracts = ContractRows1.Contracts
                ContractRows2.Controlling = ContractRows1.Controlling
                ContractRows2.CurrencyName = ContractRows1.CurrencyName
                ContractRows2.CurrencyRate = ContractRows1.CurrencyRate
                ContractRows2.Description = ContractRows1.Description
                ContractRows2.NettoPriceDEV = ContractRows1.NettoPriceDEV
                ContractRows2.NettoPriceHUF = ContractRows1.NettoPriceHUF
                ContractRows2.PaymentOption = ContractRows1.PaymentOption
                ContractRows2.QTT = ContractRows1.QTT
                ContractRows2.QualityOption = ContractRows1.QualityOption
                ContractRows2.ShipmentOption = ContractRows1.ShipmentOption
                ContractRows2.ShortName = ContractRows1.ShortName
                ContractRows2.Units = ContractRows1.Units
                ContractRows2.ContractRowsType = ContractRows1.ContractRowsType
                ' This copied date is replaced by the computed schedule date before commit.
                ContractRows2.DateExecution = ContractRows1.DateExecution
                ContractRows2.MileStone = ContractRows1.MileStone
                ContractRows2.VAT = ContractRows1.VAT
                ContractRows2.UniqueObjects = ContractRows1.UniqueObjects
                ContractRows2.CostHolder = ContractRows1.CostHolder
                ContractRows2.CostPlace = ContractRows1.CostPlace
                ContractRows2.JobNumberObjects = ContractRows1.JobNumberObjects

                ' Daily copies land i days after the source date and ignore the day-of-month
                ' setting.
                If aRow.ActionFrequency = eActionFrequency.eDaily Then newIdo = DateAdd(DateInterval.Day, i, Ido)
                If aRow.ActionFrequency = eActionFrequency.eMonthly Then
                    If aRow.DayOfExecution = eDayOfMonth.eLastDay Then
                        ' Adds i+1 months, goes back to the first of that month and subtracts a
                        ' day, giving the last day of the month i months ahead; for 15 Jan and i=1
                        ' this is 15 Mar, then 1 Mar, then the end of February.
                        newIdo = DateAdd(DateInterval.Month, (i + 1), Ido)
                        newIdo = DateAdd(DateInterval.Day, -1, CDate(Year(newIdo) & "/" & Month(newIdo) & "/" & "01"))
                    Else
                        ' DateAdd clamps to the month's length, so 31 Jan plus one month becomes
                        ' the last day of February before the day is applied.
                        newIdo = DateAdd(DateInterval.Month, i, Ido)
                        ' Keeps the month reached and replaces the day with DayOfExecution, capped at
                        ' the last day of that month.
                        newIdo = ApplyDayOfMonth(newIdo, aRow.DayOfExecution)
                    End If
                End If
                If aRow.ActionFrequency = eActionFrequency.eWeekly Then


                    ' The offset is DayOfExecutionInWeek's numeric value minus the VB weekday
                    ' number of Ido (Sunday is 1), plus one; for a Wednesday (4) and an enum value
                    ' of 2 it is 2-4+1 = -1, so the copy falls one day before the same weekday i
                    ' weeks later.
                    tt = aRow.DayOfExecutionInWeek - DatePart(DateInterval.Weekday, Ido)

                    tt = tt + 1
                    newIdo = DateAdd(DateInterval.WeekOfYear, i, Ido)

                    newIdo = DateAdd(DateInterval.Day, tt, newIdo)
                End If

                If aRow.ActionFrequency = eActionFrequency.eTwoWeekly Then


                    tt = aRow.DayOfExecutionInWeek - DatePart(DateInterval.Weekday, Ido)

                    tt = tt + 1
                    ' Same weekday shift as the weekly case, but stepping 2*i weeks.
                    newIdo = DateAdd(DateInterval.WeekOfYear, i * 2, Ido)

                    newIdo = DateAdd(DateInterval.Day, tt, newIdo)
                End If

                If aRow.ActionFrequency = eActionFrequency.eQuarter Then

                    ' A quarter step adds three months per copy; the day is then set from
                    ' DayOfExecution as in the monthly case.
                    newIdo = DateAdd(DateInterval.Quarter, i, Ido)
                    newIdo = ApplyDayOfMonth(newIdo, aRow.DayOfExecution)
                End If
                If aRow.ActionFrequency = eActionFrequency.eYear Then

                    newIdo = DateAdd(DateInterval.Year, i, Ido)
                    newIdo = ApplyDayOfMonth(newIdo, aRow.DayOfExecution)

                End If
                ' Only the computed date differs from the source; all other copied fields are
                ' identical.
                ContractRows2.DateExecution = newIdo
            Next
        Next
        ' All copies for all selected rows are committed together in one transaction at the end.
        uow.CommitChanges()
        End Using


        ' The refresh only happens when the controller runs in a nested frame, such as a list
        ' inside a contract's detail view; otherwise the view is not reloaded.
        Dim os2 As NestedFrame = TryCast(Frame, NestedFrame)
        If os2 IsNot Nothing Then
            Dim view1 As DevExpress.ExpressApp.View = os2.View
            view1.ObjectSpace.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Keeps year and month and uses the enum's numeric value as the day, capped at the month's
    ''' length; an enum value of 31 applied to a date in April gives 30 April, and eLastDay always
    ''' gives the last day.
    ''' </summary>
    Private Shared Function ApplyDayOfMonth(d As DateTime, day As eDayOfMonth) As DateTime
        Dim last As Integer = DateTime.DaysInMonth(d.Year, d.Month)
        If day = eDayOfMonth.eLastDay Then Return New DateTime(d.Year, d.Month, last)
        Return New DateTime(d.Year, d.Month, Math.Min(CInt(day), last))
    End Function


    ''' <summary>
    ''' Clears the flag set when this popup opened, so selection tracking resumes after a cancel.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRows_Cancel(sender As Object, e As System.EventArgs) Handles aGenerateInvoicefromContractsRows.Cancel
        _noselect = False
    End Sub


    ''' <summary>
    ''' Creates the invoice parameter object in the view's object space, commits it, and reopens it
    ''' in a new object space for the popup; it needs at least one item in _selection.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGenerateInvoicefromContractsRows.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim us As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        Dim aModel As ContractsRowsToInvoice = os.CreateObject(Of ContractsRowsToInvoice)()
        aModel.Description = ""
        aModel.CurrencyRate = 1
        aModel.DateExecution = GeneralFunction.GetSQLTime(os.Session)
        aModel.BankInformation = Nothing
        ' Only the first selected row is stored on the parameter object; Execute still invoices
        ' every row in _selection.
        aModel.ContractRows = _selection(0)
        ' Freezes _selection so that selection changes while the popup is open do not alter the
        ' rows Execute will invoice.
        _noselect = True

        aModel.Save()
        os.CommitChanges()


        ' The committed object is fetched into the popup's separate object space so the dialog
        ' edits its own copy.
        Dim aModelInUs As ContractsRowsToInvoice = us.GetObject(aModel)
        e.View = Application.CreateDetailView(us, "ContractsRowsToInvoice_DetailView", False, aModelInUs)


    End Sub


    ''' <summary>
    ''' Turns the rows in _selection into proforma invoices: rows are sorted, adjacent rows with the
    ''' same issuer, customer, execution day, currency and payment option share one InvoiceHeader,
    ''' and every row gets one InvoiceRows line. Each contract row is then linked back to its line.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateInvoicefromContractsRows.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' The criteria 1=2 matches nothing, giving an empty session collection that is then filled
        ' by hand from _selection.
        Dim SelectedObjectsAdvance As XPCollection(Of ContractRows) _
        = New XPCollection(Of ContractRows)(os.Session, CriteriaOperator.Parse("1=2"))

        Dim aModel As ContractsRowsToInvoice = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice)

        Dim co As ContractRows
        Dim cot As ContractRows

        Dim inv As InvoiceRows

        Dim aInvoicerows As New ArrayList

        ' Errors jump to Hiba, which either resumes at the next statement or restores state and
        ' rethrows.
        On Error GoTo Hiba


        ' Persistence validation is switched off for the intermediate commits below and switched
        ' back on at the end and in the error handler.
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)


        ' Rows from _selection are fetched into the view's object space so the new invoice rows
        ' and headers can reference them.
        For Each co In _selection
            cot = os.GetObject(co)
            SelectedObjectsAdvance.Add(cot)
        Next

        aInvoicerows.Clear()
        _noselect = False


        Dim sgs As New SortingCollection


        ' The sort puts rows that can share a header next to each other; the grouping loop only
        ' merges neighbouring rows, so without this order matching rows would be split across
        ' headers.
        sgs.Add(New SortProperty("Contracts.CustomersFrom.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))

        sgs.Add(New SortProperty("Contracts.Customers.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))

        sgs.Add(New SortProperty(CriteriaOperator.Parse("GetDate(DateExecution)"), DevExpress.Xpo.DB.SortingDirection.Ascending))
        sgs.Add(New SortProperty("CurrencyName.ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending))
        sgs.Add(New SortProperty("PaymentOption.ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending))

        SelectedObjectsAdvance.Sorting = sgs
        Dim i As Long = 0

        Dim egyezik As Boolean = False

        Dim vanmeg As Boolean = True
        Dim NG As NumberGenerator

        ' Each pass creates one header from the row at index i and consumes rows until the
        ' grouping keys change or the list ends.
        While vanmeg
            Dim WholeLandanexInvoiceHeader As InvoiceHeader = DirectCast(os.CreateObject(GetType(InvoiceHeader)), InvoiceHeader)

            WholeLandanexInvoiceHeader.PaymentOption = SelectedObjectsAdvance(i).PaymentOption
            WholeLandanexInvoiceHeader.ShipmentOption = SelectedObjectsAdvance(i).ShipmentOption

            ' Advance rows use the template's advance invoice type; all other rows use its normal
            ' invoice type.
            If SelectedObjectsAdvance(i).ContractRowsType = eContractRowsType.eAdvance Then
                WholeLandanexInvoiceHeader.InvoiceType = SelectedObjectsAdvance(i).Contracts.ContractTemplate.InvoiceTypeAdvanced
            Else
                WholeLandanexInvoiceHeader.InvoiceType = SelectedObjectsAdvance(i).Contracts.ContractTemplate.InvoiceType
            End If

            ' A proforma number is drawn only when the invoice type has a proforma number
            ' generator; otherwise DocumentNumberProforma is left unset.
            If WholeLandanexInvoiceHeader.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                NG = WholeLandanexInvoiceHeader.InvoiceType.NumberGeneratorProforma

                WholeLandanexInvoiceHeader.DocumentNumberProforma = NG.GetNewNumber(NG, "", "")


            End If
            WholeLandanexInvoiceHeader.IsProforma = True
            WholeLandanexInvoiceHeader.IsEditable = False

            WholeLandanexInvoiceHeader.CustomersFrom = SelectedObjectsAdvance(i).Contracts.CustomersFrom
            WholeLandanexInvoiceHeader.Customers = SelectedObjectsAdvance(i).Contracts.Customers
            WholeLandanexInvoiceHeader.Description = os.GetObject(aModel.Description)
            WholeLandanexInvoiceHeader.CurrencyName = SelectedObjectsAdvance(i).CurrencyName
            WholeLandanexInvoiceHeader.CurrencyRate = os.GetObject(aModel.CurrencyRate)
            WholeLandanexInvoiceHeader.BankInformation = os.GetObject(aModel.BankInformation)


            ' Customer and issuer names, addresses and VAT numbers are written to the header as
            ' text at generation time, so the header keeps these values as they were then.
            WholeLandanexInvoiceHeader.Saved_Customers_Name = SelectedObjectsAdvance(i).Contracts.Customers.Name.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_Address_Country = SelectedObjectsAdvance(i).Contracts.Customers.Address1.Country.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_Address_ZipPostal = SelectedObjectsAdvance(i).Contracts.Customers.Address1.ZipPostal.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_Address_Street = SelectedObjectsAdvance(i).Contracts.Customers.Address1.Street.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_Address_City = SelectedObjectsAdvance(i).Contracts.Customers.Address1.City.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_Address_StateProvince = SelectedObjectsAdvance(i).Contracts.Customers.Address1.StateProvince.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_VATNumber = SelectedObjectsAdvance(i).Contracts.Customers.VATNumber.ToString()
            WholeLandanexInvoiceHeader.Saved_Customers_VATNumberEU = SelectedObjectsAdvance(i).Contracts.Customers.VATNumberEU.ToString()


            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Name = SelectedObjectsAdvance(i).Contracts.CustomersFrom.Name.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = SelectedObjectsAdvance(i).Contracts.CustomersFrom.Address1.ZipPostal.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Address_Street = SelectedObjectsAdvance(i).Contracts.CustomersFrom.Address1.Street.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Address_City = SelectedObjectsAdvance(i).Contracts.CustomersFrom.Address1.City.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Address_StateProvince = SelectedObjectsAdvance(i).Contracts.CustomersFrom.Address1.StateProvince.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_VATNumber = SelectedObjectsAdvance(i).Contracts.CustomersFrom.VATNumber.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_VATNumberEU = SelectedObjectsAdvance(i).Contracts.CustomersFrom.VATNumberEU.ToString()

            ' Bank details come from the bank chosen in the popup, not from the issuer record.
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Bank_ShortName = WholeLandanexInvoiceHeader.BankInformation.FullBankAccount.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Bank_IBAN = WholeLandanexInvoiceHeader.BankInformation.IBAN.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = WholeLandanexInvoiceHeader.BankInformation.SWIFT.ToString()
            WholeLandanexInvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = WholeLandanexInvoiceHeader.BankInformation.AccountNumber.ToString()


            ' Milestone rows take the execution date entered in the popup; all other rows keep
            ' their own execution date.
            If SelectedObjectsAdvance(i).ContractRowsType = eContractRowsType.eMileStone Then
                WholeLandanexInvoiceHeader.DateExecution = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice).DateExecution
            Else
                WholeLandanexInvoiceHeader.DateExecution = SelectedObjectsAdvance(i).DateExecution
            End If

            ' Continuous payment makes the due date equal the execution date; otherwise PayDay
            ' days are added to the creation or execution date, so an execution date of the 10th
            ' with PayDay 8 is due on the 18th.
            If WholeLandanexInvoiceHeader.PaymentOption.PayMode = ePayMode.InContinuous Then
                WholeLandanexInvoiceHeader.DatePayment = WholeLandanexInvoiceHeader.DateExecution
            Else
                If WholeLandanexInvoiceHeader.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                    WholeLandanexInvoiceHeader.DatePayment = WholeLandanexInvoiceHeader.DateCreated.AddDays(WholeLandanexInvoiceHeader.PaymentOption.PayDay)
                Else
                    WholeLandanexInvoiceHeader.DatePayment = WholeLandanexInvoiceHeader.DateExecution.AddDays(WholeLandanexInvoiceHeader.PaymentOption.PayDay)
                End If

            End If


            WholeLandanexInvoiceHeader.CurrencyName = SelectedObjectsAdvance(i).CurrencyName

            ' Inner loop that adds one invoice line per contract row for the current header.
            Do

                inv = os.CreateObject(Of InvoiceRows)()
                inv.Description = SelectedObjectsAdvance(i).Description
                inv.QTT = SelectedObjectsAdvance(i).QTT
                inv.QualityOption = SelectedObjectsAdvance(i).QualityOption
                inv.VAT = SelectedObjectsAdvance(i).VAT
                inv.Units = SelectedObjectsAdvance(i).Units
                inv.ShortName = SelectedObjectsAdvance(i).ShortName

                ' Foreign-currency lines get the forint price as the foreign net price times the
                ' popup's rate, rounded to two decimals away from zero; 3 × 1.2345 = 3.7035 gives
                ' 3.70.
                If WholeLandanexInvoiceHeader.CurrencyName.ShortName <> "HUF" Then
                    inv.ListPriceHUF = Math.Round(SelectedObjectsAdvance(i).NettoPriceDEV * aModel.CurrencyRate, 2, MidpointRounding.AwayFromZero)
                Else
                    inv.ListPriceHUF = SelectedObjectsAdvance(i).NettoPriceHUF
                End If
                inv.ListPriceDEV = SelectedObjectsAdvance(i).NettoPriceDEV
                inv.ContractRows = SelectedObjectsAdvance(i)
                inv.InvoiceHeader = WholeLandanexInvoiceHeader

                inv.Save()
                aInvoicerows.Add(inv)

                ' After the last row both loops end; otherwise i advances and the next row is
                ' compared with the previous one.
                If i = SelectedObjectsAdvance.Count - 1 Then
                    vanmeg = False
                    Exit Do
                End If

                i = i + 1
                ' Issuer and customer are compared by object identity with Is, so two different
                ' partner objects with the same name still start a new header.
                egyezik = (SelectedObjectsAdvance(i - 1).Contracts.CustomersFrom Is SelectedObjectsAdvance(i).Contracts.CustomersFrom And SelectedObjectsAdvance(i - 1).Contracts.Customers Is SelectedObjectsAdvance(i).Contracts.Customers)
            Loop While egyezik And SelectedObjectsAdvance(i - 1).DateExecution.Date = SelectedObjectsAdvance(i).DateExecution.Date And SelectedObjectsAdvance(i - 1).CurrencyName Is SelectedObjectsAdvance(i).CurrencyName And SelectedObjectsAdvance(i - 1).PaymentOption Is SelectedObjectsAdvance(i).PaymentOption


            ' The header is committed before RecalculateInvoice and again after it, so each
            ' finished group is stored before the next one is built.
            WholeLandanexInvoiceHeader.Save()
            os.CommitChanges()


            WholeLandanexInvoiceHeader.RecalculateInvoice(WholeLandanexInvoiceHeader, os)

            os.CommitChanges()

        End While

        ' Each contract row now points at its invoice line; this link is what
        ' DeleteAction_Executing checks on receivable rows.
        For Each inv In aInvoicerows
            cot = inv.ContractRows
            cot.InvoiceRows = inv
            cot.Save()
        Next
        os.CommitChanges()
        _noselect = False
        ' Restores validation only on the success path; the error handler repeats this before
        ' rethrowing.
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)

        Exit Sub


' Error 91 (object reference not set) and error 13 (type mismatch) resume at the following
' statement, so a missing partner field or address part is skipped and generation continues.
Hiba:

        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        ' Any other error resets _noselect and validation, then rethrows; headers committed before
        ' the failure remain in the database.
        Dim hibaEx As Exception = Err.GetException()
        _noselect = False
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        Throw hibaEx

    End Sub


    ''' <summary>
    ''' Clears the flag set when the contract clone popup opened, so selection tracking resumes.
    ''' </summary>
    Private Sub aCloneSelectedContracts_Cancel(sender As Object, e As System.EventArgs) Handles aCloneSelectedContracts.Cancel
        _noselect = False

    End Sub


    ''' <summary>
    ''' Prepares the contract clone dialog the same way as the invoice popup: the parameter object
    ''' is committed in the view's space and then shown from a new object space.
    ''' </summary>
    Private Sub aCloneSelectedContracts_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCloneSelectedContracts.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)

        Dim us As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aModel As ContractsCloneView = os.CreateObject(Of ContractsCloneView)()

        _noselect = True
        ' The dialog is told whether more than one contract is selected, based on the frozen
        ' _selection list.
        If _selection.Count > 1 Then
            aModel.IsMultipleSelection = True
        Else
            aModel.IsMultipleSelection = False
        End If

        aModel.Save()
        os.CommitChanges()


        Dim aModelInUs As ContractsCloneView = us.GetObject(aModel)
        e.View = Application.CreateDetailView(us, "ContractsCloneView_DetailView", False, aModelInUs)
    End Sub


End Class
