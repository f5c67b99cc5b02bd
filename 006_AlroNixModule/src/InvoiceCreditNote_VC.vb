' Turns a credit note document into finalized negative invoices and a finalized stock receipt, and
' adds controls to pick which invoiced rows to credit. In the rows list, a popup lists eligible
' invoice rows from another object space. The dialog's accept step checks quantities before the
' popup's Execute merges them into credit note rows. Finalize groups those rows by their order's
' parameter set and writes one invoice per group plus one stock-in for all rows. It then posts the
' stock, commits, recalculates and previews reports, all under a lock on StorageComputed that the
' Finally block releases. Standard link, unlink, delete, clone and new commands are switched off
' on the credit note's views and switched back on when the controller deactivates.
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule


''' <summary>
''' Controller built in code through InitializeComponent. Its actions only appear where their
''' TargetViewId, TargetObjectType and view type match.
''' </summary>
Public Class InvoiceCreditNote_VC
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Container-based constructor used by component composition. It delegates to the parameterless
    ''' constructor so the actions exist and are registered before the controller joins the
    ''' container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing the container also disposes both actions, because the constructor registered
        ' them in it through RegisterActions.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aInvoiceCreditNoteHeader_AddRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aInvoiceCreditNoteHeader_Finalize = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aInvoiceCreditNoteHeader_AddRows
        '
        Me.aInvoiceCreditNoteHeader_AddRows.AcceptButtonCaption = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.CancelButtonCaption = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.Caption = "aInvoiceCreditNoteHeader_AddRows"
        Me.aInvoiceCreditNoteHeader_AddRows.Category = "ObjectsCreation"
        Me.aInvoiceCreditNoteHeader_AddRows.ConfirmationMessage = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.Id = "aInvoiceCreditNoteHeader_AddRows"
        Me.aInvoiceCreditNoteHeader_AddRows.ImageName = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.Shortcut = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.Tag = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.TargetObjectsCriteria = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.TargetObjectType = GetType(AlroNix.Module.InvoiceCreditNoteRows)
        Me.aInvoiceCreditNoteHeader_AddRows.TargetViewId = "InvoiceCreditNoteHeader_InvoiceCreditNoteRows_ListView"
        Me.aInvoiceCreditNoteHeader_AddRows.ToolTip = Nothing
        Me.aInvoiceCreditNoteHeader_AddRows.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aInvoiceCreditNoteHeader_Finalize
        '
        Me.aInvoiceCreditNoteHeader_Finalize.Caption = "aInvoiceCreditNoteHeader_Finalize"
        Me.aInvoiceCreditNoteHeader_Finalize.Category = "ObjectsCreation"
        Me.aInvoiceCreditNoteHeader_Finalize.ConfirmationMessage = "Are you sure ?"
        Me.aInvoiceCreditNoteHeader_Finalize.Id = "aInvoiceCreditNoteHeader_Finalize"
        Me.aInvoiceCreditNoteHeader_Finalize.ImageName = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.Shortcut = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.Tag = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.TargetObjectsCriteria = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.TargetObjectType = GetType(AlroNix.Module.InvoiceCreditNoteHeader)
        Me.aInvoiceCreditNoteHeader_Finalize.TargetViewId = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aInvoiceCreditNoteHeader_Finalize.ToolTip = Nothing
        Me.aInvoiceCreditNoteHeader_Finalize.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    ''' <summary>
    ''' Popup action shown only on the credit note's nested rows list view; its two handlers fill
    ''' the popup and merge the picked rows.
    ''' </summary>
    Friend WithEvents aInvoiceCreditNoteHeader_AddRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    ''' <summary>
    ''' Simple action on the credit note detail view; it asks for confirmation and then performs the
    ''' whole finalization in aInvoiceCreditNoteHeader_Finalize_Execute.
    ''' </summary>
    Friend WithEvents aInvoiceCreditNoteHeader_Finalize As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, since it creates the container and the
    ''' two actions that get registered.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Register the controller actions in a Components collection to enable their disposal when the controller is disposed.
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Branches on View.Id, so behaviour depends on the exact view identifiers used in the model.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        If (Me.View.Id = "InvoiceCreditNoteHeader_DetailView") Then
            ' Each built-in controller is deactivated under the same key that OnDeactivated later
            ' sets back to True. The header is then changed only through this controller's
            ' actions.
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
        End If
        If (Me.View.Id = "InvoiceCreditNoteHeader_InvoiceCreditNoteRows_ListView") Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            ' On the rows list, the control that opens a row from the list is also switched off,
            ' so rows cannot be opened for editing from there.
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        If (Me.View.Id = "InvoiceRows_ListView_CreditNote") Then
            ' Runs when this controller activates inside the popup created by
            ' CustomizePopupWindowParams. The dialog's OK then passes through the quantity check
            ' before the popup's Execute handler runs.
            AddHandler Me.Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf InvoiceRows_ListView_CreditNote_AcceptAction_Executing
        End If

    End Sub
    ''' <summary>
    ''' Mirrors OnActivated for the two credit note views, re-enabling the four controllers with the
    ''' same key.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (Me.View.Id = "InvoiceCreditNoteHeader_DetailView") Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        End If
        If (Me.View.Id = "InvoiceCreditNoteHeader_InvoiceCreditNoteRows_ListView") Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' Builds the popup's list of invoice rows that may be credited. It reads the credit note
    ''' header as the master object of the nested rows list view this action targets.
    ''' </summary>
    Private Sub aInvoiceCreditNoteHeader_AddRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aInvoiceCreditNoteHeader_AddRows.CustomizePopupWindowParams
        ' The popup gets its own object space. Rows chosen there must be brought into the view's
        ' object space with GetObject before they are linked.
        Dim _objectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' Seller and customer are reloaded by Oid into the new object space, so the criteria
        ' parameters below belong to the same space as the queried rows.
        Dim _CustomerFrom As CustomersFrom = _objectSpace.GetObjectByKey(Of CustomersFrom)(TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, InvoiceCreditNoteHeader).CustomersFrom.Oid)
        Dim _Customers As Customers = _objectSpace.GetObjectByKey(Of Customers)(TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, InvoiceCreditNoteHeader).Customers.Oid)
        Dim _CollectionSource As CollectionSource = New CollectionSource(_objectSpace, GetType(AlroNix.Module.InvoiceRows))
        With _CollectionSource
            .BeginUpdateCriteria()
            .Criteria.Clear()
            ' Only rows of finalized, non-storno, undeleted invoices with a document number
            ' qualify. They must also match the credit note's seller and customer and come from an
            ' order row.
            .Criteria.Add("First", DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceHeader.IsStorno=False AND InvoiceHeader.IsEditable=False AND IsNull(InvoiceHeader.GCRecord)=True AND InvoiceHeader.DocumentNumber<>'' AND IsNull(InvoiceHeader)=False AND InvoiceHeader.CustomersFrom=? AND InvoiceHeader.Customers=? AND IsNull(OrderInRows)=False", _CustomerFrom, _Customers))
            .EndUpdateCriteria()
        End With
        ' Passing True creates the popup list as a root view with its own lifetime.
        e.View = Application.CreateListView("InvoiceRows_ListView_CreditNote", _CollectionSource, True)
    End Sub
    ''' <summary>
    ''' Runs after the accept check has passed. Each popup row with a positive QTT_Will becomes, or
    ''' adds to, one credit note row per source invoice row.
    ''' </summary>
    Private Sub aInvoiceCreditNoteHeader_AddRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aInvoiceCreditNoteHeader_AddRows.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _MasterObject As InvoiceCreditNoteHeader = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, InvoiceCreditNoteHeader)
        If Not _MasterObject Is Nothing Then
            For Each row As InvoiceRows In CType(TryCast(e.PopupWindow.View, ListView).CollectionSource.Collection, IEnumerable)
                ' Rows left at zero or a negative QTT_Will are ignored.
                If row.QTT_Will > 0 Then
                    ' Looks for an existing credit note row with the same header and source row.
                    ' Picking the same invoice row twice therefore accumulates instead of
                    ' duplicating.
                    Dim _InvoiceCreditNoteRows As InvoiceCreditNoteRows = _objectSpace.FindObject(Of InvoiceCreditNoteRows)(DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceCreditNoteHeader=? AND FromInvoiceRows=?", _MasterObject, _objectSpace.GetObject(row)))
                    If _InvoiceCreditNoteRows Is Nothing Then
                        _InvoiceCreditNoteRows = New InvoiceCreditNoteRows(_objectSpace.Session)
                        With _InvoiceCreditNoteRows
                            .InvoiceCreditNoteHeader = _MasterObject
                            .QTT = row.QTT_Will
                            .PriceHUF = row.PriceHUF
                            .PriceDEV = row.PriceDEV
                            ' HUF amounts round to whole units and DEV amounts to two decimals,
                            ' with midpoints away from zero. For example, QTT 3 at PriceHUF 1234.5
                            ' gives 3703.5, which rounds to 3704. A VAT KeyValue of 0.27 then
                            ' gives 1000.08, which rounds to 1000, and the brutto is 4704.
                            .SumPriceHUF = Math.Round(.QTT * .PriceHUF, 0, MidpointRounding.AwayFromZero)
                            .SumPriceDEV = Math.Round(.QTT * .PriceDEV, 2, MidpointRounding.AwayFromZero)
                            .SumPriceVATHUF = Math.Round(.SumPriceHUF * row.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                            .SumPriceVATDEV = Math.Round(.SumPriceDEV * row.VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
                            .SumPriceBruttoHUF = .SumPriceHUF + .SumPriceVATHUF
                            .SumPriceBruttoDEV = .SumPriceDEV + .SumPriceVATDEV
                            .Description = row.Description
                            ' Links the new row to the source invoice row in the view's object
                            ' space. Finalize later follows this link to the order, product, VAT
                            ' and stock data.
                            .FromInvoiceRows = _objectSpace.GetObject(row)
                        End With
                    Else
                        With _InvoiceCreditNoteRows
                            ' On an existing row only the quantity grows. The stored prices are
                            ' kept, and every total is recomputed from the new quantity using the
                            ' current row's VAT.
                            .QTT += row.QTT_Will
                            .SumPriceHUF = Math.Round(.QTT * .PriceHUF, 0, MidpointRounding.AwayFromZero)
                            .SumPriceDEV = Math.Round(.QTT * .PriceDEV, 2, MidpointRounding.AwayFromZero)
                            .SumPriceVATHUF = Math.Round(.SumPriceHUF * row.VAT.KeyValue, 0, MidpointRounding.AwayFromZero)
                            .SumPriceVATDEV = Math.Round(.SumPriceDEV * row.VAT.KeyValue, 2, MidpointRounding.AwayFromZero)
                            .SumPriceBruttoHUF = .SumPriceHUF + .SumPriceVATHUF
                            .SumPriceBruttoDEV = .SumPriceDEV + .SumPriceVATDEV
                        End With
                    End If

                End If
            Next
            ' Saves the new and updated credit note rows through the view's object space.
            _objectSpace.CommitChanges()
        End If
    End Sub
    ''' <summary>
    ''' Finalization. The credit note's rows become negative invoices, one per distinct order
    ''' parameter set, plus one finalized stock receipt that returns the quantities to free stock.
    ''' </summary>
    Private Sub aInvoiceCreditNoteHeader_Finalize_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aInvoiceCreditNoteHeader_Finalize.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' The lock is taken through a separate UnitOfWork on the same data layer, so it is
        ' independent of the view's unsaved changes.
        Dim _uow As New UnitOfWork(_objectSpace.Session.DataLayer)
        ' Current user loaded into the auxiliary object space. It identifies the lock owner for
        ' both LockObject and UnLockObject.
        Dim _currentUser As User = _objectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User))
        Try

            Dim __ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Works on the first selected object, which on this detail view is the credit note
            ' being shown.
            Dim _CreditNoteSource As InvoiceCreditNoteHeader = TryCast(Me.View.SelectedObjects(0), InvoiceCreditNoteHeader)
            If Not _CreditNoteSource Is Nothing And _CreditNoteSource.InvoiceCreditNoteRows.Count > 0 Then
                ' A False result means another session holds the StorageComputed lock. Its
                ' LockingObject is then read to report who holds it and since when, and nothing is
                ' changed.
                If LockingModule.LockObject(_uow, GetType(StorageComputed), "-", _currentUser) = False Then
                    Dim _Lock As LockingObject = _objectSpace.FindObject(Of LockingObject)(DevExpress.Data.Filtering.CriteriaOperator.Parse("TableName=?", GetType(StorageComputed).Name & "--"))
                    Dim _Message As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
                    Dim _caption As String = CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
                    MsgBox(String.Format(_Message, _Lock.User.FullName, _Lock.ObjectCreated), MsgBoxStyle.Information, _caption)
                    Exit Sub
                End If

                Dim _CreditNoteParameters As ArrayList = New ArrayList
                Dim _CreditNoteParameters_NewContinued As ArrayList = New ArrayList

                ' Collects the distinct OrderInParameters of all rows, compared by Oid. For
                ' example, rows from orders with parameter sets A, A and B give the list A, B, and
                ' so two invoices.
                For Each _CreditNoteRows As InvoiceCreditNoteRows In _CreditNoteSource.InvoiceCreditNoteRows
                    If _CreditNoteParameters.Count = 0 Then
                        _CreditNoteParameters.Add(_CreditNoteRows.FromInvoiceRows.OrderInRows.OrderInHeader.OrderInParameters)
                    Else
                        Dim CNPadd As Boolean = True
                        For Each CNP As OrderInParameters In _CreditNoteParameters
                            If CNP.Oid = _CreditNoteRows.FromInvoiceRows.OrderInRows.OrderInHeader.OrderInParameters.Oid Then
                                CNPadd = False
                                Exit For
                            End If
                        Next
                        If CNPadd Then
                            _CreditNoteParameters.Add(_CreditNoteRows.FromInvoiceRows.OrderInRows.OrderInHeader.OrderInParameters)
                        End If
                    End If
                Next
                If _CreditNoteParameters.Count > 0 Then
                    For Each _CreditNoteParameter As OrderInParameters In _CreditNoteParameters
                        ' One new invoice per parameter set in the view's object space. Parties,
                        ' dates, payment option and description come from the credit note; type,
                        ' shipment, currency and bank come from the parameter set.
                        Dim _newInvoiceHeader As InvoiceHeader = New InvoiceHeader(__ObjectSpace.Session)
                        With _newInvoiceHeader
                            .InvoiceType = _CreditNoteParameter.InvoiceType
                            .CustomersFrom = _CreditNoteSource.CustomersFrom
                            .Customers = _CreditNoteSource.Customers
                            .DateCreated = GeneralFunction.GetSQLTime(__ObjectSpace.Session)
                            .DateExecution = _CreditNoteSource.DateExecution
                            .DatePayment = _CreditNoteSource.DatePayment
                            .PaymentOption = _CreditNoteSource.PaymentOption
                            .ShipmentOption = _CreditNoteParameter.ShipmentOption
                            .CurrencyName = _CreditNoteParameter.CurrencyName
                            ' Bank information is assigned only for payment modes other than cash.
                            If Not .PaymentOption.PayMode = ePayMode.InCash Then
                                .BankInformation = _CreditNoteParameter.BankInformation
                            End If
                            .Description = _CreditNoteSource.Description

                            ' Snapshots party and bank details after BankInformation has been
                            ' assigned, so the bank fields can be captured when present.
                            Me.InvoiceHeaderSavedSettings(_newInvoiceHeader)

                            ' Recomputes the due date copied above. For continuous payment it
                            ' equals the execution date. Otherwise it is PayDay days after either
                            ' the creation date or the execution date, chosen by DatePaymentMode;
                            ' with PayDay 8 it falls 8 days after that base date.
                            If .PaymentOption.PayMode = ePayMode.InContinuous Then
                                .DatePayment = .DateExecution
                            Else
                                If .PaymentOption.DatePaymentMode = eDatePaymentMode.eDateCreated Then
                                    .DatePayment = .DateCreated.AddDays(.PaymentOption.PayDay)
                                Else
                                    .DatePayment = .DateExecution.AddDays(.PaymentOption.PayDay)
                                End If
                            End If
                            ' A proforma number is drawn only when the invoice type has a proforma
                            ' generator. The final number at 260 is drawn from the type's main
                            ' generator, making the invoice a final, non-editable credit note.
                            If Not .InvoiceType.NumberGeneratorProforma Is Nothing Then
                                .DocumentNumberProforma = .InvoiceType.NumberGeneratorProforma.GetNewNumber(.InvoiceType.NumberGeneratorProforma, "", "")
                            End If
                            .IsCreditNote = True
                            .IsEditable = False
                            .IsProforma = False
                            .IsStorno = False
                            .DocumentNumber = .InvoiceType.NumberGenerator.GetNewNumber(.InvoiceType.NumberGenerator, "", "")
                        End With
                        ' Remembered so that recalculation and report previews can run on each new
                        ' invoice after the commits.
                        _CreditNoteParameters_NewContinued.Add(_newInvoiceHeader)
                        ' Selects this credit note's rows whose source order carries the current
                        ' parameter set, so each row lands on exactly one of the new invoices.
                        Dim InvoiceCreditNoteRows As XPCollection(Of InvoiceCreditNoteRows) = New XPCollection(Of InvoiceCreditNoteRows)(__ObjectSpace.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceCreditNoteHeader=? AND FromInvoiceRows.OrderInRows.OrderInHeader.OrderInParameters=?", _CreditNoteSource, _CreditNoteParameter))
                        If InvoiceCreditNoteRows.Count > 0 Then
                            For Each _CreditNoteRows As InvoiceCreditNoteRows In InvoiceCreditNoteRows
                                Dim _newInvoiceRows As InvoiceRows = New InvoiceRows(__ObjectSpace.Session)
                                With _newInvoiceRows
                                    .InvoiceHeader = _newInvoiceHeader
                                    ' Rows are numbered by the new header's current row count, so
                                    ' they follow the order in which they are created.
                                    .RowIndex = _newInvoiceHeader.InvoiceRows.Count
                                    .OrderInRows = _CreditNoteRows.FromInvoiceRows.OrderInRows
                                    .InvoiceRowtype = eInvoiceRowType.FromOrder
                                    .DiscountPriceDEV = 0
                                    .DiscountPriceHUF = 0
                                    .ListPriceDEV = _CreditNoteRows.PriceDEV
                                    .ListPriceHUF = _CreditNoteRows.PriceHUF
                                    ' Credited quantity turned negative; a credit of 3 becomes a
                                    ' row with QTT -3.
                                    .QTT = _CreditNoteRows.QTT * (-1)
                                    .QualityOption = _CreditNoteRows.FromInvoiceRows.QualityOption
                                    .ShortName = _CreditNoteRows.FromInvoiceRows.ShortName
                                    .Units = _CreditNoteRows.FromInvoiceRows.Units
                                    .VAT = _CreditNoteRows.FromInvoiceRows.VAT
                                    .Description = _CreditNoteRows.Description
                                    .CustomsTariffs = _CreditNoteRows.FromInvoiceRows.CustomsTariffs
                                    .Controlling = _CreditNoteRows.FromInvoiceRows.Controlling
                                    ' Points the negative row back to the invoice row it reverses.
                                    .InvoiceRows = _CreditNoteRows.FromInvoiceRows
                                End With
                                ' Records the generated row on the credit note row; the stock-in
                                ' step below reads its price data through this link.
                                _CreditNoteRows.ToInvoiceRows = _newInvoiceRows
                                ' ConnectInfo keeps only the document number of the first source
                                ' invoice met for this new invoice.
                                If String.IsNullOrEmpty(_newInvoiceHeader.ConnectInfo) Then
                                    _newInvoiceHeader.ConnectInfo = _CreditNoteRows.FromInvoiceRows.InvoiceHeader.DocumentNumber
                                End If
                            Next
                        End If
                    Next
                    ' A single stock receipt covers all credit note rows, whatever parameter set
                    ' they belong to.
                    Dim _newStorageInHeader As StorageInHeader = New StorageInHeader(__ObjectSpace.Session)
                    With _newStorageInHeader
                        .Storage = _CreditNoteSource.Storage
                        .StorageMoveType = _CreditNoteSource.StorageMoveType
                        .CreateDate = _CreditNoteSource.DateExecution
                    End With
                    If _CreditNoteSource.InvoiceCreditNoteRows.Count > 0 Then
                        For Each _CreditNoteRows As InvoiceCreditNoteRows In _CreditNoteSource.InvoiceCreditNoteRows
                            Dim _newStorageInRows As StorageInRows = New StorageInRows(__ObjectSpace.Session)
                            With _newStorageInRows
                                .StorageInHeader = _newStorageInHeader
                                .RowIndex = _newStorageInHeader.StorageInRows.Count
                                .Products = _CreditNoteRows.FromInvoiceRows.OrderInRows.Products
                                .QTT_Will = _CreditNoteRows.QTT
                                ' Unit average price is the generated invoice row's summed average
                                ' price divided by that row's quantity.
                                .AveragePriceInHUF = _CreditNoteRows.ToInvoiceRows.SumAveragePriceHUF / _CreditNoteRows.ToInvoiceRows.QTT
                                ' Packet, serial number and weight are copied only when the source
                                ' invoice row came through a delivery note, from the stock-in row
                                ' that delivery drew on.
                                If Not _CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows Is Nothing Then
                                    .PacketNumber = _CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageInRows.PacketNumber
                                    .SerialNumber = _CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageInRows.SerialNumber
                                    ' Weight is prorated to the returned quantity and rounded to
                                    ' four decimals. For example, an original weight of 100 for
                                    ' QTT 8 with 3 returned gives 37.5.
                                    .Weight = Math.Round(_CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageInRows.Weight / _CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageInRows.QTT * _CreditNoteRows.QTT, 4, MidpointRounding.AwayFromZero)
                                    .WeightMode = _CreditNoteRows.FromInvoiceRows.DeliveryNoteOutRows.StorageOutRowsInRows.StorageInRows.WeightMode
                                End If
                                ' Stock totals are kept per product and storage. A missing total
                                ' is created, and the returned quantity is first booked as
                                ' reserved for incoming.
                                Dim _storageComputedIn As StorageComputed = __ObjectSpace.FindObject(Of StorageComputed)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Products=? and Storage=?", .Products, _newStorageInHeader.Storage))
                                If _storageComputedIn Is Nothing Then
                                    _storageComputedIn = __ObjectSpace.CreateObject(Of StorageComputed)()
                                    _storageComputedIn.Storage = _newStorageInHeader.Storage
                                    _storageComputedIn.Products = .Products
                                    _storageComputedIn.QTTReservedIn = .QTT_Will
                                Else
                                    _storageComputedIn.QTTReservedIn += .QTT_Will
                                End If
                            End With

                        Next
                    End If

                    ' Posting pass. It moves each row's quantity from reserved-in to free and logs
                    ' a move event for it.
                    For Each row As StorageInRows In _newStorageInHeader.StorageInRows
                        Dim _StorageComputed As StorageComputed = __ObjectSpace.FindObject(Of StorageComputed)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Products=? and Storage=?", __ObjectSpace.GetObject(row.Products), __ObjectSpace.GetObject(_newStorageInHeader.Storage)))
                        If row.QTT_Will > 0 Then
                            row.QTT = row.QTT_Will

                            ' For example, free 10 and reserved 0 before, with 3 returned: the
                            ' first loop gives reserved 3, and this pass gives free 13 and
                            ' reserved 0.
                            _StorageComputed.QTTFree += row.QTT_Will
                            _StorageComputed.QTTReservedIn -= row.QTT_Will


                            '--- MoveEvents
                            Dim MoveEvents = New StorageMoveEvents(__ObjectSpace.Session)
                            With MoveEvents
                                .StorageInRows = row
                                .QTT = row.QTT_Will
                                .QTT_Free_After = _StorageComputed.QTTFree

                                ' The before value is derived rather than read, so the logged pair
                                ' stays consistent: after 13 with QTT 3 gives before 10.
                                .QTT_Free_Before = MoveEvents.QTT_Free_After - MoveEvents.QTT

                                .MoveEventsType = eMoveEventsType.StorageInFinal
                                .ExecutionDate = row.StorageInHeader.CreateDate
                            End With
                            ' Clearing QTT_Will marks the row as posted; its QTT now holds the
                            ' final quantity.
                            row.QTT_Will = 0
                        End If
                    Next


                    _newStorageInHeader.IsEditable = False
                    _newStorageInHeader.IsFinalized = True
                    ' Receipt and invoices are committed before recalculation. The invoices are
                    ' then recalculated and committed a second time.
                    __ObjectSpace.CommitChanges()
                    For Each _newInvoiceHeader As InvoiceHeader In _CreditNoteParameters_NewContinued
                        _newInvoiceHeader.RecalculateInvoice(_newInvoiceHeader, __ObjectSpace)
                    Next
                    __ObjectSpace.CommitChanges()
                    'Storno Riport ---------------------------
                    Dim RepData As ReportData = If(_newStorageInHeader.Storage.ReportIn Is Nothing, Nothing, _objectSpace.FindObject(Of ReportData)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=?", _newStorageInHeader.Storage.ReportIn.Oid), True))

                    If RepData Is Nothing Or _newStorageInHeader Is Nothing Then
                    Else
                        ' Preview filtered by the receipt's document number as it stands after the
                        ' commits.
                        Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(RepData, DevExpress.Data.Filtering.CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", _newStorageInHeader.DocumentNumber), True)
                    End If

                    ' Invoice previews use ReportData for HUF invoices. Other currencies use
                    ' ReportData_DEV when it is set, and otherwise no preview is shown.
                    For Each _newInvoiceHeader As InvoiceHeader In _CreditNoteParameters_NewContinued
                        'Showing report ------------------------------------------------------------
                        Dim _InvoiceCurrency As CurrencyName = _newInvoiceHeader.CurrencyName
                        If Not _newInvoiceHeader Is Nothing Then
                            Dim _ReportData As ReportData = _newInvoiceHeader.InvoiceType.ReportData
                            Dim _ReportData_DEV As ReportData = _newInvoiceHeader.InvoiceType.ReportData_DEV
                            Dim _ReportData_DEV_EU As ReportData = _newInvoiceHeader.InvoiceType.ReportData_DEV_EU
                            If Not _ReportData Is Nothing Or _newInvoiceHeader Is Nothing Then

                                If _InvoiceCurrency.ShortName = "HUF" Then
                                    Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(_ReportData, DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceHeader.Oid=?", _newInvoiceHeader.Oid), True)
                                ElseIf _ReportData_DEV IsNot Nothing Then
                                    Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(_ReportData_DEV, DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceHeader.Oid=?", _newInvoiceHeader.Oid), True)

                                End If

                            End If
                        End If
                    Next

                End If


            End If
            ' Reached when processing ends normally, including when the credit note has no rows.
            ' It is skipped after the lock-failure exit or an exception.
            Me.View.Close()

        Catch ex As Exception
            ' Any failure is shown as a message. The Finally block then releases the
            ' StorageComputed lock for the current user.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            LockingModule.UnLockObject(_uow, GetType(StorageComputed), "-", _currentUser)
        End Try
    End Sub
    ''' <summary>
    ''' Accept check for the popup. It compares each row's requested quantity against what remains
    ''' creditable on the invoice row.
    ''' </summary>
    Private Sub InvoiceRows_ListView_CreditNote_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Dim _ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            For Each item As InvoiceRows In CType(TryCast(Me.View, ListView).CollectionSource.Collection, IEnumerable)
                If item.QTT_Will > 0 Then
                    ' For example, QTT 10 with 4 already credited and 7 requested gives 11 > 10.
                    ' The dialog is cancelled, and the message names the invoice number and
                    ' product.
                    If (item.QTT_CreditNote + item.QTT_Will) > item.QTT Then
                        e.Cancel = True
                        ' Throwing stops the loop at the first offending row and passes the
                        ' message to the Catch below; e.Cancel has already been set.
                        Throw New Exception(String.Format("A {0} rendelésen lévő {1} sorban az eladott mennyiség kisebb, mint a visszavenni kívánt mennyiség!", item.InvoiceHeader.DocumentNumber, item.OrderInRows.Products.ShortName))
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Copies the customer, seller and bank details onto the invoice's Saved_ fields so the
    ''' document keeps them as they were at creation.
    ''' </summary>
    Private Sub InvoiceHeaderSavedSettings(ByVal _InvoiceHeader As InvoiceHeader)
        ' Errors 91 (a reference not set) and 13 (type mismatch) resume at the next assignment. A
        ' missing address, VAT number or bank record therefore leaves only that field unset, and
        ' the remaining fields are still copied.
        On Error GoTo ErrHandler
        With _InvoiceHeader
            .Saved_Customers_Name = _InvoiceHeader.Customers.Name.ToString
            .Saved_Customers_Address_Country = _InvoiceHeader.Customers.Address1.Country.ToString
            .Saved_Customers_Address_ZipPostal = _InvoiceHeader.Customers.Address1.ZipPostal.ToString
            .Saved_Customers_Address_Street = _InvoiceHeader.Customers.Address1.Street.ToString
            .Saved_Customers_Address_City = _InvoiceHeader.Customers.Address1.City.ToString
            .Saved_Customers_Address_StateProvince = _InvoiceHeader.Customers.Address1.StateProvince.ToString
            .Saved_Customers_VATNumber = _InvoiceHeader.Customers.VATNumber.ToString
            .Saved_Customers_VATNumberEU = _InvoiceHeader.Customers.VATNumberEU.ToString
            .Saved_CustomersFrom_Name = _InvoiceHeader.CustomersFrom.Name.ToString
            .Saved_CustomersFrom_Address_ZipPostal = _InvoiceHeader.CustomersFrom.Address1.ZipPostal.ToString
            .Saved_CustomersFrom_Address_Street = _InvoiceHeader.CustomersFrom.Address1.Street.ToString
            .Saved_CustomersFrom_Address_City = _InvoiceHeader.CustomersFrom.Address1.City.ToString
            .Saved_CustomersFrom_Address_StateProvince = _InvoiceHeader.CustomersFrom.Address1.StateProvince.ToString
            .Saved_CustomersFrom_VATNumber = _InvoiceHeader.CustomersFrom.VATNumber.ToString
            .Saved_CustomersFrom_VATNumberEU = _InvoiceHeader.CustomersFrom.VATNumberEU.ToString
            .Saved_CustomersFrom_Bank_ShortName = _InvoiceHeader.BankInformation.FullBankAccount.ToString
            .Saved_CustomersFrom_Bank_IBAN = _InvoiceHeader.BankInformation.IBAN.ToString
            .Saved_CustomersFrom_Bank_SWIFT = _InvoiceHeader.BankInformation.SWIFT.ToString
            .Saved_CustomersFrom_Bank_AccountNumber = _InvoiceHeader.BankInformation.AccountNumber.ToString
        End With
' The label is also reached after the last assignment runs without error; Err.Number is 0 then, so
' neither branch applies.
ErrHandler:
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
    End Sub
End Class
