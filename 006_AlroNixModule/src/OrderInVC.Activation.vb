' Sets, each time a view is shown, which of this controller's actions and which built-in
' controllers the user can reach, based on the view's Id. It first switches off a fixed group of
' its own actions, then turns chosen ones back on and turns standard delete, link, new, clone or
' open controllers off for each known view. It also attaches event handlers: master-object and
' selection changes on nested lists, and Executing on delete and dialog accept actions. On the
' header detail view, the first selected header's editable and storno flags decide the finalize
' and save actions. On the deleted-headers list, the underlying XPO collection is told to load
' deleted records too.
Imports DevExpress.Data.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Partial Public Class OrderInVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Protected, so other members and subclasses share it; it starts empty for each controller
    ''' instance.
    ''' </summary>
    Protected _selection As New ArrayList
    Protected _noselect As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because the actions it registers live in the components
        ' container built there.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        ' Base activation runs first so the frame's controllers and actions are ready before their
        ' Active lists are changed.
        MyBase.OnActivated()

        ' Every SetItemValue here uses the same key "", so a later SetItemValue("", True) in a
        ' view block overwrites this False entry instead of adding a second one. That lets each
        ' view re-enable only what it needs. The action stays hidden while any other key in its
        ' Active list is False.
        Me.Frame.GetController(Of OrderInVC).aFinalizeOrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aUp_OrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aDown_OrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aToTable_OrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aToTableD_OrderIn.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderInFIFO.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aBackToEdit_OrderInHeader.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aORI_RegenerateValues.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aProductFinder.Active.SetItemValue("", False)
        Me.Frame.GetController(Of OrderInVC).aOrderIn_ChangeRows.Active.SetItemValue("", False)

        ' Nested rows list of a header: rows cannot be deleted, linked or created here, only moved
        ' up or down.
        If View.Id = "OrderInHeader_OrderInRows_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderInVC).aUp_OrderIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aDown_OrderIn.Active.SetItemValue("", True)
            Dim currentListView As ListView = CType(View, ListView)
            ' CType assumes a nested list whose collection source is a PropertyCollectionSource;
            ' any other source raises InvalidCastException.
            Dim cs As PropertyCollectionSource = CType(currentListView.CollectionSource, PropertyCollectionSource)
            AddHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged
        End If


        If View.Id = "OrderInHeader_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aBackToEdit_OrderInHeader.Active.SetItemValue("", True)
        End If

        If View.Id = "OrderInHeader_ListView_Editable" Then
            ' Runs the handler before the standard delete action in the editable header list, so
            ' it can act on the delete first.
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.Executing, AddressOf OrderInHeader_ListView_Editable_DeleteAction_Executing
        End If

        If View.Id = "OrderInRows_StorageComputed_Collection_ListView" Then

            ' Turning this controller off stops the list from opening a detail view for the
            ' current row.
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

        End If


        If View.Id = "OrderInHeader_OrderInHeaderVAT_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        If View.Id = "OrderInHeader_OrderInTo_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

        End If


        ' Same view Id as the earlier rows block, so both blocks apply: up/down and change-rows
        ' are enabled, and both handlers are attached.
        If View.Id = "OrderInHeader_OrderInRows_ListView" Then
            Me.Frame.GetController(Of OrderInVC).aOrderIn_ChangeRows.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf OrderInHeader_OrderInRows_ListView_SelectionChanged

        End If

        If View.Id = "OrderInHeader_OrderInRowsOther_ListView" Then
            Me.Frame.GetController(Of OrderInVC).aOrderInOther_ChangeRows.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf OrderInHeader_OrderInRowsOther_ListView_SelectionChanged

        End If


        ' The standalone other-rows list reuses the nested other-rows selection handler.
        If View.Id = "OrderInRowsOther_ListView" Then
            AddHandler View.SelectionChanged, AddressOf OrderInHeader_OrderInRowsOther_ListView_SelectionChanged

        End If

        If View.Id = "OrderInRows_StorageOutRowsInRows_Collection_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

        End If

        ' Header detail view: recalculation, table export, storage-out generation and product
        ' search are offered, and storno stays off.
        If View.Id = "OrderInHeader_DetailView" Then

            Me.Frame.GetController(Of OrderInVC).aRecalculateOrder.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aToTable_OrderIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aToTableD_OrderIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderIn.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aGenerateStorageOutFromOrderInFIFO.Active.SetItemValue("", True)
            Me.Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", False)

            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of OrderInVC).aProductFinder.Active.SetItemValue("", True)

            ' The detail view's selection holds its current header; with none, finalize and the
            ' save actions keep their earlier state.
            If View.SelectedObjects.Count <> 0 Then
                Dim obj As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
                ' And evaluates both flags. Example: editable True and storno False turns finalize
                ' on. Editable True and storno True matches neither block, so finalize stays off
                ' from the reset. Editable False turns finalize, delete and all three save actions
                ' off.
                If obj.IsEditable = True And obj.IsStorno = False Then
                    Me.Frame.GetController(Of OrderInVC).aFinalizeOrderIn.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of OrderInVC).aStornoOrderIn.Active.SetItemValue("", False)

                End If
                If obj.IsEditable = False Then
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
                    Me.Frame.GetController(Of OrderInVC).aFinalizeOrderIn.Active.SetItemValue("", False)

                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)

                End If

            End If

        End If

        ' The same popup Id is handled again below, so two handlers run on its Accept, in the
        ' order they were added.
        If View.Id = "ORI_Invoice_Popup_DetailView" Then

            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing

        End If

        If View.Id = "StorageOutFromOrderInFIFO_PopUp_DetailView" Then

            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf StorageOutFromOrderInFIFO_PopUp_DetailView_AcceptActionExecuting

        End If


        If View.Id = "ORI_Invoice_Popup_DetailView" Then

            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf ORI_Invoice_Popup_DetailView_AcceptActionExecuting


        End If

        ' Deleted-headers list: every step checks type and Nothing, so the setting is only applied
        ' when the list is backed by a ProxyCollection wrapping an XPCollection. Otherwise nothing
        ' changes.
        If View.Id = "OrderInHeader_ListView_Deleted" Then

            If TypeOf (View) Is ListView Then
                If (CType((View), ListView).CollectionSource IsNot Nothing) Then
                    If (CType((View), ListView).CollectionSource.Collection IsNot Nothing) Then
                        If TypeOf (CType((View), ListView).CollectionSource.Collection) Is ProxyCollection Then
                            If (CType(CType((View), ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing) Then
                                If TypeOf (CType(CType((View), ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection) Is XPCollection Then

                                    ' SelectDeleted makes the XPCollection also load objects that
                                    ' XPO has marked as deleted but not purged.
                                    CType(CType(CType((View), ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If

    End Sub

End Class
