' Adds, deletes, reorders and bulk-inserts the "other" rows of an OrderInHeader, either from the
' header's detail view or from the nested OrderInRowsOther list view. Add and delete run in the
' detail view and find the row list through its "OrderInRowsOther" editor. Up, Down and the
' Services popup run in the nested list view. There the header is reached through each row's
' OrderInHeader or the list's master object. The ordering actions rely on RowIndex values running
' 0 to Count-1 with no gaps. Each action saves its changes and commits them before refreshing the
' view.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

''' <summary>
''' Each action targets its view by Id, so renaming the views in the model stops the actions from
''' appearing.
''' </summary>
Public Class OrderInRowsOtherVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Lets a designer container own this controller, so disposing the container also disposes it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The components container is created in InitializeComponent, so it is only Nothing if
        ' that method never ran.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aToTable_OrderInOther = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_OrderInOther = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aDown_OrderInOther = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aUp_OrderInOther = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aInsertServicesToOrderIn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aToTable_OrderInOther
        '
        Me.aToTable_OrderInOther.Caption = "Add row"
        Me.aToTable_OrderInOther.Category = "aToTable_OrderInOther"
        Me.aToTable_OrderInOther.ConfirmationMessage = Nothing
        Me.aToTable_OrderInOther.Id = "aToTable_OrderInOther"
        Me.aToTable_OrderInOther.ImageName = "table_add"
        Me.aToTable_OrderInOther.Shortcut = Nothing
        Me.aToTable_OrderInOther.Tag = Nothing
        Me.aToTable_OrderInOther.TargetObjectsCriteria = Nothing
        Me.aToTable_OrderInOther.TargetViewId = "OrderInHeader_DetailView"
        Me.aToTable_OrderInOther.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_OrderInOther.ToolTip = Nothing
        Me.aToTable_OrderInOther.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aToTableD_OrderInOther
        '
        Me.aToTableD_OrderInOther.Caption = "Delete row"
        Me.aToTableD_OrderInOther.Category = "aToTableD_OrderInOther"
        Me.aToTableD_OrderInOther.ConfirmationMessage = Nothing
        Me.aToTableD_OrderInOther.Id = "aToTableD_OrderInOther"
        Me.aToTableD_OrderInOther.ImageName = "table_delete"
        Me.aToTableD_OrderInOther.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_OrderInOther.Shortcut = Nothing
        Me.aToTableD_OrderInOther.Tag = Nothing
        Me.aToTableD_OrderInOther.TargetObjectsCriteria = Nothing
        Me.aToTableD_OrderInOther.TargetViewId = "OrderInHeader_DetailView"
        Me.aToTableD_OrderInOther.ToolTip = Nothing
        Me.aToTableD_OrderInOther.TypeOfView = Nothing
        '
        'aDown_OrderInOther
        '
        Me.aDown_OrderInOther.Caption = "Down"
        Me.aDown_OrderInOther.Category = "RecordsNavigation"
        Me.aDown_OrderInOther.ConfirmationMessage = Nothing
        Me.aDown_OrderInOther.Id = "aDown_OrderInOther"
        Me.aDown_OrderInOther.ImageName = "arrow_down_green"
        Me.aDown_OrderInOther.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDown_OrderInOther.Shortcut = Nothing
        Me.aDown_OrderInOther.Tag = Nothing
        Me.aDown_OrderInOther.TargetObjectsCriteria = Nothing
        Me.aDown_OrderInOther.TargetViewId = "OrderInHeader_OrderInRowsOther_ListView"
        Me.aDown_OrderInOther.ToolTip = Nothing
        Me.aDown_OrderInOther.TypeOfView = Nothing
        '
        'aUp_OrderInOther
        '
        Me.aUp_OrderInOther.Caption = "Up"
        Me.aUp_OrderInOther.Category = "RecordsNavigation"
        Me.aUp_OrderInOther.ConfirmationMessage = Nothing
        Me.aUp_OrderInOther.Id = "aUp_OrderInOther"
        Me.aUp_OrderInOther.ImageName = "arrow_up_green"
        Me.aUp_OrderInOther.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aUp_OrderInOther.Shortcut = Nothing
        Me.aUp_OrderInOther.Tag = Nothing
        Me.aUp_OrderInOther.TargetObjectsCriteria = Nothing
        Me.aUp_OrderInOther.TargetViewId = "OrderInHeader_OrderInRowsOther_ListView"
        Me.aUp_OrderInOther.ToolTip = Nothing
        Me.aUp_OrderInOther.TypeOfView = Nothing
        '
        'aInsertServicesToOrderIn
        '
        Me.aInsertServicesToOrderIn.AcceptButtonCaption = Nothing
        Me.aInsertServicesToOrderIn.CancelButtonCaption = Nothing
        Me.aInsertServicesToOrderIn.Caption = "aInsert Services To Order In"
        Me.aInsertServicesToOrderIn.ConfirmationMessage = Nothing
        Me.aInsertServicesToOrderIn.Id = "aInsertServicesToOrderIn"
        Me.aInsertServicesToOrderIn.ImageName = Nothing
        Me.aInsertServicesToOrderIn.Shortcut = Nothing
        Me.aInsertServicesToOrderIn.Tag = Nothing
        Me.aInsertServicesToOrderIn.TargetObjectsCriteria = Nothing
        Me.aInsertServicesToOrderIn.TargetObjectType = GetType(OrderInRowsOther)
        Me.aInsertServicesToOrderIn.TargetViewId = "OrderInHeader_OrderInRowsOther_ListView"
        Me.aInsertServicesToOrderIn.ToolTip = Nothing
        Me.aInsertServicesToOrderIn.TypeOfView = GetType(DevExpress.ExpressApp.View)

    End Sub
    ''' <summary>
    ''' Designer-created actions; WithEvents lets the Handles clauses below bind their Execute
    ''' handlers.
    ''' </summary>
    Friend WithEvents aToTable_OrderInOther As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_OrderInOther As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDown_OrderInOther As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aUp_OrderInOther As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aInsertServicesToOrderIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
