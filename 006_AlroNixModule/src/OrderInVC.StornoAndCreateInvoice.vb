' Handles the popup actions of the order-in detail view: reversing (storno) delivery notes,
' creating an invoice from pending delivery-note quantities, reversing invoice rows, and preparing
' the popup that finalizes a proforma invoice. The Execute handlers open a fresh object space,
' re-fetch the order and selected rows into it, and validate the selection taken from the nested
' list editors. They then either build new objects themselves or pass lists of headers and rows to
' the StornoDeliveryNoteOut, StornoDeliveryNoteOutStorageOut, StornoInvoice, StornoDelivery and
' StornoStorage routines. Those routines fill Out lists with the documents they produce. Changes
' are committed after that work, and the view is refreshed through RefreshController; any
' exception thrown in a handler is shown in a message box by its own catch block.
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Layout

Partial Public Class OrderInVC
    Inherits DevExpress.ExpressApp.ViewController

#Region "Storno_DeliveryNoteOut"
    ''' <summary>
    ''' Reverses the delivery notes behind the rows selected in the DeliveryNoteOutRows list. The
    ''' popup's ORIStornoDeliveryNoteOutType decides whether only the delivery notes are reversed,
    ''' or their storage-out documents as well. All checks run before any storno routine, so a
    ''' failing check leaves the object space uncommitted.
    ''' </summary>
    Private Sub aORI_Storno_DeliveryNoteOut_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_Storno_DeliveryNoteOut.Execute
        Try
            ' A separate object space keeps this work apart from the view's own; objects taken
            ' from the view are brought into it with GetObject or GetObjectByKey before they are
            ' changed.
            Dim os As XPObjectSpace = MyBase.Application.CreateObjectSpace
            Dim OrderInHeader As OrderInHeader = os.GetObject(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
            If OrderInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim curr_ORI_Storno_DeliveryNoteOut_PopUp As ORI_Storno_DeliveryNoteOut_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Storno_DeliveryNoteOut_PopUp)
            If curr_ORI_Storno_DeliveryNoteOut_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' The rows come from the nested list editor of the DeliveryNoteOutRows property, not
            ' from the view's SelectedObjects. If the view is not a DetailView, TryCast gives
            ' Nothing, the FindItem call throws, and the catch block below reports it.
            Dim LPE_DeliveryNoteOutRows As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("DeliveryNoteOutRows"), ListPropertyEditor)
            If LPE_DeliveryNoteOutRows Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If LPE_DeliveryNoteOutRows.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kijelölve egyetlen kitárolási sor sem!")

            ' Every selected row is validated before anything changes. A row with any invoiced
            ' quantity, or whose delivery note header is already reversed, aborts the whole
            ' action; for example, one row with QTT_Invoiced = 2 among five selected rows blocks
            ' all five.
            For Each dnor As DeliveryNoteOutRows In LPE_DeliveryNoteOutRows.ListView.SelectedObjects
                If dnor.QTT_Invoiced > 0 Then Throw New Exception("*A kiválaszott kiszállítási sorok közt szerepel olyan, melyről készült számal!" & vbNewLine & _
                                                                  "Számlázott kiszállítás stornózása nem lehetséges!" & vbNewLine & vbNewLine & _
                                                                  "Kérem, ellenőrizze!")
                If dnor.DeliveryNoteOutHeader.IsStorno Then Throw New Exception("*A kiválaszott kiszállítási sor már stornózva lett!" & vbNewLine & _
                                                                                "Kérem, ellenőrizze!")
            Next dnor

            ' Collects the distinct delivery note headers of the selected rows, compared by Oid,
            ' so two rows from the same delivery note yield one header. The headers are loaded
            ' with GetObjectByKey so that they belong to os.
            Dim DeliveryNoteOutHeader_List As New ArrayList
            For Each dnor As DeliveryNoteOutRows In LPE_DeliveryNoteOutRows.ListView.SelectedObjects
                If DeliveryNoteOutHeader_List.Count = 0 Then
                    DeliveryNoteOutHeader_List.Add(os.GetObjectByKey(Of DeliveryNoteOutHeader)(dnor.DeliveryNoteOutHeader.Oid))
                Else
                    Dim Add As Boolean = True
                    For Each dnoh As DeliveryNoteOutHeader In DeliveryNoteOutHeader_List
                        If dnor.DeliveryNoteOutHeader.Oid = dnoh.Oid Then Add = False
                    Next dnoh
                    If Add Then DeliveryNoteOutHeader_List.Add(os.GetObjectByKey(Of DeliveryNoteOutHeader)(dnor.DeliveryNoteOutHeader.Oid))
                End If
            Next dnor

            ' The same Oid-based de-duplication, this time for the storage-out headers reached
            ' through StorageOutRowsInRows.StorageOutRows. This list is passed on only in the
            ' storage-out variant of the storno.
            Dim StorageOutHeader_List As New ArrayList
            For Each dnor As DeliveryNoteOutRows In LPE_DeliveryNoteOutRows.ListView.SelectedObjects
                If StorageOutHeader_List.Count = 0 Then
                    StorageOutHeader_List.Add(os.GetObject(dnor.StorageOutRowsInRows.StorageOutRows.StorageOutHeader))
                Else
                    Dim Add As Boolean = True
                    For Each st As StorageOutHeader In StorageOutHeader_List
                        If dnor.StorageOutRowsInRows.StorageOutRows.StorageOutHeader.Oid = st.Oid Then Add = False
                    Next st
                    If Add Then StorageOutHeader_List.Add(os.GetObjectByKey(Of StorageOutHeader)(dnor.StorageOutRowsInRows.StorageOutRows.StorageOutHeader.Oid))
                End If
            Next dnor

            If DeliveryNoteOutHeader_List.Count = 0 Then Throw New Exception("*A kiválaszott kiszállítási sorok közt nem szerepel olyan, melyet stornózni lehetne!" & vbNewLine & vbNewLine & _
                                                                             "Kérem, ellenőrizze!")

            Dim List_DeliveryNoteOutHeaderOut As New ArrayList
            Dim List_StorageOutHeaderOut As New ArrayList
            ' Each storno routine fills the Out lists with the documents it creates. An Out list
            ' that is still empty afterwards is treated as a failure, and the action aborts before
            ' the commit.
            Select Case curr_ORI_Storno_DeliveryNoteOut_PopUp.ORIStornoDeliveryNoteOutType
                Case eORIStornoDeliveryNoteOutType.eStornoDeliveryNoteOut
                    Call StornoDeliveryNoteOut(os, DeliveryNoteOutHeader_List, List_DeliveryNoteOutHeaderOut)
                    If List_DeliveryNoteOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                Case eORIStornoDeliveryNoteOutType.eStornoDeliveryNoteOutStorageOut
                    Call StornoDeliveryNoteOutStorageOut(os, DeliveryNoteOutHeader_List, StorageOutHeader_List, List_DeliveryNoteOutHeaderOut, List_StorageOutHeaderOut)
                    If List_DeliveryNoteOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                    If List_StorageOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End Select

            ' One commit covers all the storno documents; the refresh then reloads the view so
            ' that the reversed state shows.
            os.CommitChanges()
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            ' Both the validation messages thrown above and unexpected errors end up here; if the
            ' exception came before CommitChanges, nothing from this action was saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

