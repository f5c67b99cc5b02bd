' Wires the popup and simple actions that view, create, delete and print late-charge ledger
' documents linked to invoices, and one popup that attaches CustomersFrom records to an
' AssetsPCIHeader. Creating builds a GLMixed header with one GLRows line for each qualifying
' selected PCIGroup and links it through InvoiceHeader.AssetsHandling_GLMixed. Deleting removes
' that document and clears the link. Both then commit and call GLFunctions.ReconfigurePCI. The
' batch handlers raise InitWork once, DoWork once per selected object and FinalWork at the end, so
' a listener can drive a progress display.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Reports
Imports System.Collections.Generic


Partial Public Class AssetsPCIVC
    Inherits ViewController

    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' The batch handlers pass (1, 1, selected count), so three selected objects give a range of 1
    ''' to 3 in steps of one, with one DoWork per object.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(_Minimum As Long, _Step As Long, _Maximum As Long)

#Region "Késedelmi kamat számlák"
    ''' <summary>
    ''' Finds the invoice of the first selected AssetsHandling by CustomersFrom, Customers and
    ''' DocumentNumber. It recalculates that invoice's late charges up to DateClose and shows them
    ''' in a read-only list. It throws a UserFriendlyException when nothing is selected or no
    ''' invoice matches.
    ''' </summary>
    Private Sub aViewLateCharges_AssetsHandling_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aViewLateCharges_AssetsHandling.CustomizePopupWindowParams
        ' os backs only the popup list and loads after the commit through msos, so the list shows
        ' the freshly written late charges.
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim msos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If View.SelectedObjects.Count > 0 Then
            Dim assetsHandling As AssetsHandling = TryCast(View.SelectedObjects(0), AssetsHandling)
            Dim customersFrom As CustomersFrom = assetsHandling.CustomersFrom
            Dim customer As Customers = assetsHandling.Customers
            Dim documentNumber As String = assetsHandling.DocumentNumber
            Dim dateClose As Date = assetsHandling.DateClose

            Dim cs As New CollectionSource(os, GetType(LateCharges))

            ' The search runs in the view's own object space, so the invoice belongs to the same
            ' session that CreateLateCharges writes into.
            Dim invoiceHeader As InvoiceHeader = msos.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?",
                                                                                          customersFrom, customer, documentNumber))
            If invoiceHeader IsNot Nothing Then
                CreateLateCharges(msos.Session, invoiceHeader, dateClose, True, True)
                msos.CommitChanges()

                ' Begin/EndUpdateCriteria batch the change so the collection reloads once, and the
                ' "First" key replaces any earlier criterion under that name.
                cs.BeginUpdateCriteria()
                cs.Criteria.Clear()
                cs.Criteria("First") = CriteriaOperator.Parse("InvoiceHeader.Oid=?", invoiceHeader.Oid)
                cs.EndUpdateCriteria()

                cs.Sorting.Clear()
                ' Newest DateExecution comes first.
                cs.Sorting.Add(New SortProperty("DateExecution", SortingDirection.Descending))

                e.View = Application.CreateListView("LateCharges_ListView_Info", cs, False)
            Else
                Throw New UserFriendlyException("A kiválasztott elemhez nem tartozik számla.")
            End If
        Else
            Throw New UserFriendlyException("Nincs kiválasztott elem.")
        End If
    End Sub

    ''' <summary>
    ''' Accepting the popup does nothing further, because all work happens while the popup is built.
    ''' </summary>
    Private Sub aViewLateCharges_AssetsHandling_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aViewLateCharges_AssetsHandling.Execute
    End Sub

#End Region