#End Region

    ''' <summary>
    ''' RegisterActions must follow InitializeComponent, because the actions and their container
    ''' only exist after it runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' In the nested row list, the standard New, Delete, Link/Unlink, Clone and open-on-click
        ' controllers are switched off, so rows change only through this controller's actions.
        If Me.View.Id = "OrderInHeader_OrderInRowsOther_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Turns the same controllers back on using the same "" key that OnActivated set to False; the
    ''' two keys must stay equal, or the controllers remain disabled.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If Me.View.Id = "OrderInHeader_OrderInRowsOther_ListView" Then
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
        End If
    End Sub



    Private Sub aToTable_OrderInOther_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTable_OrderInOther.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ' The detail view's single selected object is the header being edited.
        Dim loccOrderInHeader As OrderInHeader = DirectCast(Me.View.SelectedObjects(0), OrderInHeader)
        If loccOrderInHeader IsNot Nothing Then
            Dim loccOrderInRowsOther As OrderInRowsOther = New OrderInRowsOther(os.Session)

            ' A fresh row is created in the view's session, and AddRows fills it from the header
            ' before the commit.
            loccOrderInRowsOther.AddRows(loccOrderInHeader)
            os.CommitChanges()

            Dim loccView As DetailView = TryCast(Me.View, DetailView)

            ' Puts focus back on the short-name editor for the next entry; Focus is a late-bound
            ' call resolved at run time.
            Dim loccListViewItem As ViewItem = loccView.FindItem("row_o_ShortName")
            If (loccListViewItem IsNot Nothing) Then
                Dim loccControl As Object = loccListViewItem.Control
                loccControl.Focus()
            End If

            ' These resets come after the commit. They stay as pending changes in the object space
            ' and are saved with the next commit.
            loccOrderInHeader.row_o_Description = ""
            loccOrderInHeader.row_o_DiscountPercent = 0
            loccOrderInHeader.row_o_ListPriceDEV = 0
            loccOrderInHeader.row_o_ListPriceHUF = 0
            loccOrderInHeader.row_o_QTT = 0
            loccOrderInHeader.row_o_ShortName = ""
            loccOrderInHeader.row_o_Units = Nothing
            loccOrderInHeader.row_o_VAT = Nothing

            Me.View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the rows selected in the embedded "OrderInRowsOther" list. A row whose QTT_Invoiced
    ''' is not 0 is skipped without a message.
    ''' </summary>
    Private Sub aToTableD_OrderInOther_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTableD_OrderInOther.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim loccOrderInRowsOther As OrderInRowsOther
        Dim loccOrderInHeader As OrderInHeader = TryCast(Me.View.SelectedObjects(0), OrderInHeader)

        Dim loccDeleteRowsOrderInRowsOther As New ArrayList
        Dim loccListPropertyEditor As ListPropertyEditor = CType((TryCast(Me.View, DetailView)).FindItem("OrderInRowsOther"), ListPropertyEditor)

        For Each loccObject As Object In loccListPropertyEditor.ListView.SelectedObjects
            loccOrderInRowsOther = CType(loccObject, OrderInRowsOther)

            If loccOrderInRowsOther.QTT_Invoiced = 0 Then
                ' RemoveRows is called with the header before the row is deleted, while the row is
                ' still linked to that header.
                loccOrderInRowsOther.RemoveRows(loccOrderInHeader)
                loccDeleteRowsOrderInRowsOther.Add(loccOrderInRowsOther)
            End If
        Next
        ' All qualifying rows are deleted together, and the header is saved in the same commit. An
        ' empty selection still saves and commits.
        os.Delete(loccDeleteRowsOrderInRowsOther)
        loccOrderInHeader.Save()
        os.CommitChanges()
        Me.View.Refresh()

    End Sub

    ''' <summary>
    ''' Moves the selected row one place up by swapping RowIndex with its neighbour. For example, a
    ''' row at 3 and the row at 2 end as 2 and 3.
    ''' </summary>
    Private Sub aUp_OrderInOther_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aUp_OrderInOther.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim loccOrderInHeader As OrderInHeader = (TryCast(e.SelectedObjects(0), OrderInRowsOther)).OrderInHeader
        Dim loccOrderInRowsOther As OrderInRowsOther = TryCast(e.SelectedObjects(0), OrderInRowsOther)

        ' A row at index 0 is already first, so nothing is changed or committed.
        If loccOrderInRowsOther.RowIndex > 0 Then
            Dim loccOrderInRowsOtherKicserel As OrderInRowsOther = Nothing
            ' Linear scan of the header's rows for the one holding RowIndex - 1.
            For Each loccOrderInRowsOtherIndex As OrderInRowsOther In loccOrderInHeader.OrderInRowsOther
                If loccOrderInRowsOtherIndex.RowIndex = (loccOrderInRowsOther.RowIndex - 1) Then
                    loccOrderInRowsOtherKicserel = loccOrderInRowsOtherIndex
                    Exit For
                End If
            Next
            ' If no row holds the neighbouring index, neither index changes, but the selected row
            ' is still saved and committed.
            If loccOrderInRowsOtherKicserel IsNot Nothing Then
                loccOrderInRowsOther.RowIndex -= 1
                loccOrderInRowsOtherKicserel.RowIndex += 1
            End If

            loccOrderInRowsOtherKicserel?.Save()
            loccOrderInRowsOther.Save()
            os.CommitChanges()
            Me.View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the Up action. The guard uses Count - 1 as the last index, so with 4 rows (indexes
    ''' 0 to 3) a row at 3 cannot move down.
    ''' </summary>
    Private Sub aDown_OrderInOther_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDown_OrderInOther.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim loccOrderInHeader As OrderInHeader = (TryCast(e.SelectedObjects(0), OrderInRowsOther)).OrderInHeader
        Dim loccOrderInRowsOther As OrderInRowsOther = TryCast(e.SelectedObjects(0), OrderInRowsOther)

        If loccOrderInRowsOther.RowIndex < loccOrderInHeader.OrderInRowsOther.Count - 1 Then
            Dim loccOrderInRowsOtherKicserel As OrderInRowsOther = Nothing
            For Each loccOrderInRowsOtherIndex As OrderInRowsOther In loccOrderInHeader.OrderInRowsOther
                If loccOrderInRowsOtherIndex.RowIndex = (loccOrderInRowsOther.RowIndex + 1) Then
                    loccOrderInRowsOtherKicserel = loccOrderInRowsOtherIndex
                    Exit For
                End If
            Next
            If loccOrderInRowsOtherKicserel IsNot Nothing Then
                loccOrderInRowsOther.RowIndex += 1
                loccOrderInRowsOtherKicserel.RowIndex -= 1
            End If

            loccOrderInRowsOtherKicserel?.Save()
            loccOrderInRowsOther.Save()
            os.CommitChanges()
            Me.View.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Runs before the popup opens. If the parent header is not editable, the exception cancels the
    ''' popup and its text is shown to the user.
    ''' </summary>
    Private Sub aInsertServicesToOrderIn_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInsertServicesToOrderIn.CustomizePopupWindowParams
        Dim loccOrderInHeader As OrderInHeader = TryCast(TryCast(TryCast(Me.View, DevExpress.ExpressApp.ListView).CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject, OrderInHeader)
        If loccOrderInHeader.IsEditable Then
            ' The Services browse list gets its own object space, separate from the one holding
            ' the header.
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim lcs1 As CollectionSource = New CollectionSource(os, GetType(Services))
            e.View = Application.CreateListView("Services_ListView_Browse", lcs1, False)
        Else
            Throw New Exception("*A kimenő ajánlat végleges vagy stornó!")
        End If


    End Sub
    ''' <summary>
    ''' Creates one row per Services object chosen in the popup, attached to the master header of
    ''' the nested list.
    ''' </summary>
    Private Sub aInsertServicesToOrderIn_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInsertServicesToOrderIn.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim loccOrderInHeader As OrderInHeader = TryCast(TryCast(TryCast(Me.View, DevExpress.ExpressApp.ListView).CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject, OrderInHeader)

        Dim loccOrderInRowsOther As OrderInRowsOther
        For Each loccServices As Services In e.PopupWindow.View.SelectedObjects
            loccOrderInRowsOther = os.CreateObject(Of OrderInRowsOther)()
            loccOrderInRowsOther.OrderInHeader = loccOrderInHeader
            loccOrderInRowsOther.ShortName = loccServices.ShortName
            ' The chosen Services live in the popup's object space. GetObject reloads each
            ' referenced object in this view's space, while plain values are copied directly.
            loccOrderInRowsOther.CustomsTariffs = os.GetObject(Of CustomsTariffs)(loccServices.CustomsTariffs)
            loccOrderInRowsOther.Description = loccServices.Description
            loccOrderInRowsOther.ListPriceDEV = loccServices.ListPriceDEV
            loccOrderInRowsOther.ListPriceHUF = loccServices.ListPriceHUF
            loccOrderInRowsOther.Units = os.GetObject(Of Units)(loccServices.Units)
            loccOrderInRowsOther.VAT = os.GetObject(Of VAT)(loccServices.VAT)
            ' Every inserted row starts with quantity 1, whatever the service holds.
            loccOrderInRowsOther.QTT = 1

            loccOrderInRowsOther.RowGroup1 = loccServices.RowGroup1
            loccOrderInRowsOther.RowGroup2 = loccServices.RowGroup2

            ' The index comes from the collection Count read after the header is assigned. A Count
            ' of 0 gives index 0, and a Count of 3 gives index 2.
            If loccOrderInHeader.OrderInRowsOther.Count = 0 Then
                loccOrderInRowsOther.RowIndex = 0
            Else
                loccOrderInRowsOther.RowIndex = loccOrderInHeader.OrderInRowsOther.Count - 1
            End If

            loccOrderInRowsOther.Save()
        Next
        ' A single commit stores all inserted rows. The list view is not refreshed here, unlike in
        ' the other actions.
        os.CommitChanges()


    End Sub
End Class
