' Builds the popup detail views shown by the order's invoice and delivery-note actions, and routes
' one execute handler. Several actions share one of two customize handlers. Each handler opens a
' fresh object space, reads the first selected OrderInHeader, fills a popup object with the
' order's partners, parameters, options and dates, and hands back a detail view over it through
' e.View. The invoice handler picks an invoice strategy from the triggering action's id, and when
' an order row links an APC sheet it uses a zero-day transfer payment option, creating that option
' if none exists. Any exception is shown in a message box instead of propagating, and e.View is
' then left unset.
Imports System.Reflection
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Utils.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule


Partial Public Class OrderInVC
    Inherits DevExpress.ExpressApp.ViewController

#Region "aORI_OrderToSetCustomerOrder"
    Private Sub aORI_OrderToSetCustomerOrder_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aORI_OrderToSetCustomerOrder.CustomizePopupWindowParams
        Try

        Catch ex As Exception
            ' The message box caption comes from the "MsgBoxCheckItAgain" entry of the
            ' "Exceptions\AlroNixExceptions" localization group; the same pattern is used by every
            ' handler here.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    Private Sub aORI_OrderToSetCustomerOrder_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aORI_OrderToSetCustomerOrder.Execute
        Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region


    Private Sub InvoiceCustomization(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGenerateInvoicefromOrderIn.CustomizePopupWindowParams, aOrderInStorageOutDeliveryNoteOutInvoice.CustomizePopupWindowParams, aORI_Create_Invoice.CustomizePopupWindowParams, _
    aORI_Create_DeliveryInvoice.CustomizePopupWindowParams, aOrderInInvoiceAdvanceAsk.CustomizePopupWindowParams, aOrderInInvoiceAdvance.CustomizePopupWindowParams, aGenerateInvoiceFromOrderInFinal.CustomizePopupWindowParams
        ' Declared outside the Try so the Catch can dispose the object space when building the
        ' popup fails.
        Dim ObjectSpace As XPObjectSpace = Nothing
        Try
            ObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            ' Only the first selected object is used. If it is not an OrderInHeader, OIH is
            ' Nothing and the next member access throws, which ends in the message box.
            Dim OIH As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
            Dim ORI As New ORI_Invoice_Popup(ObjectSpace.Session)
            ' If no row links an APC sheet, this keeps the default Date value (1 January 0001 at
            ' midnight), and that is what DatePayment receives below.
            Dim _FundingDate As Date
            Dim _isAPCSheet As Boolean = False
            Dim _OrderInRows As OrderInRows
            'Utólékezés
            If OIH.OrderInRows.Count > 0 Then
                ' The first row with an APC sheet wins, and its FundingDate becomes the payment
                ' date. The other-rows loop below runs only if no ordinary row had one.
                For Each _OrderInRows In OIH.OrderInRows
                    If _OrderInRows.APCSheetByProducts IsNot Nothing Then
                        _isAPCSheet = True
                        _FundingDate = _OrderInRows.APCSheetByProducts.FundingDate
                        Exit For
                    End If
                Next
            End If
            'Szállító tétel utólékezése
            If OIH.OrderInRowsOther.Count > 0 And _isAPCSheet = False Then
                Dim _OrderInRowsOther As OrderInRowsOther
                For Each _OrderInRowsOther In OIH.OrderInRowsOther
                    If _OrderInRowsOther.APCSheetByProducts IsNot Nothing Then
                        _isAPCSheet = True
                        _FundingDate = _OrderInRowsOther.APCSheetByProducts.FundingDate
                        Exit For
                    End If
                Next
            End If
            Dim os As IObjectSpace
            Dim _FundingPPDay As PaymentOption
            If _isAPCSheet = True Then
                ' The lookup is PayMode=1, PayDay=0 and a ShortName prefix match. A later lookup
                ' with the same criteria should find the option created below.
                _FundingPPDay = ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=1 AND PayDay=0 and ShortName like 'Átutalás%'"))
                If _FundingPPDay Is Nothing Then
                    'Létrehozzuk
                    os = Application.CreateObjectSpace
                    ' The option is created and committed in a separate object space. GetObject
                    ' then brings it into the popup's ObjectSpace before that separate space is
                    ' disposed, so the popup never references an object owned by a disposed space.
                    _FundingPPDay = os.CreateObject(Of PaymentOption)()
                    With _FundingPPDay
                        .PayMode = ePayMode.InTransfer
                        .PayDay = 0
                        .ShortName = "Átutalás, 0 nap"
                    End With
                    os.CommitChanges()
                    _FundingPPDay = ObjectSpace.GetObject(_FundingPPDay)
                    os.Dispose()
                End If
            End If
            With ORI
                .AlertMessage = GetAlertFromOrderIn(OIH, ObjectSpace)
                .InvoiceType = ObjectSpace.GetObject(OIH.OrderInParameters.InvoiceType)
                .StorageMoveType = ObjectSpace.GetObject(OIH.OrderInParameters.StorageMoveType)
                .IsAPCSheet = _isAPCSheet
                .CustomersFrom = ObjectSpace.GetObject(OIH.CustomersFrom)
                .Customers = ObjectSpace.GetObject(OIH.Customers)
                ' DateExecution is assigned twice in this block; the order's own DateExecution at
                ' the next assignment is the value that remains.
                .DateExecution = GeneralFunction.GetSQLTime(ObjectSpace.Session)
                .CurrencyName = ObjectSpace.GetObjectByKey(Of CurrencyName)(OIH.OrderInParameters.CurrencyName_Invoice.Oid)
                .DateCreated = GeneralFunction.GetSQLTime(ObjectSpace.Session)
                .DateExecution = OIH.DateExecution
                .DatePayment = _FundingDate
                .QualityOption = ObjectSpace.GetObject(OIH.QualityOption)
                If _isAPCSheet = True Then
                    ' For APC-sheet orders, the zero-day transfer option replaces the order's own
                    ' payment option.
                    .PaymentOption = ObjectSpace.GetObject(_FundingPPDay)
                Else
                    .PaymentOption = ObjectSpace.GetObject(OIH.PaymentOption)
                End If
                ' Late-bound read of the action's Id. An action id not listed here leaves
                ' InvoiceStrategy at whatever value the popup object starts with.
                Select Case sender.id
                    Case "aORI_Create_DeliveryInvoice"
                        .InvoiceStrategy = eInvoiceStrategy.eDeliveryNoteOutAndInvoice
                    Case "aOrderInStorageOutDeliveryNoteOutInvoice"
                        .InvoiceStrategy = eInvoiceStrategy.eStorageOutAndDeliveryNoteOutAndInvoice
                    Case "aORI_Create_Invoice"
                        .InvoiceStrategy = eInvoiceStrategy.eInvoice
                    Case "aGenerateInvoicefromOrderIn"
                        .InvoiceStrategy = eInvoiceStrategy.eInvoice
                    Case "aOrderInInvoiceAdvanceAsk"
                        .InvoiceStrategy = eInvoiceStrategy.eInvoiceAdvanceAsk
                        ' Both advance strategies override the standard invoice type with the
                        ' order parameters' advanced invoice type.
                        .InvoiceType = ObjectSpace.GetObject(OIH.OrderInParameters.InvoiceTypeAdvanced)
                    Case "aGenerateInvoiceFromOrderInFinal"
                        .InvoiceStrategy = eInvoiceStrategy.eInvoiceFinal
                    Case "aOrderInInvoiceAdvance"
                        .InvoiceStrategy = eInvoiceStrategy.eInvoiceAdvance
                        .InvoiceType = ObjectSpace.GetObject(OIH.OrderInParameters.InvoiceTypeAdvanced)

                        ' This requires the current view to be a DetailView containing a
                        ' "PCIDetail" list item with at least one selected row. Otherwise the
                        ' cast, FindItem or SelectedObjects(0) throws, and the error is shown in
                        ' the message box.
                        Dim _PCIDetail As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("PCIDetail"), ListPropertyEditor)
                        Dim _PCIDetails As PCIDetail = TryCast(_PCIDetail.ListView.SelectedObjects(0), PCIDetail)
                        If Not _PCIDetails Is Nothing Then
                            Select Case _PCIDetails.MainType
                                Case "03-Cassa"
                                    ' Only the date part is compared. A cash entry dated on the
                                    ' server's current day makes the creation, payment and
                                    ' execution dates all equal the entry's timestamp and picks
                                    ' the PayMode=0 option. An entry from another day keeps the
                                    ' server time as DateCreated and uses the zero-day transfer
                                    ' option.
                                    If _PCIDetails.DateExecution.Date = GeneralFunction.GetSQLTime(ObjectSpace.Session).Date Then
                                        'Akkor ma készüllt a számla, akkor egyezzen a számla kiállításának napja
                                        .DateCreated = _PCIDetails.DateExecution
                                        .DatePayment = _PCIDetails.DateExecution
                                        .DateExecution = _PCIDetails.DateExecution
                                        .PaymentOption = ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=0"))
                                    Else
                                        .DateExecution = _PCIDetails.DateExecution
                                        .PaymentOption = ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=1 AND PayDay=0 and ShortName like 'Átutalás%'"))
                                        .DatePayment = _PCIDetails.DateExecution
                                    End If

                                Case "02-Bank"
                                    .DateExecution = _PCIDetails.DateExecution
                                    .PaymentOption = ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=1 AND PayDay=0 and ShortName like 'Átutalás%'"))
                                    .DatePayment = _PCIDetails.DateExecution
                                    ' A bank account is attached only when the row's GL header is
                                    ' a GLBank. It is the BankInformation whose liquid assets
                                    ' match that header's main liquid assets.
                                    If TypeOf _PCIDetails.GLRows.GLHeader Is GLBank Then
                                        .BankInformation = ObjectSpace.FindObject(Of BankInformation)(CriteriaOperator.Parse("LiquidAssests.Oid = ?", CType(_PCIDetails.GLRows.GLHeader, GLBank).LiquidAssets_Main.Oid))
                                    End If
                            End Select


                        End If
                End Select
                ' These run after the Select, so they reset ShipmentOption and QualityOption from
                ' the order for every strategy, including the advance cases.
                .ShipmentOption = ObjectSpace.GetObject(OIH.ShipmentOption)
                .QualityOption = ObjectSpace.GetObject(OIH.QualityOption)

                If .Customers IsNot Nothing Then
                    ' The customer's default shipment option is used only when the order has none.
                    ' The transport address always comes from the customer's Address1.
                    If .Customers.ShipmentOption IsNot Nothing And OIH.ShipmentOption Is Nothing Then
                        .ShipmentOption = ObjectSpace.GetObjectByKey(Of ShipmentOption)(.Customers.ShipmentOption.Oid)
                    End If
                    If .Customers.Address1 IsNot Nothing Then
                        .TransportAddress = ObjectSpace.GetObjectByKey(Of Address)(.Customers.Address1.Oid)
                    End If

                End If
            End With
            ' The popup object was constructed on this object space's session, so the detail view
            ' must be created over the same space.
            e.View = Application.CreateDetailView(ObjectSpace, "ORI_Invoice_Popup_DetailView", False, ORI)
        Catch ex As Exception
            If ObjectSpace IsNot Nothing Then ObjectSpace.Dispose()
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub DeliveryNoteOutCustomization(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aOrderInStorageOutDeliveryNoteOut.CustomizePopupWindowParams, aORI_Create_Delivery.CustomizePopupWindowParams
        Try
            ' Unlike InvoiceCustomization, the popup object here is created through the object
            ' space. The partner references read .Oid directly, so an order without CustomersFrom
            ' or Customers throws.
            Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim OIH As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
            Dim ORI As DeliveryNoteView = ObjectSpace.CreateObject(Of DeliveryNoteView)()
            With ORI
                Select Case sender.id
                    Case "aOrderInStorageOutDeliveryNoteOut"
                        ' Only the storage-out variant asks for storage. The plain delivery action
                        ' leaves StorageNeed at its initial value, while both variants require a
                        ' delivery-note-out type.
                        .StorageNeed = True
                    Case "aORI_Create_Delivery"
                End Select
                .DeliveryNoteOutTypeNeed = True

                .CustomersFrom = ObjectSpace.GetObjectByKey(Of CustomersFrom)(OIH.CustomersFrom.Oid)
                .Customers = ObjectSpace.GetObjectByKey(Of Customers)(OIH.Customers.Oid)
                .DateExecution = GeneralFunction.GetSQLTime(ObjectSpace.Session)
                .CurrencyName = ObjectSpace.GetObjectByKey(Of CurrencyName)(OIH.OrderInParameters.CurrencyName.Oid)
                .ShipmentOption = ObjectSpace.GetObject(OIH.ShipmentOption)
                .QualityOption = ObjectSpace.GetObject(OIH.QualityOption)
                .StorageMoveType = ObjectSpace.GetObject(OIH.OrderInParameters.StorageMoveType)

                If .Customers IsNot Nothing Then
                    If .Customers.Address1 IsNot Nothing Then
                        .TransportAddress = ObjectSpace.GetObjectByKey(Of Address)(.Customers.Address1.Oid)
                    End If
                    ' When the customer has both addresses, Address2 overwrites Address1, so
                    ' Address2 takes precedence.
                    If .Customers.Address2 IsNot Nothing Then
                        .TransportAddress = ObjectSpace.GetObjectByKey(Of Address)(.Customers.Address2.Oid)
                    End If
                    If .Customers.ShipmentOption IsNot Nothing And OIH.ShipmentOption Is Nothing Then
                        .ShipmentOption = ObjectSpace.GetObjectByKey(Of ShipmentOption)(.Customers.ShipmentOption.Oid)
                    End If
                    ' As with shipment, the customer's quality option fills in only when the order
                    ' has none.
                    If .Customers.QualityOption IsNot Nothing And OIH.QualityOption Is Nothing Then
                        .QualityOption = ObjectSpace.GetObjectByKey(Of QualityOption)(.Customers.QualityOption.Oid)
                    End If
                End If

            End With
            e.View = Application.CreateDetailView(ObjectSpace, "DeliveryNoteView_DetailView", False, ORI)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Shares the execute logic of aGenerateInvoicefromOrderIn and passes sender and e unchanged.
    ''' The popup it receives was built by InvoiceCustomization with the eInvoiceAdvanceAsk strategy
    ''' and the advanced invoice type.
    ''' </summary>
    Private Sub aOrderInInvoiceAdvanceAsk_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOrderInInvoiceAdvanceAsk.Execute
        aGenerateInvoicefromOrderIn_Execute(sender, e)
    End Sub

End Class