#Region "Create_Invoice"
    ''' <summary>
    ''' Builds one invoice from the order's delivery rows that have a pending QTT_Will. It moves
    ''' that quantity into QTT_Invoiced on both the delivery row and its order row, commits,
    ''' recalculates, and previews the invoice report. Unlike the storno actions, it works on all of
    ''' the order's delivery rows rather than on the list-editor selection.
    ''' </summary>
    Private Sub aORI_Create_Invoice_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_Create_Invoice.Execute
        Try
            Dim os As XPObjectSpace = MyBase.Application.CreateObjectSpace
            Dim OrderInHeader As OrderInHeader = os.GetObject(TryCast(Me.View.SelectedObjects(0), OrderInHeader))

            Dim curr_ORI_Invoice_Popup As ORI_Invoice_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup)

            ' For any pay mode other than cash, an order that is SubjectToApproval but lacks
            ' PermissionAllowed is refused before anything is created.
            Dim PaymentOption_Current As PaymentOption = os.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption)
            If PaymentOption_Current.PayMode <> ePayMode.InCash Then
                If OrderInHeader.SubjectToApproval(OrderInHeader, os) And Not OrderInHeader.PermissionAllowed Then
                    MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInHeader", "PermissionNotAllowedToCreateInvoice")), MsgBoxStyle.Exclamation, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                    Exit Sub
                End If
            End If

            ' Over-invoicing check: a row fails when QTT_Will plus QTT_Invoiced exceeds QTT. For
            ' example, QTT 10 with 6 already invoiced and 5 to invoice gives 11 > 10. Only the
            ' first failing row, in RowIndex order, is named in the message.
            Dim list1 As New ArrayList
            OrderInHeader.DeliveryNoteOutRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each OrderInRows As DeliveryNoteOutRows In OrderInHeader.DeliveryNoteOutRows
                If OrderInRows.QTT_Will > 0 Then
                    If OrderInRows.QTT < (OrderInRows.QTT_Will + OrderInRows.QTT_Invoiced) Then
                        list1.Add(OrderInRows)
                    End If
                End If
            Next OrderInRows
            If list1.Count > 0 Then
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "TooMutchQuantityInOrderIn"), list1(0).RowIndex, list1(0).QTT_Will + list1(0).QTT_Invoiced, list1(0).QTT), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                Exit Sub
            End If

            ' Gathers the rows with a pending QTT_Will and skips any duplicate Oid; if none
            ' qualify, the user is told and no invoice is created.
            Dim List_Selected As New ArrayList
            OrderInHeader.DeliveryNoteOutRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            For Each OrderInRows As DeliveryNoteOutRows In OrderInHeader.DeliveryNoteOutRows
                If OrderInRows.QTT_Will > 0 Then
                    If List_Selected.Count = 0 Then
                        List_Selected.Add(OrderInRows)
                    Else
                        Dim Add As Boolean = True
                        For Each Inrow As DeliveryNoteOutRows In List_Selected
                            If OrderInRows.Oid = Inrow.Oid Then Add = False
                        Next Inrow
                        If Add Then List_Selected.Add(OrderInRows)
                    End If
                End If
            Next OrderInRows
            If List_Selected.Count = 0 Then
                MsgBox(String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\OrderInRows", "NoSelectionforInvoice")), MsgBoxStyle.Information, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
                Exit Sub
            End If

            ' Header fields come from the popup and are re-fetched by Oid into os, while the
            ' shipment option is taken from the order. BankInformation is set only when the pay
            ' mode is not cash.
            Dim Inv As New InvoiceHeader(os.Session)
            With Inv
                .InvoiceType = os.GetObjectByKey(Of InvoiceType)(curr_ORI_Invoice_Popup.InvoiceType.Oid)
                .CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(curr_ORI_Invoice_Popup.CustomersFrom.Oid)
                .Customers = os.GetObjectByKey(Of Customers)(curr_ORI_Invoice_Popup.Customers.Oid)
                .DateCreated = curr_ORI_Invoice_Popup.DateCreated
                .DateExecution = curr_ORI_Invoice_Popup.DateExecution
                .PaymentOption = os.GetObjectByKey(Of PaymentOption)(curr_ORI_Invoice_Popup.PaymentOption.Oid)
                .DatePaymentMode = .PaymentOption.DatePaymentMode
                .ShipmentOption = os.GetObjectByKey(Of ShipmentOption)(OrderInHeader.ShipmentOption.Oid)
                .CurrencyName = os.GetObjectByKey(Of CurrencyName)(curr_ORI_Invoice_Popup.CurrencyName.Oid)
                If .PaymentOption.PayMode <> ePayMode.InCash Then
                    .BankInformation = os.GetObjectByKey(Of BankInformation)(curr_ORI_Invoice_Popup.BankInformation.Oid)
                End If
                .Description = curr_ORI_Invoice_Popup.Description
                ' DatePayment is assigned after this call, so the due-date logic below overrides
                ' any DatePayment value the call sets.
                Call InvoiceHeaderSavedSettings(Inv)
                ' Due date: continuous payment uses the execution date, and an APC sheet takes the
                ' popup's date. Otherwise PayDay days are added to either the creation or the
                ' execution date according to DatePaymentMode; for example, a creation date of day
                ' 1 with PayDay 8 gives day 9.
                If .PaymentOption.PayMode = ePayMode.InContinuous Then
                    .DatePayment = Inv.DateExecution
                Else
                    If curr_ORI_Invoice_Popup.IsAPCSheet Then
                        .DatePayment = curr_ORI_Invoice_Popup.DatePayment
                    Else
                        If .PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                            .DatePayment = Inv.DateCreated.AddDays(Inv.PaymentOption.PayDay)
                        Else
                            .DatePayment = Inv.DateExecution.AddDays(Inv.PaymentOption.PayDay)
                        End If
                    End If
                End If
            End With

            ' A final invoice gets its number from the invoice type's NumberGenerator and stores
            ' it in both ConnectInfo and DocumentNumber. Otherwise the invoice is a proforma: it
            ' receives a proforma number only if NumberGeneratorProforma is configured, and
            ' DocumentNumber is not assigned, which is what the finalize popup checks for.
            If curr_ORI_Invoice_Popup.IsFinalInvoice Then
                Inv.IsEditable = False
                Inv.IsProforma = False
                Inv.IsStorno = False
                Inv.ConnectInfo = Inv.InvoiceType.NumberGenerator.GetNewNumber(Inv.InvoiceType.NumberGenerator, "", "")
                Inv.DocumentNumber = Inv.ConnectInfo
            Else
                Inv.IsEditable = False
                Inv.IsProforma = True
                Inv.IsStorno = False
                If Inv.InvoiceType.NumberGeneratorProforma IsNot Nothing Then Inv.DocumentNumberProforma = Inv.InvoiceType.NumberGeneratorProforma.GetNewNumber(Inv.InvoiceType.NumberGeneratorProforma, "", "")
            End If

            ' One invoice row is created per collected delivery row, linked to the new header. Its
            ' RowIndex is taken from Inv.InvoiceRows.Count after InvoiceHeader has been set.
            For Each ORDIRow As DeliveryNoteOutRows In List_Selected
                Dim IVR As New InvoiceRows(os.Session)
                With IVR
                    .InvoiceHeader = Inv
                    .RowIndex = Inv.InvoiceRows.Count
                    .OrderInRows = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                    .InvoiceRowtype = eInvoiceRowType.FromOrder

                    ' Prices, quality, VAT, units, texts and the customs tariff are copied from
                    ' the order row reached via StorageOutRowsInRows.StorageOutRows.OrderInRows;
                    ' the quantity is the delivery row's pending QTT_Will.
                    .DiscountPriceDEV = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceDEV
                    .DiscountPriceHUF = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.DiscountPriceHUF
                    .ListPriceDEV = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceDEV
                    .ListPriceHUF = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.ListPriceHUF
                    .QTT = ORDIRow.QTT_Will

                    .QualityOption = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.QualityOption)
                    ' Puts the product number and the product short name on two lines of the
                    ' invoice row text.
                    .ShortName = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ProductNumber + vbNewLine + ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.ShortName
                    .Units = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.Units)
                    .VAT = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.VAT)
                    .Description = ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Description
                    .CustomsTariffs = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows.Products.CustomsTariff)

                    .DeliveryNoteOutRows = os.GetObject(ORDIRow)

                    ' Controlling is defaulted only when both OrderInParameters and its
                    ' Controlling_Rows_Default exist.
                    If OrderInHeader.OrderInParameters IsNot Nothing Then
                        If OrderInHeader.OrderInParameters.Controlling_Rows_Default IsNot Nothing Then
                            .Controlling = OrderInHeader.OrderInParameters.Controlling_Rows_Default
                        End If
                    End If
                End With
                ' QTT_Will is read before the row is re-fetched and zeroed, and that amount is
                ' added to QTT_Invoiced on both the delivery row and its order row. For example,
                ' will 3 and invoiced 2 becomes will 0 and invoiced 5. The row then fails the
                ' storno-delivery check because QTT_Invoiced > 0.
                Dim DecQTT As Double = ORDIRow.QTT_Will
                ORDIRow = os.GetObject(ORDIRow)
                ORDIRow.QTT_Invoiced += DecQTT
                ORDIRow.QTT_Will = 0
                Dim StOutRows As OrderInRows = os.GetObject(ORDIRow.StorageOutRowsInRows.StorageOutRows.OrderInRows)
                StOutRows.QTT_Invoiced += DecQTT
            Next ORDIRow

            ' The first commit saves the header and rows; RecalculateInvoice then works on the
            ' saved invoice, and a second commit stores its results.
            os.CommitChanges()
            Call Inv.RecalculateInvoice(Inv, os)
            os.CommitChanges()

            ' The preview is filtered to this invoice by InvoiceHeader.Oid. The HUF layout is used
            ' when the currency short name is HUF; otherwise the DEV layout is used, if one is
            ' set.
            If Inv IsNot Nothing Then
                Dim ReportData As ReportData = Inv.InvoiceType.ReportData
                Dim ReportData_DEV As ReportData = Inv.InvoiceType.ReportData_DEV
                Dim ReportData_DEV_EU As ReportData = Inv.InvoiceType.ReportData_DEV_EU
                If ReportData IsNot Nothing Or Inv Is Nothing Then
                    If Inv.CurrencyName.ShortName = "HUF" Then
                        Frame.GetController(Of ReportServiceController)().ShowPreview(ReportData, CriteriaOperator.Parse("InvoiceHeader.Oid=?", Inv.Oid), True)
                    ElseIf ReportData_DEV IsNot Nothing Then
                        Frame.GetController(Of ReportServiceController)().ShowPreview(ReportData_DEV, CriteriaOperator.Parse("InvoiceHeader.Oid=?", Inv.Oid), True)
                    End If
                End If
            End If

            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

