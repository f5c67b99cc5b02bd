' Runs the inventory workflow for InventoryHeader records. On activation it shows or hides its own
' actions, and the standard New, Clone, Delete, Link/Unlink and audit-trail actions, by view id;
' on deactivation it sets them back. A popup action creates a header and fills its incoming rows
' (InventorySIR) and per-product stock rows (InventorySC) from non-editable, active incoming rows
' minus the outgoing allocations up to the closing date. A detail-view action rebuilds those rows
' the same way. Other actions close a header, start a PDA collection, build the difference rows,
' recalculate prices from clearing-price records and print. Long runs report progress through
' InitWork, DoWork and FinalWork and keep GLOBAL_HAS_Audit off until they end.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
''' <summary>
''' The framework creates one controller instance per frame. The activation code below reaches the
''' actions of this frame's instance through Frame.GetController(Of InventoryVC).
''' </summary>
Public Class InventoryVC
    Inherits ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Chains to the parameterless constructor, so the actions are built and registered before the
    ''' controller is added to the designer container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The actions are created with components as their container, so disposing components also
        ' releases them.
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
        components = New System.ComponentModel.Container()
        Me.aCloseInventoryHeader = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCreateInventoryHeader = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(components)
        Me.aCreatePDACollection = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aCreateDifferent = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aInventory_Print = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aInventoryHeader_RecreateInventory = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aInventoryHeader_LoadSpreadFromParameters = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aInventoryRecalculatePrice = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aCloseInventoryHeader
        '
        Me.aCloseInventoryHeader.Caption = "aCloseInventoryHeader"
        Me.aCloseInventoryHeader.Category = "RecordEdit"
        Me.aCloseInventoryHeader.ConfirmationMessage = Nothing
        Me.aCloseInventoryHeader.Id = "aCloseInventoryHeader"
        Me.aCloseInventoryHeader.ImageName = Nothing
        Me.aCloseInventoryHeader.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloseInventoryHeader.Shortcut = Nothing
        Me.aCloseInventoryHeader.Tag = Nothing
        Me.aCloseInventoryHeader.TargetObjectsCriteria = Nothing
        Me.aCloseInventoryHeader.TargetViewId = Nothing
        Me.aCloseInventoryHeader.ToolTip = Nothing
        Me.aCloseInventoryHeader.TypeOfView = Nothing
        '
        'aCreateInventoryHeader
        '
        Me.aCreateInventoryHeader.AcceptButtonCaption = Nothing
        Me.aCreateInventoryHeader.CancelButtonCaption = Nothing
        Me.aCreateInventoryHeader.Caption = "aCreateInventoryHeader"
        Me.aCreateInventoryHeader.Category = "ObjectsCreation"
        Me.aCreateInventoryHeader.ConfirmationMessage = Nothing
        Me.aCreateInventoryHeader.Id = "aCreateInventoryHeader"
        Me.aCreateInventoryHeader.ImageName = Nothing
        Me.aCreateInventoryHeader.Shortcut = Nothing
        Me.aCreateInventoryHeader.Tag = Nothing
        Me.aCreateInventoryHeader.TargetObjectsCriteria = Nothing
        Me.aCreateInventoryHeader.TargetViewId = Nothing
        Me.aCreateInventoryHeader.ToolTip = Nothing
        Me.aCreateInventoryHeader.TypeOfView = Nothing
        '
        'aCreatePDACollection
        '
        Me.aCreatePDACollection.Caption = "aCreatePDACollection"
        Me.aCreatePDACollection.ConfirmationMessage = Nothing
        Me.aCreatePDACollection.Id = "aCreatePDACollection"
        Me.aCreatePDACollection.ImageName = Nothing
        Me.aCreatePDACollection.Shortcut = Nothing
        Me.aCreatePDACollection.Tag = Nothing
        Me.aCreatePDACollection.TargetObjectsCriteria = Nothing
        Me.aCreatePDACollection.TargetViewId = Nothing
        Me.aCreatePDACollection.ToolTip = Nothing
        Me.aCreatePDACollection.TypeOfView = Nothing
        '
        'aCreateDifferent
        '
        Me.aCreateDifferent.Caption = "aCreateDifferent"
        Me.aCreateDifferent.ConfirmationMessage = Nothing
        Me.aCreateDifferent.Id = "aCreateDifferent"
        Me.aCreateDifferent.ImageName = Nothing
        Me.aCreateDifferent.Shortcut = Nothing
        Me.aCreateDifferent.Tag = Nothing
        Me.aCreateDifferent.TargetObjectsCriteria = Nothing
        Me.aCreateDifferent.TargetViewId = Nothing
        Me.aCreateDifferent.ToolTip = Nothing
        Me.aCreateDifferent.TypeOfView = Nothing
        '
        'aInventory_Print
        '
        Me.aInventory_Print.Caption = "aInventory_Print"
        Me.aInventory_Print.ConfirmationMessage = Nothing
        Me.aInventory_Print.Id = "aInventory_Print"
        Me.aInventory_Print.ImageName = Nothing
        Me.aInventory_Print.Shortcut = Nothing
        Me.aInventory_Print.Tag = Nothing
        Me.aInventory_Print.TargetObjectsCriteria = Nothing
        Me.aInventory_Print.TargetObjectType = GetType(AlroNix.[Module].InventoryHeader)
        Me.aInventory_Print.TargetViewId = Nothing
        Me.aInventory_Print.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aInventory_Print.ToolTip = Nothing
        Me.aInventory_Print.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aInventoryHeader_RecreateInventory
        '
        Me.aInventoryHeader_RecreateInventory.Caption = "aInventoryHeader_RecreateInventory"
        Me.aInventoryHeader_RecreateInventory.Category = "ObjectsCreation"
        Me.aInventoryHeader_RecreateInventory.ConfirmationMessage = "Are you sure ?"
        Me.aInventoryHeader_RecreateInventory.Id = "aInventoryHeader_RecreateInventory"
        Me.aInventoryHeader_RecreateInventory.ImageName = Nothing
        Me.aInventoryHeader_RecreateInventory.Shortcut = Nothing
        Me.aInventoryHeader_RecreateInventory.Tag = Nothing
        Me.aInventoryHeader_RecreateInventory.TargetObjectsCriteria = Nothing
        Me.aInventoryHeader_RecreateInventory.TargetObjectType = GetType(AlroNix.[Module].InventoryHeader)
        Me.aInventoryHeader_RecreateInventory.TargetViewId = Nothing
        Me.aInventoryHeader_RecreateInventory.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aInventoryHeader_RecreateInventory.ToolTip = Nothing
        Me.aInventoryHeader_RecreateInventory.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aInventoryHeader_LoadSpreadFromParameters
        '
        Me.aInventoryHeader_LoadSpreadFromParameters.Caption = "aInventoryHeader_LoadSpreadFromParameters"
        Me.aInventoryHeader_LoadSpreadFromParameters.Category = "aInventoryHeader_LoadSpreadFromParameters"
        Me.aInventoryHeader_LoadSpreadFromParameters.ConfirmationMessage = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.Id = "aInventoryHeader_LoadSpreadFromParameters"
        Me.aInventoryHeader_LoadSpreadFromParameters.ImageName = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.Shortcut = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.Tag = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.TargetObjectsCriteria = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.TargetObjectType = GetType(AlroNix.[Module].InventoryHeader)
        Me.aInventoryHeader_LoadSpreadFromParameters.TargetViewId = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.ToolTip = Nothing
        Me.aInventoryHeader_LoadSpreadFromParameters.TypeOfView = Nothing
        '
        'aInventoryRecalculatePrice
        '
        Me.aInventoryRecalculatePrice.Caption = "aInventory Recalculate Price"
        Me.aInventoryRecalculatePrice.ConfirmationMessage = "Are you sure ?"
        Me.aInventoryRecalculatePrice.Id = "aInventoryRecalculatePrice"
        Me.aInventoryRecalculatePrice.ImageName = Nothing
        Me.aInventoryRecalculatePrice.Shortcut = Nothing
        Me.aInventoryRecalculatePrice.Tag = Nothing
        Me.aInventoryRecalculatePrice.TargetObjectsCriteria = Nothing
        Me.aInventoryRecalculatePrice.TargetObjectType = GetType(AlroNix.[Module].InventoryHeader)
        Me.aInventoryRecalculatePrice.TargetViewId = Nothing
        Me.aInventoryRecalculatePrice.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aInventoryRecalculatePrice.ToolTip = Nothing
        Me.aInventoryRecalculatePrice.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    ''' <summary>
    ''' Designer-built actions. WithEvents lets the Handles clauses below bind to their Execute and
    ''' popup events. Their Active state is switched per view id in OnActivated and OnDeactivated.
    ''' </summary>
    Friend WithEvents aCloseInventoryHeader As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' This is the only popup action: CustomizePopupWindowParams supplies the dialog view, and
    ''' Execute receives the accepted dialog object.
    ''' </summary>
    Friend WithEvents aCreateInventoryHeader As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreatePDACollection As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateDifferent As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Print, Recreate and RecalculatePrice target only InventoryHeader detail views. Recreate and
    ''' RecalculatePrice ask for confirmation before running.
    ''' </summary>
    Friend WithEvents aInventory_Print As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInventoryHeader_RecreateInventory As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' This action targets InventoryHeader objects in any view type, and its Execute handler has no
    ''' body.
    ''' </summary>
    Protected WithEvents aInventoryHeader_LoadSpreadFromParameters As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInventoryRecalculatePrice As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' InitializeComponent must run first so components holds the actions when RegisterActions adds
    ''' them to this controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' All four view-specific actions are switched off at the start of every activation. The
        ' blocks below switch on only those that fit the current view id, so a view that matches
        ' none of the ids shows none of them.
        Frame.GetController(Of InventoryVC).aCreateInventoryHeader.Active.SetItemValue("", False)
        Frame.GetController(Of InventoryVC).aCloseInventoryHeader.Active.SetItemValue("", False)
        Frame.GetController(Of InventoryVC).aCreatePDACollection.Active.SetItemValue("", False)
        Frame.GetController(Of InventoryVC).aCreateDifferent.Active.SetItemValue("", False)

        ' On the top-level header list, the standard New and Clone are hidden, and the popup
        ' create action and the close action are shown instead.
        If View.Id = "InventoryHeader_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)


            Frame.GetController(Of InventoryVC).aCreateInventoryHeader.Active.SetItemValue("", True)
            Frame.GetController(Of InventoryVC).aCloseInventoryHeader.Active.SetItemValue("", True)
        End If
        ' On a header's nested stock-row list, all editing of the collection is blocked, including
        ' the audit-trail action of AuditTrailVC. The only action offered is the one that starts a
        ' PDA collection.
        If View.Id = "InventoryHeader_InventorySC_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)

            Frame.GetController(Of InventoryVC).aCreatePDACollection.Active.SetItemValue("", True)
        End If
        ' The nested incoming-row list gets the same lock-down as the stock list but no extra
        ' action.
        If View.Id = "InventoryHeader_InventorySIR_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
        End If
        ' The nested PDA list is locked down the same way, with no extra action.
        If View.Id = "InventoryHeader_InventoryPDA_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
        End If
        ' The nested difference list is locked down too, and it offers the action that rebuilds
        ' the differences.
        If View.Id = "InventoryHeader_InventoryDifferent_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)

            Frame.GetController(Of InventoryVC).aCreateDifferent.Active.SetItemValue("", True)
        End If

        ' Lookup and parameter views lose only Clone.
        If View.Id = "Storage_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "InventoryParameters_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "InventoryParameters_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Undoes the activation settings for the view that is closing by setting the same items back
    ''' to True, so the next view in the frame finds the standard controllers enabled.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' On leaving the header list, Delete is also set back to True, although the activation
        ' branch for this id does not switch it off.
        If View.Id = "InventoryHeader_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            ' The custom actions are switched back off here; OnActivated resets them again on the
            ' next activation anyway.
            Frame.GetController(Of InventoryVC).aCreateInventoryHeader.Active.SetItemValue("", False)
            Frame.GetController(Of InventoryVC).aCloseInventoryHeader.Active.SetItemValue("", False)
        End If
        If View.Id = "Storage_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "InventoryHeader_InventorySC_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)

            Frame.GetController(Of InventoryVC).aCreatePDACollection.Active.SetItemValue("", False)
        End If
        If View.Id = "InventoryHeader_InventorySIR_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
        End If
        If View.Id = "InventoryHeader_InventoryPDA_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
        End If
        If View.Id = "InventoryHeader_InventoryDifferent_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of InventoryVC).aCreateDifferent.Active.SetItemValue("", False)
        End If
        If View.Id = "InventoryParameters_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' This id has no activation branch, and New, Clone and Delete are set to True here.
        If View.Id = "InventoryHeader_DetailView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "InventoryParameters_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    Private Sub aCreateInventoryHeader_Cancel(ByVal sender As Object, ByVal e As EventArgs) Handles aCreateInventoryHeader.Cancel
    End Sub
    ''' <summary>
    ''' Builds the dialog for creating a header.
    ''' </summary>
    Private Sub aCreateInventoryHeader_CustomizePopupWindowParams(ByVal sender As Object, _
                                                    ByVal e As CustomizePopupWindowParamsEventArgs) Handles aCreateInventoryHeader.CustomizePopupWindowParams

        ' The dialog object lives in its own object space. Execute therefore has to bring each
        ' chosen reference into the view's object space with GetObject.
        Dim objSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim CreateInventoryHeader_PopUp As CreateInventoryHeader_PopUp = objSpace.CreateObject(Of CreateInventoryHeader_PopUp)()
        ' The False argument creates the detail view as a non-root view, which is shown inside the
        ' popup window.
        e.View = Application.CreateDetailView(objSpace, "CreateInventoryHeader_PopUp_DetailView", False, CreateInventoryHeader_PopUp)
    End Sub

    ''' <summary>
    ''' Creates the header from the dialog values and generates its incoming and stock rows in the
    ''' current view's object space.
    ''' </summary>
    Private Sub aCreateInventoryHeader_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aCreateInventoryHeader.Execute
        Try
            ' The flag stays off for the whole bulk run, and the Finally block turns it back on
            ' even when an error is shown.
            GLOBAL_HAS_Audit = False
            Dim _XPObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' The popup view's first selected object is the dialog object created in
            ' CustomizePopupWindowParams.
            Dim xec_CreateInventoryHeader_PopUp As CreateInventoryHeader_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CreateInventoryHeader_PopUp)

            Dim xec_InventoryHeader As InventoryHeader = _XPObjectSpace.CreateObject(Of InventoryHeader)()
            With xec_InventoryHeader
                ' GetObject maps each record chosen in the dialog's object space to the same
                ' record in this session. XPO does not allow references to objects that belong to
                ' another session.
                .Storage = _XPObjectSpace.GetObject(Of Storage)(xec_CreateInventoryHeader_PopUp.Storage)
                .DateClose = xec_CreateInventoryHeader_PopUp.DateClose
                .InventoryParameters = _XPObjectSpace.GetObject(Of InventoryParameters)(xec_CreateInventoryHeader_PopUp.InventoryParameters)
                .InventoryCreator = _XPObjectSpace.GetObject(Of HRPerson)(xec_CreateInventoryHeader_PopUp.InventoryCreator)
                .InventoryInspector = _XPObjectSpace.GetObject(Of HRPerson)(xec_CreateInventoryHeader_PopUp.InventoryInspector)
            End With

            ' Candidate incoming rows: those of non-editable, active incoming headers for the
            ' chosen storage, created on or before DateClose.
            Dim xpc_StorageInRows As New XPCollection(Of StorageInRows)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("StorageInHeader.IsEditable=False AND " & _
                                                                                               " StorageInHeader.Active=True AND " & _
                                                                                               " StorageInHeader.Storage=? AND " & _
                                                                                               " StorageInHeader.ObjectCreated<=?", _
                                                                                               _XPObjectSpace.GetObject(Of Storage)(xec_CreateInventoryHeader_PopUp.Storage), _
                                                                                               xec_CreateInventoryHeader_PopUp.DateClose))
            ' Progress starts at 1, moves in steps of 1 and ends at the number of incoming rows.
            ' DoWork fires once per row below.
            RaiseEvent InitWork(1, 1, xpc_StorageInRows.Count)

            If xpc_StorageInRows.Count > 0 Then
                For Each xec_StorageInRows As StorageInRows In xpc_StorageInRows
                    Dim xec_InventorySIR As InventorySIR = _XPObjectSpace.CreateObject(Of InventorySIR)()
                    With xec_InventorySIR
                        .InventoryHeader = xec_InventoryHeader
                        .StorageInRows = xec_StorageInRows
                        ' The remainder is the row's quantity minus every outgoing allocation
                        ' whose outgoing header was created up to DateClose, with each value
                        ' rounded to 4 decimals. Example: a row of 10 with allocations of 3.25 and
                        ' 4 keeps 2.75.
                        .QTT = Math.Round(xec_StorageInRows.QTT, 4, MidpointRounding.AwayFromZero)

                        Dim xpc_StorageOutRowsInRows As New XPCollection(Of StorageOutRowsInRows)(_XPObjectSpace.Session, _
                                                                                                     CriteriaOperator.Parse("StorageInRows=? and StorageOutRows.StorageOutHeader.ObjectCreated<=?", _
                                                                                                                            xec_StorageInRows, _
                                                                                                                            xec_CreateInventoryHeader_PopUp.DateClose))
                        For Each xec_StorageOutRowsInRows As StorageOutRowsInRows In xpc_StorageOutRowsInRows
                            .QTT -= Math.Round(xec_StorageOutRowsInRows.QTT, 4, MidpointRounding.AwayFromZero)
                        Next
                    End With

                    ' Only positive remainders go into the per-product stock rows, and they add up
                    ' across incoming rows. Example: two rows of the same product left with 2.75
                    ' and 5 give one InventorySC with 7.75.
                    If xec_InventorySIR.QTT > 0 Then
                        Dim xen_InventorySC As InventorySC
                        ' Looks for an existing stock row of this header and product to add to. If
                        ' none is found, a new stock row is started in the same session.
                        xen_InventorySC = _XPObjectSpace.FindObject(Of InventorySC)(CriteriaOperator.Parse("InventoryHeader=? AND Products=?", xec_InventoryHeader, xec_InventorySIR.StorageInRows.Products))
                        If xen_InventorySC Is Nothing Then
                            xen_InventorySC = New InventorySC(_XPObjectSpace.Session)
                            With xen_InventorySC
                                .InventoryHeader = xec_InventoryHeader
                                .Products = xec_InventorySIR.StorageInRows.Products
                                .QTT = Math.Round(xec_InventorySIR.QTT, 4, MidpointRounding.AwayFromZero)
                            End With
                        Else
                            With xen_InventorySC
                                .QTT += Math.Round(xec_InventorySIR.QTT, 4, MidpointRounding.AwayFromZero)
                            End With
                        End If
                    End If
                    RaiseEvent DoWork()
                Next
            End If

            ' The first commit saves the new rows, so the query below, which reads stored rows,
            ' can find the zero-quantity ones.
            _XPObjectSpace.CommitChanges()

            ' Removes incoming rows whose remainder is exactly 0. The criterion is QTT=0, so
            ' negative remainders are kept.
            Dim xpc_InventorySIR As New XPCollection(Of InventorySIR)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("InventoryHeader=? AND QTT=0", _
                                                                                               xec_InventoryHeader))
            If xpc_InventorySIR.Count > 0 Then
                _XPObjectSpace.Delete(xpc_InventorySIR)
            End If

            _XPObjectSpace.CommitChanges()

        Catch ex As Exception
            ' The error is only shown, and anything committed before the failure stays saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            ' This runs after success and failure alike, so the flag and the progress display are
            ' always reset.
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Works on a single selected header, as the action's SelectionDependencyType requires.
    ''' </summary>
    Private Sub aCloseInventoryHeader_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCloseInventoryHeader.Execute
        Dim _XPObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim xec_InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

        xec_InventoryHeader.InventoryStatus = eInventoryStatus.eClosed
        ' The close time comes from GetSQLTime for this session, and the change is committed at
        ' once.
        xec_InventoryHeader.InventoryHeaderDateClose = GetSQLTime(_XPObjectSpace.Session)

        _XPObjectSpace.CommitChanges()
    End Sub

    ''' <summary>
    ''' Starts a scanner collection for the header whose nested stock list is open.
    ''' </summary>
    Private Sub aCreatePDACollection_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCreatePDACollection.Execute
        Try
            Dim _XPObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim xec_View As ListView = TryCast(View, ListView)
            ' The list is nested in a header's detail view, so the master object of its
            ' PropertyCollectionSource is that header.
            Dim xec_InventoryHeader As InventoryHeader = CType(TryCast(xec_View.CollectionSource, PropertyCollectionSource).MasterObject, InventoryHeader)

            ' Guards against a missing master object. The Catch block below shows the message.
            If xec_InventoryHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim xec_StoragePDACollectionHeader As StoragePDACollectionHeader = _XPObjectSpace.CreateObject(Of StoragePDACollectionHeader)()
            With xec_StoragePDACollectionHeader
                .StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen
                ' The scanner parameters are chosen by the storage's CustomersFrom. If no record
                ' matches, FindObject returns Nothing and the collection header is saved without
                ' parameters.
                .StoragePDAParameters = _XPObjectSpace.FindObject(Of StoragePDAParameters)(CriteriaOperator.Parse("CustomersFrom=?", xec_InventoryHeader.Storage.CustomersFrom))
            End With

            ' InventoryPDA links the header to the new collection. aCreateDifferent later reads
            ' the scanned rows through this link.
            Dim xec_InventoryPDA As InventoryPDA = _XPObjectSpace.CreateObject(Of InventoryPDA)()
            With xec_InventoryPDA
                .InventoryHeader = xec_InventoryHeader
                .StoragePDACollectionHeader = xec_StoragePDACollectionHeader
            End With

            _XPObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the comparison from scratch. Existing InventoryDifferent rows are deleted, one row
    ''' is created per SC row carrying its product, QTT (as QTT_SC_Free) and QTT_Found, and then
    ''' scanned quantities and post-opening moves are filled in. Nothing is saved until the single commit at the end.
    ''' </summary>
    Private Sub aCreateDifferent_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCreateDifferent.Execute
        Try
            Dim _XPObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim xec_View As ListView = TryCast(View, ListView)
            Dim xec_InventoryHeader As InventoryHeader = CType(TryCast(xec_View.CollectionSource, PropertyCollectionSource).MasterObject, InventoryHeader)

            If xec_InventoryHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            ' The old difference rows are deleted in the same object space, and the deletion is
            ' saved with the single commit at the end.
            If xec_InventoryHeader.InventoryDifferent.Count > 0 Then
                Dim xpc_InventoryDifferent As New XPCollection(Of InventoryDifferent)(_XPObjectSpace.Session, _
                                                                            CriteriaOperator.Parse("InventoryHeader=?", _
                                                                                                   xec_InventoryHeader))
                _XPObjectSpace.Delete(xpc_InventoryDifferent)
            End If

            If xec_InventoryHeader.InventorySC.Count > 0 Then
                For Each xec_InventorySC As InventorySC In xec_InventoryHeader.InventorySC
                    With _XPObjectSpace.CreateObject(Of InventoryDifferent)()
                        .InventoryHeader = xec_InventoryHeader
                        .Products = xec_InventorySC.Products
                        .QTT_SC_Free = xec_InventorySC.QTT
                        .QTT_SC_Found = xec_InventorySC.QTT_Found
                    End With
                Next
            End If

            ' Scanned quantities come from each PDA collection linked to the header.
            If xec_InventoryHeader.InventoryPDA.Count > 0 Then
                Dim xen_InventoryDifferent As InventoryDifferent
                For Each xec_InventoryPDA As InventoryPDA In xec_InventoryHeader.InventoryPDA
                    If xec_InventoryPDA.StoragePDACollectionHeader.StoragePDACollectionRows.Count > 0 Then
                        For Each xec_StoragePDACollectionRows As StoragePDACollectionRows In xec_InventoryPDA.StoragePDACollectionHeader.StoragePDACollectionRows
                            ' The True argument makes FindObject also search objects that are
                            ' created in this object space but not yet committed, which the
                            ' difference rows made above still are.
                            xen_InventoryDifferent = _XPObjectSpace.FindObject(Of InventoryDifferent)(CriteriaOperator.Parse("Products.Oid=? AND InventoryHeader=?",
                                                                                                                           xec_StoragePDACollectionRows.Products.Oid,
                                                                                                                           xec_InventoryHeader),
                                                                                     True)
                            If Not xen_InventoryDifferent Is Nothing Then
                                ' The value is assigned, not added. When several scanned rows
                                ' carry the same product, the last row visited sets QTT_PDA.
                                ' Products with no difference row are skipped.
                                xen_InventoryDifferent.QTT_PDA = xec_StoragePDACollectionRows.QTT
                            End If
                        Next
                    End If
                Next
            End If

            ' Movement after the inventory was opened is summed for each incoming row of the
            ' header.
            If xec_InventoryHeader.InventorySIR.Count > 0 Then
                Dim xec_InventorySIR As InventorySIR
                Dim xen_InventoryDifferent As InventoryDifferent
                For Each xec_InventorySIR In xec_InventoryHeader.InventorySIR
                    xen_InventoryDifferent = _XPObjectSpace.FindObject(Of InventoryDifferent)(CriteriaOperator.Parse("Products.Oid=? AND InventoryHeader=?",
                                                                                                                   xec_InventorySIR.StorageInRows.Products.Oid,
                                                                                                                   xec_InventoryHeader),
                                                                             True)

                    Dim xpc_StorageMoveEvents As XPCollection(Of StorageMoveEvents)
                    ' Takes the movement events of this incoming row that have no outgoing row.
                    ' Filter then keeps only events executed after the header was created. The
                    ' sort order does not change the sum.
                    xpc_StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(_XPObjectSpace.Session, CriteriaOperator.Parse("StorageInRows.Oid=? AND StorageOutRows=?", xec_InventorySIR.StorageInRows.Oid, Nothing))
                    xpc_StorageMoveEvents.Sorting.Add(New SortProperty("ExecutionDate", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    xpc_StorageMoveEvents.Filter = CriteriaOperator.Parse("ExecutionDate>?", xec_InventoryHeader.ObjectCreated)
                    If xpc_StorageMoveEvents.Count > 0 Then
                        Dim _QTT As Double = 0.0
                        For Each _StorageMoveEvents As StorageMoveEvents In xpc_StorageMoveEvents
                            _QTT += _StorageMoveEvents.QTT
                        Next
                        ' Example: events of 2 and 3.5 after creation give a QTT_In of 5.5. The
                        ' value is overwritten, not accumulated, across incoming rows of the same
                        ' product, so the last such row that has events decides it.
                        xen_InventoryDifferent.QTT_In = _QTT
                    End If

                    ' The same query again, with -1 as the StorageOutRows criterion value. Its sum
                    ' goes to QTT_Out under the same overwrite rule.
                    xpc_StorageMoveEvents = New XPCollection(Of StorageMoveEvents)(_XPObjectSpace.Session, CriteriaOperator.Parse("StorageInRows.Oid=? AND StorageOutRows=?", xec_InventorySIR.StorageInRows.Oid, -1))
                    xpc_StorageMoveEvents.Sorting.Add(New SortProperty("ExecutionDate", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    xpc_StorageMoveEvents.Filter = CriteriaOperator.Parse("ExecutionDate>?", xec_InventoryHeader.ObjectCreated)
                    If xpc_StorageMoveEvents.Count > 0 Then
                        Dim _QTT As Double = 0.0
                        For Each _StorageMoveEvents As StorageMoveEvents In xpc_StorageMoveEvents
                            _QTT += _StorageMoveEvents.QTT
                        Next
                        xen_InventoryDifferent.QTT_Out = _QTT
                    End If

                Next
            End If

            ' This is the only commit. Deletions, new rows and filled quantities are saved
            ' together, and nothing is saved if an error occurs before this point.
            _XPObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a preview of the inventory report for the open header.
    ''' </summary>
    Private Sub aInventory_Print_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aInventory_Print.Execute
        Try
            Dim xec_InventoryHeader As InventoryHeader = TryCast(Me.View.SelectedObjects(0), InventoryHeader)

            ' The report template comes from the header's storage. A storage with no template
            ' stops with a message that names its ShortName.
            Dim xec_ReportStorage As ReportData = xec_InventoryHeader.Storage.ReportInventory

            If xec_ReportStorage Is Nothing Then
                Throw New Exception(String.Format("""{0}"" raktárhoz nincs beállítva letár nyomtatvány!", xec_InventoryHeader.Storage.ShortName))
            End If
            Dim ReportServiceController As ReportServiceController = Frame.GetController(Of ReportServiceController)()
            ' The criteria limit the report to rows whose InventoryHeader has this header's Oid.
            ReportServiceController.ShowPreview(xec_ReportStorage, CriteriaOperator.Parse("InventoryHeader.Oid=?", xec_InventoryHeader.Oid), True)

        Catch ex As Exception
            ' The message box caption is a localized text read from the application model.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the stock and incoming rows of an existing header from its own Storage and
    ''' DateClose. The steps mirror the popup create path, but the old rows are deleted first.
    ''' </summary>
    Private Sub aInventoryHeader_RecreateInventory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInventoryHeader_RecreateInventory.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim _XPObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim xec_InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

            'Leltár törlése
            Dim xpc_InventorySC As New XPCollection(Of InventorySC)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("InventoryHeader=?", _
                                                                                               xec_InventoryHeader))
            Dim xpc_InventorySIR As New XPCollection(Of InventorySIR)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("InventoryHeader=?", _
                                                                                               xec_InventoryHeader))
            ' The old rows are only marked as deleted here. They are written out by the first
            ' commit below, together with the new rows.
            _XPObjectSpace.Delete(xpc_InventorySC)
            _XPObjectSpace.Delete(xpc_InventorySIR)

            'Leltár újra létrehozása
            Dim xpc_StorageInRows As New XPCollection(Of StorageInRows)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("StorageInHeader.IsEditable=False AND " & _
                                                                                               " StorageInHeader.Active=True AND " & _
                                                                                               " StorageInHeader.Storage=? AND " & _
                                                                                               " StorageInHeader.ObjectCreated<=?", _
                                                                                               xec_InventoryHeader.Storage, _
                                                                                               xec_InventoryHeader.DateClose))
            ' Progress events are raised as in the create path: one step per candidate incoming
            ' row.
            RaiseEvent InitWork(1, 1, xpc_StorageInRows.Count)

            If xpc_StorageInRows.Count > 0 Then
                For Each xec_StorageInRows As StorageInRows In xpc_StorageInRows
                    Dim xec_InventorySIR As InventorySIR = _XPObjectSpace.CreateObject(Of InventorySIR)()
                    With xec_InventorySIR
                        .InventoryHeader = xec_InventoryHeader
                        .StorageInRows = xec_StorageInRows
                        .QTT = Math.Round(xec_StorageInRows.QTT, 4, MidpointRounding.AwayFromZero)

                        Dim xpc_StorageOutRowsInRows As New XPCollection(Of StorageOutRowsInRows)(_XPObjectSpace.Session, _
                                                                                                     CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows.StorageOutHeader.ObjectCreated<=?", _
                                                                                                                            xec_StorageInRows, _
                                                                                                                            xec_InventoryHeader.DateClose))
                        For Each xec_StorageOutRowsInRows As StorageOutRowsInRows In xpc_StorageOutRowsInRows
                            .QTT -= Math.Round(xec_StorageOutRowsInRows.QTT, 4, MidpointRounding.AwayFromZero)
                        Next
                        ' Repeated subtraction of doubles can leave tiny residues. Rounding the
                        ' remainder again to 4 decimals turns these into exact 0, so the cleanup
                        ' query below can catch them.
                        .QTT = Math.Round(.QTT, 4, MidpointRounding.AwayFromZero)
                    End With

                    ' Positive remainders are added up per product into InventorySC, exactly as in
                    ' aCreateInventoryHeader_Execute.
                    If xec_InventorySIR.QTT > 0 Then
                        Dim xen_InventorySC As InventorySC
                        xen_InventorySC = _XPObjectSpace.FindObject(Of InventorySC)(CriteriaOperator.Parse("InventoryHeader=? AND Products=?", xec_InventoryHeader, xec_InventorySIR.StorageInRows.Products))
                        If xen_InventorySC Is Nothing Then
                            xen_InventorySC = New InventorySC(_XPObjectSpace.Session)
                            With xen_InventorySC
                                .InventoryHeader = xec_InventoryHeader
                                .Products = xec_InventorySIR.StorageInRows.Products
                                .QTT = Math.Round(xec_InventorySIR.QTT, 4, MidpointRounding.AwayFromZero)
                            End With
                        Else
                            With xen_InventorySC
                                .QTT += Math.Round(xec_InventorySIR.QTT, 4, MidpointRounding.AwayFromZero)
                            End With
                        End If
                    End If
                    RaiseEvent DoWork()
                Next
            End If

            ' The first commit stores the rebuilt rows and the deletions, so the cleanup query
            ' below reads the new state.
            _XPObjectSpace.CommitChanges()

            ' Unlike the create path, this cleanup removes both zero and negative remainders.
            Dim xpc_InventorySIR_ As New XPCollection(Of InventorySIR)(_XPObjectSpace.Session, _
                                                                        CriteriaOperator.Parse("InventoryHeader=? AND QTT<=0", _
                                                                                               xec_InventoryHeader))
            If xpc_InventorySIR_.Count > 0 Then
                _XPObjectSpace.Delete(xpc_InventorySIR_)
            End If

            _XPObjectSpace.CommitChanges()

        Catch ex As Exception
            ' Errors are shown and swallowed, and anything committed before the failure stays
            ' saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try
    End Sub

    Protected Sub aInventoryHeader_LoadSpreadFromParameters_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aInventoryHeader_LoadSpreadFromParameters.Execute
    End Sub

    ''' <summary>
    ''' Prices every stock row of the header from clearing-price records, then copies each price to
    ''' the incoming rows of the same product.
    ''' </summary>
    Private Sub aInventoryRecalculatePrice_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aInventoryRecalculatePrice.Execute
        Try
            GLOBAL_HAS_Audit = False
            Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim xec_InventoryHeader As InventoryHeader = TryCast(View.SelectedObjects(0), InventoryHeader)

            ' Progress ends at the number of stock rows, and DoWork fires at the start of each
            ' iteration.
            RaiseEvent InitWork(1, 1, xec_InventoryHeader.InventorySC.Count)
            For Each xec_InventorySC As InventorySC In xec_InventoryHeader.InventorySC
                RaiseEvent DoWork()
                ' The price is reset first, so a product with no clearing-price record ends with
                ' price 0. The Sum fields are rewritten only when a record is found.
                xec_InventorySC.AveragePriceHUF = 0.0

                ' Takes clearing-price records for the storage's CustomersFrom and this product,
                ' dated on or before the closing day. GetDate compares the date part only.
                Dim xpc_StorageDateClearingPrice As New XPCollection(Of StorageDateClearingPrice)(_XPObjectSpace.Session, _
                                                                                CriteriaOperator.Parse("CustomersFrom=? and Products=? and GetDate(DateExecution)<=?", _
                                                                                                        xec_InventoryHeader.Storage.CustomersFrom, _
                                                                                                        xec_InventorySC.Products, _
                                                                                                        xec_InventoryHeader.DateClose.Date))
                ' Records are sorted newest date first, then by lowest RowIndex. The loop uses
                ' only the first record and leaves with Exit For, so the price is the latest one
                ' on or before DateClose.
                xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
                xpc_StorageDateClearingPrice.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                For Each xec_StorageDateClearingPrice As StorageDateClearingPrice In xpc_StorageDateClearingPrice
                    xec_InventorySC.AveragePriceHUF = xec_StorageDateClearingPrice.AveragePriceHUF_After
                    ' Example: a price of 200 with QTT 10 and QTT_Found 8 gives Sum 2000, Found
                    ' 1600 and Different -400, so Want is 400 and Surplus is 0.
                    xec_InventorySC.SumAveragePriceHUF = xec_InventorySC.AveragePriceHUF * xec_InventorySC.QTT
                    xec_InventorySC.SumAveragePriceHUF_Found = xec_InventorySC.AveragePriceHUF * xec_InventorySC.QTT_Found
                    xec_InventorySC.SumAveragePriceHUF_Different = xec_InventorySC.SumAveragePriceHUF_Found - xec_InventorySC.SumAveragePriceHUF
                    xec_InventorySC.SumAveragePriceHUF_Surplus = 0.0
                    xec_InventorySC.SumAveragePriceHUF_Want = 0.0
                    ' Only a positive difference counts as surplus. A zero difference falls into
                    ' the Else branch and sets Want to 0.
                    If xec_InventorySC.SumAveragePriceHUF_Different > 0.0 Then
                        xec_InventorySC.SumAveragePriceHUF_Surplus = xec_InventorySC.SumAveragePriceHUF_Different
                    Else
                        xec_InventorySC.SumAveragePriceHUF_Want = Math.Abs(xec_InventorySC.SumAveragePriceHUF_Different)
                    End If
                    Exit For
                Next

                ' Each incoming row of the same product gets the stock row's price, including 0
                ' when no record was found. Its sums, surplus and want are computed by the same
                ' formulas from its own QTT and QTT_Found.
                For Each xec_InventorySIR As InventorySIR In xec_InventoryHeader.InventorySIR
                    If xec_InventorySC.Products.Oid = xec_InventorySIR.StorageInRows.Products.Oid Then
                        xec_InventorySIR.AveragePriceHUF = xec_InventorySC.AveragePriceHUF
                        xec_InventorySIR.SumAveragePriceHUF = xec_InventorySIR.AveragePriceHUF * xec_InventorySIR.QTT
                        xec_InventorySIR.SumAveragePriceHUF_Found = xec_InventorySIR.AveragePriceHUF * xec_InventorySIR.QTT_Found
                        xec_InventorySIR.SumAveragePriceHUF_Different = xec_InventorySIR.SumAveragePriceHUF_Found - xec_InventorySIR.SumAveragePriceHUF

                        xec_InventorySIR.SumAveragePriceHUF_Surplus = 0.0
                        xec_InventorySIR.SumAveragePriceHUF_Want = 0.0
                        If xec_InventorySIR.SumAveragePriceHUF_Different > 0.0 Then
                            xec_InventorySIR.SumAveragePriceHUF_Surplus = xec_InventorySIR.SumAveragePriceHUF_Different
                        Else
                            xec_InventorySIR.SumAveragePriceHUF_Want = Math.Abs(xec_InventorySIR.SumAveragePriceHUF_Different)
                        End If
                    End If
                Next

            Next

            ' A single commit saves all the price updates.
            _XPObjectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The flag and the progress display are reset after success or failure.
            GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try

    End Sub

    'LONG MŰVELETEK------------------------------------------------------------------------------------------------------
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    ''' <summary>
    ''' Raised by the bulk actions once per processed item, after InitWork has set the range.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Raised from the Finally blocks, so listeners can close their progress display even after an
    ''' error.
    ''' </summary>
    Public Event FinalWork()


End Class
