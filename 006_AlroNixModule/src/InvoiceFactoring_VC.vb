' Runs the invoice factoring workflow from list views: flagging invoices, sending the flagged ones
' to the bank as a numbered batch, undoing such batches, grouping invoices under a factoring
' header with attached files, and removing those headers. Popup objects are built in their own
' object space in the CustomizePopupWindowParams handlers and read back in the matching Execute
' handlers, which write into the view's object space. Every writing handler turns
' PersistenceValidationController off under the empty key before its changes and back on after
' CommitChanges. Factoring_Send_Number is what ties invoices to their bank batch and filters both
' report previews.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Utils
Imports System.IO
Imports DevExpress.ExpressApp.Kpi
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Reports


Partial Public Class InvoiceFactoring_VC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Hooks up the actions created by InitializeComponent, so the Handles clauses below
        ' receive their events.
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' In each of the three factoring list views, three InvoiceVC actions are switched off under
    ''' the empty key; no branch here switches them back on.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "InvoiceHeader_ListView_Factoring_Sended" Then
            Frame.GetController(Of InvoiceVC).aRecalculateHUF.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aViewInvoiceHold.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        If View.Id = "InvoiceHeader_ListView_Factoring_Contracted" Then
            Frame.GetController(Of InvoiceVC).aRecalculateHUF.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aViewInvoiceHold.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        If View.Id = "InvoiceHeader_ListView_Factoring_Not_Send" Then
            Frame.GetController(Of InvoiceVC).aRecalculateHUF.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aViewInvoiceHold.Active.SetItemValue("", False)
            Frame.GetController(Of InvoiceVC).aCreateInvoiceCreditNote.Active.SetItemValue("", False)
        End If
        ' The plain invoice list view matches this check but changes nothing.
        If View.Id = "InvoiceHeader_ListView" Then
        End If
    End Sub

    ''' <summary>
    ''' Turns validation back on when the controller leaves its view, in case a handler below
    ''' stopped before its own re-enable line.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
    End Sub
    ''' <summary>
    ''' Toggles the factoring flag on the selected invoices. An unflagged invoice becomes flagged,
    ''' and a flagged one not yet sent is unflagged. A flagged invoice already sent is left as it
    ''' is, so with three invoices in the states (off), (on, unsent) and (on, sent) the result is
    ''' on, off, on.
    ''' </summary>
    Private Sub aFactoringSet_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFactoringSet.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        For Each ivh As InvoiceHeader In View.SelectedObjects
            If ivh.IsFactoring = False Then
                ivh.IsFactoring = True
            ElseIf ivh.IsFactoring And ivh.Factoring_Send = False Then
                ivh.IsFactoring = False
            End If
        Next
        ' Saves every selected invoice in one commit while validation is off.
        os.CommitChanges()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Builds the send-to-bank popup in a fresh object space, with the send date set to the current
    ''' time.
    ''' </summary>
    Private Sub aFactoringSendToBank_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aFactoringSendToBank.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim iwf = os.CreateObject(Of InvoiceFactoringPopup)()
        iwf.Factoring_Send_Date = Now()
        Dim ifp As InvoiceFactoringParameter
        Dim cifp As New XPCollection(Of InvoiceFactoringParameter)(os.Session)
        ' A factoring parameter is filled in only when exactly one exists. With zero or several,
        ' the user must choose one in the popup.
        If cifp.Count = 1 Then
            For Each ifp In cifp
                iwf.InvoiceFactoringParameter = ifp
                Exit For
            Next
        End If
        e.View = Application.CreateDetailView(os, "InvoiceFactoringPopup_DetailView", True, iwf)

    End Sub
    ''' <summary>
    ''' Marks the flagged selected invoices as sent, creates one InvoiceFactoringBank batch linked
    ''' to all selected invoices, commits, then previews the parameter's report filtered by the
    ''' batch's send number.
    ''' </summary>
    Private Sub aFactoringSendToBank_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aFactoringSendToBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ivh As InvoiceHeader = Nothing
        Dim iwf As InvoiceFactoringPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceFactoringPopup)
        Dim Factoring_Send_Number As String = ""
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        For Each ivh In View.SelectedObjects
            If ivh.IsFactoring Then
                ' The number is drawn only once, for the first flagged invoice, so every invoice
                ' in the batch shares it. If three invoices are selected and two are flagged,
                ' GetNewNumber runs once and both flagged invoices get that number. If none are
                ' flagged, the number stays empty.
                If Factoring_Send_Number = "" Then
                    Factoring_Send_Number = iwf.InvoiceFactoringParameter.NumberGenerator.GetNewNumber(iwf.InvoiceFactoringParameter.NumberGenerator, "", "")
                End If
                ivh.Factoring_Send = True
                ivh.Factoring_Send_Date = iwf.Factoring_Send_Date
                ivh.Factoring_Send_Number = Factoring_Send_Number
                ' The popup's parameter lives in the popup's object space, so it is fetched into
                ' this view's object space before it is assigned.
                ivh.InvoiceFactoringParameter = os.GetObject(Of InvoiceFactoringParameter)(iwf.InvoiceFactoringParameter)
            End If
        Next
        Dim ifb As InvoiceFactoringBank = os.CreateObject(Of InvoiceFactoringBank)()
        ifb.Factoring_Send_Date = iwf.Factoring_Send_Date
        ifb.Factoring_Send_Number = Factoring_Send_Number
        ' After the loop, ivh holds the last selected invoice, so the batch's customer fields come
        ' from that invoice.
        ifb.CustomersFrom = ivh.CustomersFrom
        ifb.Customers = ivh.Customers
        ' This second pass links every selected invoice to the batch, including invoices that were
        ' not flagged.
        For Each ivh In View.SelectedObjects
            ivh.InvoiceFactoringBank = ifb
        Next
        os.CommitChanges()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
        ' The report is looked up only after the commit, so the preview query sees the saved send
        ' number.
        Dim rpt As ReportData = os.GetObject(Of ReportData)(iwf.InvoiceFactoringParameter.ReportData_Question)
        If rpt IsNot Nothing Then
            Dim reportService As ReportServiceController = Frame.GetController(Of ReportServiceController)()
            reportService.ShowPreview(rpt, CriteriaOperator.Parse("Factoring_Send_Number=?", Factoring_Send_Number), True)
        End If
    End Sub
    ''' <summary>
    ''' For each selected bank batch, resets the sent invoices that are not yet in a factoring
    ''' header and deletes the batch. One reset invoice is enough to queue its batch for deletion.
    ''' </summary>
    Private Sub aFactoringBackFromBank_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFactoringBackFromBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ivh As InvoiceHeader
        Dim ifb_delete As Boolean = False
        ' The criterion 1=2 loads no rows, so this collection starts empty and serves only as a
        ' holder for the batches to delete.
        Dim c_ifb_delete As New XPCollection(Of InvoiceFactoringBank)(os.Session, CriteriaOperator.Parse("1=2"))

        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        For Each ifb As InvoiceFactoringBank In View.SelectedObjects
            ifb_delete = False
            ' Walks a copied list, so that clearing InvoiceFactoringBank inside the loop does not
            ' change the collection being enumerated.
            For Each ivh In ifb.InvoiceHeader.ToList()
                ' Invoices already attached to factoring rows keep their sent state and their
                ' batch link.
                If ivh.Factoring_Send = True And ivh.InvoiceFactoringRows Is Nothing Then
                    ifb_delete = True
                    ivh.Factoring_Send = False
                    ivh.Factoring_Send_Date = Nothing
                    ivh.Factoring_Send_Number = ""
                    ivh.InvoiceFactoringBank = Nothing
                End If
            Next
            If ifb_delete Then
                c_ifb_delete.Add(ifb)
            End If
        Next
        ' The queued batches are deleted before the commit, so the cleared invoice fields and the
        ' deletions are saved together.
        os.Delete(c_ifb_delete)
        os.CommitChanges()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Opens an empty header popup in its own object space, where the user enters the document data
    ''' and optional files.
    ''' </summary>
    Private Sub aFactoringCreate_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aFactoringCreate.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim iwf = os.CreateObject(Of InvoiceFactoringHeaderPopup)()
        e.View = Application.CreateDetailView(os, "InvoiceFactoringHeaderPopup_DetailView", True, iwf)
    End Sub
    ''' <summary>
    ''' Copies the popup's header data into a new InvoiceFactoringHeader in the view's object space.
    ''' It then creates one InvoiceFactoringRows per selected invoice, linked in both directions.
    ''' </summary>
    Private Sub aFactoringCreate_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aFactoringCreate.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim iwf As InvoiceFactoringHeaderPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceFactoringHeaderPopup)
        Dim ifh As InvoiceFactoringHeader = os.CreateObject(Of InvoiceFactoringHeader)()
        Dim ifr As InvoiceFactoringRows
        ifh.DocumentNumber = iwf.DocumentNumber
        ifh.Description = iwf.Description
        ifh.DateExecution = iwf.DateExecution
        ifh.InterestPercent = iwf.InterestPercent
        ' The file is copied through a memory stream into a new FileData, because the popup's
        ' FileData belongs to the other object space. The stream is rewound because saving leaves
        ' its position at the end.
        If iwf.ContractFile IsNot Nothing Then
            Dim memStream As New MemoryStream()
            iwf.ContractFile.SaveToStream(memStream)
            memStream.Seek(0, SeekOrigin.Begin)
            Dim data As FileData = os.CreateObject(Of FileData)()
            data.LoadFromStream(iwf.ContractFile.FileName, memStream)
            ifh.ContractFile = data
        End If
        If iwf.SpreadFile IsNot Nothing Then
            Dim memStream As New MemoryStream()
            iwf.SpreadFile.SaveToStream(memStream)
            memStream.Seek(0, SeekOrigin.Begin)
            Dim data As FileData = os.CreateObject(Of FileData)()
            data.LoadFromStream(iwf.SpreadFile.FileName, memStream)
            ifh.SpreadFile = data
        End If
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        ' Every selected invoice gets a new row, and an invoice that already had a row now points
        ' to the new one.
        For Each ivh As InvoiceHeader In View.SelectedObjects
            ifr = os.CreateObject(Of InvoiceFactoringRows)()
            ifr.InvoiceFactoringHeader = ifh
            ifr.InvoiceHeader = ivh
            ivh.InvoiceFactoringRows = ifr
        Next
        os.CommitChanges()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Deletes each selected factoring header and its rows. It first clears the link in both
    ''' directions between each row and its invoice, so the invoices remain and are free to be
    ''' grouped again.
    ''' </summary>
    Private Sub aFactoringDestroy_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFactoringDestroy.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
        For Each ifh As InvoiceFactoringHeader In View.SelectedObjects
            For Each ifr As InvoiceFactoringRows In ifh.InvoiceFactoringRows
                ifr.InvoiceHeader.InvoiceFactoringRows = Nothing
                ifr.InvoiceHeader = Nothing
            Next
            os.Delete(ifh.InvoiceFactoringRows)
            os.Delete(ifh)
        Next
        os.CommitChanges()
        Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
    End Sub

    ''' <summary>
    ''' Previews the report of the first selected bank batch, filtered by that batch's send number.
    ''' </summary>
    Private Sub aFactoringSendToBankPrintPreview_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFactoringSendToBankPrintPreview.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim ifb As InvoiceFactoringBank = View.SelectedObjects(0)
        Dim civh As XPCollection(Of InvoiceHeader)
        If ifb IsNot Nothing Then
            ' String.Format with a single argument returns the text unchanged, so the criterion is
            ' simply InvoiceFactoringBank equal to the batch.
            civh = New XPCollection(Of InvoiceHeader)(os.Session, CriteriaOperator.Parse(String.Format("InvoiceFactoringBank =?"), ifb))
            If civh.Count > 0 Then
                ' The report comes from the parameter of the first invoice linked to the batch that has one.
                Dim ivhParam As InvoiceHeader = civh.FirstOrDefault(Function(x) x.InvoiceFactoringParameter IsNot Nothing)
                ' If no linked invoice has a parameter, rpt stays Nothing and no preview is shown.
                Dim rpt As ReportData = If(ivhParam Is Nothing, Nothing, os.GetObject(Of ReportData)(ivhParam.InvoiceFactoringParameter.ReportData_Question))
                If rpt IsNot Nothing Then
                    Dim reportService As ReportServiceController = Frame.GetController(Of ReportServiceController)()
                    reportService.ShowPreview(rpt,
                CriteriaOperator.Parse("Factoring_Send_Number=?",
                ifb.Factoring_Send_Number), True)
                End If
            Else
                ' Shown when no invoice is linked to the batch; the caption comes from the
                ' localized AlroNixExceptions text.
                MsgBox("Az összeállított kérelemhez nem tartozik faktorizált számla(k)!", MsgBoxStyle.OkOnly, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            End If

        End If

    End Sub
End Class
