' Makes list view columns editable in place, one column at a time, for grid and tree list editors,
' and can save each edited cell to the database as soon as it changes. When the view's controls
' are created, every column is first made read-only. A column is then made editable again if a
' hard-coded table of view ids and property names lists it, or if its model column sets the
' InLineEdit flag. The InLineEditAutoCommit flag attaches CellValueChanged handlers that commit
' the object space with persistence validation switched off during the commit. A display-text
' handler blanks zero values in columns whose model sets HideValueIfZero.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.DC


''' <summary>
''' As a ViewController of ListView, this controller activates only in list views. Its per-column
''' rules therefore apply only to list views.
''' </summary>
Public Class InLineEditVC
    Inherits DevExpress.ExpressApp.ViewController(Of DevExpress.ExpressApp.ListView)

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Holds the view's editor when it is a GridListEditor, and stays Nothing otherwise.
    ''' OnDeactivated reads it to detach the grid handlers.
    ''' </summary>
    Dim _GridListEditor As DevExpress.ExpressApp.Win.Editors.GridListEditor
    ''' <summary>
    ''' Holds the view's editor when it is a TreeListEditor. TreeListEditor_CellValueChanged reads
    ''' the focused object from this field.
    ''' </summary>
    Dim _TreeListEditor As DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor
    ''' <summary>
    ''' Set to True only after the grid handlers are attached. OnDeactivated skips handler removal
    ''' while it is False.
    ''' </summary>
    Dim _HandlerCreated As Boolean = False

    Private appearanceController As AppearanceController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's own parameterless constructor, even if a subclass
        ' overrides it. That creates the components container and registers actions before the
        ' controller adds itself to the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is created in InitializeComponent, so it can still be Nothing
        ' if disposal happens before construction finishes.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' This parameterless constructor is also the one the container constructor above chains to.
    ''' </summary>
    Sub New()

        ' This call is required by the Component Designer.
        InitializeComponent()
        ' Must run after InitializeComponent, because components is Nothing until that call
        ' creates the container.
        RegisterActions(components)

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "View Overrides"
    ''' <summary>
    ''' Only the base behaviour runs on activation. Everything column-related waits for
    ''' OnViewControlsCreated, because the editor's grid or tree control does not exist yet at this
    ''' point.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    ''' <summary>
    ''' Configures the grid or tree list once the editor controls exist. Both TryCast checks run,
    ''' and only the one matching the actual editor type does any work.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        Dim lvView As DevExpress.ExpressApp.ListView = View
        _GridListEditor = TryCast(lvView.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)
        If _GridListEditor IsNot Nothing Then
            ' Editing is allowed for the grid as a whole here. Individual columns are then locked
            ' or unlocked by UpdateColumnProperties.
            _GridListEditor.AllowEdit = True
            ' Builds a one-image collection, so the "data_edit" image sits at index 0.
            ' EnableInlineEdit sets ImageIndex 0 to show this image on editable column headers,
            ' and DisableInlineEdit sets -1 to show none.
            Dim transitionImages As DevExpress.Utils.ImageCollection = New DevExpress.Utils.ImageCollection()
            transitionImages.AddImage(DevExpress.ExpressApp.Utils.ImageLoader.Instance.GetImageInfo("data_edit").Image, "data_edit")
            _GridListEditor.GridView.Images = transitionImages
            ' Columns created after this point get the same rules through
            ' GridListEditor_ColumnCreated. The loop below handles the columns that already exist.
            AddHandler _GridListEditor.ColumnCreated, AddressOf GridListEditor_ColumnCreated
            _HandlerCreated = True
            For Each col As DevExpress.ExpressApp.Win.Editors.XafGridColumnWrapper In _GridListEditor.Columns
                UpdateColumnProperties(col.Column, col.PropertyName, _GridListEditor)
            Next
            ' The display-text handler is attached for every grid view, but it changes text only
            ' for columns whose model sets HideValueIfZero.
            AddHandler _GridListEditor.GridView.CustomColumnDisplayText, AddressOf GridView_CustomColumnDisplayText
            ' The group row format comes from the list view model, but only when that model
            ' implements IModelListViewExtender.
            Dim ls As IModelListViewExtender = TryCast(View.Model, IModelListViewExtender)
            If ls IsNot Nothing Then
                If Not (_GridListEditor.GridView Is Nothing) Then
                    _GridListEditor.GridView.GroupFormat = ls.GridViewGroupFormat
                End If
            End If
        End If
        _TreeListEditor = TryCast(lvView.Editor, DevExpress.ExpressApp.TreeListEditors.Win.TreeListEditor)
        If _TreeListEditor IsNot Nothing Then
            ' Editing is switched on for the whole tree. Each column is then locked by
            ' DisableInlineEdit and unlocked only if its model column asks for it.
            _TreeListEditor.TreeList.OptionsBehavior.Editable = True
            _TreeListEditor.TreeList.OptionsFilter.AllowColumnMRUFilterList = True
            _TreeListEditor.TreeList.OptionsFilter.AllowFilterEditor = True
            _TreeListEditor.TreeList.OptionsFilter.AllowMRUFilterList = True
            If TypeOf View.Model Is IModelListViewExtender Then
                If CType(View.Model, IModelListViewExtender).TreeListEnableFiltering Then
                    ' Filtering in the tree is enabled only when the model's
                    ' TreeListEnableFiltering flag is set. Otherwise the tree keeps its own
                    ' default.
                    _TreeListEditor.TreeList.OptionsBehavior.EnableFiltering = True
                End If
            End If
            ' Repository items are made writable so that column-level ReadOnly and AllowEdit alone
            ' decide which cells can be edited.
            For Each item As DevExpress.XtraEditors.Repository.RepositoryItem In _TreeListEditor.TreeList.RepositoryItems
                item.ReadOnly = False
            Next
            For Each _TreeListColumnWrapper As DevExpress.ExpressApp.TreeListEditors.Win.TreeListColumnWrapper In _TreeListEditor.Columns
                Dim _IModelColumnExtender As IModelColumnExtender = Nothing
                If _TreeListColumnWrapper.PropertyName IsNot Nothing Then
                    ' A tree column becomes read-only before its model entry is checked. So a
                    ' column without a matching IModelColumnExtender entry stays locked.
                    DisableInlineEdit(_TreeListColumnWrapper.Column)
                    If _TreeListColumnWrapper.PropertyName.Contains(".") Then
                        ' For a dotted path, only the last segment is used as the model column id.
                        ' For example, "Customer.Name" splits into {"Customer","Name"}, and
                        ' View.Model.Columns("Name") is looked up.
                        Dim leveles As String() = _TreeListColumnWrapper.PropertyName.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
                        _IModelColumnExtender = TryCast(View.Model.Columns(leveles((leveles.Length) - 1)), IModelColumnExtender)
                    Else
                        _IModelColumnExtender = TryCast(View.Model.Columns(_TreeListColumnWrapper.PropertyName), IModelColumnExtender)
                    End If
                    If _IModelColumnExtender IsNot Nothing Then
                        If _IModelColumnExtender.InLineEdit Then
                            EnableInlineEdit(_TreeListColumnWrapper.Column)
                        End If
                        ' Auto-commit attaches the tree CellValueChanged and ShownEditor handlers.
                        ' ImmediateEditor opens the cell editor on the first click, so one click
                        ' starts an edit that is saved on change.
                        If _IModelColumnExtender.InLineEditAutoCommit Then
                            AddHandler _TreeListEditor.TreeList.CellValueChanged, AddressOf TreeListEditor_CellValueChanged
                            AddHandler _TreeListEditor.TreeList.ShownEditor, AddressOf TreeListEditor_ShownEditor
                            _TreeListEditor.TreeList.OptionsBehavior.ImmediateEditor = True
                        End If
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Detaches only the grid handlers attached in OnViewControlsCreated, and only when
    ''' _HandlerCreated shows they were attached.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If _HandlerCreated Then
            If Not (_GridListEditor Is Nothing) Then
                RemoveHandler _GridListEditor.ColumnCreated, AddressOf GridListEditor_ColumnCreated
                ' GridView is checked separately because the editor can outlive its grid control.
                If Not _GridListEditor.GridView Is Nothing Then

                    RemoveHandler _GridListEditor.GridView.CustomColumnDisplayText, AddressOf GridView_CustomColumnDisplayText
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Raised for each grid column created after controls creation. The sender is the editor, and
    ''' the property name comes from the column info.
    ''' </summary>
    Private Sub GridListEditor_ColumnCreated(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Win.Editors.ColumnCreatedEventArgs)
        Dim _GridListEditor As GridListEditor = CType(sender, GridListEditor)
        UpdateColumnProperties(e.Column, e.ColumnInfo.PropertyName, _GridListEditor)
    End Sub

    ''' <summary>
    ''' Decides whether one grid column is editable, in three steps. First it locks the column, then
    ''' it unlocks it from the hard-coded table of view ids and property names, then it may unlock
    ''' it from the model's InLineEdit flag. Nothing after the first step locks a column again, so
    ''' an unlock from either source holds. Auto-commit is attached from the model flag alone.
    ''' </summary>
    Private Sub UpdateColumnProperties(gridColumn As DevExpress.XtraGrid.Columns.GridColumn, name As String, GridListEditor As DevExpress.ExpressApp.Win.Editors.GridListEditor)
        DisableInlineEdit(gridColumn)
        Dim _IModelColumnExtender As IModelColumnExtender = Nothing
        ' Views not listed below skip straight to the model-flag step. So for them only
        ' IModelColumnExtender decides editability.
        Select Case View.Id
            Case "GLRows_ListView_Account"
                Select Case name
                    Case "NoteRows", "Controlling", "CostHolder", "CostPlace", "JobNumberObjects", "UniqueObjects"

                        EnableInlineEdit(gridColumn)
                End Select

            Case "CRMEstate_Leads_CRMEstate_Leads_Immovables_ListView", "CRMEstate_Opportunity_CRMEstate_Opportunity_Immovables_ListView"
                Select Case name
                    Case "AreaPriceNettoHUF", "AreaPriceNettoDEV", "AreaPriceDivide"

                        EnableInlineEdit(gridColumn)
                End Select

            Case "StorageOutRowsInRows_ListView_DeliveryNote_OrderIn", "StorageOutRowsInRows_ListView_DeliveryNote_Transfer", "DeliveryNoteOutRows_ListView_Invoice"
                Select Case name
                    Case "QTT_Will"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "ImmovablesPriceListHeader_ImmovablesPriceListRowsA_ListView", "ImmovablesPriceListHeader_ImmovablesPriceListRowsO_ListView", "ImmovablesPriceListHeader_ImmovablesPriceListRowsG_ListView", "ImmovablesPriceListHeader_ImmovablesPriceListRowsC_ListView"
                Select Case name
                    Case "ListPriceBruttoDEV", "ListPriceBruttoHUF", "ListPriceBruttoDEVRent", "ListPriceBruttoHUFRent"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "InvoiceHeader_InvoiceRows_ListView"
                ' The CType requires the view's collection source to be a
                ' PropertyCollectionSource, which means the list is nested under a header object,
                ' or it throws. No row column is unlocked while the header's IsEditable is False.
                Dim _Header As InvoiceHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                If _Header.IsEditable Then
                    Select Case name
                        Case "ShortName", "InvoicePeriod", "CustomsTariffs", "Description", "Units", "Controlling"
                            EnableInlineEdit(gridColumn)
                    End Select
                End If

            Case "OrderInHeader_OrderInRowsOther_ListView"
                Dim _Header As OrderInHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                If _Header.IsEditable Then
                    Select Case name
                        Case "QTT", "Description"
                            EnableInlineEdit(gridColumn)
                    End Select
                    ' Only one discount price column is editable, chosen by the currency short
                    ' name. With "HUF" it is DiscountPriceHUF, and with any other currency it is
                    ' DiscountPriceDEV.
                    If _Header.OrderInParameters.CurrencyName.ShortName = "HUF" Then
                        If name = "DiscountPriceHUF" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    Else
                        If name = "DiscountPriceDEV" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    End If

                End If
            Case "OfferInHeader_OfferInRows_ListView"
                Dim _Header As OfferInHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                If _Header.IsEditable Then
                    Select Case name
                        Case "QTT"
                            EnableInlineEdit(gridColumn)
                    End Select
                    ' Same currency switch as above. A header in "HUF" unlocks FinalPriceHUF, and
                    ' any other currency unlocks FinalPriceDEV.
                    If _Header.CurrencyName.ShortName = "HUF" Then
                        If name = "FinalPriceHUF" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    Else
                        If name = "FinalPriceDEV" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    End If

                End If
            Case "OfferOutHeader_OfferOutRows_ListView"
                Dim _Header As OfferOutHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                Dim _CritOp = DevExpress.Data.Filtering.CriteriaOperator.Parse("")
                If _Header.IsEditable Then
                    Select Case name
                        Case "QTT", "Description", "RowGroup1", "RowGroup2", "DescriptionPrivate"
                            EnableInlineEdit(gridColumn)
                    End Select
                    ' The header's currency picks which final price column is editable. The other
                    ' one stays read-only.
                    If _Header.CurrencyName.ShortName = "HUF" Then
                        If name = "FinalPriceHUF" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    Else
                        If name = "FinalPriceDEV" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    End If

                End If

            Case "OrderOutHeader_OrderOutRows_ListView"
                Dim _Header As OrderOutHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                ' Here only the Products column can be unlocked, and only while the header reports
                ' IsEditable.
                If _Header.IsEditable Then
                    Select Case name
                        Case "Products"
                            EnableInlineEdit(gridColumn)
                    End Select
                End If

            Case "ContractRows_ListView_Invoice_Not_MileStone"
                Dim _PropertyCollectionSource As DevExpress.ExpressApp.PropertyCollectionSource = TryCast(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource)
                Select Case name
                    Case "NettoPriceHUF", "NettoPriceDEV", "ShortName", "Description", "InvoicePeriod", "Controlling", "PaymentOption", "VAT", "CurrencyRate", "QTT", "DateExecution"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "ProductFinder_ProductSelected_ListView"
                Select Case name
                    Case "QTT", "Description"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "InventoryHeader_InventorySC_ListView"
                Select Case name
                    Case "QTT_Found"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "StorageInRows_ListView", "StorageInHeader_StorageInRows_ListView"
                Select Case name
                    Case "QTT_Will"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "Subcontractor_SubcontractorCustomers_ListView"
                Select Case name
                    Case "Workplace"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "WorkSheet_Header_WorkSheet_Rows_ListView"
                Select Case name
                    Case "RowGroup1", "RowGroup2", "ShortName", "Description", "Quantity"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "WorkSheet_Header_Worksheet_CostRows_ListView"
                Select Case name
                    Case "FinalPriceHUF_Out", "FinalPriceDEV_Out", "Controlling"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "BankImportHeaderSum_BankImportNameParameters_ListView"
                Select Case name
                    Case "Controlling", "ChartOfAccounts"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "GLRows_ListView_Bank", "GLRows_ListView_Cassa"

                Select Case name
                    Case "NoteRows", "Controlling", "CostHolder", "CostPlace", "JobNumberObjects", "UniqueObjects"
                        EnableInlineEdit(gridColumn)
                End Select
            Case "GLRowsDivideH_GLRowsDivideR_ListView_ConnectionDivide", "GLRowsDivideH_GLRowsDivideR_ListView"
                Select Case name
                    Case "AmountHUF", "AmountDEV", "Controlling", "CostHolder", "CostPlace", "UniqueObjects", "JobNumberObjects"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "GLRows_ListView_Compensation"
                Select Case name
                    Case "NoteRows", "Controlling", "CostHolder", "CostPlace", "JobNumberObjects", "UniqueObjects"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "LiquidAssetsReturnHeader_LiquidAssetsReturnDenomination_ListView"
                Select Case name
                    Case "DenominationValue"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "GLHeader_GLRows_ListView_Mixed"
                Select Case name
                    Case "NoteRows", "AmountHUF", "AmountDEV", "DebitChartOfAccounts", "CreditChartOfAccounts", "Controlling", "CostHolder", "CostPlace", "JobNumberObjects", "UniqueObjects"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "GLRows_ListView_Mixed"
                Select Case name
                    Case "NoteRows", "Controlling", "CostHolder", "CostPlace", "JobNumberObjects", "UniqueObjects"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "GLCardsHeader_GLCardsRows_ListView"
                Select Case name
                    Case "Note_Rows"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "PermissionMatrix_ListView"
                Select Case name
                    Case "IsCreate", "IsRead", "IsWrite", "IsNavigate", "IsDelete"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "Corner_InvoiceNameParameters_ListView"
                Select Case name
                    Case "Controlling"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "Corner_CustomerNameParameters_ListView"
                Select Case name
                    Case "Customers"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "Daltenia_InvoiceNameParameters_ListView"
                Select Case name
                    Case "Controlling"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "Daltenia_CustomerNameParameters_ListView"
                Select Case name
                    Case "Customers"
                        EnableInlineEdit(gridColumn)
                End Select


            Case "StorageOutRows_ListView_DeliveryNote"
                Select Case name
                    Case "QTT_Will"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "StorageInfromDeliveryNoteInRowsHeader_StorageInfromDeliveryNoteInRowsRows_ListView", "DeliveryNoteInFromOrderOutRowsHeader_DeliveryNoteInFromOrderOutRowsRows_ListView"
                Select Case name
                    Case "QTT_Process"
                        EnableInlineEdit(gridColumn)
                End Select

            Case "DeliveryNoteInHeader_DeliveryNoteInrows_ListView"
                Dim _Header As DeliveryNoteInHeader = CType(View.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject
                If _Header.IsEditable Then
                    Select Case name
                        Case "QTT", "NoteRows"
                            EnableInlineEdit(gridColumn)
                    End Select
                    ' A header in "HUF" unlocks ListPriceHUF, and otherwise ListPriceDEV is
                    ' unlocked. QTT and NoteRows are unlocked for either currency.
                    If _Header.CurrencyName.ShortName = "HUF" Then
                        If name = "ListPriceHUF" Then
                            EnableInlineEdit(gridColumn)
                        End If
                    Else
                        If name = "ListPriceDEV" Then

                            EnableInlineEdit(gridColumn)
                        End If
                    End If


                End If
        End Select
        ' A Nothing property name leaves the column as the table above left it, with no model
        ' lookup and no auto-commit.
        If name IsNot Nothing Then
            If name.Contains(".") Then
                Dim leveles As String() = name.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
                ' Only the last segment of a dotted path names the model column. For example,
                ' "Header.QTT" is looked up as "QTT".
                _IModelColumnExtender = TryCast(View.Model.Columns(leveles((leveles.Length) - 1)), IModelColumnExtender)
            Else
                _IModelColumnExtender = TryCast(View.Model.Columns(name), IModelColumnExtender)
            End If
            If _IModelColumnExtender IsNot Nothing Then
                If _IModelColumnExtender.InLineEdit Then
                    EnableInlineEdit(gridColumn)
                End If
                If _IModelColumnExtender.InLineEditAutoCommit Then
                    ' Each matching column attaches GridListEditor_CellValueChanged to the whole
                    ' GridView. The handler then commits after an edit in any cell of that view.
                    AddHandler GridListEditor.GridView.CellValueChanged, AddressOf GridListEditor_CellValueChanged
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Locks a grid column completely: it cannot be edited, it has no tab stop, and it shows no
    ''' header image. A column whose FieldName starts with "row_" is also removed from the show/hide
    ''' customization list. Mid returns a shorter string, not an error, for names under four
    ''' characters.
    ''' </summary>
    Public Sub DisableInlineEdit(ByVal gridColumn As DevExpress.XtraGrid.Columns.GridColumn)
        gridColumn.OptionsColumn.ReadOnly = True
        gridColumn.OptionsColumn.AllowEdit = False
        gridColumn.OptionsColumn.TabStop = False
        gridColumn.ImageIndex = -1
        If Mid(gridColumn.FieldName, 1, 4) = "row_" Then
            gridColumn.OptionsColumn.AllowShowHide = False
        End If
    End Sub

    ''' <summary>
    ''' The tree list version sets only ReadOnly and AllowEdit, because tree columns here get no
    ''' image or tab-stop handling.
    ''' </summary>
    Public Sub DisableInlineEdit(ByVal _TreeListColumn As DevExpress.XtraTreeList.Columns.TreeListColumn)
        _TreeListColumn.OptionsColumn.ReadOnly = True
        _TreeListColumn.OptionsColumn.AllowEdit = False
    End Sub

    ''' <summary>
    ''' Reverses the lock on a grid column and shows image 0, the "data_edit" image loaded for the
    ''' grid. It does not restore AllowShowHide for "row_" columns.
    ''' </summary>
    Public Sub EnableInlineEdit(ByVal gridColumn As DevExpress.XtraGrid.Columns.GridColumn)
        gridColumn.OptionsColumn.ReadOnly = False
        gridColumn.OptionsColumn.AllowEdit = True
        gridColumn.OptionsColumn.TabStop = True
        gridColumn.ImageIndex = 0
    End Sub

    ''' <summary>
    ''' Tree list counterpart of the unlock above. It makes the column writable and editable.
    ''' </summary>
    Public Sub EnableInlineEdit(ByVal _TreeListColumn As DevExpress.XtraTreeList.Columns.TreeListColumn)
        _TreeListColumn.OptionsColumn.ReadOnly = False
        _TreeListColumn.OptionsColumn.AllowEdit = True
    End Sub

