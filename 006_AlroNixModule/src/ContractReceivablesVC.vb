' Turns contract rows selected in a receivables list view into invoices. Each selection change
' rebuilds the shared _selection with rows that have one invoice currency, and enables or disables
' the popup action to match. Opening the popup commits a ContractsRowsToInvoice parameter object
' and shows it in a fresh object space. Executing the popup sorts and groups the frozen selection,
' creates one InvoiceHeader with its InvoiceRows per group, links the contract rows back to their
' invoice rows, and then previews the created invoices. The _noselect flag holds _selection fixed
' from popup opening until Execute or Cancel, and _InvoiceHeaderCreated carries the new headers
' from Execute to PrintSelectedInvoices.
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.ServiceModel.Description

Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

Imports DevExpress.ExpressApp.CloneObject
Imports System
Imports System.Collections
Imports DevExpress.ExpressApp.Reports

Partial Public Class ContractReceivablesVC
    Inherits ViewController

    ''' <summary>
    ''' Filled by view_SelectionChanged with rows that all share the first row's invoice currency
    ''' object; element 0 also seeds the popup's parameter object.
    ''' </summary>
    Protected _selection As New ArrayList
    Protected _InvoiceRowsSelection As New ArrayList
    ''' <summary>
    ''' Holds the headers created by the latest Execute run and is cleared when that run starts;
    ''' PrintSelectedInvoices builds its report filter from this list.
    ''' </summary>
    Protected _InvoiceHeaderCreated As New ArrayList

    ''' <summary>
    ''' While True, selection changes leave _selection untouched, so the rows chosen when the popup
    ''' opened are the ones that get invoiced.
    ''' </summary>
    Protected _noselect As Boolean = False

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Each activation first hides the invoice action; only the matching list view turns it
        ' back on below, under the same empty key, so the later value replaces this one.
        Me.Frame.GetController(Of ContractReceivablesVC).aCreateInvoicefromContractRowsReceivables.Active.SetItemValue("", False)
        If Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then
            ' This subscription is paired with the RemoveHandler in OnDeactivated, which uses the
            ' same view id check.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged
            Me.Frame.GetController(Of ContractReceivablesVC).aCreateInvoicefromContractRowsReceivables.Active.SetItemValue("", True)
        End If
        'Lezár - nem szerkeszthető
        If Me.View.Id = "ContractRows_ListView_Invoice_IsProforma" Or Me.View.Id = "ContractRows_ListView_Invoice_Finalized" Then
            ' Proforma and finalized invoice lists are read-only, so the new, open-current-object
            ' and clone commands are switched off.
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
            Me.Frame.GetController(Of ContractReceivablesVC).aCreateInvoicefromContractRowsReceivables.Active.SetItemValue("", False)
        End If
    End Sub
    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim _countCurrency As Int64 = 0
        If View Is Nothing Then
            Return
        End If

        If Me.View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Then
            If _noselect = False Then

                ' The list is rebuilt from scratch on each selection change, so rows deselected
                ' earlier are dropped.
                _selection.Clear()

                For Each _refitem As ContractRows In View.SelectedObjects
                    ' The first selected row fixes the currency that all later rows must match,
                    ' and it enables the action.
                    If _countCurrency = 0 Then
                        _selection.Add(_refitem)
                        _countCurrency += 1
                        Me.Frame.GetController(Of ContractReceivablesVC).aCreateInvoicefromContractRowsReceivables.Enabled.SetItemValue("", True)
                    Else
                        ' Currencies are compared by object identity (Is), not by name. Example:
                        ' rows A and B in EUR and then C in HUF; A and B are added, C clears the
                        ' list, disables the action and stops the scan.
                        If _refitem.Contracts.CurrencyName_Invoice Is (TryCast(_selection(0), ContractRows)).Contracts.CurrencyName_Invoice Then
                            _selection.Add(_refitem)
                            _countCurrency += 1
                        Else
                            _selection.Clear()
                            Me.Frame.GetController(Of ContractReceivablesVC).aCreateInvoicefromContractRowsReceivables.Enabled.SetItemValue("", False)
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub aCreateInvoicefromContractRowsReceivables_Cancel(sender As Object, e As System.EventArgs) Handles aCreateInvoicefromContractRowsReceivables.Cancel

        ' Cancelling the popup lets selection tracking resume on the next change.
        _noselect = False

    End Sub

    Private Sub aCreateInvoicefromContractRowsReceivables_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateInvoicefromContractRowsReceivables.CustomizePopupWindowParams
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim osNewOS As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        ' The parameter object is created and committed in the list view's object space so that
        ' the separate object space opened above can load it; _selection must hold at least one
        ' row, or _selection(0) fails.
        Dim oDest As ContractsRowsToInvoice = os.CreateObject(Of ContractsRowsToInvoice)
        oDest.Description = ""
        oDest.CurrencyRate = 1
        ' The execution date defaults to the database server's time, and the currency rate stays 1
        ' until the user edits it in the popup.
        oDest.DateExecution = GeneralFunction.GetSQLTime(os.Session)
        oDest.BankInformation = Nothing
        oDest.ContractRows = _selection(0)
        ' Freezes _selection from here until Execute or Cancel resets the flag.
        _noselect = True
        oDest.Save()
        os.CommitChanges()

        Dim object_In_NewOS As ContractsRowsToInvoice = osNewOS.GetObject(Of ContractsRowsToInvoice)(oDest)

        ' The popup edits its own copy in osNewOS; Execute reads the entered values back from the
        ' popup view.
        e.View = Application.CreateDetailView(osNewOS, "ContractsRowsToInvoice_DetailView_Receivables", False, object_In_NewOS)

    End Sub

    Private Sub aCreateInvoicefromContractRowsReceivables_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateInvoicefromContractRowsReceivables.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The criterion 1=2 matches nothing, so the collection starts empty and holds only the
        ' rows added from _selection.
        Dim _collection As New DevExpress.Xpo.XPCollection(Of ContractRows)(os.Session, CriteriaOperator.Parse("1=2"))

        ' The popup object supplies the proforma flag, description, currency rate and the
        ' execution date used for milestone rows.
        Dim _invc_to_invoice As ContractsRowsToInvoice = CType(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice)

        Dim _object As ContractRows
        Dim _object_in_NewOS As ContractRows
        Dim _IR As InvoiceRows

        Dim _lines As New ArrayList
        Dim _detailcount As Int64 = 0
        Dim _fristentry As Boolean = False

        ' Errors 91 (object variable not set) and 13 (type mismatch) resume at the next statement,
        ' so a partner without Address1, for example, leaves that Saved_ field unset instead of
        ' stopping the run; any other error reactivates validation and is raised again.
        On Error GoTo ErrHand

        ' Validation stays off while partly filled headers and rows are committed several times;
        ' it is switched back on at the end or in ErrHand.
        Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", False)
        _InvoiceHeaderCreated.Clear()


        For Each _object In _selection
            _object_in_NewOS = os.GetObject(Of ContractRows)(_object)
            _collection.Add(_object_in_NewOS)
        Next

        _lines.Clear()

        _noselect = False

        Dim _InvoiceHeader As InvoiceHeader

        Dim _sorting As New DevExpress.Xpo.SortingCollection()
        'oszd csoportok szerint
        _sorting.Add(New SortProperty("Contracts.CustomersFrom.Name", SortingDirection.Ascending))
        ' The sort keys mirror the grouping test of the inner loop, so that rows of one invoice
        ' end up next to each other; the loop compares only neighbouring rows.
        _sorting.Add(New SortProperty("Contracts.Customers.Name", SortingDirection.Ascending))
        _sorting.Add(New SortProperty("Contracts.BankInformation", SortingDirection.Ascending))
        _sorting.Add(New SortProperty("Contracts.CurrencyName_Invoice.ShortName", SortingDirection.Ascending))
        _sorting.Add(New SortProperty("DateExecution", SortingDirection.Ascending))
        _sorting.Add(New SortProperty("PaymentOption.ShortName", SortingDirection.Ascending))
        _collection.Sorting = _sorting

        Dim _InvoiceRows As InvoiceRows

        ' Each pass of the outer loop builds one header for a run of neighbouring rows, and
        ' _detailcount is the cursor into the sorted collection that both loops share.
        Dim _NoMore = True
        While _NoMore = True
            _InvoiceHeader = os.CreateObject(Of InvoiceHeader)
            _InvoiceHeader.PaymentOption = _collection.Item(_detailcount).PaymentOption
            _InvoiceHeader.ShipmentOption = _collection.Item(_detailcount).ShipmentOption
            ' Advance rows take the template's advance invoice type, and all other rows take its
            ' normal type.
            If _collection.Item(_detailcount).ContractRowsType = eContractRowsType.eAdvance Then
                _InvoiceHeader.InvoiceType = _collection.Item(_detailcount).Contracts.ContractTemplate.InvoiceTypeAdvanced
            Else
                _InvoiceHeader.InvoiceType = _collection.Item(_detailcount).Contracts.ContractTemplate.InvoiceType
            End If
            ' A proforma document number is drawn only when the invoice type has a proforma
            ' generator.
            If _InvoiceHeader.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                Dim invoicetype As NumberGenerator = _InvoiceHeader.InvoiceType.NumberGeneratorProforma
                _InvoiceHeader.DocumentNumberProforma = invoicetype.GetNewNumber(invoicetype, "", "")
            End If
            _InvoiceHeader.IsProforma = _invc_to_invoice.IsProforma
            _InvoiceHeader.IsEditable = False
            _InvoiceHeader.CustomersFrom = _collection.Item(_detailcount).Contracts.CustomersFrom
            _InvoiceHeader.Customers = _collection.Item(_detailcount).Contracts.Customers
            _InvoiceHeader.Description = os.GetObject(Of String)(_invc_to_invoice.Description)
            _InvoiceHeader.CurrencyName = _collection.Item(_detailcount).Contracts.CurrencyName_Invoice
            _InvoiceHeader.CurrencyRate = _invc_to_invoice.CurrencyRate
            _InvoiceHeader.BankInformation = _collection.Item(_detailcount).Contracts.BankInformation
            'Saved a create_invoice időszakából
            _InvoiceHeader.Saved_Customers_Name = _collection.Item(_detailcount).Contracts.Customers.Name.ToString
            ' Customer and supplier addresses and bank details are copied as text, so the invoice
            ' keeps them even if the partner records change later.
            _InvoiceHeader.Saved_Customers_Address_Country = _collection.Item(_detailcount).Contracts.Customers.Address1.Country.ToString
            _InvoiceHeader.Saved_Customers_Address_ZipPostal = _collection.Item(_detailcount).Contracts.Customers.Address1.ZipPostal.ToString
            _InvoiceHeader.Saved_Customers_Address_Street = _collection.Item(_detailcount).Contracts.Customers.Address1.Street.ToString
            _InvoiceHeader.Saved_Customers_Address_City = _collection.Item(_detailcount).Contracts.Customers.Address1.City.ToString
            _InvoiceHeader.Saved_Customers_Address_StateProvince = _collection.Item(_detailcount).Contracts.Customers.Address1.StateProvince.ToString
            _InvoiceHeader.Saved_Customers_VATNumber = _collection.Item(_detailcount).Contracts.Customers.VATNumber.ToString
            _InvoiceHeader.Saved_Customers_VATNumberEU = _collection.Item(_detailcount).Contracts.Customers.VATNumberEU.ToString
            _InvoiceHeader.Saved_CustomersFrom_Name = _collection.Item(_detailcount).Contracts.CustomersFrom.Name.ToString
            _InvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = _collection.Item(_detailcount).Contracts.CustomersFrom.Address1.ZipPostal.ToString
            _InvoiceHeader.Saved_CustomersFrom_Address_Street = _collection.Item(_detailcount).Contracts.CustomersFrom.Address1.Street.ToString
            _InvoiceHeader.Saved_CustomersFrom_Address_City = _collection.Item(_detailcount).Contracts.CustomersFrom.Address1.City.ToString
            _InvoiceHeader.Saved_CustomersFrom_Address_StateProvince = _collection.Item(_detailcount).Contracts.CustomersFrom.Address1.StateProvince.ToString
            _InvoiceHeader.Saved_CustomersFrom_VATNumber = _collection.Item(_detailcount).Contracts.CustomersFrom.VATNumber.ToString
            _InvoiceHeader.Saved_CustomersFrom_VATNumberEU = _collection.Item(_detailcount).Contracts.CustomersFrom.VATNumberEU.ToString

            _InvoiceHeader.Saved_CustomersFrom_Bank_ShortName = _InvoiceHeader.BankInformation.FullBankAccount.ToString
            _InvoiceHeader.Saved_CustomersFrom_Bank_IBAN = _InvoiceHeader.BankInformation.IBAN.ToString
            _InvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = _InvoiceHeader.BankInformation.SWIFT.ToString
            _InvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = _InvoiceHeader.BankInformation.AccountNumber.ToString

            ' Milestone rows take the date entered in the popup, and other rows keep their own
            ' execution date.
            If _collection.Item(_detailcount).ContractRowsType = eContractRowsType.eMileStone Then
                _InvoiceHeader.DateExecution = (CType(e.PopupWindow.View.SelectedObjects(0), ContractsRowsToInvoice)).DateExecution
            Else
                _InvoiceHeader.DateExecution = _collection.Item(_detailcount).DateExecution
            End If

            ' This first payment date is computed before DateCreated is set below; the
            ' recalculation after that assignment gives the value that is kept.
            If _InvoiceHeader.PaymentOption.PayMode = ePayMode.InContinuous Then
                _InvoiceHeader.DatePayment = _InvoiceHeader.DateExecution
            Else
                _InvoiceHeader.DatePayment = _InvoiceHeader.DateCreated.AddDays(_InvoiceHeader.PaymentOption.PayDay)
            End If

            'Devizanem meghatározása
            _InvoiceHeader.CurrencyName = _collection.Item(_detailcount).Contracts.CurrencyName_Invoice

            'Ha uj szamla akkor szamlaszam generálása
            If Not _InvoiceHeader.IsProforma Then _InvoiceHeader.ConnectInfo = _InvoiceHeader.InvoiceType.NumberGenerator.GetNewNumber(_InvoiceHeader.InvoiceType.NumberGenerator, "", "")
            ' For a proforma no invoice number is generated, so DocumentNumber takes whatever
            ' ConnectInfo already holds.
            _InvoiceHeader.DocumentNumber = _InvoiceHeader.ConnectInfo


            _InvoiceHeader.DateCreated = GeneralFunction.GetSQLTime((TryCast(View.ObjectSpace, XPObjectSpace)).Session)
            'Recalculate Devizanem meghatározása
            If _InvoiceHeader.PaymentOption.PayMode = ePayMode.InContinuous Then
                _InvoiceHeader.DatePayment = _InvoiceHeader.DateExecution
            Else
                ' Example: PayDay 8 and a server time on the 10th give a payment date on the 18th;
                ' the InContinuous pay mode uses the execution date instead.
                _InvoiceHeader.DatePayment = _InvoiceHeader.DateCreated.AddDays(_InvoiceHeader.PaymentOption.PayDay)
            End If
            Do
                'Itt indul a sorok legyartasa
                _InvoiceRows = os.CreateObject(Of InvoiceRows)
                _InvoiceRows.InvoiceHeader = _InvoiceHeader

                ' The header's period is overwritten by every row, so the last row of the group
                ' decides it.
                _InvoiceHeader.InvoicePeriod = _collection.Item(_detailcount).InvoicePeriod
                _InvoiceRows.InvoicePeriod = _collection.Item(_detailcount).InvoicePeriod
                _InvoiceRows.CustomsTariffs = _collection.Item(_detailcount).CustomsTariffs
                _InvoiceRows.Description = _collection.Item(_detailcount).Description
                _InvoiceRows.QTT = _collection.Item(_detailcount).QTT
                _InvoiceRows.QualityOption = _collection.Item(_detailcount).QualityOption
                _InvoiceRows.VAT = _collection.Item(_detailcount).VAT
                _InvoiceRows.Units = _collection.Item(_detailcount).Units
                _InvoiceRows.ShortName = _collection.Item(_detailcount).ShortName

                'ha a penznem nem HUF, kiszamoljuk a ListpriceHUf-t
                If _collection.Item(_detailcount).Contracts.CurrencyName.ShortName <> "HUF" Then
                    ' The net foreign price times the popup rate is rounded to whole units with
                    ' midpoints away from zero, so 10.5 at rate 3 gives 31.5, stored as 32. The
                    ' test reads the contract's CurrencyName, not CurrencyName_Invoice.
                    _InvoiceRows.ListPriceHUF = Math.Round(_collection.Item(_detailcount).NettoPriceDEV * _invc_to_invoice.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                Else
                    _InvoiceRows.ListPriceHUF = _collection.Item(_detailcount).NettoPriceHUF
                End If

                _InvoiceRows.ListPriceDEV = _collection.Item(_detailcount).NettoPriceDEV

                _InvoiceRows.ContractRows = _collection.Item(_detailcount)

                _InvoiceRows.Save()
                ' Kept so that the contract rows can be linked back after all headers exist.
                _lines.Add(_InvoiceRows)
                ' Reaching the last index ends both loops; otherwise the cursor moves on, and the
                ' Loop While test compares the new row with the previous one.
                If _detailcount = _collection.Count - 1 Then
                    _NoMore = False
                    Exit Do
                Else
                    _detailcount = _detailcount + 1
                End If
            Loop While (_collection.Item(_detailcount - 1).Contracts.CustomersFrom Is _collection.Item(_detailcount).Contracts.CustomersFrom) And (_collection.Item(_detailcount - 1).Contracts.Customers Is _collection.Item(_detailcount).Contracts.Customers) And (_collection.Item(_detailcount - 1).Contracts.BankInformation Is _collection.Item(_detailcount).Contracts.BankInformation) And (_collection.Item(_detailcount - 1).DateExecution = _collection.Item(_detailcount).DateExecution) And (_collection.Item(_detailcount - 1).CurrencyName Is _collection.Item(_detailcount).CurrencyName) And (_collection.Item(_detailcount - 1).PaymentOption Is _collection.Item(_detailcount).PaymentOption)
            _InvoiceHeader.Save()
            ' The header and its rows are committed before RecalculateInvoice runs on them; the
            ' second commit stores whatever the recalculation changed.
            os.CommitChanges()
            'Recalculate Header
            _InvoiceHeader.RecalculateInvoice(_InvoiceHeader, os)
            'Save
            os.CommitChanges()
            _InvoiceHeaderCreated.Add(_InvoiceHeader)
        End While

        ' Each contract row gets a back-link to its invoice row, and non-HUF contracts also store
        ' the HUF net price and the rate used; one commit after the loop saves them all.
        For Each _IR In _lines
            _object = _IR.ContractRows
            _object.InvoiceRows = _IR
            'ha a penznem nem HUF, kiszamoljuk a NettopriceHUf-t
            If _object.Contracts.CurrencyName.ShortName <> "HUF" Then
                _object.NettoPriceHUF = Math.Round(_object.NettoPriceDEV * _invc_to_invoice.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                _object.CurrencyRate = _invc_to_invoice.CurrencyRate
            End If
            _object.Save()
        Next
        os.CommitChanges()

        _noselect = False
        ' The preview runs only after every header, row and back-link has been committed.
        PrintSelectedInvoices()
        Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", True)
        Exit Sub

ErrHand:
        If (Err.Number()) = 91 Then
            Resume Next
        End If
        If (Err.Number()) = 13 Then
            Resume Next
        End If
        Frame.GetController(Of Validation.PersistenceValidationController).Active.SetItemValue("", True)
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    ''' <summary>
    ''' Previews all headers from the last Execute run with one report, chosen from the first
    ''' header's invoice type and currency.
    ''' </summary>
    Public Sub PrintSelectedInvoices()
        Dim _InvoiceType As InvoiceType
        Dim _currency As CurrencyName
        'Nyomtatási form hozzákapcsolása
        If _InvoiceHeaderCreated.Count > 0 Then
            Dim isHUF As Boolean
            Dim invoiceHeader As InvoiceHeader = (TryCast(_InvoiceHeaderCreated(0), InvoiceHeader))
            _currency = invoiceHeader.CurrencyName
            If invoiceHeader IsNot Nothing Then
                _InvoiceType = invoiceHeader.InvoiceType
                Dim _reportdata As ReportData = _InvoiceType.ReportData
                Dim _reportdata_DEV = _InvoiceType.ReportData_DEV
                Dim _reportdata_DEV_EU = _InvoiceType.ReportData_DEV_EU
                ' The HUF report must be set even when the currency is not HUF; without it,
                ' nothing is shown.
                If _reportdata IsNot Nothing Or invoiceHeader Is Nothing Then
                    ' The filter selects report data whose InvoiceHeader is one of the headers in
                    ' the created list.
                    Dim theInOperator = New InOperator("InvoiceHeader", _InvoiceHeaderCreated)
                    If _currency.ShortName = "HUF" Then
                        Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(_reportdata, theInOperator, True)
                    ElseIf _reportdata_DEV IsNot Nothing Then
                        Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(_reportdata_DEV, theInOperator, True)
                    End If

                End If
            End If
        End If
    End Sub

End Class