#Region "Ügyfélcsoporthoz ügyfelek hozzáadása"

    Private Sub aSelectCustomersFromAssetsHandlingPCI_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aSelectCustomersFromAssetsHandlingPCI.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim os1 As XPObjectSpace = Application.CreateObjectSpace
        Dim cs1 As New CollectionSource(os1, GetType(CustomersFrom))

        e.View = Application.CreateListView("CustomersFrom_ListView_Select", cs1, False)
    End Sub

    ''' <summary>
    ''' Adds one AssetsPCICustomersFrom link per chosen CustomersFrom to the master header of this
    ''' nested list. It saves them in its own UnitOfWork, then refreshes the nested view.
    ''' </summary>
    Private Sub aSelectCustomersFromAssetsHandlingPCI_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomersFromAssetsHandlingPCI.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' ns2 shares the data layer but has its own session, so every object it assigns must first
        ' be reloaded into it by key. Using disposes it on every exit, including Exit Sub.
        Using ns2 As New UnitOfWork(os.Session.DataLayer)

        Dim headerid As AssetsPCIHeader
        Dim customers As CustomersFrom
        Dim newCustomersFrom As AssetsPCICustomersFrom
        Dim nestedFrame As NestedFrame

        ' The master header comes from the property collection source of the nested list, and the
        ' handler stops when there is none.
        headerid = CType(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, AssetsPCIHeader)

        If headerid Is Nothing Then Exit Sub

        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            For Each customers In e.PopupWindow.View.SelectedObjects
                newCustomersFrom = New AssetsPCICustomersFrom(ns2)
                newCustomersFrom.AssetsPCIHeader = ns2.GetObjectByKey(Of AssetsPCIHeader)(headerid.Oid)
                newCustomersFrom.CustomersFrom = ns2.GetObjectByKey(Of CustomersFrom)(customers.Oid)
            Next
            ' A single commit saves all links, and nothing is written when the popup had no
            ' selection.
            ns2.CommitChanges()
        End If

        nestedFrame = TryCast(Frame, NestedFrame)
        If nestedFrame IsNot Nothing Then
            ' ns2 committed outside the view's object space, so the view must refresh to show the
            ' new rows.
            nestedFrame.View.ObjectSpace.Refresh()
        End If
        End Using
    End Sub

#End Region

