' Holds the invoice view controller's teardown and action handlers. OnDeactivated turns off every
' InvoiceVC action and, depending on View.Id, reactivates framework controllers and detaches the
' Executing handlers that belong to that view. Finalizing saves pending edits, runs
' FinalizeInvoice on each selected header, may mail a notice, and then calls the print handler
' directly with the same arguments. Other handlers check the advance popup before accept, release
' linked cost rows and roll back invoiced quantities before a proforma is deleted, reverse
' invoices, and copy contract rows into invoice rows through a popup that reads from its own
' object space.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports System.Net.Mail
Imports System.Net
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports DevExpress.ExpressApp.Xpo.Security
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.CloneObject

Partial Public Class InvoiceVC
    Inherits ViewController

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Action and controller Active are BoolLists keyed by string, so an action is shown only while
    ''' every key is True. Setting the "" key to False here keeps each action hidden until something
    ''' sets the same key to True again.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Frame.GetController(Of InvoiceVC).aInvoiceFromContractsRows.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aCreateProforma.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aStornoInvoice.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aMakeEditableProforma.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aCreateInvoice_Final_Proforma.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aDeleteSelectedInvoiceRows.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aViewGLAccounts.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aDescriptionChanger.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aInvoiceRowCloner.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aGenerateInvoiceToPdfFiles.Active.SetItemValue("", False)
        Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", False)
        ' Setting the "" key back to True on framework controllers clears this key's block, so the
        ' next view shown in this frame gets their normal behaviour.
        If View.Id = "InvoiceHeader_ListView" Then
            Frame.GetController(Of InvoiceVC).aStornoInvoice.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", False)
        End If
        ' The accept check is detached so the dialog's AcceptAction does not run advance-amount
        ' validation in a later view of this frame.
        If View.Id = "InvoiceAdvancePopup_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
        ' One handler serves Save, SaveAndClose and SaveAndNew, so it has to be removed from all
        ' three actions.
        If View.Id = "InvoiceHeader_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf InvoiceHeader_DetailView_SaveActionExecuting
        End If
        If View.Id = "InvoiceRows_ListView_Advanced" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "InvoiceHeader_ListView_Editable" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aCloneFullInvoice.Active.SetItemValue("", False)
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Editable_DeleteAction_Executing
        End If
        If View.Id = "InvoiceHeader_InvoiceRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        ' The corrigendum detail view also hides actions that InvoiceRowVC owns, reaching that
        ' controller through the same frame.
        If View.Id = "InvoiceHeader_DetailView_Corrigendum" Then
            Frame.GetController(Of InvoiceRowVC).aToTable_Invoice.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceRowVC).aBackToRowEdit_Invoice.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceRowVC).aToTableD_Invoice.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "InvoiceHeader_InvoiceRows_ListView_Corrigendum" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        End If
        ' The proforma delete handler is detached first, so deleting in a later view does not
        ' release cost rows or change invoiced quantities.
        If View.Id = "InvoiceHeader_ListView_Proforma" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_DeleteAction_Executing
            Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aFinalizeInvoicewithPopup.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aMakeEditableProforma.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of InvoiceVC).aInvoiceHeaderClone.Active.SetItemValue("", False)
        End If
        If View.Id = "InvoiceHeader_ListView_Proforma_CustomRate" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of InvoiceVC).aPrintSelectedInvoices.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aFinalizeInvoice.Active.SetItemValue("", False)
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf InvoiceHeader_ListView_Proforma_CustomRate_DeleteAction_Executing
        End If
        ' The mail-queue popup gets its framework controllers back and loses its accept handler,
        ' in the same way as the other popups.
        If View.Id = "EMailSendQueueParameters_ListView_PopUp" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf EMailSendQueueParameters_ListView_PopUp_AcceptAction_Executing
        End If


    End Sub
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Region "Actions"