#End Region

#Region "GridListEditors"

    ''' <summary>
    ''' Saves the whole object space right after a grid cell changes. When the frame is nested, the
    ''' nested frame's view object space is committed; otherwise this view's object space is. After
    ''' the commit the object space is refreshed, so the grid shows values recalculated on save.
    ''' </summary>
    Private Sub GridListEditor_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Try
            Dim _NestedFrame As NestedFrame = TryCast(Frame, NestedFrame)
            If Not _NestedFrame Is Nothing Then
                ' Persistence validation is switched off for the commit, so the save goes through
                ' without that controller's rule checks. The same key is used when switching it
                ' back on.
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
                With _NestedFrame.View
                    Try
                        ' The Finally switches validation back on even when CommitChanges throws.
                        ' The exception then reaches the outer Catch.
                        TryCast(.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).CommitChanges()
                    Finally
                        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
                    End Try
                    .ObjectSpace.Refresh()
                End With
            ElseIf Not Frame Is Nothing Then
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
                Try
                    TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).CommitChanges()
                Finally
                    Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
                End Try
                View.ObjectSpace.Refresh()
            End If
        Catch ex As Exception
            ' Any failure while committing or refreshing is shown as a critical message box, with
            ' a localized caption from the AlroNixExceptions group. The edit is not reverted here.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Blanks the displayed text of zero values in columns whose model entry sets HideValueIfZero.
    ''' Unlike the column setup, the lookup uses the full FieldName with no dotted-path split.
    ''' </summary>
    Private Sub GridView_CustomColumnDisplayText(ByVal sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        Dim _IModelColumnExtender As IModelColumnExtender = Nothing

        If View IsNot Nothing Then
            ' An empty FieldName, as on unbound columns, would not name a model column, so the
            ' lookup is skipped.
            If e.Column.FieldName <> "" Then
                _IModelColumnExtender = TryCast(View.Model.Columns(e.Column.FieldName), IModelColumnExtender)
                If _IModelColumnExtender IsNot Nothing Then
                    If _IModelColumnExtender.HideValueIfZero Then
                        If e.Value = 0 Then
                            e.DisplayText = ""
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region


#Region "treelist modify"

    ''' <summary>
    ''' Handles tree list edits that must be saved at once. It writes the new value onto the focused
    ''' object through the type info, then commits with persistence validation off, using the same
    ''' nested-or-root frame choice as the grid handler. Unlike the grid handler, it does not
    ''' refresh the object space after the commit.
    ''' </summary>
    Private Sub TreeListEditor_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.CellValueChangedEventArgs)
        Try
            Dim _NestedFrame As NestedFrame = TryCast(Frame, NestedFrame)
            Dim dataToPass As Object = e.Value
            ' A persistent XPO object from the editor is re-fetched through this ObjectSpace, so
            ' the reference assigned to the focused object belongs to the same object space that
            ' is committed.
            If TypeOf e.Value Is DevExpress.Xpo.IXPSimpleObject Then
                dataToPass = ObjectSpace.GetObject(e.Value)
            End If
            Dim focused As Object = _TreeListEditor.FocusedObject
            If focused IsNot Nothing Then
                ' The member is found by the column's FieldName on the focused object's runtime
                ' type. If no member matches, nothing is assigned, but the commit below still
                ' runs.
                Dim _IMemberInfo As DevExpress.ExpressApp.DC.IMemberInfo = ObjectSpace.TypesInfo.FindTypeInfo(focused.GetType).FindMember(e.Column.FieldName)
                If _IMemberInfo IsNot Nothing Then
                    ' Convert.ChangeType adapts the editor value to the member type, for example a
                    ' Decimal typed into an Int32 property. A value that cannot be converted
                    ' throws, and the outer Catch shows it in a message box.
                    _IMemberInfo.SetValue(focused, Convert.ChangeType(dataToPass, _IMemberInfo.MemberType))
                End If

            End If

            If Not _NestedFrame Is Nothing Then
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
                With _NestedFrame.View
                    Try
                        ' Commits the nested frame's view object space while persistence
                        ' validation is switched off. The Finally turns it back on whether or not
                        ' the commit succeeds.
                        TryCast(.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).CommitChanges()
                    Finally
                        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
                    End Try
                End With
            ElseIf Not Frame Is Nothing Then
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)
                Try
                    TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace).CommitChanges()
                Finally
                    Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
                End Try

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub TreeListEditor_ShownEditor(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

#End Region

End Class
