' Handlers for the contract actions: cloning contracts, building proforma invoices from contract
' rows, and moving a contract between states. The clone and invoice handlers read the popup's
' parameter object, work in the view's object space and commit there. Both switch off the
' persistence validation controller while they run and switch it back on at the end. The invoice
' popup sets _noselect to True when it opens, and both cancel and execute reset it to False. The
' state actions set State, sometimes assign a number or date stamp, commit and close the view.
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Data.Filtering
Imports SELNOTRA.Module.BusinessObjects
Imports AlroNix.Module.BusinessObjects
Imports System.Data.SqlClient
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.UI
Imports System

Partial Public Class ContractsVC
    Inherits ViewController
    ''' <summary>
    ''' Copies each selected contract into a new contract in Preparation state, optionally with all
    ''' of its rows. Validation is switched off under the key "" for the whole run, and the Finally
    ''' block switches it back on even when the template check throws.
    ''' </summary>
    Private Sub aCloneSelectedContracts_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aCloneSelectedContracts.Execute
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim os2 As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Try

        ' The popup's detail view holds one ContractsCloneView object with the clone options.
        Dim cloneCriteria As ContractsCloneView = CType(e.PopupWindow.View.SelectedObjects(0), ContractsCloneView)

        ' A template is required because the new document number comes from its number generator;
        ' without one nothing is created and the exception below is raised after a rollback.
        If cloneCriteria.ContractTemplate IsNot Nothing Then
            For i As Integer = 0 To _selection.Count - 1
                ' Reloads the source contract by Oid in the view's object space, so the copy and
                ' the source share one unit of work.
                Dim contractClone As Contracts = os.GetObjectByKey(Of Contracts)(TryCast(_selection(i), Contracts).Oid)
                Dim newContract As Contracts = os.CreateObject(Of Contracts)()
                ' The selling party and template always come from the popup, not from the source
                ' contract.
                newContract.CustomersFrom = os.GetObject(cloneCriteria.CustomersFrom)
                newContract.ContractTemplate = os.GetObject(cloneCriteria.ContractTemplate)
                ' An empty customer in the popup means each copy keeps its source contract's
                ' customer.
                If cloneCriteria.Customers IsNot Nothing Then
                    newContract.Customers = os.GetObject(cloneCriteria.Customers)
                Else
                    newContract.Customers = os.GetObject(contractClone.Customers)
                End If
                newContract.DateClosed = os.GetObject(contractClone.DateClosed)
                newContract.DateCreated = os.GetObject(contractClone.DateCreated)
                newContract.DateExecution = os.GetObject(contractClone.DateExecution)
                newContract.DateExpectClose = os.GetObject(contractClone.DateExpectClose)
                newContract.DatePreContractSigned = os.GetObject(contractClone.DatePreContractSigned)
                newContract.DateTerminating = os.GetObject(contractClone.DateTerminating)
                newContract.DateWaiting = os.GetObject(contractClone.DateWaiting)
                newContract.DocumentBody = os.GetObject(contractClone.DocumentBody)
                newContract.BankInformation = os.GetObject(contractClone.BankInformation)
                newContract.CurrencyName = os.GetObject(contractClone.CurrencyName)
                newContract.CurrencyName_Invoice = os.GetObject(contractClone.CurrencyName_Invoice)
                newContract.HRResponsible = os.GetObject(contractClone.HRResponsible)
                newContract.JobNumberObjects = os.GetObject(contractClone.JobNumberObjects)
                newContract.ShortName = os.GetObject(contractClone.ShortName)
                ' Every copy starts in Preparation, whatever state the source was in.
                newContract.State = State.Preparation
                ' Each copy draws a fresh number from the chosen template's generator instead of
                ' reusing the source number.
                newContract.DocumentNumber = newContract.ContractTemplate.NumberGenerator.GetNewNumber(newContract.ContractTemplate.NumberGenerator, "", "")
                If cloneCriteria.AreContractRowsClone = True Then
                    ' Finds the source contract's rows by their Contracts reference; each one
                    ' becomes a new row pointing at the new, still uncommitted contract.
                    Dim Crit As CriteriaOperator = CriteriaOperator.Parse("Contracts=?", contractClone)
                    Dim xpCollection1 As XPCollection = os.CreateCollection(GetType(ContractRows), Crit)
                    For Each member As ContractRows In xpCollection1
                        Dim newContractRow As ContractRows = os.CreateObject(Of ContractRows)()
                        newContractRow.Contracts = os.GetObject(newContract)
                        newContractRow.ContractRowsType = os.GetObject(member.ContractRowsType)
                        newContractRow.Controlling = os.GetObject(member.Controlling)
                        newContractRow.CostHolder = os.GetObject(member.CostHolder)
                        newContractRow.CostPlace = os.GetObject(member.CostPlace)
                        newContractRow.CurrencyName = os.GetObject(member.CurrencyName)
                        newContractRow.CurrencyRate = os.GetObject(member.CurrencyRate)
                        newContractRow.DateExecution = os.GetObject(member.DateExecution)
                        newContractRow.Description = os.GetObject(member.Description)
                        newContractRow.MileStone = os.GetObject(member.MileStone)
                        newContractRow.NettoPriceDEV = os.GetObject(member.NettoPriceDEV)
                        newContractRow.NettoPriceHUF = os.GetObject(member.NettoPriceHUF)
                        newContractRow.PaymentOption = os.GetObject(member.PaymentOption)
                        newContractRow.QTT = os.GetObject(member.QTT)
                        newContractRow.QualityOption = os.GetObject(member.QualityOption)
                        newContractRow.ShipmentOption = os.GetObject(member.ShipmentOption)
                        newContractRow.ShortName = os.GetObject(member.ShortName)
                        newContractRow.UniqueObjects = os.GetObject(member.UniqueObjects)
                        newContractRow.Units = os.GetObject(member.Units)
                        newContractRow.VAT = os.GetObject(member.VAT)
                        newContractRow.JobNumberObjects = os.GetObject(member.JobNumberObjects)
                        newContractRow.InvoicePeriod = os.GetObject(member.InvoicePeriod)
                    Next
                End If
            Next
            ' A single commit saves every new contract and row, so none are written until the loop
            ' has finished.
            os.CommitChanges()
        Else
            os.Rollback()
            Throw New System.Exception("*Nincs megadva szerződés sablon!")
        End If

        Finally
            os2.Dispose()
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the selected contract rows into proforma invoices, one invoice per run of consecutive
    ''' rows that share seller, customer, execution date, currency and payment option after sorting.
    ''' Error handling is unstructured: on error 91 or 13 execution resumes at the next statement,
    ''' and any other error switches validation back on and is rethrown.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRowsCustomRate_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aGenerateInvoicefromContractsRowsCustomRate.Execute
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The criterion "1=2" matches no record, so the collection starts empty and holds only the
        ' rows added by hand below.
        Dim _selectionXP As XPCollection(Of ContractRows) = New XPCollection(Of ContractRows)(dataos.Session, CriteriaOperator.Parse("1=2"), New SortProperty() {})
        ' Parameter object created in the popup's own object space by the
        ' CustomizePopupWindowParams handler below.
        Dim p As ContractsRowsToInvoice = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice)
        Dim cr1 As ContractRows
        Dim cr2 As ContractRows
        Dim InvRow As InvoiceRows
        Dim InvRowList As New ArrayList
        Dim smartrow As Boolean = True

        On Error GoTo 1
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        ' Brings each selected row into the view's object space so that the invoices and the
        ' back-links below are saved by the same commits.
        For Each cr2 In _selection
            cr1 = dataos.GetObject(Of ContractRows)(cr2)
            _selectionXP.Add(cr1)
        Next

        InvRowList.Clear()

        _noselect = False

        ' This sort order is what lets grouping compare neighbours only: rows for the same seller,
        ' customer, date, currency and payment option end up next to each other.
        Dim SortCrit As New SortingCollection
        SortCrit.Add(New SortProperty("Contracts.CustomersFrom.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))
        SortCrit.Add(New SortProperty("Contracts.Customers.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))
        SortCrit.Add(New SortProperty(CriteriaOperator.Parse("GetDate(DateExecution)"), DevExpress.Xpo.DB.SortingDirection.Ascending))
        SortCrit.Add(New SortProperty("CurrencyName.ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending))
        SortCrit.Add(New SortProperty("PaymentOption.ShortName", DevExpress.Xpo.DB.SortingDirection.Ascending))
        _selectionXP.Sorting = SortCrit

        Dim i As Long = 0
        Dim firstpass As Boolean = False
        Dim led As Boolean = True
        ' Each pass builds one invoice header starting at row i; led turns False when the last row
        ' has been used.
        Do While led
            Dim newinvoice As InvoiceHeader = CType(dataos.CreateObject(GetType(InvoiceHeader)), InvoiceHeader)
            newinvoice.PaymentOption = _selectionXP(i).PaymentOption
            newinvoice.ShipmentOption = _selectionXP(i).ShipmentOption
            'Number Generators
            If _selectionXP(i).ContractRowsType = eContractRowsType.eAdvance Then
                newinvoice.InvoiceType = _selectionXP(i).Contracts.ContractTemplate.InvoiceTypeAdvanced
            Else
                newinvoice.InvoiceType = _selectionXP(i).Contracts.ContractTemplate.InvoiceTypeCustomRate
            End If
            If newinvoice.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                With newinvoice.InvoiceType.NumberGeneratorProforma
                    newinvoice.DocumentNumberProforma = .GetNewNumber(newinvoice.InvoiceType.NumberGeneratorProforma, "", "")
                End With
            End If
            newinvoice.IsProforma = True
            newinvoice.IsEditable = False
            newinvoice.CustomersFrom = _selectionXP(i).Contracts.CustomersFrom
            newinvoice.Customers = _selectionXP(i).Contracts.Customers
            ' Description, rate and bank come from the popup and are the same for every invoice in
            ' the run; currency, payment option and parties come from the group's first row.
            newinvoice.Description = dataos.GetObject(p.Description)
            newinvoice.CurrencyName = _selectionXP(i).CurrencyName
            newinvoice.CurrencyRate = dataos.GetObject(p.CurrencyRate)
            newinvoice.BankInformation = dataos.GetObject(p.BankInformation)
            ' The parties' names, addresses, VAT numbers and bank details are copied onto the
            ' invoice as text when it is generated.
            newinvoice.Saved_Customers_Name = _selectionXP(i).Contracts.Customers.Name.ToString
            newinvoice.Saved_Customers_Address_Country = _selectionXP(i).Contracts.Customers.Address1.Country.ToString
            newinvoice.Saved_Customers_Address_ZipPostal = _selectionXP(i).Contracts.Customers.Address1.ZipPostal.ToString
            newinvoice.Saved_Customers_Address_Street = _selectionXP(i).Contracts.Customers.Address1.Street.ToString
            newinvoice.Saved_Customers_Address_City = _selectionXP(i).Contracts.Customers.Address1.City.ToString
            newinvoice.Saved_Customers_Address_StateProvince = _selectionXP(i).Contracts.Customers.Address1.StateProvince.ToString
            newinvoice.Saved_Customers_VATNumber = _selectionXP(i).Contracts.Customers.VATNumber.ToString
            newinvoice.Saved_Customers_VATNumberEU = _selectionXP(i).Contracts.Customers.VATNumberEU.ToString
            newinvoice.Saved_CustomersFrom_Name = _selectionXP(i).Contracts.CustomersFrom.Name.ToString
            newinvoice.Saved_CustomersFrom_Address_ZipPostal = _selectionXP(i).Contracts.CustomersFrom.Address1.ZipPostal.ToString
            newinvoice.Saved_CustomersFrom_Address_Street = _selectionXP(i).Contracts.CustomersFrom.Address1.Street.ToString
            newinvoice.Saved_CustomersFrom_Address_City = _selectionXP(i).Contracts.CustomersFrom.Address1.City.ToString
            newinvoice.Saved_CustomersFrom_Address_StateProvince = _selectionXP(i).Contracts.CustomersFrom.Address1.StateProvince.ToString
            newinvoice.Saved_CustomersFrom_VATNumber = _selectionXP(i).Contracts.CustomersFrom.VATNumber.ToString
            newinvoice.Saved_CustomersFrom_VATNumberEU = _selectionXP(i).Contracts.CustomersFrom.VATNumberEU.ToString
            newinvoice.Saved_CustomersFrom_Bank_ShortName = newinvoice.BankInformation.FullBankAccount.ToString
            newinvoice.Saved_CustomersFrom_Bank_IBAN = newinvoice.BankInformation.IBAN.ToString
            newinvoice.Saved_CustomersFrom_Bank_SWIFT = newinvoice.BankInformation.SWIFT.ToString
            newinvoice.Saved_CustomersFrom_Bank_AccountNumber = newinvoice.BankInformation.AccountNumber.ToString

            ' Milestone rows take the execution date entered in the popup; other rows keep their
            ' own date.
            If _selectionXP(i).ContractRowsType = eContractRowsType.eMileStone Then
                newinvoice.DateExecution = TryCast(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice).DateExecution
            Else
                newinvoice.DateExecution = _selectionXP(i).DateExecution
            End If

            ' Continuous payment makes the due date the execution date. Otherwise PayDay days are
            ' added to the creation or execution date: with PayDay 8 and execution on the 10th,
            ' payment falls on the 18th.
            If newinvoice.PaymentOption.PayMode = ePayMode.InContinuous Then
                newinvoice.DatePayment = newinvoice.DateExecution
            Else
                If newinvoice.PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                    newinvoice.DatePayment = newinvoice.DateCreated.AddDays(newinvoice.PaymentOption.PayDay)
                Else
                    newinvoice.DatePayment = newinvoice.DateExecution.AddDays(newinvoice.PaymentOption.PayDay)
                End If
            End If

            newinvoice.CurrencyName = _selectionXP(i).CurrencyName

            ' Adds one invoice row per contract row until the next sorted row starts a new group
            ' or the rows run out.
            Do
                InvRow = dataos.CreateObject(Of InvoiceRows)()
                InvRow.Description = _selectionXP(i).Description
                InvRow.QTT = _selectionXP(i).QTT
                InvRow.QualityOption = _selectionXP(i).QualityOption
                InvRow.VAT = _selectionXP(i).VAT
                InvRow.Units = _selectionXP(i).Units
                InvRow.ShortName = _selectionXP(i).ShortName
                ' For foreign currency the HUF price is the DEV price times the popup rate,
                ' rounded to 2 decimals: 10 × 392.1256 = 3921.256 gives 3921.26. For HUF the
                ' contract's HUF price is used as it is.
                If newinvoice.CurrencyName.ShortName <> "HUF" Then
                    InvRow.ListPriceHUF = Math.Round((_selectionXP(i).NettoPriceDEV * p.CurrencyRate), 2, MidpointRounding.AwayFromZero)
                Else
                    InvRow.ListPriceHUF = _selectionXP(i).NettoPriceHUF
                End If
                InvRow.ListPriceDEV = _selectionXP(i).NettoPriceDEV
                InvRow.ContractRows = _selectionXP(i)
                InvRow.InvoiceHeader = newinvoice
                InvRow.CostHolder = dataos.GetObject(_selectionXP(i).CostHolder)
                InvRow.Controlling = dataos.GetObject(_selectionXP(i).Controlling)
                InvRow.CostPlace = dataos.GetObject(_selectionXP(i).CostPlace)
                InvRow.JobNumberObjects = dataos.GetObject(_selectionXP(i).JobNumberObjects)
                InvRow.UniqueObjects = dataos.GetObject(_selectionXP(i).UniqueObjects)

                ' Kept so that each contract row can be linked to its invoice row once all
                ' invoices exist.
                InvRowList.Add(InvRow)
                ' The last row closes both loops. i is not advanced, so the comparison below never
                ' indexes past the end.
                If i = _selectionXP.Count - 1 Then
                    led = False
                    Exit Do
                End If
                i = i + 1
                ' For example, with rows A and B for the same customer on the same day and row C
                ' for another customer, A and B share one invoice and the next outer pass starts a
                ' new one at C.
                smartrow = (_selectionXP(i - 1).Contracts.CustomersFrom Is _selectionXP(i).Contracts.CustomersFrom) And (_selectionXP(i - 1).Contracts.Customers Is _selectionXP(i).Contracts.Customers)
            Loop While (smartrow And _selectionXP(i - 1).DateExecution.Date = _selectionXP(i).DateExecution.Date) And (_selectionXP(i - 1).CurrencyName Is _selectionXP(i).CurrencyName) And (_selectionXP(i - 1).PaymentOption Is _selectionXP(i).PaymentOption)

            ' Saves the header and its rows before RecalculateInvoice works on them, then commits
            ' again to keep the recalculated values.
            dataos.CommitChanges()

            newinvoice.RecalculateInvoice(newinvoice, dataos)
            dataos.CommitChanges()
        Loop

        ' Sets the back-reference from each contract row to the invoice row made from it,
        ' committed once at the end.
        For Each InvRow In InvRowList
            cr1 = InvRow.ContractRows
            cr1.InvoiceRows = InvRow
        Next
        dataos.CommitChanges()
        _noselect = False

        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        Return
1:
        ' Error 91 is an unset object reference and 13 is a type mismatch; resuming at the next
        ' statement leaves that field unassigned and carries on.
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        ' Any other error switches validation back on before rethrowing, since the normal exit
        ' path is skipped.
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        Throw Err.GetException()
    End Sub

    ''' <summary>
    ''' Builds the invoice parameters in a separate object space. The defaults are an empty
    ''' description, rate 1, the database server's current time as execution date, and no bank
    ''' account. The first selected row is attached to the parameters.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRowsCustomRate_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGenerateInvoicefromContractsRowsCustomRate.CustomizePopupWindowParams
        _noselect = True
        Dim newos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim p As ContractsRowsToInvoice = newos.CreateObject(Of ContractsRowsToInvoice)()
        p.Description = ""
        p.CurrencyRate = 1
        p.DateExecution = GeneralFunction.GetSQLTime(newos.Session)
        p.BankInformation = Nothing
        p.ContractRows = CType(newos.GetObject(_selection(0)), ContractRows)
        e.View = Application.CreateDetailView(newos, "ContractsRowsToInvoice_DetailView", False, p)

    End Sub

    ''' <summary>
    ''' Cancelling only clears the flag set when the popup opened; nothing is created.
    ''' </summary>
    Private Sub aGenerateInvoicefromContractsRowsCustomRate_Cancel(ByVal sender As Object, ByVal e As EventArgs) Handles aGenerateInvoicefromContractsRowsCustomRate.Cancel
        _noselect = False
    End Sub

    ''' <summary>
    ''' Returns the current contract to Preparation, saves it and closes the view.
    ''' </summary>
    Private Sub aSendBackToEdit_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aSendBackToEdit.Execute
        Dim p As Contracts = TryCast(View.CurrentObject, Contracts)
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        p.State = State.Preparation
        dataos.CommitChanges()
        View.Close()
    End Sub

    ''' <summary>
    ''' Marks the current contract Ready. It draws a number from the template's generator only when
    ''' the document number is still empty, so an existing number is kept.
    ''' </summary>
    Private Sub aMarkAsReady_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aMarkAsReady.Execute
        Dim p As Contracts = TryCast(View.CurrentObject, Contracts)
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        p.State = State.Ready
        If p.DocumentNumber = "" Then
            p.DocumentNumber = p.ContractTemplate.NumberGenerator.GetNewNumber(p.ContractTemplate.NumberGenerator, "", "")
        End If
        dataos.CommitChanges()
        View.Close()
    End Sub

    ''' <summary>
    ''' Same numbering rule as Ready: a contract signed without a number gets one here.
    ''' </summary>
    Private Sub aMarkAsSigned_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aMarkAsSigned.Execute
        Dim p As Contracts = TryCast(View.CurrentObject, Contracts)
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        p.State = State.Signed
        If p.DocumentNumber = "" Then
            p.DocumentNumber = p.ContractTemplate.NumberGenerator.GetNewNumber(p.ContractTemplate.NumberGenerator, "", "")
        End If
        dataos.CommitChanges()
        View.Close()
    End Sub

    ''' <summary>
    ''' Works on the first selected object rather than the current one, and stamps the closing time
    ''' with the local clock.
    ''' </summary>
    Private Sub aMarkAsClosed_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aMarkAsClosed.Execute
        Dim p As Contracts = TryCast(View.SelectedObjects(0), Contracts)
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        p.State = State.Closed
        p.DateClosed = Now
        dataos.CommitChanges()
        View.Close()
    End Sub

    ''' <summary>
    ''' Like closing, this uses the first selected contract and records the local time of the change
    ''' in DateWaiting.
    ''' </summary>
    Private Sub aMarkAsWaiting_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aMarkAsWaiting.Execute
        Dim p As Contracts = TryCast(View.SelectedObjects(0), Contracts)
        Dim dataos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        p.State = State.Waiting
        p.DateWaiting = Now
        dataos.CommitChanges()
        View.Close()
    End Sub

End Class