#Region "aFinalizeInvoice"
    ''' <summary>
    ''' Finalizes every selected header. An optional mail notice follows each one, then the print
    ''' preview runs, and the view is closed or refreshed at the end.
    ''' </summary>
    Private Sub aFinalizeInvoice_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinalizeInvoice.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        'Elsődleges számla véglgesité

        Dim ns As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' Pending edits in the view are saved before finalizing, so FinalizeInvoice works on
        ' stored data and not on half-edited values.
        If Frame.GetController(Of ModificationsController).SaveAction.Enabled = True Then
            Frame.GetController(Of ModificationsController).SaveAction.DoExecute()
        End If
        For Each item As InvoiceHeader In View.SelectedObjects
            FinalizeInvoice(item, View, os)
            ' Like with a trailing * is a prefix match, so notices are mailed only when
            ' GLOBAL_SQLServer starts with the given text.
            If GLOBAL_SQLServer Like "192.168.6.9*" Then
                Try
                    ' The criteria 1=1 matches any record, so the first WebParameters object found
                    ' is used, or Nothing if there is none.
                    Dim wp = ns.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                    ' Every exception in this Try, including these checks and SMTP errors, lands
                    ' in the Catch and is logged, and the loop goes on with the next invoice.
                    If wp Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                    If wp.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                    If wp.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                    If wp.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")
                    Using message As New MailMessage
                    Using mySmtpClient As New SmtpClient(wp.SMTPHost)
                    message.From = New MailAddress(wp.Email_SupportAdmin)
                    ' When the customer has contacts, each contact with a non-empty Email is
                    ' added. The customer's own Email is used only when there are no contacts at
                    ' all.
                    If item.Customers.Contacts.Count > 0 Then
                        For Each Contact In item.Customers.Contacts
                            If Not String.IsNullOrEmpty(Contact.Email) Then message.To.Add(Contact.Email)
                        Next
                    Else
                        If Not String.IsNullOrEmpty(item.Customers.Email) Then
                            message.To.Add(item.Customers.Email)
                        Else
                            ' A customer with no contacts and no email ends the notice for this
                            ' invoice here, through the logging Catch.
                            Throw New Exception("*Nincs email cím beállítva!")
                        End If
                    End If
                    message.Subject = "Új számla készült"
                    message.IsBodyHtml = True
                    message.Body = String.Format("{0} számmal új számla készült az Ön(ök) részére.", item.DocumentNumber)
                    ' CInt turns the stored port into the Integer that SmtpClient.Port expects.
                    ' The zero check above already rejected port 0.
                    mySmtpClient.Port = CInt(wp.SMTPPort)
                    mySmtpClient.Credentials = New NetworkCredential(wp.SMTPUserName, wp.SMTPPassword)
                    mySmtpClient.EnableSsl = wp.EnableSsl
                    mySmtpClient.Send(message)
                    ' The second send reuses the same message and client. Recipients are replaced
                    ' by the creator's address and the subject is kept, while the body now names
                    ' the customer.
                    If item.UserCreated IsNot Nothing Then
                        If Not String.IsNullOrEmpty(item.UserCreated.Email) Then
                            message.To.Clear()
                            message.To.Add(item.UserCreated.Email)
                            message.Body = String.Format("Ön {0} számmal új számlát véglegesített a(z) {1} ügyfél részére.", item.DocumentNumber, item.Customers.FullName)
                            mySmtpClient.Send(message)
                        End If
                    End If
                    End Using
                    End Using
                Catch ex As Exception
                    ' A StackFrame built with no arguments is the current frame, so GetMethod.Name
                    ' records this handler's name in the log.
                    Dim st As New StackFrame
                    ' The log is written through its own UnitOfWork on the view's data layer and
                    ' committed at once, separate from the view's object space.
                    Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
                    Dim Log = New ErrorLog(uow)
                    Log.Description = ex.Message
                    Log.SubName = st.GetMethod.Name
                    uow.CommitTransaction()
                    End Using
                End Try
            End If
        Next
        ns.Dispose()
        ' The print handler receives the same sender and event args, so its preview covers the
        ' same e.SelectedObjects that were just finalized.
        aPrintSelectedInvoices_Execute(sender, e)
        If TypeOf View Is DetailView Then
            View.Close(False)
        Else
            View.Refresh()
        End If
    End Sub
#End Region

