' Implements the list-view actions for receivables-handling records: recalculating late-charge
' balances, toggling exclusion and late-charge flags, opening payment-behaviour and PCI detail
' views, building an e-mail queue with one PDF report per customer pair, removing queued e-mails,
' and bulk-editing fields through a popup. Long-running actions raise InitWork with an item count,
' DoWork once per item and FinalWork at the end. Changes are committed through the view's object
' space or through a separate UnitOfWork on the same data layer. QueueIndex is the queue state: 0
' means not yet queued and 1 means queued, and each invoice's AssetsHandlingStatus is set to the
' status record with the matching QueueIndex. Creating a queue moves records from 0 to 1, and
' removing a queue moves them back to 0.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports System.IO
Imports System.Drawing.Printing
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Win
Imports System.Windows.Forms
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports AlroNix.BaseImpl
Imports System.ServiceModel.Syndication

Partial Public Class AssetsPCIVC
    Inherits ViewController
    ''' <summary>
    ''' Has two modes chosen by view ID. The delayed-pay PCIGroup list recalculates only the
    ''' invoices of the listed groups. Any other view recalculates every active, non-excluded
    ''' AssetsHandling record in the database, not just the rows the view shows.
    ''' </summary>
    Private Sub aCreateLateCharges_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateLateCharges.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If View.Id = "PCIGroup_ListView_DelayedPay" Then
            ' The UnitOfWork has its own session, so list objects must be fetched into it by key
            ' before use; its changes are committed separately from the view's object space.
            Dim UW_Work As New UnitOfWork(ObjectSpace.Session.DataLayer)
            ' Persistence validation is switched off so the repeated commits inside the loop are
            ' not stopped by validation rules; it is switched back on after FinalWork.
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
            RaiseEvent InitWork(1, 1, TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.List.Count)
            For Each os As PCIGroup In TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.List
                RaiseEvent DoWork()
                If Not os.InvoiceHeader Is Nothing Then
                    Dim uwInvoice As InvoiceHeader = UW_Work.GetObjectByKey(Of InvoiceHeader)(os.InvoiceHeader.Oid)
                    ' Late charges are calculated up to the current moment in this mode. The other
                    ' mode uses each record's DateClose instead.
                    CreateLateCharges(UW_Work, uwInvoice, Now, True, False)
                    Dim xpcLoadLC As New XPCollection(Of LateCharges)(UW_Work, CriteriaOperator.Parse("InvoiceHeader=?", uwInvoice))
                    ' Sorting by DateExecution descending and leaving after the first item reads
                    ' only the newest late-charge row. If there are none, the invoice keeps its
                    ' previous balance.
                    xpcLoadLC.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))
                    For Each objLC As LateCharges In xpcLoadLC
                        ' The balance is rounded to whole HUF, with halves rounded away from zero:
                        ' 1234.5 becomes 1235 and -1234.5 becomes -1235.
                        uwInvoice.LateChargesBalanceHUF = Math.Round(objLC.LateChargesBalanceHUF, 0, MidpointRounding.AwayFromZero)
                        UW_Work.CommitChanges()
                        Exit For
                    Next
                End If
            Next
            UW_Work.CommitChanges()
            RaiseEvent FinalWork()
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        Else
            Dim xpcUpdateITSzamla As New XPCollection(Of AssetsHandling)(ObjectSpace.Session, CriteriaOperator.Parse("NoAssetsHandling = False and IsActive=True"))
            RaiseEvent InitWork(1, 1, xpcUpdateITSzamla.Count)

            For Each os As AssetsHandling In xpcUpdateITSzamla
                RaiseEvent DoWork()
                ' Zeroing and committing first ensures that a record with no late-charge rows ends
                ' at 0 rather than keeping an outdated balance.
                os.LateChargesBalanceHUF = 0
                ObjectSpace.CommitChanges()

                If os.NoAssetsHandling = False Then
                    ' Late charges for this record are calculated up to the record's DateClose.
                    CreateLateCharges(ObjectSpace.Session, os.InvoiceHeader, os.DateClose, True, False)
                End If

                Dim xpcLoadLC As New XPCollection(Of LateCharges)(ObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader=?", os.InvoiceHeader))
                xpcLoadLC.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))
                For Each objLC As LateCharges In xpcLoadLC
                    os.LateChargesBalanceHUF = Math.Round(objLC.LateChargesBalanceHUF, 0, MidpointRounding.AwayFromZero)
                    ObjectSpace.CommitChanges()
                    Exit For
                Next
            Next

            ObjectSpace.CommitChanges()
            RaiseEvent FinalWork()
        End If
    End Sub

    ''' <summary>
    ''' Flips NoAssetsHandling on every selected record and commits once, after FinalWork. With
    ''' nothing selected it throws a user-facing exception and changes nothing.
    ''' </summary>
    Private Sub aNoAssetsHandling_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aNoAssetsHandling.Execute
        If View.SelectedObjects.Count > 0 Then
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each os As AssetsHandling In View.SelectedObjects
                RaiseEvent DoWork()
                If os.NoAssetsHandling Then
                    os.NoAssetsHandling = False
                Else
                    os.NoAssetsHandling = True
                End If
            Next
            RaiseEvent FinalWork()
            View.ObjectSpace.CommitChanges()
        Else
            Throw New UserFriendlyException("Nincs kiválasztott elem.")
        End If
    End Sub

    ''' <summary>
    ''' The loop variable is Object, so CountLateCharges is resolved late-bound at run time. This
    ''' works for any selected type that has that property; any other type fails when the property
    ''' is accessed.
    ''' </summary>
    Private Sub aCountLateCharges_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCountLateCharges.Execute
        If View.SelectedObjects.Count > 0 Then
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each os As Object In View.SelectedObjects
                RaiseEvent DoWork()
                ' Inverts the flag, so running the action twice on the same selection restores the
                ' original values.
                os.CountLateCharges = Not (os.CountLateCharges)
            Next
            RaiseEvent FinalWork()
            View.ObjectSpace.CommitChanges()
        Else
            Throw New UserFriendlyException("Nincs kiválasztott elem.")
        End If
    End Sub

    ''' <summary>
    ''' Uses a fresh object space so the new AssetsHandlingCPB stays out of the list's object space
    ''' until that detail view saves it. The customer is brought into the new space with GetObject,
    ''' because objects from the list's space cannot be assigned across spaces.
    ''' </summary>
    Private Sub aViewCustomerPaymentBehaviour_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewCPBAssetsPCIRows_ListView.Execute
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' Only the first selected object is used, and nothing opens if it is not an AssetsPCIRows.
        Dim objAssetsHandling As AssetsPCIRows = TryCast(View.SelectedObjects(0), AssetsPCIRows)

        If Not objAssetsHandling Is Nothing Then
            Dim objTarget As AssetsHandlingCPB = ObjectSpace.CreateObject(Of AssetsHandlingCPB)()
            objTarget.Customers = ObjectSpace.GetObject(Of Customers)(objAssetsHandling.Customers)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(ObjectSpace, "AssetsHandlingCPB_DetailView", True, objTarget)
        End If
    End Sub

    ''' <summary>
    ''' Does the same as the AssetsPCIRows variant above, for lists of AssetsHandling records.
    ''' </summary>
    Private Sub aViewCPBAssetsHandling_ListView_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewCPBAssetsHandling_ListView.Execute
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim objAssetsHandling As AssetsHandling = TryCast(View.SelectedObjects(0), AssetsHandling)

        If Not objAssetsHandling Is Nothing Then
            Dim objTarget As AssetsHandlingCPB = ObjectSpace.CreateObject(Of AssetsHandlingCPB)()
            objTarget.Customers = ObjectSpace.GetObject(Of Customers)(objAssetsHandling.Customers)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(ObjectSpace, "AssetsHandlingCPB_DetailView", True, objTarget)
        End If
    End Sub

    Private Sub aViewPCIDW_AssetsPCIRows_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDW_AssetsPCIRows.Execute
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim ObjectView As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objAssetsHandling As AssetsPCIRows = TryCast(View.SelectedObjects(0), AssetsPCIRows)

        If Not objAssetsHandling Is Nothing Then
            ' Passes the row's customer pair, partner type and connection info to ViewPDCI, which
            ' builds the view shown through e.
            ViewPDCI.ViewPDCIDetail(ObjectSpace, Application, e, objAssetsHandling.CustomersFrom, objAssetsHandling.Customers, objAssetsHandling.PartnerType, objAssetsHandling.ConnectInfo)
        End If
    End Sub

    ''' <summary>
    ''' Reconfigures PCI for each selected row's customer pair in a separate UnitOfWork, always as
    ''' the receivables partner type.
    ''' </summary>
    Private Sub aPCIGenerate_AssetsHandling_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCIGenerate_AssetsHandling.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim UW_Work As New UnitOfWork(ObjectSpace.Session.DataLayer)
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each os As AssetsPCIRows In View.SelectedObjects
            RaiseEvent DoWork()
            ReconfigurePCI(UW_Work, os.CustomersFrom, os.Customers, ePartnerType.eReceivables, os.ConnectInfo)
        Next
        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Builds one EMailSendQueueHeader and then walks the unqueued records in customer order. For
    ''' each customer pair it adds one queue row, with a filtered PDF report attached and the summed
    ''' balance placed in the body. Every record is linked to its pair's row and marked as queued.
    ''' </summary>
    Private Sub aAssetsHandling_CreateSendEmailQueue_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAssetsHandling_CreateSendEmailQueue.Execute
        Try
            ' _ActiveForm stays False until InitWork has been raised, so the Finally block raises
            ' FinalWork only when progress actually started, including when the parameter checks
            ' throw.
            _ActiveForm = False
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim csRead As CollectionSource = CType(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, CollectionSource)
            Dim xpcAssetsHandlingParam As New XPCollection(Of AssetsHandlingParameter)(os.Session)

            ' Only the first AssetsHandlingParameter record is used. It must exist and must have
            ' both e-mail queue parameters and a report, or the action stops before anything is
            ' created.
            If xpcAssetsHandlingParam.Count > 0 Then
                If xpcAssetsHandlingParam(0).EMailSendQueueParameters Is Nothing Then
                    Throw New Exception("*Nincs beállítva E-mail csomag paraméter!")
                Else
                    If xpcAssetsHandlingParam(0).ReportData Is Nothing Then
                        Throw New Exception("*Nincs beállítva nyomtatvány a kintlévőség kezelés paraméterben!")
                    End If
                End If
            Else
                Throw New Exception("*Nincs beállítva kintlévőség kezelés paraméter!")
            End If
            ' Replaces the view's criteria with only unqueued, active, non-excluded records. The
            ' sort by customer makes rows of the same customer adjacent, and the grouping below
            ' depends on that order.
            csRead.BeginUpdateCriteria()
            csRead.Criteria.Clear()
            csRead.Criteria("First") = CriteriaOperator.Parse("QueueIndex=0 AND NoAssetsHandling<>True AND IsActive=True")
            csRead.EndUpdateCriteria()
            csRead.Sorting.Clear()
            csRead.Sorting.Add(New SortProperty("Customers", DevExpress.Xpo.DB.SortingDirection.Descending))
            ' The header is committed before the loop, so it exists in the database before any row
            ' refers to it.
            Dim emailQueueHeader As New EMailSendQueueHeader(os.Session)
            emailQueueHeader.EmailSendQueueParameters = xpcAssetsHandlingParam(0).EMailSendQueueParameters
            emailQueueHeader.ShortName = "Kinnlévőség kezelés automatikius e-mail"
            os.CommitChanges()

            RaiseEvent InitWork(1, 1, csRead.List.Count)
            _ActiveForm = True
            Dim strCustomers As String = "", strCustomersFrom As String = ""
            For i As Long = 0 To csRead.List.Count - 1
                Dim currentItem As AssetsHandling = TryCast(csRead.List.Item(CInt(i)), AssetsHandling)

                ' The status whose QueueIndex is 1 is assigned to each record's invoice to mark it
                ' as queued.
                Dim objStatus As AssetsHandlingStatus = os.FindObject(Of AssetsHandlingStatus)(CriteriaOperator.Parse("QueueIndex=1"))
                If Not currentItem.InvoiceHeader Is Nothing Then
                    currentItem.InvoiceHeader.AssetsHandlingStatus = objStatus
                End If

                ' A new e-mail starts when the customer or CustomersFrom differs from the previous
                ' row. Both remembered IDs start empty, so the first row always starts one. For
                ' example, rows A/X, A/X, B/X give a new e-mail at row 1, reuse it at row 2 and
                ' start another at row 3.
                If currentItem.Customers.Oid.ToString <> strCustomers Or currentItem.CustomersFrom.Oid.ToString <> strCustomersFrom Then
                    'Jelenlegi sor nyomtatása
                    Dim xpXAFReportData As DevExpress.Persistent.BaseImpl.ReportData = xpcAssetsHandlingParam(0).ReportData
                    Dim xpXafReport As XafReport = CType(xpXAFReportData.LoadReport(os), XafReport)

                    Dim document As XtraReport
                    ' The report filter repeats the list's conditions for this customer pair, so
                    ' the PDF covers every row of the group, not only the current one.
                    Dim CriteriaString As String = String.Format("QueueIndex=0 and IsActive=True and NoAssetsHandling=False and Customers.Oid='{0}' and CustomersFrom.Oid = '{1}'", currentItem.Customers.Oid.ToString, currentItem.CustomersFrom.Oid.ToString)
                    xpXafReport.FilterString = CriteriaString

                    document = xpXafReport
                    ' The PDF is written to the temp folder under the customer's full name and is
                    ' deleted once its bytes are loaded into the attachment.
                    Dim strFileName As String = Path.GetTempPath & currentItem.Customers.FullName & ".pdf"
                    Dim fs As FileStream = New FileStream(strFileName, FileMode.Create)
                    document.ExportToPdf(fs)
                    fs.Close()

                    If IO.File.Exists(strFileName) Then
                        Dim newEMailSendQueueRow As New EMailSendQueueRows(os.Session)
                        newEMailSendQueueRow.EMailSendQueueHeader = emailQueueHeader

                        ' The recipient is the customer's contact marked as responsible for
                        ' receivables handling; without such a contact, the customer's own e-mail
                        ' address is used.
                        Dim xpoContactens As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("Customers=? AND IsAssetsHandlingResponsible=True", currentItem.Customers))
                        If Not xpoContactens Is Nothing Then
                            newEMailSendQueueRow.EMailTo = xpoContactens.Email
                        Else
                            newEMailSendQueueRow.EMailTo = currentItem.Customers.Email
                        End If

                        newEMailSendQueueRow.EMailFrom = emailQueueHeader.EmailSendQueueParameters.EMailFrom
                        newEMailSendQueueRow.Subject = emailQueueHeader.EmailSendQueueParameters.Subject
                        Dim BalanceOSSZ As Double = 0
                        ' Sums BalanceHUF over the whole filtered list for the matching pair. Two
                        ' rows of 10000 and 5000 give 15000 for the body.
                        For j As Long = 0 To csRead.List.Count - 1
                            Dim ActiveItem As AssetsHandling = TryCast(csRead.List.Item(CInt(j)), AssetsHandling)
                            If ActiveItem.Customers.Oid = currentItem.Customers.Oid And ActiveItem.CustomersFrom.Oid = currentItem.CustomersFrom.Oid Then
                                BalanceOSSZ = BalanceOSSZ + ActiveItem.BalanceHUF
                            End If
                        Next

                        ' The parameter HTMLBody is used as a composite format string: {0}
                        ' receives the customer name, {1} the header's ObjectCreated and {2} the
                        ' summed balance.
                        newEMailSendQueueRow.HTMLBody = String.Format(emailQueueHeader.EmailSendQueueParameters.HTMLBody, currentItem.Customers.FullName, emailQueueHeader.ObjectCreated, BalanceOSSZ)

                        BalanceOSSZ = 0
                        newEMailSendQueueRow.FileAttachments1 = New DevExpress.Persistent.BaseImpl.FileData(os.Session)
                        newEMailSendQueueRow.FileAttachments1.FileName = System.IO.Path.GetFileName(strFileName)

                        Dim fs1 As FileStream
                        ' The finished file is reopened for reading so its contents can be stored
                        ' in the FileData attachment.
                        fs1 = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
                        Dim reader As StreamReader = New StreamReader(fs1)

                        fs1.Seek(0, SeekOrigin.Begin)
                        newEMailSendQueueRow.FileAttachments1.LoadFromStream(newEMailSendQueueRow.FileAttachments1.FileName, fs1)
                        reader.Close()
                        fs1.Close()
                        IO.File.Delete(strFileName)

                        currentItem.EMailSendQueueRows = newEMailSendQueueRow
                        RaiseEvent DoWork()
                    End If
                Else
                    ' A row that continues the current group reuses the last queue row in the
                    ' header, which is the one created for the group's first row.
                    currentItem.EMailSendQueueRows = emailQueueHeader.EMailSendQueueRows(emailQueueHeader.EMailSendQueueRows.Count - 1)
                    RaiseEvent DoWork()
                End If
                strCustomers = currentItem.Customers.Oid.ToString
                strCustomersFrom = currentItem.CustomersFrom.Oid.ToString

                ' Setting QueueIndex to 1 takes the record out of the QueueIndex=0 filter, so a
                ' later run will not queue it again.
                currentItem.QueueIndex = 1
            Next
            os.CommitChanges()
            Dim l_xpObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            ' The queue header is opened in a new object space, fetched there with GetObject, so
            ' it can be reviewed separately from the list.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(l_xpObjectSpace, "EMailSendQueueHeader_DetailView", False, l_xpObjectSpace.GetObject(Of EMailSendQueueHeader)(emailQueueHeader))
        Catch ex As Exception
            ' Any failure, including the missing-parameter checks, is shown in a message box and
            ' is not rethrown. Changes after the header commit stay uncommitted in the object
            ' space.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            If _ActiveForm Then
                RaiseEvent FinalWork()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' For each selected record that has a queue row, deletes that row and returns every record
    ''' linked to it to the unqueued state, with QueueIndex 0 and the invoice status whose
    ''' QueueIndex is 0.
    ''' </summary>
    Private Sub aAssetsHandling_RemoveSendEmailQueue_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAssetsHandling_RemoveSendEmailQueue.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        For Each Item As AssetsHandling In View.SelectedObjects
            If Not Item.EMailSendQueueRows Is Nothing Then
                ' The records sharing the queue row are collected before the row is deleted, while
                ' the reference can still be matched.
                Dim sql As New XPCollection(Of AssetsHandling)(os.Session, CriteriaOperator.Parse("EMailSendQueueRows=?", Item.EMailSendQueueRows))
                Item.EMailSendQueueRows.Delete()
                For Each AssetsHandling As AssetsHandling In sql
                    AssetsHandling.EMailSendQueueRows = Nothing
                    AssetsHandling.QueueIndex = 0
                    Dim objStatus As AssetsHandlingStatus = os.FindObject(Of AssetsHandlingStatus)(CriteriaOperator.Parse("QueueIndex=0"))
                    If Not AssetsHandling.InvoiceHeader Is Nothing Then
                        AssetsHandling.InvoiceHeader.AssetsHandlingStatus = objStatus
                    End If
                Next
            End If
        Next

        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Prepares the popup with a new, unsaved AssetsHandlingGroupChange in its own object space,
    ''' with QueueIndex set to 0.
    ''' </summary>
    Private Sub aAssetsHandling_GroupChange_CustomizePopupWindowParams(sender As System.Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aAssetsHandling_GroupChange.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim xpoAssetsGroupChange As AssetsHandlingGroupChange = os.CreateObject(Of AssetsHandlingGroupChange)()
        xpoAssetsGroupChange.QueueIndex = 0
        e.View = Application.CreateDetailView(os, "AssetsHandlingGroupChange_DetailView", False, xpoAssetsGroupChange)
    End Sub

    ''' <summary>
    ''' Applies the popup's values to every selected record. Each field is written only when its
    ''' matching Is… or …Modifies flag is set, so fields left unflagged keep their current values.
    ''' </summary>
    Private Sub aAssetsHandling_GroupChange_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aAssetsHandling_GroupChange.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' The popup object lives in the popup's object space; its AssetsHandlingStatus is fetched
        ' into the view's space with GetObject before it is assigned.
        Dim xpoAssetsGroupChange As AssetsHandlingGroupChange = TryCast(e.PopupWindow.View.SelectedObjects(0), AssetsHandlingGroupChange)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        ' Validation is switched off while the records are changed and committed, and switched
        ' back on after the commit.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
        For Each os1 As AssetsHandling In View.SelectedObjects
            RaiseEvent DoWork()
            If xpoAssetsGroupChange.IsQueueIndex Then
                os1.QueueIndex = xpoAssetsGroupChange.QueueIndex
                If Not os1.InvoiceHeader Is Nothing Then
                    ' The invoice status is set together with QueueIndex, which keeps the status
                    ' and the queue state consistent.
                    os1.InvoiceHeader.AssetsHandlingStatus = os.GetObject(Of AssetsHandlingStatus)(xpoAssetsGroupChange.AssetsHandlingStatus)
                End If

            End If

            If xpoAssetsGroupChange.IsAssetsHandling_Note_Customers Then
                ' This note is written on the customer, so every selected record of the same
                ' customer writes the same value to that one customer.
                os1.Customers.AssetsHandling_Note = xpoAssetsGroupChange.AssetsHandling_Note_Customers
            End If

            If xpoAssetsGroupChange.IsAssetsHandling_Note_Invoice Then
                os1.InvoiceHeader.AssetsHandling_Note = xpoAssetsGroupChange.AssetsHandling_Note_Invoice
            End If

            If xpoAssetsGroupChange.AktivModifies Then
                os1.IsActive = xpoAssetsGroupChange.IsActive
            End If

            If xpoAssetsGroupChange.NoAssetsHandlingModifies Then
                os1.NoAssetsHandling = xpoAssetsGroupChange.NoAssetsHandling
            End If

            If xpoAssetsGroupChange.IsAssetsHandling_InvoiceHeader_Modifies Then
                os1.InvoiceHeader.IsAssetsHandling = xpoAssetsGroupChange.IsAssetsHandling_InvoiceHeader
            End If

            If xpoAssetsGroupChange.NoAssetsHandlingModifies Then
                os1.Customers.IsAssetsHandling = xpoAssetsGroupChange.NoAssetsHandling
            End If

            If xpoAssetsGroupChange.AktivModifies Then
                os1.IsActive = xpoAssetsGroupChange.IsActive
            End If

            If xpoAssetsGroupChange.IsLateChargeModifies Then
                os1.InvoiceHeader.IsLateCharge = xpoAssetsGroupChange.IsLateCharge
            End If

        Next

        RaiseEvent FinalWork()
        os.CommitChanges()
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

End Class