#Region "Késedelmi kamat levél bizonylat készítése"
    ''' <summary>
    ''' LateChargesPopup holds the popup's parameters, and Execute reads only its DateCreated.
    ''' </summary>
    Private Sub aCreateLateChargesDocument_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCreateLateChargesDocument.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim pcng As LateChargesPopup

        pcng = os.CreateObject(Of LateChargesPopup)()
        e.View = Application.CreateDetailView(os, "LateChargesPopup_DetailView", True, pcng)
    End Sub

    ''' <summary>
    ''' A selected group gets a document only if its invoice exists, has no document yet, has a
    ''' positive LateChargesBalanceHUF, has IsLateCharge set and has a GLMixedNG for its
    ''' CustomersFrom. Other groups are skipped silently. For example, with three groups selected
    ''' and one already linked, two documents are created while DoWork still fires three times.
    ''' </summary>
    Private Sub aCreateLateChargesDocument_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aCreateLateChargesDocument.Execute
        Dim psng As LateChargesPopup
        Dim os As XPObjectSpace
        Dim os1 As UnitOfWork
        Dim assets As PCIGroup
        Dim glm As GLMixed
        Dim glr As GLRows
        Dim ngn As GLMixedNG

        os = Application.CreateObjectSpace
        psng = TryCast(e.PopupWindow.View.SelectedObjects(0), LateChargesPopup)
        ' os1 is a separate unit of work on the same data layer, and ReconfigurePCI is called with
        ' it after each commit.
        os1 = New UnitOfWork(os.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each assets In View.SelectedObjects
            RaiseEvent DoWork()

            ' GetObject brings the selected group into os, so its edits and its commit happen
            ' there.
            assets = os.GetObject(assets)

            If assets.InvoiceHeader IsNot Nothing AndAlso assets.InvoiceHeader.AssetsHandling_GLMixed Is Nothing Then
                ' This is a non-short-circuit And, so IsLateCharge is evaluated even when the
                ' balance is zero.
                If assets.InvoiceHeader.LateChargesBalanceHUF > 0 And assets.InvoiceHeader.IsLateCharge Then
                    ngn = os.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom.Oid=?", assets.CustomersFrom.Oid))
                    If ngn IsNot Nothing Then
                        glm = os.CreateObject(Of GLMixed)

                        glm.CustomersFrom = assets.CustomersFrom
                        glm.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                        ' The number comes from the late-charge number generator configured for
                        ' the customer group.
                        glm.DocumentNumber = ngn.NumberGenerator_LateCharges.GetNewNumber(ngn.NumberGenerator_LateCharges, "", "")
                        ' DateCreated, DateExecution and DatePayment all take the popup date. The
                        ' currency is fixed to HUF at rate 1 because the amounts come from the HUF
                        ' balance.
                        glm.DateCreated = psng.DateCreated
                        glm.DateExecution = psng.DateCreated
                        glm.DatePayment = psng.DateCreated
                        glm.CurrencyRate = 1
                        glm.ImportedInvoice = assets.InvoiceHeader
                        glm.GLDocumentType = eGLDocumentType.eLateCharge

                        glr = os.CreateObject(Of GLRows)
                        glr.GLHeader = glm
                        glr.PartnerType = ePartnerType.eReceivables
                        glr.ConnectInfo = assets.ConnectInfo
                        glr.Customer = assets.Customers
                        ' Both the amount and the outstanding amount start at the full late-charge
                        ' balance.
                        glr.AmountHUF = assets.InvoiceHeader.LateChargesBalanceHUF
                        glr.OutAmountHUF = assets.InvoiceHeader.LateChargesBalanceHUF

                        ' Credit and debit accounts are picked for the year of the popup date.
                        glr.CreditChartOfAccounts = ngn.CreditControlling_LateCharges.GetChartOfAccounts(psng.DateCreated.Year, False)
                        glr.DebitChartOfAccounts = ngn.DebitControlling_LateCharges.GetChartOfAccounts(psng.DateCreated.Year, False)

                        ' Linking the document to the invoice makes a repeated run skip this
                        ' invoice, and it gives the delete action something to find.
                        assets.InvoiceHeader.AssetsHandling_GLMixed = glm

                        ' Each group is committed on its own, so groups processed earlier stay
                        ' saved if a later one fails.
                        os.CommitChanges()

                        GLFunctions.ReconfigurePCI(os1, assets.CustomersFrom, assets.Customers, ePartnerType.eReceivables, assets.ConnectInfo)

                    End If
                End If

            End If
        Next

        RaiseEvent FinalWork()

    End Sub
#End Region

#Region "Késedelmi kamat levél bizonylat törlése"
    ''' <summary>
    ''' Reverses the create action for each selected group that has a linked document. It deletes
    ''' the rows and then the header, clears the link, commits, and recalculates through
    ''' ReconfigurePCI.
    ''' </summary>
    Private Sub aRemoveLateChargesDocument_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRemoveLateChargesDocument.Execute
        Dim os As XPObjectSpace
        Dim assets As PCIGroup
        Dim os1 As UnitOfWork

        os = Application.CreateObjectSpace
        os1 = New UnitOfWork(os.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each assets In View.SelectedObjects
            RaiseEvent DoWork()
            assets = os.GetObject(assets)

            If assets.InvoiceHeader IsNot Nothing AndAlso assets.InvoiceHeader.AssetsHandling_GLMixed IsNot Nothing Then
                os.Delete(assets.InvoiceHeader.AssetsHandling_GLMixed.GLRows)
                os.Delete(assets.InvoiceHeader.AssetsHandling_GLMixed)
                assets.InvoiceHeader.AssetsHandling_GLMixed = Nothing
                os.CommitChanges()
                GLFunctions.ReconfigurePCI(os1, assets.CustomersFrom, assets.Customers, ePartnerType.eReceivables, assets.ConnectInfo)
            End If
        Next

        RaiseEvent FinalWork()
    End Sub
#End Region

#Region "Késedelmi kamat levél bizonylat nyomtatása"
    ''' <summary>
    ''' The report settings come from the AssetsHandlingParameter of the first selected group's
    ''' CustomersFrom. When no parameter exists, the action silently does nothing. A parameter
    ''' without a report raises a message instead.
    ''' </summary>
    Private Sub aPrintLateChargesDocument_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintLateChargesDocument.Execute
        Dim reportData As ReportData
        Dim apps As AssetsHandlingParameter
        Dim pcigrp As PCIGroup
        Dim os As XPObjectSpace

        os = TryCast(View.ObjectSpace, XPObjectSpace)
        pcigrp = TryCast(View.SelectedObjects(0), PCIGroup)
        apps = os.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", pcigrp.CustomersFrom))
        If apps IsNot Nothing Then
            reportData = apps.ReportData_LateChargesDocument
            If reportData IsNot Nothing Then
                Dim invoiceIds As New List(Of Object)
                ' Every selected group contributes its invoice key, even one whose CustomersFrom
                ' differs from the first group's, and groups without an invoice are left out.
                For Each selectedGroup As PCIGroup In View.SelectedObjects
                    If selectedGroup.InvoiceHeader IsNot Nothing Then invoiceIds.Add(selectedGroup.InvoiceHeader.Oid)
                Next
                ' The preview is limited to GL rows of late-charge documents whose imported
                ' invoice is flagged as a late charge and is among the collected invoice keys.
                Frame.GetController(Of ReportServiceController).ShowPreview(reportData, CriteriaOperator.And(CriteriaOperator.Parse("GLHeader.GLDocumentType='eLateCharge' and GLHeader.ImportedInvoice.IsLateCharge=True"), New InOperator("GLHeader.ImportedInvoice.Oid", invoiceIds)), True)
            Else
                Throw New UserFriendlyException("Nincs beállítva a késedelmi kamatlevél nyomtatvány !")
            End If
        End If

    End Sub
#End Region

End Class
