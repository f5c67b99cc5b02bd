' Defines the action handlers of the invoice view controller. They open an invoice's
' general-ledger posting, create corrigendum invoices and full copies of invoices, append stored
' descriptions, and pull one invoice row's values into the header's row_ fields. They also
' generate, open and save invoice PDFs, and unlink contract rows before delete. Handlers that
' build a new invoice do it in a separate object space or UnitOfWork and then show it in a detail
' view, so the current view's unsaved state stays as it was. Handlers that change the selected
' invoice in place write through View.ObjectSpace, and most of them commit that space at the end.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports System.Linq
Imports System.IO
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class InvoiceVC
    Inherits ViewController

    Private Sub aViewGLAccounts_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewGLAccounts.Execute
        ' Does nothing when the selection is empty. Only the first selected invoice is used.
        If View.SelectedObjects.Count > 0 Then
            ' The posting is opened in a fresh object space, so edits in the detail view are
            ' separate from the list view's space. Both early exits dispose this space, because no
            ' view will take ownership of it.
            Dim _objectspace As XPObjectSpace = Application.CreateObjectSpace
            Dim _invoiceHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

            If Not _invoiceHeader Is Nothing Then
                Dim _GL As GLAccounts = _invoiceHeader.GLAccounts

                If Not _GL Is Nothing Then
                    ' GetObject re-fetches the posting into the new space. The detail view is not
                    ' the root view, so it works in the space passed to it.
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectspace, "GLAccounts_DetailView_InvoiceHeader", False, _objectspace.GetObject(Of GLAccounts)(_GL))
                Else
                    _objectspace.Dispose()
                    Throw New Exception("*Nincs lekönyvelve a számla!")
                End If
            Else
                _objectspace.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds an unsaved corrigendum header in a new object space and shows it in the corrigendum
    ''' detail view as a root view. Nothing is committed here; the new record exists only if the
    ''' user saves that view.
    ''' </summary>
    Private Sub aCorrInvoiceHeader_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCorrInvoiceHeader.Execute
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim currentos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim iHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        Dim newInvoiceHeader As InvoiceHeader = os.CreateObject(Of InvoiceHeader)()
        ' Each reference is loaded through os.GetObject so that the new header points only at
        ' objects of its own space. Assigning the source's instances directly would mix sessions.
        newInvoiceHeader.BankInformation = os.GetObject(iHeader.BankInformation)
        newInvoiceHeader.Customers = os.GetObject(iHeader.Customers)
        newInvoiceHeader.CustomersFrom = os.GetObject(iHeader.CustomersFrom)
        newInvoiceHeader.InvoiceType = os.GetObject(iHeader.InvoiceType)
        ' Marks the new header as an editable corrigendum, not a proforma and not a storno,
        ' whatever flags the source invoice has.
        newInvoiceHeader.IsCorrigendum = True
        newInvoiceHeader.IsEditable = True
        newInvoiceHeader.IsProforma = False
        newInvoiceHeader.IsStorno = False
        ' InvoiceHeader points the new header at the source invoice, in the new space.
        newInvoiceHeader.InvoiceHeader = os.GetObject(iHeader)

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "InvoiceHeader_DetailView_Corrigendum", True, newInvoiceHeader)
    End Sub

    Private Sub aDescriptionChanger_Cancel(sender As Object, e As EventArgs) Handles aDescriptionChanger.Cancel

    End Sub

    ''' <summary>
    ''' Builds the popup list from the distinct non-null descriptions already stored on invoices.
    ''' The query runs on the current view's session, and the popup rows are created in a separate
    ''' new object space.
    ''' </summary>
    Private Sub aDescriptionChanger_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aDescriptionChanger.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim currentos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim ds As New CollectionSource(os, GetType(InvoiceHeader_DescriptionChanger_PopUp))

        ' Grouping by Description collapses duplicates. For example, three invoices described
        ' "Rent" and one described "Fee" give two popup rows.
        Dim q = From p As InvoiceHeader In New XPQuery(Of InvoiceHeader)(currentos.Session)
            Where p.Description IsNot Nothing
            Group p By Description = p.Description Into g = Group
            Select New With {Description}

        For Each da In q
            Dim obj As InvoiceHeader_DescriptionChanger_PopUp = os.CreateObject(Of InvoiceHeader_DescriptionChanger_PopUp)()
            obj.Description = da.Description
            ds.Add(obj)
        Next

        e.View = Application.CreateListView("InvoiceHeader_DescriptionChanger_PopUp_ListView", ds, False)
    End Sub

    ''' <summary>
    ''' Appends every description picked in the popup to the first selected invoice, each on a new
    ''' line. Nothing is committed here, so the change waits for the view's save.
    ''' </summary>
    Private Sub aDescriptionChanger_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aDescriptionChanger.Execute
        Dim x As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim invHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        For Each o In e.PopupWindow.View.SelectedObjects
            ' VB treats a Nothing string as empty when concatenating. An invoice with no
            ' description that gets "B" therefore becomes a line break followed by "B", and one
            ' holding "A" becomes "A", a line break, then "B".
            invHeader.Description += vbCrLf + TryCast(o, InvoiceHeader_DescriptionChanger_PopUp).Description
        Next

    End Sub

    ''' <summary>
    ''' Shows invoice rows in a fresh object space, limited by a named criterion to rows whose
    ''' corrigendum type is 0.
    ''' </summary>
    Private Sub aInvoiceRowCloner_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInvoiceRowCloner.CustomizePopupWindowParams
        Dim _os As XPObjectSpace = Application.CreateObjectSpace
        Dim ds As New CollectionSource(_os, GetType(InvoiceRows))
        ' Begin/EndUpdateCriteria batch the clear and the new criterion, so the collection reloads
        ' only once.
        ds.BeginUpdateCriteria()
        ds.Criteria.Clear()
        ds.Criteria("RowType") = CriteriaOperator.Parse("InvoiceRowCorrigendumType=0")
        ds.EndUpdateCriteria()

        e.View = Application.CreateListView("InvoiceRows_ListView", ds, False)
    End Sub

    ''' <summary>
    ''' Copies the values of the single row picked in the popup into the selected invoice's row_
    ''' fields, inside the current view's object space.
    ''' </summary>
    Private Sub aInvoiceRowCloner_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInvoiceRowCloner.Execute
        Dim _currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _oIH As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        ' _oIR is set only when exactly one row is picked, matching the check on the next line.
        Dim _oIR As InvoiceRows = If(e.PopupWindow.View.SelectedObjects.Count = 1, TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceRows), Nothing)

        If e.PopupWindow.View.SelectedObjects.Count = 1 Then
            ' The popup row belongs to another object space, so each reference is looked up again
            ' by Oid in the current space. When the source reference is Nothing, the header's
            ' field keeps its previous value instead of being cleared.
            If Not _oIR.Controlling Is Nothing Then
                _oIH.row_Controlling = _currentObjectSpace.GetObjectByKey(Of Controlling)(_oIR.Controlling.Oid)
            End If

            If Not _oIR.CostHolder Is Nothing Then
                _oIH.row_CostHolder = _currentObjectSpace.GetObjectByKey(Of CostHolder)(_oIR.CostHolder.Oid)
            End If

            If Not _oIR.CostPlace Is Nothing Then
                _oIH.row_CostPlace = _currentObjectSpace.GetObjectByKey(Of CostPlace)(_oIR.CostPlace.Oid)
            End If

            _oIH.row_Description = _oIR.Description
            _oIH.row_DiscountPercent = _oIR.DiscountPercent

            If Not _oIR.JobNumberObjects Is Nothing Then
                _oIH.row_JobNumberObjects = _currentObjectSpace.GetObjectByKey(Of JobNumberObjects)(_oIR.JobNumberObjects.Oid)
            End If

            _oIH.row_ListPriceDEV = _oIR.ListPriceDEV
            _oIH.row_ListPriceHUF = _oIR.ListPriceHUF
            _oIH.row_QTT = _oIR.QTT
            If Not _oIR.QualityOption Is Nothing Then
                _oIH.row_QualityOption = _currentObjectSpace.GetObjectByKey(Of QualityOption)(_oIR.QualityOption.Oid)
            End If

            _oIH.row_ShortName = _oIR.ShortName

            If Not _oIR.UniqueObjects Is Nothing Then
                _oIH.row_UniqueObjects = _currentObjectSpace.GetObjectByKey(Of UniqueObjects)(_oIR.UniqueObjects.Oid)
            End If

            If Not _oIR.Units Is Nothing Then
                _oIH.row_Units = _currentObjectSpace.GetObjectByKey(Of Units)(_oIR.Units.Oid)
            End If

            If Not _oIR.VAT Is Nothing Then
                _oIH.row_VAT = _currentObjectSpace.GetObjectByKey(Of VAT)(_oIR.VAT.Oid)
            End If
        Else
            ' Throwing when zero or several rows are picked. The current space is rolled back
            ' first, so all unsaved edits in the invoice view are discarded before the error is
            ' reported.
            _currentObjectSpace.Rollback()
            Throw New Exception("*Nincs kiválasztva egy sor sem, vagy több sor került együtesesen kiválasztásra, így a műveletet nem lehet végrahajtani!")
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected invoice's header fields and all of its rows into a new object space and
    ''' opens the copy as a root detail view. Flags are reset so that the copy is an editable
    ''' ordinary invoice. Nothing is saved until the user saves that view.
    ''' </summary>
    Private Sub aInvoiceHeaderClone_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInvoiceHeaderClone.Execute
        Dim _cos As XPObjectSpace = View.ObjectSpace
        Dim _oIH As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        If Not _oIH Is Nothing Then
            Dim _pos As XPObjectSpace = Application.CreateObjectSpace
            Dim _poIH As InvoiceHeader = _pos.CreateObject(Of InvoiceHeader)()

            _poIH.CustomersFrom = _pos.GetObject(_oIH.CustomersFrom)
            _poIH.DateExecution = _oIH.DateExecution
            _poIH.DatePayment = _oIH.DatePayment
            _poIH.Description = _oIH.Description
            _poIH.PaymentOption = _pos.GetObject(_oIH.PaymentOption)
            _poIH.ShipmentOption = _pos.GetObject(_oIH.ShipmentOption)
            _poIH.QualityOption = _pos.GetObject(_oIH.QualityOption)
            _poIH.CurrencyName = _pos.GetObject(_oIH.CurrencyName)
            _poIH.CurrencyRate = _oIH.CurrencyRate
            _poIH.IsEditable = True
            _poIH.IsProforma = False
            _poIH.IsStorno = False
            _poIH.IsCorrigendum = False

            ' Each copied row is attached to the new header through InvoiceHeader. Its references
            ' are re-fetched into _pos, and RowIndex is copied unchanged, so the rows keep their
            ' original order.
            For Each oIR As InvoiceRows In _oIH.InvoiceRows
                Dim _poIR As InvoiceRows = _pos.CreateObject(Of InvoiceRows)()
                _poIR.InvoiceHeader = _poIH
                _poIR.InvoiceRowtype = oIR.InvoiceRowtype
                _poIR.RowIndex = oIR.RowIndex
                _poIR.CustomsTariffs = _pos.GetObject(oIR.CustomsTariffs)
                _poIR.ShortName = oIR.ShortName
                _poIR.Description = oIR.Description
                _poIR.ListPriceHUF = oIR.ListPriceHUF
                _poIR.ListPriceDEV = oIR.ListPriceDEV
                _poIR.DiscountPriceHUF = oIR.DiscountPriceHUF
                _poIR.DiscountPriceDEV = oIR.DiscountPriceDEV
                _poIR.QTT = oIR.QTT
                _poIR.Units = _pos.GetObject(oIR.Units)
                _poIR.VAT = _pos.GetObject(oIR.VAT)
                _poIR.Controlling = _pos.GetObject(oIR.Controlling)
                _poIR.UniqueObjects = _pos.GetObject(oIR.UniqueObjects)
                _poIR.CostHolder = _pos.GetObject(oIR.CostHolder)
                _poIR.CostPlace = _pos.GetObject(oIR.CostPlace)
                _poIR.JobNumberObjects = _pos.GetObject(oIR.JobNumberObjects)
            Next

            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_pos, "InvoiceHeader_DetailView", True, _pos.GetObject(_poIH))
        Else
            ' Reached when the first selected object is not an InvoiceHeader. Unsaved changes in
            ' the current view's space are rolled back.
            _cos.Rollback()
        End If
    End Sub

    ''' <summary>
    ''' Before the selected invoices are deleted, clears the link between each of their rows and its
    ''' contract row on both sides. Then it commits, so contract rows no longer reference rows that
    ''' are about to be removed.
    ''' </summary>
    Private Sub InvoiceHeader_ListView_Proforma_CustomRate_DeleteAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim os As XPObjectSpace = View.ObjectSpace

        For Each InvoiceHeaderItem As InvoiceHeader In View.SelectedObjects
            For Each InvRow As InvoiceRows In InvoiceHeaderItem.InvoiceRows
                If Not InvRow Is Nothing Then
                    If Not InvRow.ContractRows Is Nothing Then
                        InvRow.ContractRows.InvoiceRows = Nothing
                        InvRow.ContractRows = Nothing
                    End If
                End If
            Next
        Next
        os.CommitChanges()

    End Sub

    ''' <summary>
    ''' Produces the PDFs for every selected invoice that has a currency, inside the view's own
    ''' object space, and commits once after the loop.
    ''' </summary>
    Private Sub aGenerateInvoiceToPdfFiles_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateInvoiceToPdfFiles.Execute
        If View.SelectedObjects.Count > 0 Then
            Dim _os As XPObjectSpace = View.ObjectSpace

            ' InitWork is raised once with the selection count. DoWork is raised for every
            ' selected invoice, skipped ones included, so the count matches. FinalWork is raised
            ' only after the commit succeeds.
            RaiseEvent InitWork(0, 1, View.SelectedObjects.Count)

            For Each o As InvoiceHeader In View.SelectedObjects
                RaiseEvent DoWork()

                If Not o.CurrencyName Is Nothing Then

                    ' First generation runs only for an invoice whose PrintCopy is still 0 and
                    ' that has no original PDF yet. GeneratePDFs is called with PrintCopy set to 1
                    ' and then to 2, leaving PrintCopy at 2.
                    If o.PrintCopy = 0 And o.PDF_Original Is Nothing Then

                        o.PrintCopy = 1
                        o.GeneratePDFs(_os, o, True, Nothing)

                        o.PrintCopy = 2
                        o.GeneratePDFs(_os, o, True, Nothing)

                    ElseIf TryCast(SecuritySystem.CurrentUser, User).UserName = "SysAdmin" Then

                        o.PrintCopy = 1
                        o.GeneratePDFs(_os, o, True, Nothing)

                        o.PrintCopy = 2
                        o.GeneratePDFs(_os, o, True, Nothing)
                    End If

                End If
            Next
            _os.CommitChanges()

            RaiseEvent FinalWork()
        Else
            Throw New Exception("*Nincs egy kijelölt sor sem!")
        End If
    End Sub

    ''' <summary>
    ''' Clones every selected invoice with all its rows in one UnitOfWork on the view's data layer,
    ''' commits them together, and then refreshes the list.
    ''' </summary>
    Private Sub aCloneFullInvoice_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCloneFullInvoice.Execute
        Dim os As XPObjectSpace = View.ObjectSpace
        ' Loading the originals into the same UnitOfWork lets reference fields be assigned
        ' directly, without GetObject, because old and new objects share one session.
        Dim osUOW As New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)

        Try
            If View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egy számla sem!")
            End If

            Dim newInvoiceHeaderAfterFirst As InvoiceHeader = Nothing

            For Each oldInvoiceHeader As InvoiceHeader In View.SelectedObjects
                Dim oIH As InvoiceHeader = osUOW.GetObjectByKey(Of InvoiceHeader)(oldInvoiceHeader.Oid)

                If Not oIH Is Nothing Then

                    Dim nIH As New InvoiceHeader(osUOW)
                    nIH.CustomersFrom = oIH.CustomersFrom
                    nIH.InvoiceType = oIH.InvoiceType
                    nIH.Customers = oIH.Customers
                    nIH.InvoicePeriod = oIH.InvoicePeriod
                    nIH.Description = oIH.Description
                    nIH.PaymentOption = oIH.PaymentOption
                    nIH.ShipmentOption = oIH.ShipmentOption
                    nIH.QualityOption = oIH.QualityOption
                    nIH.CurrencyName = oIH.CurrencyName
                    nIH.BankInformation = oIH.BankInformation

                    If oIH.InvoiceRows.Count > 0 Then
                        For Each oIR As InvoiceRows In oIH.InvoiceRows
                            Dim nIR As New InvoiceRows(osUOW)
                            nIR.InvoiceHeader = nIH
                            nIR.InvoiceRowtype = oIR.InvoiceRowtype
                            ' Each row takes its period from the source header, not from the
                            ' source row.
                            nIR.InvoicePeriod = oIH.InvoicePeriod
                            nIR.RowIndex = oIR.RowIndex
                            nIR.CustomsTariffs = oIR.CustomsTariffs
                            nIR.ShortName = oIR.ShortName
                            nIR.Description = oIR.Description
                            nIR.ListPriceHUF = oIR.ListPriceHUF
                            nIR.ListPriceDEV = oIR.ListPriceDEV
                            nIR.DiscountPriceHUF = oIR.DiscountPriceHUF
                            nIR.DiscountPriceDEV = oIR.DiscountPriceDEV
                            nIR.QTT = oIR.QTT
                            nIR.Units = oIR.Units
                            nIR.VAT = oIR.VAT
                            nIR.QualityOption = oIR.QualityOption
                            nIR.Controlling = oIR.Controlling
                            nIR.UniqueObjects = oIR.UniqueObjects
                            nIR.CostHolder = oIR.CostHolder
                            nIR.CostPlace = oIR.CostPlace
                            nIR.JobNumberObjects = oIR.JobNumberObjects
                        Next
                    End If

                    ' The new header is remembered only when exactly one invoice is selected,
                    ' because only then is it opened in a detail view after the commit.
                    If View.SelectedObjects.Count = 1 Then
                        newInvoiceHeaderAfterFirst = nIH
                    End If

                End If
            Next

            osUOW.CommitChanges()

            If View.SelectedObjects.Count = 1 Then
                Dim xos As XPObjectSpace = Application.CreateObjectSpace
                ' The committed copy is loaded into a fresh object space by key, so the detail
                ' view edits it independently of the disposed UnitOfWork.
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(xos, "InvoiceHeader_DetailView", True, xos.GetObject(Of InvoiceHeader)(newInvoiceHeaderAfterFirst))
            End If

            If Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Active Then
                Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
            End If

        Catch ex As Exception
            ' Any failure, including an empty selection, is shown in a message box. The UnitOfWork
            ' is then rolled back, so none of the clones are saved.
            MsgBox(ex.Message)
            osUOW.RollbackTransaction()
        Finally
            osUOW.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the stored original or copy PDF of the first selected invoice to the temp folder and
    ''' opens that file with the shell. The choice item's Id ("Original" or "Copy") selects which
    ''' file.
    ''' </summary>
    Private Sub aOpenInvoicePdf_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles aOpenInvoicePdf.Execute
        If View.SelectedObjects.Count > 0 Then
            Try
                Dim _os As XPObjectSpace = View.ObjectSpace
                Dim _currentInvoiceHeader As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
                ' Both PDFs must exist before either one can be opened. The thrown message is
                ' caught below and shown in a message box.
                If _currentInvoiceHeader.PDF_Original Is Nothing Or _currentInvoiceHeader.PDF_Copy Is Nothing Then
                    Throw New Exception("*Nincs generált PDF számla!")
                End If
                Dim _fd As FileData = Nothing
                Dim _filePath As String

                Select Case e.SelectedChoiceActionItem.Id
                    Case "Original"
                        _fd = _currentInvoiceHeader.PDF_Original
                    Case "Copy"
                        _fd = _currentInvoiceHeader.PDF_Copy
                End Select

                ' The second argument is already an absolute path, so Path.Combine starts again
                ' from it. The result is the temp folder joined with the stored file name.
                _filePath = Path.Combine(Path.GetTempPath(), Path.GetTempPath(), _fd.FileName)
                ' FileMode.Create overwrites a file of the same name that an earlier open left
                ' behind.
                Dim _stream As IO.Stream = New IO.FileStream(_filePath, IO.FileMode.Create)
                _fd.SaveToStream(_stream)
                _stream.Close()

                System.Diagnostics.Process.Start(_filePath)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            Throw New Exception("*Nincs egy kijelölt sor sem!")
        End If
    End Sub

    ''' <summary>
    ''' Before saving, for an invoice whose currency is not HUF, recomputes every row's HUF list
    ''' price from its foreign-currency list price and the header rate, then commits. On any error
    ''' it shows the message and cancels the save.
    ''' </summary>
    Private Sub InvoiceHeader_DetailView_SaveActionExecuting(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Try
            Dim _os As XPObjectSpace = View.ObjectSpace
            Dim _oIH As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
            If _oIH Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' AndAlso skips the currency check when the invoice has no rows. If rows exist and
            ' CurrencyName is Nothing, the access throws, and the Catch cancels the save.
            If _oIH.InvoiceRows.Count > 0 AndAlso Not _oIH.CurrencyName.ShortName = "HUF" Then
                For Each ir As InvoiceRows In _oIH.InvoiceRows
                    ' For example, ListPriceDEV 10 at a CurrencyRate of 380 stores ListPriceHUF
                    ' 3800.
                    ir.ListPriceHUF = ir.ListPriceDEV * _oIH.CurrencyRate
                Next
            End If

            _os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
            e.Cancel = True
        End Try
    End Sub

End Class
