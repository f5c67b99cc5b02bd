' Drives the general-ledger row list views: it switches its own actions and several standard XAF
' controllers on or off by view id, and runs the row-level commands. These commands open a row's
' header document or attachments, split a row through a popup, reassign a row to a partner, fix
' account years, repair or rebuild the debit/credit GLDetails pair of each row, and move rows up
' or down. Batch commands raise InitWork once, DoWork per processed item and FinalWork at the end,
' so a listener can drive a progress bar. Many handlers write through a separate UnitOfWork or a
' fresh object space on the same data layer, so commit order between those and the view's object
' space decides what each one reads.
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo.DB
Imports System.IO
Imports DevExpress.ExpressApp.Security
Imports System.Security.Cryptography
Imports DevExpress.Persistent.BaseImpl

Partial Public Class GLBaseVC
    Inherits ViewController

    'prgBar
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    ''' <summary>
    ''' Progress protocol used by the batch handlers: InitWork is raised with minimum 1, step 1 and
    ''' the item count as maximum, then DoWork once per processed item, then FinalWork. With 5
    ''' selected rows a listener sees InitWork(1, 1, 5), up to five DoWork calls and one FinalWork.
    ''' </summary>
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' Builds the designer components and registers the actions they hold, so XAF can show them and
    ''' route their Execute events to the handlers below.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Every activation first switches the row actions off and then switches them back on by
        ' view id. All calls use the same empty key, so a later SetItemValue("", True) in the same
        ' pass overrides the earlier False.
        Frame.GetController(Of GLBaseVC).aGLBaseDivideRows.Active.SetItemValue("", False)
        Frame.GetController(Of GLBaseVC).aGLBaseOpenDocument.Active.SetItemValue("", False)
        Frame.GetController(Of GLBaseVC).aGLBaseViewPCIDetail.Active.SetItemValue("", False)

        Frame.GetController(Of GLBaseVC).aGLBaseDivideRows.TargetObjectType = GetType(GLRows)
        ' Limits row splitting to rows whose header document type is bank, cassa, compensation or
        ' mixed. XAF disables the action when the selected row does not match this criteria
        ' string, which compares the enum values by name.
        Frame.GetController(Of GLBaseVC).aGLBaseDivideRows.TargetObjectsCriteria = "GLHeader.GLDocumentType='eGLBank' or GLHeader.GLDocumentType='eGLCassa' or GLHeader.GLDocumentType='eGLCompensation' or GLHeader.GLDocumentType='eGLMixed'"
        Frame.GetController(Of GLBaseVC).aGLBaseOpenAttachments.Active.SetItemValue("", False)

        ' Only these five list views get all four row actions. Any other view keeps the divide,
        ' attachments and PCI-detail actions off.
        If View.Id = "GLRows_ListView_Bank" Or View.Id = "GLRows_ListView_Cassa" Or View.Id = "GLRows_ListView_Mixed" Or View.Id = "GLRows_ListView_All" Or View.Id = "GLRows_ListView_Compensation" Then
            Frame.GetController(Of GLBaseVC).aGLBaseDivideRows.Active.SetItemValue("", True)
            Frame.GetController(Of GLBaseVC).aGLBaseOpenDocument.Active.SetItemValue("", True)
            Frame.GetController(Of GLBaseVC).aGLBaseOpenAttachments.Active.SetItemValue("", True)
            Frame.GetController(Of GLBaseVC).aGLBaseViewPCIDetail.Active.SetItemValue("", True)
        End If

        ' This pattern also matches the five views above. Open-document is enabled, and the
        ' standard open-on-double-click and New controllers are turned off, so rows in these lists
        ' can be neither opened in place nor created there.
        If View.Id Like "GLRows_ListView_*" Then
            Frame.GetController(Of GLBaseVC).aGLBaseOpenDocument.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If

        ' For the error view, the "First" criteria is replaced by the Oid list built from direct
        ' SQL. Wrapping the change in Begin/EndUpdateCriteria applies it as a single update
        ' instead of reloading on each change.
        If View.Id = "GLRows_ListView_Error_NoDetails" Then
            Dim MyListView As ListView = TryCast(View, ListView)

            MyListView.CollectionSource.BeginUpdateCriteria()
            MyListView.CollectionSource.Criteria("First") = CriteriaOperator.Parse(GetFilterforNoDetails())
            MyListView.CollectionSource.EndUpdateCriteria()
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' The standard controllers belong to the frame rather than the view, so they are switched
        ' back on here. Otherwise the next view shown in the same frame would inherit them
        ' disabled.
        If View.Id Like "GLRows_ListView_*" Then
            Frame.GetController(Of GLBaseVC).aGLBaseOpenDocument.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aGLBaseDivideRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGLBaseDivideRows.CustomizePopupWindowParams
        ' Builds a new GLRowsDivideH in a fresh object space for the popup. The row's customer is
        ' re-fetched with GetObject because a persistent object can only be referenced from its
        ' own object space.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim thisObject As GLRowsDivideH = os.CreateObject(Of GLRowsDivideH)()

        Dim currentGLRowsObject As GLRows = TryCast(View.SelectedObjects(0), GLRows)

        If currentGLRowsObject IsNot Nothing Then
            ' Payable and receivable rows get the connection variant of the popup, carrying
            ' customer and partner type. Every other partner type gets the plain view with
            ' eNotSet. If the first selection is not a GLRows, e.View is never assigned.
            If currentGLRowsObject.PartnerType = ePartnerType.ePayabels Or currentGLRowsObject.PartnerType = ePartnerType.eReceivables Then
                thisObject.GLRows_Oid = currentGLRowsObject.Oid
                thisObject.row_Customers = os.GetObject(currentGLRowsObject.Customer)
                thisObject.row_PartnerType = currentGLRowsObject.PartnerType
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView_ConnectionDivide", False, thisObject)
            Else
                thisObject.GLRows_Oid = currentGLRowsObject.Oid
                thisObject.row_PartnerType = ePartnerType.eNotSet
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView", False, thisObject)
            End If
        End If
    End Sub

    Private Sub aGLBaseDivideRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGLBaseDivideRows.Execute
        Dim glObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim currentGLRowsObject As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        ' The split parameters come from the popup's own view, while the row and the object space
        ' passed on belong to the list view. DivideRows receives both and does the actual
        ' splitting.
        Dim currentGLRowsDivideH As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)

        If currentGLRowsObject IsNot Nothing Then
            currentGLRowsObject.DivideRows(glObjectSpace, currentGLRowsObject, currentGLRowsDivideH, True)
        End If

    End Sub

    Private Sub aGLBaseOpenDocument_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGLBaseOpenDocument.Execute
        ' The header is opened in a new object space, so edits in the opened detail view are saved
        ' independently of the list view's object space. GetObject loads the header into that new
        ' space.
        Dim newxos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentGLRowsObject As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If currentGLRowsObject IsNot Nothing Then
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(newxos, newxos.GetObject(currentGLRowsObject.GLHeader))
        End If
    End Sub

    Private Sub aGLBaseOpenAttachments_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGLBaseOpenAttachments.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentGLRowsObject As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If currentGLRowsObject IsNot Nothing Then
            If currentGLRowsObject.GLHeader IsNot Nothing Then
                ' The source document shown depends on the header's document type. The header's
                ' Oid is used as the key to load the typed document object for each case.
                Select Case currentGLRowsObject.GLHeader.GLDocumentType
                    Case eGLDocumentType.eGLAccount
                        ' For an account document both sources can open in turn: the imported
                        ' registry file first, then the imported invoice's PDF copy.
                        Dim resGLAccounts As GLAccounts = os.GetObjectByKey(Of GLAccounts)(currentGLRowsObject.GLHeader.Oid)
                        If resGLAccounts IsNot Nothing Then
                            If resGLAccounts.ImportedRegistryHeader IsNot Nothing Then
                                Dim resRegistryHeader As RegistryHeader = os.GetObjectByKey(Of RegistryHeader)(resGLAccounts.ImportedRegistryHeader.Oid)
                                If resRegistryHeader IsNot Nothing Then
                                    If resRegistryHeader.DocumentFile IsNot Nothing Then
                                        ProcessDocument(resRegistryHeader.DocumentFile)
                                    End If
                                End If
                            End If

                            If resGLAccounts.ImportedInvoice IsNot Nothing Then
                                Dim resInvoiceHeader As InvoiceHeader = os.GetObjectByKey(Of InvoiceHeader)(resGLAccounts.ImportedInvoice.Oid)
                                If resInvoiceHeader IsNot Nothing Then
                                    'megtekintés
                                    If resInvoiceHeader.PDF_Copy IsNot Nothing Then
                                        ' Reached only when the invoice has a stored PDF copy. The
                                        ' next check is its exact complement, so exactly one of
                                        ' viewing the PDF or the attachment dialog runs for an
                                        ' invoice.
                                        ProcessDocument(resInvoiceHeader.PDF_Copy)
                                    End If
                                    'csatolás
                                    If resInvoiceHeader.PDF_Copy Is Nothing Then
                                        ' Without a PDF copy, the attachments dialog is opened for
                                        ' the invoice's CustomersFrom, Customers and
                                        ' DocumentNumber. An empty string and Nothing are passed
                                        ' for the last two parameters.
                                        ViewAttachments.ViewAttachments(os, Frame, resInvoiceHeader.CustomersFrom, resInvoiceHeader.Customers, resInvoiceHeader.DocumentNumber, "", Nothing)
                                    End If
                                End If
                            End If
                        End If
                    Case eGLDocumentType.eGLBank
                        Dim resGLBank As GLBank = os.GetObjectByKey(Of GLBank)(currentGLRowsObject.GLHeader.Oid)

                    Case eGLDocumentType.eGLCassa
                        Dim resGLCassa As GLCassa = os.GetObjectByKey(Of GLCassa)(currentGLRowsObject.GLHeader.Oid)
                        ' Cassa documents are printed rather than opened from a stored file. The
                        ' loaded object is passed to its own PrintCassaDocument together with the
                        ' object space and frame.
                        resGLCassa.PrintCassaDocument(resGLCassa, os, Frame)

                    Case eGLDocumentType.eGLCompensation
                        Dim resGLCompensation As GLCompensation = os.GetObjectByKey(Of GLCompensation)(currentGLRowsObject.GLHeader.Oid)

                    Case eGLDocumentType.eGLMixed
                        Dim resGLMixed As GLMixed = os.GetObjectByKey(Of GLMixed)(currentGLRowsObject.GLHeader.Oid)
                        If resGLMixed IsNot Nothing Then
                            If resGLMixed.DocumentFile IsNot Nothing Then
                                ' Mixed documents open their stored DocumentFile, like the
                                ' registry and invoice files above.
                                ProcessDocument(resGLMixed.DocumentFile)
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    Private Sub ProcessDocument(_DocumentFile As DevExpress.Persistent.BaseImpl.FileData)
        ' GetFileName strips any directory part from the stored name, so the file always lands
        ' directly in the user's temp folder. FileMode.Create overwrites an earlier file with the
        ' same name.
        Dim fileName As String = System.IO.Path.GetFileName(_DocumentFile.FileName)
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), fileName)
        Dim stream As Stream = New FileStream(path, FileMode.Create)
        _DocumentFile.SaveToStream(stream)
        ' The stream is closed before launching, so the data is flushed and the file is released
        ' for the program that Process.Start hands the path to.
        stream.Close()
        Process.Start(path)
    End Sub

    Private Sub aPCICheck_GLRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPCICheck_GLRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        ' The progress maximum is the selection count, but DoWork fires only for rows that have a
        ' partner type, so the bar advances once per recomputed row.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each row As GLRows In View.SelectedObjects
            If Not row.PartnerType = ePartnerType.eNotSet Then
                RaiseEvent DoWork()
                ' Recomputes the partner connection state identified by the header's
                ' CustomersFrom, the row's customer, partner type and ConnectInfo. It writes
                ' through the UnitOfWork opened on the view's data layer.
                GLFunctions.ReconfigurePCI(uow, row.GLHeader.CustomersFrom, row.Customer, row.PartnerType, row.ConnectInfo)
            End If
        Next

        RaiseEvent FinalWork()
    End Sub

    Private Sub aViewGLDetail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewGLDetail.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim newOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim row As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If row Is Nothing Then Exit Sub
        ' Shows the row's GLDetails in a new object space. Clear removes any criteria the new
        ' CollectionSource already holds before the single "First" filter on the row's Oid is set.
        Dim newCol As New CollectionSource(newOs, GetType(GLDetails))
        newCol.BeginUpdateCriteria()
        newCol.Criteria.Clear()
        newCol.Criteria("First") = CriteriaOperator.Parse("GLRows.Oid=?", row.Oid)
        newCol.EndUpdateCriteria()
        e.ShowViewParameters.CreatedView = Application.CreateListView("GLDetails_ListView", newCol, False)
    End Sub

    Private Sub aReconfigureGLDetail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aReconfigureGLDetail.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        ' The current user is resolved by key in the view's session. The rebuild below continues
        ' only when its UserName is exactly "SysAdmin"; otherwise the handler returns without
        ' changes.
        Dim currentUser As DevExpress.Persistent.BaseImpl.User = os.Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.Session.GetKeyValue(SecuritySystem.CurrentUser))
        If Not currentUser.UserName = "SysAdmin" Then Exit Sub

        'detailos törlése
        Dim GLDetailsCol As XPCollection(Of GLDetails) = New XPCollection(Of GLDetails)(uow)
        ' The collection has no criteria, so every GLDetails record is marked for deletion. The
        ' deletion reaches the database with the first commit inside the loop, or with the final
        ' commit when there are no rows.
        uow.Delete(GLDetailsCol)

        Dim newDetailRow As GLDetails
        Dim GLRowsCollection As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(uow)

        ' Rebuilds two detail records for every GLRows record in the database, not just the
        ' selected ones. For example, 100 rows end up with exactly 200 details.
        RaiseEvent InitWork(1, 1, GLRowsCollection.Count)

        For Each row As GLRows In GLRowsCollection
            RaiseEvent DoWork()

            'DEBET -----------------------------------------------------------------------------------------------------------------------------------
            newDetailRow = New GLDetails(uow)
            ' Side "T" is paired with the row's debit account. Both details carry the full DEV and
            ' HUF amounts, so the debit and credit totals of each row match.
            newDetailRow.GLRows = row
            newDetailRow.AmountDEV = row.AmountDEV
            newDetailRow.AmountHUF = row.AmountHUF
            newDetailRow.Side = "T"
            newDetailRow.ChartOfAccounts = row.DebitChartOfAccounts

            'KREDIT ----------------------------------------------------------------------------------------------------------------------------------
            newDetailRow = New GLDetails(uow)
            ' Side "K" is paired with the row's credit account. This is the same pair of sides
            ' that the no-details check expects: exactly two details per row.
            newDetailRow.GLRows = row
            newDetailRow.AmountDEV = row.AmountDEV
            newDetailRow.AmountHUF = row.AmountHUF
            newDetailRow.Side = "K"
            newDetailRow.ChartOfAccounts = row.CreditChartOfAccounts

            ' Committing per row keeps each database batch to one row's pair. Rows committed
            ' before a failure stay rebuilt.
            uow.CommitChanges()
        Next row

        uow.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

    Private Sub aReconfigureRowsDateExecution_Execute(sender As Object, e As SimpleActionExecuteEventArgs)


    End Sub

    '--GLROWS--------------------------------------------------------------------------------------------------
    Private Sub aDeleteGLRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDeleteGLRows.Execute
        ' Deletes each selected row, then recomputes the partner connection state the row was part
        ' of.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        For Each row As GLRows In View.SelectedObjects
            ' The partner values are copied before the delete because the row cannot be used for
            ' them once it is gone.
            Dim nowCustomerFrom As CustomersFrom = row.GLHeader.CustomersFrom
            Dim nowCustomer As Customers = row.Customer
            Dim nowPartnerType As ePartnerType = row.PartnerType
            Dim nowConnectinfo As String = row.ConnectInfo
            ' A revaluation record linked to the row is removed together with it. FindObject
            ' returns at most one match.
            Dim resPMExchangeRateDifferences As GLAccountsRevaluations = os.FindObject(Of GLAccountsRevaluations)(CriteriaOperator.Parse("GLRows.Oid=?", row.Oid))
            If resPMExchangeRateDifferences IsNot Nothing Then
                os.Delete(resPMExchangeRateDifferences)
            End If
            os.Delete(row)
            ' The delete is committed before ReconfigurePCI runs. The UnitOfWork reads from the
            ' data layer, so it only sees the row as gone after this commit.
            os.CommitChanges()
            GLFunctions.ReconfigurePCI(uow, nowCustomerFrom, nowCustomer, nowPartnerType, nowConnectinfo)
            uow.CommitChanges()
        Next row
    End Sub

    Private Sub aGLRowsNormalToPartner_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGLRowsNormalToPartner.CustomizePopupWindowParams
        Dim newOs As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim row As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If row IsNot Nothing Then
            ' The popup starts with the row's customer and ConnectInfo but with partner type reset
            ' to eNotSet, so the user has to choose a partner type again. Passing True makes the
            ' popup's detail view a root view.
            Dim newObject As GLRowsNormalToPartnerPopup = newOs.CreateObject(Of GLRowsNormalToPartnerPopup)()
            newObject.PartnerType = ePartnerType.eNotSet
            newObject.Customers = newOs.GetObject(row.Customer)
            newObject.ConnectInfo = row.ConnectInfo

            e.View = Application.CreateDetailView(newOs, "GLRowsNormalToPartnerPopup_DetailView", True, newObject)
        End If
    End Sub

    Private Sub aGLRowsNormalToPartner_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGLRowsNormalToPartner.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup object comes from the popup's object space, so its customer is converted into
        ' the list view's object space with GetObject before it is assigned to the row.
        Dim newObject As GLRowsNormalToPartnerPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsNormalToPartnerPopup)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim row As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        ' Each TryCast gives Nothing unless the header is of that subclass. Only the matching
        ' block below reassigns the accounts.
        Dim GLBankObject As GLBank = TryCast(row.GLHeader, GLBank)
        Dim GLCassaObject As GLCassa = TryCast(row.GLHeader, GLCassa)
        Dim GLCompensationObject As GLCompensation = TryCast(row.GLHeader, GLCompensation)

        If row IsNot Nothing Then
            row.PartnerType = newObject.PartnerType
            row.Customer = os.GetObject(newObject.Customers)
            row.ConnectInfo = newObject.ConnectInfo
            row.TransactionType = newObject.TransactionType
            If GLBankObject IsNot Nothing Then

                ' Account rule, with years taken from the header's execution date. Receivables use
                ' the customer's eOut account and every other partner type uses eIn. For
                ' ePartnerCredit, the liquid-asset account is debited and the partner account
                ' credited; ePartnerDebit swaps the two. Any other transaction type leaves both
                ' accounts as they were.
                If row.PartnerType = ePartnerType.eReceivables Then
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLBankObject.LiquidAssets_Main.GetChartOfAccounts(GLBankObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLBankObject.DateExecution.Year, eVATMode.eOut)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLBankObject.DateExecution.Year, eVATMode.eOut)
                        row.CreditChartOfAccounts = GLBankObject.LiquidAssets_Main.GetChartOfAccounts(GLBankObject.DateExecution.Year, 0)
                    End If
                Else
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLBankObject.LiquidAssets_Main.GetChartOfAccounts(GLBankObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLBankObject.DateExecution.Year, eVATMode.eIn)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLBankObject.DateExecution.Year, eVATMode.eIn)
                        row.CreditChartOfAccounts = GLBankObject.LiquidAssets_Main.GetChartOfAccounts(GLBankObject.DateExecution.Year, 0)
                    End If
                End If
            End If

            ' Cassa headers follow the same rule, but the liquid-asset side comes from
            ' LiquidAssets_Cassa instead of LiquidAssets_Main.
            If GLCassaObject IsNot Nothing Then

                If row.PartnerType = ePartnerType.eReceivables Then
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLCassaObject.LiquidAssets_Cassa.GetChartOfAccounts(GLCassaObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCassaObject.DateExecution.Year, eVATMode.eOut)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCassaObject.DateExecution.Year, eVATMode.eOut)
                        row.CreditChartOfAccounts = GLCassaObject.LiquidAssets_Cassa.GetChartOfAccounts(GLCassaObject.DateExecution.Year, 0)
                    End If
                Else
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLCassaObject.LiquidAssets_Cassa.GetChartOfAccounts(GLCassaObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCassaObject.DateExecution.Year, eVATMode.eIn)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCassaObject.DateExecution.Year, eVATMode.eIn)
                        row.CreditChartOfAccounts = GLCassaObject.LiquidAssets_Cassa.GetChartOfAccounts(GLCassaObject.DateExecution.Year, 0)
                    End If
                End If
            End If

            ' Compensation headers use LiquidAssets_Main, the same as bank headers.
            If GLCompensationObject IsNot Nothing Then

                If row.PartnerType = ePartnerType.eReceivables Then
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLCompensationObject.LiquidAssets_Main.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, eVATMode.eOut)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, eVATMode.eOut)
                        row.CreditChartOfAccounts = GLCompensationObject.LiquidAssets_Main.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, 0)
                    End If
                Else
                    If row.TransactionType = eTransactionType.ePartnerCredit Then
                        row.DebitChartOfAccounts = GLCompensationObject.LiquidAssets_Main.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, 0)
                        row.CreditChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, eVATMode.eIn)
                    ElseIf row.TransactionType = eTransactionType.ePartnerDebit Then
                        row.DebitChartOfAccounts = row.Customer.CustomersGLParameters.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, eVATMode.eIn)
                        row.CreditChartOfAccounts = GLCompensationObject.LiquidAssets_Main.GetChartOfAccounts(GLCompensationObject.DateExecution.Year, 0)
                    End If
                End If
            End If

            ' The row is committed first so that ReconfigurePCI, reading through the separate
            ' UnitOfWork, sees the new partner type, customer and ConnectInfo.
            os.CommitChanges()
            GLFunctions.ReconfigurePCI(uow, row.GLHeader.CustomersFrom, row.Customer, row.PartnerType, row.ConnectInfo)
        End If
    End Sub

    Private Sub aGLRowsRepairYear_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGLRowsRepairYear.Execute
        Dim newOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        ' Persistence validation is switched off for the commit below, so save rules do not block
        ' the repair. The Finally block switches it back on even if the loop or the commit throws.
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", False)
        Try
        For Each row As GLRows In View.SelectedObjects
            RaiseEvent DoWork()

            ' Each row is reloaded into the separate object space, so its edits are saved together
            ' by the one commit after the loop and do not touch the list view's space.
            row = newOs.GetObject(row)
            If row.GLHeader IsNot Nothing Then

                'DEBET numszámának javítása
                If Not row.GLHeader.DateExecution.Year = row.DebitChartOfAccounts.AccountYear Then
                    ' When an account's year differs from the header's execution year, it is
                    ' replaced by the account with the same AccountNumber in the header's year.
                    ' For example, a header executed in year N with a debit account of year N-1
                    ' gets that account number's year-N record. If no such account exists, the row
                    ' keeps its old account.
                    Dim newChartOfAccountsDEBET As ChartOfAccounts = newOs.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", row.DebitChartOfAccounts.AccountNumber, row.GLHeader.DateExecution.Year))
                    If newChartOfAccountsDEBET IsNot Nothing Then
                        row.DebitChartOfAccounts = newChartOfAccountsDEBET
                    End If
                End If

                'KREDIT numszámának javítása
                If Not row.GLHeader.DateExecution.Year = row.CreditChartOfAccounts.AccountYear Then
                    ' The credit account is checked the same way, independently of the debit side,
                    ' so a row can have one side fixed and the other left unchanged.
                    Dim newChartOfAccountsKREDIT As ChartOfAccounts = newOs.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", row.CreditChartOfAccounts.AccountNumber, row.GLHeader.DateExecution.Year))
                    If newChartOfAccountsKREDIT IsNot Nothing Then
                        row.CreditChartOfAccounts = newChartOfAccountsKREDIT
                    End If
                End If
            End If
        Next row

        newOs.CommitChanges()
        RaiseEvent FinalWork()
        Finally
        Frame.GetController(Of PersistenceValidationController)().Active.SetItemValue("", True)
        End Try
    End Sub

    Private Function GetFilterforNoDetails() As String
        ' Finds rows of non-editable headers whose GLDetails count is not 2 and returns an XPO
        ' criteria string selecting them by Oid. The LEFT JOIN counts a row without details as 0,
        ' so rows with 0, 1 or 3 details match and rows with 2 do not.
        Dim result As String = ""

        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim ResultSet As SelectStatementResultRow
        Dim ResultData As SelectedData = Nothing
        Dim CurrentOids As String = ""

        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.MSSQL, eSQLType.MySQL
                ' The SQL is written per database type. MSSQL and MySQL share the unquoted text.
                result = " SELECT t1.Oid,COUNT(t2.Oid)"
                result = result & " FROM GLRows t1 LEFT JOIN GLDetails t2 ON"
                result = result & " t1.Oid=t2.GLRows JOIN GLHeader t3 ON"
                result = result & " t1.GLHeader = t3.Oid"
                result = result & " WHERE t3.IsEditable = 0"
                result = result & " GROUP BY t1.Oid"
                result = result & " HAVING COUNT(t2.Oid) <> 2"

            Case eSQLType.PostgreSQL
                ' PostgreSQL folds unquoted identifiers to lower case, so the mixed-case table and
                ' column names are double-quoted here.
                result = " SELECT t1.""Oid"",COUNT(t2.""Oid"")"
                result = result & " FROM ""GLRows"" t1 LEFT JOIN ""GLDetails"" t2 ON"
                result = result & " t1.""Oid""=t2.""GLRows"" JOIN ""GLHeader"" t3 ON"
                result = result & " t1.""GLHeader"" = t3.""Oid"""
                result = result & " WHERE t3.""IsEditable"" = 0"
                result = result & " GROUP BY t1.""Oid"""
                result = result & " HAVING COUNT(t2.""Oid"") <> 2"
        End Select

        'lefut a sql str
        ResultData = uow.ExecuteQuery(result)
        ' Only the first result set is read, and Values(0) is t1.Oid. Each Oid is single-quoted
        ' and the list is comma-joined, so Oids A and B give "Oid in ('A','B')".
        If ResultData.ResultSet.Length > 0 Then
            For Each ResultSet In ResultData.ResultSet(0).Rows
                If CurrentOids = "" Then
                    CurrentOids = "'" & ResultSet.Values(0).ToString & "'"
                Else
                    CurrentOids = CurrentOids & "," & "'" & ResultSet.Values(0).ToString & "'"
                End If
            Next
        End If

        Return "Oid in (" & CurrentOids & ")"
    End Function

    Private Sub aRepairNoDetails_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRepairNoDetails.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim newOs As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        ' Works in a UnitOfWork on a new object space's data layer. The row and its accounts are
        ' re-fetched by key because objects from the view's space cannot be assigned in this
        ' UnitOfWork.
        Dim uow As UnitOfWork = New UnitOfWork(newOs.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each row As GLRows In View.SelectedObjects
            RaiseEvent DoWork()

            'kitörli a hozzá kapcsolódó GLDetails
            Dim resGLDetails As XPCollection(Of GLDetails) = New XPCollection(Of GLDetails)(uow, CriteriaOperator.Parse("GLRows.Oid=?", row.Oid.ToString))
            ' Any details the row already has are removed first, so the row always ends with
            ' exactly one "T" and one "K" detail. That pair is what the no-details query treats as
            ' correct.
            uow.Delete(resGLDetails)

            'létrehozza az 1-es és 2-es GLDetails sort a row-hoz
            Dim new1GLDetailRow As GLDetails
            new1GLDetailRow = New GLDetails(uow)
            new1GLDetailRow.GLRows = uow.GetObjectByKey(Of GLRows)(row.Oid)
            new1GLDetailRow.AmountDEV = row.AmountDEV
            new1GLDetailRow.AmountHUF = row.AmountHUF
            new1GLDetailRow.Side = "T" 'DEBET
            new1GLDetailRow.ChartOfAccounts = uow.GetObjectByKey(Of ChartOfAccounts)(row.DebitChartOfAccounts.Oid)

            Dim new2GLDetailRow As GLDetails
            new2GLDetailRow = New GLDetails(uow)
            new2GLDetailRow.GLRows = uow.GetObjectByKey(Of GLRows)(row.Oid)
            new2GLDetailRow.AmountDEV = row.AmountDEV
            new2GLDetailRow.AmountHUF = row.AmountHUF
            new2GLDetailRow.Side = "K" 'KREDIT
            new2GLDetailRow.ChartOfAccounts = uow.GetObjectByKey(Of ChartOfAccounts)(row.CreditChartOfAccounts.Oid)
            ' Committing per row makes each repaired row independent of failures on later rows.
            uow.CommitChanges()

        Next row

        RaiseEvent FinalWork()
    End Sub

    Private Sub aDown_GLRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDown_GLRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim currentGLRows As GLRows = TryCast(View.CurrentObject, GLRows)
        Dim GLHeaderObject As GLHeader = currentGLRows.GLHeader

        Dim currentRowObject As GLRows
        Dim nextRowObject As GLRows = Nothing

        ' Indexes are normalized before the swap, because swapping relies on neighbouring rows
        ' having consecutive indexes.
        ReorderRows(os, GLHeaderObject)

        Try
            ' An empty selection makes the index access throw. The catch turns that into the
            ' user-facing exception.
            currentRowObject = TryCast(View.SelectedObjects(0), GLRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' Moving down swaps the row with the row whose index is one higher. For indexes 0 to 3
        ' with row 1 selected, row 1 becomes 2 and the former row 2 becomes 1. The last row, where
        ' RowIndex is Count-1, does not move.
        If currentRowObject.RowIndex < GLHeaderObject.GLRows.Count - 1 Then
            For Each row As GLRows In GLHeaderObject.GLRows
                If row.RowIndex = currentRowObject.RowIndex + 1 Then
                    nextRowObject = row
                    Exit For
                End If
            Next row
            If nextRowObject IsNot Nothing Then
                currentRowObject.RowIndex += 1
                nextRowObject.RowIndex -= 1
            End If
            os.CommitChanges()
            ' The list is reloaded so that its sorting reflects the swapped indexes.
            TryCast(View, ListView).CollectionSource.Reload()
        End If
    End Sub

    Private Sub aUp_GLRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aUp_GLRows.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentGLRows As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        Dim GLHeaderObject As GLHeader = currentGLRows.GLHeader

        Dim currentRowObject As GLRows
        Dim nextRowObject As GLRows = Nothing

        ReorderRows(os, GLHeaderObject)

        Try
            currentRowObject = TryCast(View.SelectedObjects(0), GLRows)
        Catch
            Throw New Exception("*Nincs sor kiválasztva, vagy nem a sor kijelölése az aktív!")
        End Try

        ' Moving up is the mirror case: the row swaps with the row whose index is one lower, and
        ' the row at index 0 does not move.
        If currentRowObject.RowIndex > 0 Then
            For Each row As GLRows In GLHeaderObject.GLRows
                If row.RowIndex = currentRowObject.RowIndex - 1 Then
                    nextRowObject = row
                    Exit For
                End If
            Next row
            If nextRowObject IsNot Nothing Then
                currentRowObject.RowIndex -= 1
                nextRowObject.RowIndex += 1
            End If
            os.CommitChanges()
            TryCast(View, ListView).CollectionSource.Reload()
        End If
    End Sub

    Private Sub ReorderRows(_ocur As XPObjectSpace, _GLHeader As GLHeader)
        Dim needReorder As Boolean = False
        Dim newIndex As Long = 0
        Dim tmpRow As GLRows

        ' A descending sort is added for the check only, and the loop exits after the first row,
        ' so just the highest RowIndex is inspected. If it is not above 0, for example when all
        ' rows have index 0, every row is renumbered 0, 1, 2 and so on in the collection's default
        ' order. The added sort is the last entry and is removed again before renumbering.
        _GLHeader.GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Descending))
        For Each tmpRow In _GLHeader.GLRows
            If Not tmpRow.RowIndex > 0 Then
                needReorder = True
                Exit For
            End If
            Exit For
        Next
        _GLHeader.GLRows.Sorting.RemoveAt(_GLHeader.GLRows.Sorting.Count() - 1)

        If needReorder = True Then
            For Each tmpRow In _GLHeader.GLRows
                tmpRow.RowIndex = newIndex
                newIndex += 1
            Next
        End If
        ' The commit runs whether or not renumbering happened. With no rows, the loop does nothing
        ' and needReorder stays False.
        _ocur.CommitChanges()
    End Sub

    Private Sub aGLBaseViewPCIDetail_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGLBaseViewPCIDetail.Execute
        Dim newOs As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim row As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If row IsNot Nothing Then
            ' Shows the partner connection detail for the same four values that ReconfigurePCI
            ' receives elsewhere: header CustomersFrom, customer, partner type and ConnectInfo. It
            ' uses a new object space and the action's event arguments.
            ViewPDCI.ViewPDCIDetail(newOs, Application, e, row.GLHeader.CustomersFrom, row.Customer, row.PartnerType, row.ConnectInfo)
        End If
    End Sub
End Class
