' Partial controller code for an order header view: it checks stored per-row quantities against
' figures recomputed from linked records, offers reusable invoice text, and adds and removes order
' rows. The quantity check and both description pickers are popup actions:
' CustomizePopupWindowParams builds transient popup objects in a freshly created object space and
' shows them in a list view. The description pickers' Execute handlers then write the chosen text
' into the object selected in the controller's own view. The two simple actions work directly in
' the view's object space and commit it. GetAlertFromOrderIn builds warning text about the selling
' prices of an order.
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Confirmation
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports System.Collections.Generic
Imports System
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation.ValidationResult

Partial Public Class OrderInVC
    Inherits ViewController

    '<<<<<< ViewController generálási stuktúrának végeredménye [DevExpress] >>>>>>

#Region "RegeneralValuse OrderInRows EndProcess atvitele a kitárolásba - számlázásba - szállítólevélbe"

    ''' <summary>
    ''' Builds the popup list for the quantity check. Products are gathered first, then one order
    ''' row per product is checked against storage-out links, delivery note rows and invoice rows.
    ''' Every mismatch becomes an OrderInRegenerator_PopUp entry in _List.
    ''' </summary>
    Private Sub aORI_RegenerateValues_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_RegenerateValues.CustomizePopupWindowParams
        ' A new object space, separate from the view's, so the header, products and report entries
        ' used below all belong to this space rather than to the view's pending edits.
        Dim _onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        ' Expects at least one selected object. If the first one is not an OrderInHeader, TryCast
        ' yields Nothing and the loop below throws.
        Dim _OrderIn As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        'egyedi product keresés
        Dim _List As New ArrayList
        ' Products are kept once each, compared by Oid. For example, rows for products A, B, A
        ' give the list A, B.
        Dim _List_products As New ArrayList
        For Each _row As OrderInRows In _OrderIn.OrderInRows
            If _List_products.Count = 0 Then
                _List_products.Add(_row.Products)
            Else
                ' Set to False once the inner loop finds this product's Oid, so the product is not
                ' added a second time.
                Dim _NewElement As Boolean = True
                For Each _itemP As Products In _List_products
                    If _itemP.Oid = _row.Products.Oid Then
                        _NewElement = False
                        Exit For
                    End If
                Next
                If _NewElement = True Then _List_products.Add(_row.Products)
            End If
        Next
        ' An order with no rows leaves e.View unset.
        If _List_products.Count > 0 Then
            ' FindObject returns a single row for the header and product pair, so a product listed
            ' in several rows is checked through one of them only.
            For Each _P As Products In _List_products
                'ordein row keresés
                Dim _OrderInRows As OrderInRows = _onew.FindObject(Of OrderInRows)(CriteriaOperator.Parse("OrderInHeader=? AND Products=?", _onew.GetObject(_OrderIn), _onew.GetObject(_P)))
                'kitárolás tábla keresés
                Dim _UnionStorageCollection As XPCollection(Of StorageOutRowsInRows) = New XPCollection(Of StorageOutRowsInRows)(_onew.Session, CriteriaOperator.Parse("StorageOutRows.OrderInRows=?", _OrderInRows))
                '__________________Kitárolás QTT
                Dim _QTT_Storaged As Double = 0 'kitárolás
                Dim _storage As New ArrayList
                ' Sums QTT over every storage-out link whose StorageOutRows points at this order
                ' row.
                For Each _UnionStorageRow As StorageOutRowsInRows In _UnionStorageCollection
                    _QTT_Storaged += _UnionStorageRow.QTT
                    If _storage.Count = 0 Then
                        _storage.Add(_UnionStorageRow.StorageOutRows.StorageOutHeader)
                    Else
                        Dim _NewElement As Boolean = True
                        For Each _itemp As StorageOutHeader In _storage
                            If _itemp.Oid = _UnionStorageRow.StorageOutRows.StorageOutHeader.Oid Then _NewElement = False
                            Exit For
                        Next
                        If _NewElement = True Then _storage.Add(_UnionStorageRow.StorageOutRows.StorageOutHeader)
                    End If
                Next
                ' The recomputed storage quantity must equal the stored QTT_Storaged. Any
                ' difference adds an eStorageError entry.
                If _QTT_Storaged <> _OrderInRows.QTT_Storaged Then
                    ' Report entries are created in the popup's session and are not committed
                    ' here.
                    Dim _StorageError As New OrderInRegenerator_PopUp(_onew.Session)
                    With _StorageError
                        .RowIndex = _OrderInRows.RowIndex
                        .ResultString = _OrderInRows.Products.ShortName
                        .RegeneratorErrorType = eRegeneratorErrorType.eStorageError
                    End With
                    _List.Add(_StorageError)
                End If
                '__________________Kiszállítási Levél-be tétel QTT
                Dim _OringalQuery As String = ""
                ' Builds an OR criteria string over the Oids of the storage links. Two links X and
                ' Y give "StorageOutRowsInRows.Oid='X' OR StorageOutRowsInRows.Oid='Y' OR ".
                For Each _itemp As StorageOutRowsInRows In _UnionStorageCollection
                    _OringalQuery += "StorageOutRowsInRows.Oid='" & _itemp.Oid.ToString & "' OR "
                Next
                ' Removes the trailing " OR ", which is four characters.
                If _OringalQuery.Length >= 4 Then _OringalQuery = _OringalQuery.Remove(_OringalQuery.Length - 4, 4)
                ' With no storage links the string is still empty. "1=2" is a criterion that never
                ' holds, so the delivery collection comes back empty instead of unfiltered.
                If _OringalQuery.Length < 8 Then _OringalQuery = "1=2"
                ' Delivery note rows are reached only through the storage links, not through the
                ' order row directly.
                Dim _UnionDeliveryNoteOutCollection2 As XPCollection(Of DeliveryNoteOutRows) = New XPCollection(Of DeliveryNoteOutRows)(_onew.Session, CriteriaOperator.Parse(_OringalQuery), New SortProperty() {})
                Dim QTT_DeliveryNoted As Double = 0

                Dim _DeliveryNoted As New ArrayList
                ' Sums the delivered quantity over the delivery note rows found.
                For Each _UnionDeliveryNoteOutRow As DeliveryNoteOutRows In _UnionDeliveryNoteOutCollection2
                    QTT_DeliveryNoted += _UnionDeliveryNoteOutRow.QTT
                    If _DeliveryNoted.Count = 0 Then
                        _DeliveryNoted.Add(_UnionDeliveryNoteOutRow.DeliveryNoteOutHeader)
                    Else
                        Dim _NewElement As Boolean = True
                        For Each _itemp As DeliveryNoteOutHeader In _DeliveryNoted
                            If _itemp.Oid = _UnionDeliveryNoteOutRow.DeliveryNoteOutHeader.Oid Then _NewElement = False
                            Exit For
                        Next
                        If _NewElement = True Then _DeliveryNoted.Add(_UnionDeliveryNoteOutRow.DeliveryNoteOutHeader)
                    End If
                Next
                ' A difference from the stored QTT_DeliveryNoted adds an eDeliveryError entry.
                If QTT_DeliveryNoted <> _OrderInRows.QTT_DeliveryNoted Then
                    Dim _DeliveryError As New OrderInRegenerator_PopUp(_onew.Session)
                    With _DeliveryError
                        .RowIndex = _OrderInRows.RowIndex
                        .ResultString = _OrderInRows.Products.ShortName
                        .RegeneratorErrorType = eRegeneratorErrorType.eDeliveryError
                    End With
                    _List.Add(_DeliveryError)
                End If
                '__________________Számlába tétel QTT
                Dim _UnionInvoiceRowsCollection As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(_onew.Session, CriteriaOperator.Parse("OrderInRows=?", _OrderInRows))
                ' Invoice rows link to the order row directly through OrderInRows, unlike delivery
                ' notes.
                Dim QTT_InvoicedNoted As Double = 0
                Dim _Invoices As New ArrayList
                For Each _UnionInvoiceRowsRow As InvoiceRows In _UnionInvoiceRowsCollection
                    QTT_InvoicedNoted += _UnionInvoiceRowsRow.QTT
                    If _Invoices.Count = 0 Then
                        _Invoices.Add(_UnionInvoiceRowsRow.InvoiceHeader)
                    Else
                        Dim _NewElement As Boolean = True
                        For Each _itemp As InvoiceHeader In _Invoices
                            If _itemp.Oid = _UnionInvoiceRowsRow.InvoiceHeader.Oid Then _NewElement = False
                            Exit For
                        Next
                        If _NewElement = True Then _Invoices.Add(_UnionInvoiceRowsRow.InvoiceHeader)
                    End If
                Next
                ' A difference from the stored QTT_Invoiced adds an eInvoiceError entry.
                If QTT_InvoicedNoted <> _OrderInRows.QTT_Invoiced Then
                    Dim _InvoiceError As New OrderInRegenerator_PopUp(_onew.Session)
                    With _InvoiceError
                        .RowIndex = _OrderInRows.RowIndex
                        .ResultString = _OrderInRows.Products.ShortName & " megrendelés sorban mennyiségi probléma van."
                        .RegeneratorErrorType = eRegeneratorErrorType.eInvoiceError
                    End With
                    _List.Add(_InvoiceError)
                End If
                'ellensorérf
                If _QTT_Storaged < QTT_DeliveryNoted Then
                    ' Reached when more was delivered than taken out of storage. For example, 5
                    ' stored out and 7 delivered adds this delivery error.
                    Dim _CheckError As New OrderInRegenerator_PopUp(_onew.Session)
                    With _CheckError
                        .RowIndex = _OrderInRows.RowIndex
                        .ResultString = _OrderInRows.Products.ShortName & " megrendelés sorban van olyan kiszállítás, melyhez nem tartozik kitárolás."
                        .RegeneratorErrorType = eRegeneratorErrorType.eDeliveryError
                    End With
                    _List.Add(_CheckError)
                    'ha kitárolás 0  és storno van rááa
                    If _QTT_Storaged = 0 And _OrderIn.StorageOutRowsInRows.Count > 0 Then
                        ' Reached only when nothing was stored out for this row but the header
                        ' still has storage-out links. Two more entries follow, one delivery error
                        ' and one invoice error. The header-wide Count is evaluated even when
                        ' _QTT_Storaged is not 0, because And does not short-circuit.
                        _CheckError = New OrderInRegenerator_PopUp(_onew.Session)
                        With _CheckError
                            .RowIndex = _OrderInRows.RowIndex
                            .ResultString = _OrderInRows.Products.ShortName & " megrendelés sorban stornózott kitároláshoz tartozik kiszállítás."
                            .RegeneratorErrorType = eRegeneratorErrorType.eDeliveryError
                        End With
                        _List.Add(_CheckError)
                        _CheckError = New OrderInRegenerator_PopUp(_onew.Session)
                        With _CheckError
                            .RowIndex = _OrderInRows.RowIndex
                            .ResultString = _OrderInRows.Products.ShortName & " megrendelés sorban stornózott kitároláshoz tartozik számla."
                            .RegeneratorErrorType = eRegeneratorErrorType.eInvoiceError
                        End With
                        _List.Add(_CheckError)
                    End If
                End If
            Next
            ' The collection source uses the popup's object space, so the entries created in
            ' _onew.Session can be added to it.
            Dim src As New CollectionSource(_onew, GetType(OrderInRegenerator_PopUp))

            For Each item As OrderInRegenerator_PopUp In _List
                src.Add(item)
            Next
            ' The list view ID must exist in the application model. The third argument makes it a
            ' root view.
            e.View = Application.CreateListView("OrderInRegenerator_PopUp_ListView", src, True)
        End If

    End Sub

    Private Sub aORI_RegenerateValues_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_RegenerateValues.Execute
        Dim _onew As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

    End Sub

    ''' <summary>
    ''' Returns newline-prefixed warnings for the order's rows, or an empty string when there are
    ''' none. Rows with QTT_Process 0 are skipped. Each remaining row can add a low-price warning
    ''' and a below-minimum-price warning.
    ''' </summary>
    Private Function GetAlertFromOrderIn(ByVal _OrderInHeader As OrderInHeader, ByVal _onew As XPObjectSpace) As String
        Dim _st As String = ""
        ' A separate UnitOfWork on the view's data layer, so StorageComputed records are read from
        ' the data store. The Using block disposes it once the price checks end.
        Using _uow As New UnitOfWork((TryCast(Me.View.ObjectSpace, XPObjectSpace)).Session.DataLayer)
        For Each row As OrderInRows In _OrderInHeader.OrderInRows
            If row.QTT_Process = 0 Then Continue For
            ' The threshold is 1. A price of 1 triggers the warning, and 1.5 does not.
            If row.ListPriceHUF <= 1 Then
                _st &= vbCrLf & " Nullánál kisebb eladási ár a " & Format(row.RowIndex, "#,##0") & ". sorban !"
            End If
            ' Finds the product's computed storage record. When it is missing, the minimum-price
            ' check for that row is skipped.
            Dim _StorageComputed As StorageComputed = _uow.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Products.Oid=?", row.Products.Oid))
            If Not _StorageComputed Is Nothing Then
                If row.ListPriceHUF < _StorageComputed.MimumumPriceOutHUF Then
                    _st &= vbCrLf & " Minimum ár alatti eladás a " & Format(row.RowIndex, "#,##0") & ". sorban !"
                End If
            End If
        Next
        End Using
        Dim _Sum_FundingAmount As Double = 0.0
        For Each _row As OrderInRows In _OrderInHeader.OrderInRows
            If Not _row.APCSheetByProducts Is Nothing Then
                ' Selects APC sheet product records that share the row's sheet header and
                ' expiration date. GetDate compares only the date part, so the time of day is
                ' ignored.
                Dim _APCSheetByProductsCollection As XPCollection(Of APCSheetByProducts) = New XPCollection(Of APCSheetByProducts)(_onew.Session, CriteriaOperator.Parse("APCSheetHeader=? AND GetDate(ProductExpirationDate)=?", _onew.GetObject(_row.APCSheetByProducts.APCSheetHeader), _row.APCSheetByProducts.ProductExpirationDate.Date))
                Dim _UnionInvoiceRowsCollection As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(_onew.Session, CriteriaOperator.Parse("OrderInRows=?", _onew.GetObject(_row)))

                For Each _APCSheetByProducts As APCSheetByProducts In _APCSheetByProductsCollection
                    ' Each funding amount is rounded to a whole number before it is summed.
                    ' Midpoint values round away from zero, so 2.5 gives 3 and -2.5 gives -3.
                    _Sum_FundingAmount += Math.Round(_APCSheetByProducts.FundingAmountHUF, 0, MidpointRounding.AwayFromZero)

                    'szerződés BITOS LEchég
                    If Not _APCSheetByProducts.Contracts Is Nothing Then
                        Dim _Contractkeresés As XPCollection(Of ContractRows) = New XPCollection(Of ContractRows)(_onew.Session, CriteriaOperator.Parse("Contracts=?", _APCSheetByProducts.Contracts))

                    End If
                Next
            End If
        Next
        'SZERZ
        For Each _row As OrderInRowsOther In _OrderInHeader.OrderInRowsOther
            If Not _row.APCSheetByProducts Is Nothing Then
                ' The same sheet lookup for the order's other rows, with invoice rows matched
                ' through OrderInRowsOther.
                Dim _APCSheetByProductsCollection As XPCollection(Of APCSheetByProducts) = New XPCollection(Of APCSheetByProducts)(_onew.Session, CriteriaOperator.Parse("APCSheetHeader=? AND GetDate(ProductExpirationDate)=?", _onew.GetObject(_row.APCSheetByProducts.APCSheetHeader), _row.APCSheetByProducts.ProductExpirationDate.Date))
                Dim _UnionInvoiceRowsCollection As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(_onew.Session, CriteriaOperator.Parse("OrderInRowsOther=?", _onew.GetObject(_row)))
            End If
        Next

        Return _st
    End Function

    ''' <summary>
    ''' Offers every distinct non-empty Description found on any invoice header as a selectable
    ''' popup entry.
    ''' </summary>
    Private Sub aORI_Invoice_Popup_Description_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_Invoice_Popup_Description.CustomizePopupWindowParams
        Try
            Dim _onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            ' No criteria are given, so the collection covers every InvoiceHeader in the store.
            Dim _InvoiceHEaderCollectio As XPCollection(Of InvoiceHeader) = New XPCollection(Of InvoiceHeader)(_onew.Session)

            Dim _src As DevExpress.ExpressApp.CollectionSource = (New DevExpress.ExpressApp.CollectionSource(_onew, GetType(ORI_Invoice_Description_PopUp)))
            ' When no invoice headers exist, an empty list view is still shown.
            If _InvoiceHEaderCollectio.Count > 0 Then
                Dim _List_DescriptionHeader As New ArrayList
                For Each _itemInvoiceHeader As InvoiceHeader In _InvoiceHEaderCollectio
                    If Not String.IsNullOrEmpty(_itemInvoiceHeader.Description) Then
                        If _List_DescriptionHeader.Count = 0 Then
                            _List_DescriptionHeader.Add(_itemInvoiceHeader.Description)
                        Else
                            ' ArrayList.Contains uses string equality, which is case-sensitive, so
                            ' "Text" and "text" both appear.
                            If Not _List_DescriptionHeader.Contains(_itemInvoiceHeader.Description) Then _List_DescriptionHeader.Add(_itemInvoiceHeader.Description)
                        End If
                    End If
                Next
                For Each Desc As String In _List_DescriptionHeader
                    Dim _DescPopUp As New ORI_Invoice_Description_PopUp(_onew.Session)
                    With _DescPopUp
                        .Description = Desc
                    End With
                    _src.Add(_DescPopUp)
                Next
            End If
            ' The same list view ID as the header-text picker. Only the action decides which field
            ' the choice goes to.
            e.View = Application.CreateListView("ORI_Invoice_Description_PopUp_ListView", _src, True)
        Catch ex As Exception
            ' Any failure is shown in a message box. e.View then stays unset.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Appends the description picked in the popup to the Description of the object selected in the
    ''' controller's view.
    ''' </summary>
    Private Sub aORI_Invoice_Popup_Description_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_Invoice_Popup_Description.Execute
        Try
            If e.PopupWindow.View.SelectedObjects.Count > 0 Then
                Dim _onew As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

                ' The controller's selected object must be an ORI_Invoice_Popup. The exception
                ' thrown otherwise is caught below and shown as a message.
                Dim _ORIINVPOP As ORI_Invoice_Popup = TryCast(Me.View.SelectedObjects(0), ORI_Invoice_Popup)
                If _ORIINVPOP Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
                ' An empty field takes the choice as it is. Otherwise the choice goes on a new
                ' line, so "A" plus "B" gives "A", CRLF, "B".
                If String.IsNullOrEmpty(_ORIINVPOP.Description) Then
                    _ORIINVPOP.Description = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Description_PopUp).Description
                Else
                    _ORIINVPOP.Description &= vbCrLf
                    _ORIINVPOP.Description &= TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Description_PopUp).Description
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Same as the Description picker, but the distinct values come from each invoice header's
    ''' DescriptionHeader.
    ''' </summary>
    Private Sub aORI_Invoice_Popup_DescriptionHeader_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_Invoice_Popup_DescriptionHeader.CustomizePopupWindowParams
        Try
            Dim _onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim _InvoiceHEaderCollectio As XPCollection(Of InvoiceHeader) = New XPCollection(Of InvoiceHeader)(_onew.Session)

            Dim _src As DevExpress.ExpressApp.CollectionSource = (New DevExpress.ExpressApp.CollectionSource(_onew, GetType(ORI_Invoice_Description_PopUp)))
            If _InvoiceHEaderCollectio.Count > 0 Then
                Dim _List_DescriptionHeader As New ArrayList
                For Each _itemInvoiceHeader As InvoiceHeader In _InvoiceHEaderCollectio
                    If Not String.IsNullOrEmpty(_itemInvoiceHeader.DescriptionHeader) Then
                        If _List_DescriptionHeader.Count = 0 Then
                            _List_DescriptionHeader.Add(_itemInvoiceHeader.DescriptionHeader)
                        Else
                            If Not _List_DescriptionHeader.Contains(_itemInvoiceHeader.DescriptionHeader) Then _List_DescriptionHeader.Add(_itemInvoiceHeader.DescriptionHeader)
                        End If
                    End If
                Next
                For Each Desc As String In _List_DescriptionHeader
                    Dim _DescPopUp As New ORI_Invoice_Description_PopUp(_onew.Session)
                    With _DescPopUp
                        .Description = Desc
                    End With
                    _src.Add(_DescPopUp)
                Next
            End If
            e.View = Application.CreateListView("ORI_Invoice_Description_PopUp_ListView", _src, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Appends the picked text to Description_Header, with the same replace-or-append rule as the
    ''' Description picker.
    ''' </summary>
    Private Sub aORI_Invoice_Popup_DescriptionHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_Invoice_Popup_DescriptionHeader.Execute
        Try
            If e.PopupWindow.View.SelectedObjects.Count > 0 Then
                Dim _onew As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

                Dim _ORIINVPOP As ORI_Invoice_Popup = TryCast(Me.View.SelectedObjects(0), ORI_Invoice_Popup)
                If _ORIINVPOP Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
                If String.IsNullOrEmpty(_ORIINVPOP.Description_Header) Then
                    _ORIINVPOP.Description_Header = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Description_PopUp).Description
                Else
                    _ORIINVPOP.Description_Header &= vbCrLf
                    _ORIINVPOP.Description_Header &= TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Description_PopUp).Description
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Adds one order row from the header's entry fields, commits, returns focus to the product
    ''' editor, clears the entry fields and refreshes the view.
    ''' </summary>
    Private Sub aToTable_OrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_OrderIn.Execute
        Dim _onew As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ' CType throws for an object of another type, so the Nothing check catches only a null
        ' selection.
        Dim _OrderIn As OrderInHeader = CType(Me.View.SelectedObjects(0), OrderInHeader)
        If _OrderIn Is Nothing Then Exit Sub
        ' The new row lives in the view's session. AddRows receives the header it is added to.
        With New OrderInRows(_onew.Session)
            .AddRows(_OrderIn)
        End With
        ' The commit runs before the entry fields are cleared, so the cleared values are not part
        ' of this commit.
        _onew.CommitChanges()
        ' Assumes the view is a DetailView that has a "row_Products" item. Focusing its control
        ' puts the cursor back on product entry for the next row.
        Dim _PropertyEditor As ViewItem = TryCast(Me.View, DetailView).FindItem("row_Products")
        If Not _PropertyEditor Is Nothing Then
            Dim editorControl = _PropertyEditor.Control
            editorControl.Focus()
        End If

        _OrderIn.row_Products = Nothing
        _OrderIn.row_QTT = 0

        ' Refreshes only when the refresh action is enabled.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

    End Sub

    ''' <summary>
    ''' Deletes the selected rows of the embedded OrderInRows list, but only rows with no activity.
    ''' A row with QTT_Invoiced 2 is kept without any message.
    ''' </summary>
    Private Sub aToTableD_OrderIn_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_OrderIn.Execute
        Dim _onew As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)

        Dim _OrderIn As OrderInHeader = TryCast(Me.View.SelectedObjects(0), OrderInHeader)
        Dim _LIST As New ArrayList
        Dim _PropertyEditor As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("OrderInRows"), ListPropertyEditor)
        For Each _row As OrderInRows In _PropertyEditor.ListView.SelectedObjects
            ' All five quantities must be zero: to-do, delivery noted, invoiced, storaged and
            ' storaged-will.
            If _row.QTT_To = 0 And _row.QTT_DeliveryNoted = 0 And _row.QTT_Invoiced = 0 And _row.QTT_Storaged = 0 And _row.QTT_Storaged_Will = 0 Then
                ' RemoveRows runs on each row before deletion, receiving the header and the object
                ' space.
                _row.RemoveRows(_OrderIn, _onew)
                _LIST.Add(_row)
            End If
        Next

        ' Deletion is batched after the loop, then the header is saved and all changes are
        ' committed together.
        _onew.Delete(_LIST)
        _OrderIn.Save()
        _onew.CommitChanges()
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

    End Sub


#Region "Rendeléből Beszerzés létrehozása"
    Private Sub aORI_OrderToIncoming_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aORI_OrderToIncoming.CustomizePopupWindowParams
        Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aORI_OrderToIncoming_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aORI_OrderToIncoming.Execute
        Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub
#End Region

End Class
