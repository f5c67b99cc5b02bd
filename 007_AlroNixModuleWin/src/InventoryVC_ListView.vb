' Keeps the nested inventory grid saved as the user edits it. Once the grid controls exist for the
' one list view id it serves, a cell-change handler is attached to the grid. On deactivation the
' handler is detached again. Each edited cell commits and then refreshes the nested frame's object
' space.
Imports DevExpress.ExpressApp
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.ExpressApp.Win.Editors


Partial Public Class InventoryVC_ListView
    Inherits ViewController(Of ListView)
    Private _GridListEditor As GridListEditor
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If Me.View.Id = "InventoryHeader_InventorySC_ListView" Then
            ' The editor is kept in a field so that OnDeactivated can detach the same handler from
            ' the same grid.
            _GridListEditor = TryCast(Me.View.Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then
                AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf InventoryHeader_InventorySC_ListView_CellValueChanged
            End If
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "InventoryHeader_InventorySC_ListView" Then
            If _GridListEditor IsNot Nothing Then
                RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf InventoryHeader_InventorySC_ListView_CellValueChanged
            End If
        End If
    End Sub
    Private Sub InventoryHeader_InventorySC_ListView_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Dim f As NestedFrame = TryCast(Frame, NestedFrame)
        If f IsNot Nothing Then
            Dim nv As View = f.View
            ' Commit runs before Refresh, so the reload reads the values that were just saved.
            nv.ObjectSpace.CommitChanges()
            nv.ObjectSpace.Refresh()
        End If
    End Sub

End Class