#Region "AcceptAction_Executing"

    ''' <summary>
    ''' Előleg felvitel popupból lehet ide eljutni
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Only the first selected object is checked. For HUF the AmountHUF field must be nonzero,
        ' and for any other currency AmountDEV must be nonzero. Throwing inside Executing stops
        ' the accept.
        Dim item As InvoiceAdvancePopup = TryCast(View.SelectedObjects(0), InvoiceAdvancePopup)
        If item IsNot Nothing Then
            If item.CurrencyName.ShortName = "HUF" Then
                If item.AmountHUF = 0 Then Throw New Exception("*Nincs megadva összeg !")
            Else
                If item.AmountDEV = 0 Then Throw New Exception("*Nincs megadva deviza összeg !")
            End If
        End If
        ' ValidateAll runs the Save-context rules on the selection. A broken rule raises a
        ' validation exception, which also stops the accept.
        Validator.RuleSet.ValidateAll(Me.View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub
#End Region

#Region "InvoiceHeader_ListView_Proforma_DeleteAction_Executing"
    ''' <summary>
    ''' Proforma törlésekor leválasztja a szerződés- és munkalap költségsorokat a számlasorokról, és visszaírja a számlázott mennyiségeket.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InvoiceHeader_ListView_Proforma_DeleteAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'Csak a worksheeteket alszámlázása miatt
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' r is declared here and reused as the loop variable for the quantity rollback below.
        Dim r As InvoiceRows
        ' Both collections are built once and their Filter is replaced for each header. Each pass
        ' therefore sees only cost rows linked to that header's InvoiceRows.
        Dim Contractrowsnull As New XPCollection(Of ContractRows)(os.Session, (CriteriaOperator.Parse("IsNull(InvoiceRows)=false")))
        Dim Worksheet_CostRowsnull As New XPCollection(Of Worksheet_CostRows)(os.Session, (CriteriaOperator.Parse("IsNull(InvoiceRows)=false")))
        ' Linked rows are only gathered inside the loop and unlinked after it. This keeps the
        ' filtered collections from changing while they are being enumerated.
        Dim linkedContractRows As New ArrayList
        Dim linkedWorksheetCostRows As New ArrayList
        For Each item As InvoiceHeader In View.SelectedObjects
            Contractrowsnull.Filter = New InOperator("InvoiceRows", item.InvoiceRows)
            For Each row As ContractRows In Contractrowsnull
                linkedContractRows.Add(row)
            Next
            Worksheet_CostRowsnull.Filter = New InOperator("InvoiceRows", item.InvoiceRows)
            For Each row As Worksheet_CostRows In Worksheet_CostRowsnull
                linkedWorksheetCostRows.Add(row)
            Next
            ' Each invoice row's QTT is taken back from the source rows it came from. For example,
            ' an order row with QTT_Invoiced 10 and an invoice row with QTT 4 ends at 6. Links
            ' that are Nothing are skipped.
            For Each r In item.InvoiceRows
                If r.OrderInRows IsNot Nothing Then
                    r.OrderInRows.QTT_Invoiced -= r.QTT
                End If
                If r.OrderInRowsOther IsNot Nothing Then
                    r.OrderInRowsOther.QTT_Invoiced -= r.QTT
                End If
                If r.DeliveryNoteOutRows IsNot Nothing Then
                    r.DeliveryNoteOutRows.QTT_Invoiced -= r.QTT
                End If
            Next
        Next
        ' Clearing InvoiceRows frees contract and worksheet cost rows, so they can be picked up
        ' for invoicing again.
        For Each row As ContractRows In linkedContractRows
            row.InvoiceRows = Nothing
        Next
        For Each row As Worksheet_CostRows In linkedWorksheetCostRows
            row.InvoiceRows = Nothing
        Next
        ' The releases and rollbacks are committed before the delete action carries on and removes
        ' the headers themselves.
        os.CommitChanges()
    End Sub
#End Region

#Region "aStornoInvoice"

    ''' <summary>
    ''' Each selected header is passed to StornoInvoice one at a time, in selection order.
    ''' </summary>
    Private Sub aStornoInvoice_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aStornoInvoice.Execute
        For Each item As InvoiceHeader In View.SelectedObjects
            StornoInvoice(item)
        Next
    End Sub
#End Region

#Region "InvoiceVC_Deactivating"
    Private Sub InvoiceVC_Deactivating(sender As Object, e As EventArgs)
        ' With no wildcard in the pattern, this Like test matches only this exact view id.
        If View.Id Like "InvoiceHeader_ListView" Then
            If View.SelectedObjects.Count > 0 Then
                Dim item As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            End If
        End If
    End Sub
#End Region

#Region "aInvoiceFromContractsRows_CustomizePopupWindowParams"
    ''' <summary>
    ''' Builds the popup's list of contract rows that match the current invoice header.
    ''' </summary>
    Private Sub aInvoiceFromContractsRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aInvoiceFromContractsRows.CustomizePopupWindowParams
        Dim ch As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' The header is saved and committed first, because the fresh object space ch can load only
        ' stored data through GetObject.
        CType(View.SelectedObjects(0), InvoiceHeader).Save()
        View.ObjectSpace.CommitChanges()
        Dim InvoiceHeaderLocal As InvoiceHeader = ch.GetObject(Of InvoiceHeader)(TryCast(View.SelectedObjects(0), InvoiceHeader))
        Dim CS As New CollectionSource(ch, GetType(ContractRows))
        CS.BeginUpdateCriteria()
        CS.Criteria.Clear()
        ' Matches rows whose contract template has PartnerType 0 and whose contract has the
        ' header's CustomersFrom and Customers. DateExecution must equal the header's, and
        ' InvoiceRows is compared with Nothing. The parameters fill the ? marks in this order.
        CS.Criteria("First") = CriteriaOperator.Parse("Contracts.ContractTemplate.PartnerType=0 AND Contracts.CustomersFrom=? AND Contracts.Customers=? AND DateExecution=? and InvoiceRows=?", InvoiceHeaderLocal.CustomersFrom, InvoiceHeaderLocal.Customers, InvoiceHeaderLocal.DateExecution, Nothing)
        CS.EndUpdateCriteria()
        ' The list view is bound to ch, so the popup's selected rows belong to ch and not to the
        ' view's object space.
        e.View = Application.CreateListView("ContractRows_ListView_Invoice", CS, False)
    End Sub
#End Region

#Region "aInvoiceFromContractsRows_Execute"
    ''' <summary>
    ''' Adds one InvoiceRows to the selected header for each contract row picked in the popup.
    ''' </summary>
    Private Sub aInvoiceFromContractsRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aInvoiceFromContractsRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim InvoiceLocal As InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        Dim i As Integer = 0
        For Each Item As ContractRows In e.PopupWindow.View.SelectedObjects
            Dim CreateRow As InvoiceRows = os.CreateObject(Of InvoiceRows)
            CreateRow.InvoiceHeader = InvoiceLocal
            ' Payment and shipment options are copied onto the header only from the first picked
            ' row, with i counting rows. Later rows leave the header unchanged.
            If (i = 0) Then
                ' GetObject brings the popup's objects into the view's object space, so references
                ' stay within one session.
                CreateRow.InvoiceHeader.PaymentOption = os.GetObject(Of PaymentOption)(Item.PaymentOption)
                CreateRow.InvoiceHeader.ShipmentOption = os.GetObject(Of ShipmentOption)(Item.ShipmentOption)
            End If
            CreateRow.Description = os.GetObject(Of String)(Item.Description)
            CreateRow.QTT = os.GetObject(Of Double)(Item.QTT)
            CreateRow.QualityOption = os.GetObject(Of QualityOption)(Item.QualityOption)
            CreateRow.VAT = os.GetObject(Of VAT)(Item.VAT)
            CreateRow.Units = os.GetObject(Of Units)(Item.Units)
            CreateRow.ShortName = os.GetObject(Of String)(Item.ShortName)
            ' The new invoice row keeps a link to the contract row it was built from.
            CreateRow.ContractRows = os.GetObject(Of ContractRows)(Item)
            CreateRow.Save()
            i += 1
        Next
        ' All rows are committed together after the loop.
        os.CommitChanges()
    End Sub
#End Region

#Region "aPrintSelectedInvoices_Execute"
    ''' <summary>
    ''' The report and currency come from the first selected invoice, but the filter covers all of
    ''' them. With a HUF invoice first and a EUR invoice second, both are previewed with the HUF
    ''' report.
    ''' </summary>
    Private Sub aPrintSelectedInvoices_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPrintSelectedInvoices.Execute
        If e.SelectedObjects.Count > 0 Then
            Dim CL As InvoiceHeader = TryCast(e.SelectedObjects(0), InvoiceHeader)
            Dim Curr As CurrencyName = CL.CurrencyName
            If CL IsNot Nothing Then
                Dim rdHUF As ReportData = CL.InvoiceType.ReportData
                Dim rdDEV As ReportData = CL.InvoiceType.ReportData_DEV
                Dim rdDEVEU As ReportData = CL.InvoiceType.ReportData_DEV_EU
                ' A preview is shown only when the invoice type has its HUF report set.
                If (rdHUF IsNot Nothing) Or CL Is Nothing Then
                    Dim io = New InOperator("InvoiceHeader", e.SelectedObjects)
                    If Curr.ShortName = "HUF" Then
                        Dim reportContiner1 As ReportServiceController = Frame.GetController(Of ReportServiceController)
                        reportContiner1.ShowPreview(rdHUF, io, True)
                    ElseIf rdDEV IsNot Nothing Then
                        Frame.GetController(Of ReportServiceController).ShowPreview(rdDEV, io, True)
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#End Region

End Class