#Region "Storno_Invoice"
    ''' <summary>
    ''' Supplies a new ORI_Storno_Invoice_PopUp, in its own object space, as the popup's detail
    ''' view; the Execute handler below reads the storno type from it.
    ''' </summary>
    Private Sub aORI_Storno_Invoice_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_Storno_Invoice.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = MyBase.Application.CreateObjectSpace
            Dim ROW As New ORI_Storno_Invoice_PopUp(os.Session)
            e.View = MyBase.Application.CreateDetailView(os, "ORI_Storno_Invoice_PopUp_DetailView", False, ROW)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the invoice rows selected in the InvoiceRows list. The popup type decides how far
    ''' the reversal reaches: the invoice only, the invoice plus its delivery notes, or both of
    ''' those plus the storage-out documents.
    ''' </summary>
    Private Sub aORI_Storno_Invoice_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_Storno_Invoice.Execute
        Try
            Dim os As XPObjectSpace = MyBase.Application.CreateObjectSpace
            Dim OrderInHeader As OrderInHeader = os.GetObject(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
            If OrderInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            Dim curr_ORI_Storno_Invoice_PopUp As ORI_Storno_Invoice_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Storno_Invoice_PopUp)
            If curr_ORI_Storno_Invoice_PopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            Dim LPE_InvoiceRows As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
            If LPE_InvoiceRows Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If LPE_InvoiceRows.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kijelölve egyetlen kitárolási sor sem!")

            Dim InvoiceRows_ToStorno As New ArrayList
            For Each ivr As InvoiceRows In LPE_InvoiceRows.ListView.SelectedObjects
                ' A row qualifies only if its invoice is final, meaning not storno, not editable,
                ' not proforma, and with a DocumentNumber. Rows that do not qualify are dropped
                ' silently, and the action aborts only when none remain.
                If (Not ivr.InvoiceHeader.IsStorno) And (Not ivr.InvoiceHeader.IsEditable) And (Not ivr.InvoiceHeader.IsProforma) And (Not String.IsNullOrEmpty(ivr.InvoiceHeader.DocumentNumber)) Then
                    InvoiceRows_ToStorno.Add(ivr)
                End If
            Next ivr
            If InvoiceRows_ToStorno.Count = 0 Then Throw New Exception("*A kiválasztott számlasorok közt nincs egyetlen olyan sem, melyet stornozni lehetne!" & vbNewLine & _
                                                                       "Kérem, ellenőrize!")

            Dim List_Of_InvoiceHeaderOut As New ArrayList
            Dim List_Of_DeliveryNoteOutHeaderOut As New ArrayList
            Dim List_Of_StorageOutHeaderOut As New ArrayList
            ' The routines run in the order invoice, delivery, storage, all sharing os and the
            ' filtered row list; each Out list that was filled must come back non-empty.
            Select Case curr_ORI_Storno_Invoice_PopUp.ORIStornoInvoiceType
                Case eORIStornoInvoiceType.eStornoInvoice
                    Call StornoInvoice(os, List_Of_InvoiceHeaderOut, InvoiceRows_ToStorno)
                    If List_Of_InvoiceHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

                Case eORIStornoInvoiceType.eStornoInvoiceDelivery
                    Call StornoInvoice(os, List_Of_InvoiceHeaderOut, InvoiceRows_ToStorno)
                    Call StornoDelivery(os, List_Of_DeliveryNoteOutHeaderOut, InvoiceRows_ToStorno)
                    If List_Of_InvoiceHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                    If List_Of_DeliveryNoteOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                Case eORIStornoInvoiceType.eStornoInvoiceDeliveryStorageOut
                    Call StornoInvoice(os, List_Of_InvoiceHeaderOut, InvoiceRows_ToStorno)
                    Call StornoDelivery(os, List_Of_DeliveryNoteOutHeaderOut, InvoiceRows_ToStorno)
                    Call StornoStorage(os, List_Of_StorageOutHeaderOut, InvoiceRows_ToStorno)
                    If List_Of_InvoiceHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                    If List_Of_DeliveryNoteOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                    If List_Of_StorageOutHeaderOut.Count = 0 Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End Select
            ' After the storno documents are committed, each new invoice header is recalculated
            ' and committed in turn.
            os.CommitChanges()
            For Each IVH As InvoiceHeader In List_Of_InvoiceHeaderOut
                IVH.RecalculateInvoice(IVH, os)
                os.CommitChanges()
            Next IVH
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region

#Region "OrderIn_InvoiceRowFinalize"
    ''' <summary>
    ''' Prepares the popup for finalizing a proforma invoice. The invoice is taken from the first
    ''' selected invoice row; it must have a proforma number and no DocumentNumber, and its values
    ''' prefill an ORI_Invoice_Popup.
    ''' </summary>
    Private Sub aOrderIn_InvoiceRowFinalize_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aOrderIn_InvoiceRowFinalize.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = MyBase.Application.CreateObjectSpace
            Dim OrderInHeader As OrderInHeader = os.GetObject(TryCast(Me.View.SelectedObjects(0), OrderInHeader))
            If OrderInHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            Dim LPE_InvoiceRows As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
            If LPE_InvoiceRows Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If LPE_InvoiceRows.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen számla sor sem!")

            ' Only the first selected row counts; if more rows are selected, they still resolve to
            ' this row's invoice header.
            Dim InvoiceHeader As InvoiceHeader = os.GetObject(TryCast(LPE_InvoiceRows.ListView.SelectedObjects(0), InvoiceRows).InvoiceHeader)
            If InvoiceHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If String.IsNullOrEmpty(InvoiceHeader.DocumentNumberProforma) Then Throw New Exception("*A véglegesíteni kívánt számla nem proforma száma!")
            If Not String.IsNullOrEmpty(InvoiceHeader.DocumentNumber) Then Throw New Exception("*A véglegesíteni kívánt számla már rendelkezik sorszámmal!")

            Dim ORIPopup As ORI_Invoice_Popup = os.CreateObject(Of ORI_Invoice_Popup)()
            ORIPopup.CurrencyName = InvoiceHeader.CurrencyName
            ORIPopup.CustomersFrom = InvoiceHeader.CustomersFrom
            ' DateCreated comes from GeneralFunction.GetSQLTime on the session rather than from
            ' the proforma; the other fields are copied from the proforma unchanged.
            ORIPopup.DateCreated = GeneralFunction.GetSQLTime(os.Session)
            ORIPopup.DateExecution = InvoiceHeader.DateExecution
            ORIPopup.PaymentOption = InvoiceHeader.PaymentOption
            ORIPopup.DatePayment = InvoiceHeader.DatePayment
            ORIPopup.BankInformation = InvoiceHeader.BankInformation
            ORIPopup.Description = InvoiceHeader.Description
            ORIPopup.Description_Header = InvoiceHeader.DescriptionHeader
            ORIPopup.Customers = InvoiceHeader.Customers
            ORIPopup.InvoiceType = InvoiceHeader.InvoiceType
            ' IsAPCSheet follows the order parameters when they exist; in the invoice creation
            ' handler, a set IsAPCSheet makes DatePayment come straight from the popup.
            If OrderInHeader.OrderInParameters IsNot Nothing Then ORIPopup.IsAPCSheet = OrderInHeader.OrderInParameters.IsAPCSheet
            ORIPopup.QualityOption = InvoiceHeader.QualityOption

            e.View = Me.Application.CreateDetailView(os, "ORI_Invoice_Popup_DetailView", False, ORIPopup)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region

End Class
