' Adds two popup actions that move located products to another storage location, and for one popup
' list view it switches off the standard editing controllers. Each action's customize step builds
' a popup object in a new object space, seeded with the location of the first selected row. On
' Execute, it rewrites StorageLocation on the affected rows and commits. The product move changes
' only the rows listed in the popup and commits the popup's object space. The location move
' changes every row that shares the first selected row's location and commits the current view's
' object space. Any exception in either step is shown in a message box instead of propagating.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class StorageComputedLocations_VC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only this popup list view gets the listed controllers switched off. Every switch uses
        ' the empty key, so the matching True calls in OnDeactivated lift exactly these locks.
        If View.Id = "MoveProductsOtherLocation_PopUp_StorageComputedLocations_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)

        End If
    End Sub
    ''' <summary>
    ''' Runs for every view this controller leaves, not only the popup list view. Where the empty
    ''' key was never set to False, setting it to True leaves activation to the other keys.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)

    End Sub
    Private Sub aMoveProductsOtherLocation_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aMoveProductsOtherLocation.CustomizePopupWindowParams
        Try
            ' A fresh object space keeps popup edits apart from the current view until Execute
            ' commits. GetObject brings the first selected row's location into that space, because
            ' objects cannot be shared across object spaces. With nothing selected,
            ' SelectedObjects(0) throws and the catch shows the message.
            Dim os As XPObjectSpace = Application.CreateObjectSpace
            Dim obj As MoveProductsOtherLocation_PopUp = os.CreateObject(Of MoveProductsOtherLocation_PopUp)()
            Dim row As StorageComputedLocations = TryCast(Me.View.SelectedObjects(0), StorageComputedLocations)
            obj.StorageLocation = os.GetObject(Of StorageLocation)(row.StorageLocation)
            ' Builds the criteria text from the selected keys. With keys A and B, the loop leaves
            ' Oid in ('A','B',' and removing the last two characters gives Oid in ('A','B' before
            ' the closing parenthesis is appended.
            obj.Criteria = "Oid in ('"
            For Each rowSel As StorageComputedLocations In Me.View.SelectedObjects
                obj.Criteria &= rowSel.Oid.ToString & "','"
            Next
            obj.Criteria = obj.Criteria.Remove(obj.Criteria.Length - 2, 2)
            obj.Criteria &= ")"

            e.View = Application.CreateDetailView(os, "MoveProductsOtherLocation_PopUp_DetailView", True, obj)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aMoveProductsOtherLocation_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aMoveProductsOtherLocation.Execute
        Try
            Dim os As XPObjectSpace = e.PopupWindow.View.ObjectSpace
            Dim obj As MoveProductsOtherLocation_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), MoveProductsOtherLocation_PopUp)
            ' An empty list raises the exception, whose message goes to the box, and nothing is
            ' committed.
            If obj.StorageComputedLocations.Count = 0 Then
                Throw New Exception("*Nem lett kijelölve lokalizált termék!")
            End If
            For Each row As StorageComputedLocations In obj.StorageComputedLocations
                row.StorageLocation = obj.NewStorageLocation
            Next
            ' Commits the popup's own object space, which holds both the listed rows and the new
            ' location.
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aMoveLocationOtherLocation_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aMoveLocationOtherLocation.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = Application.CreateObjectSpace
            Dim obj As MoveLocationOtherLocation_PopUp = os.CreateObject(Of MoveLocationOtherLocation_PopUp)()
            Dim row As StorageComputedLocations = TryCast(Me.View.SelectedObjects(0), StorageComputedLocations)
            obj.StorageLocation = os.GetObject(Of StorageLocation)(row.StorageLocation)
            e.View = Application.CreateDetailView(os, "MoveLocationOtherLocation_PopUp_DetailView", True, obj)
            Me.View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aMoveLocationOtherLocation_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aMoveLocationOtherLocation.Execute
        Try
            ' Works in the current view's object space, so the new location picked in the popup is
            ' loaded again here by its key.
            Dim ossource As XPObjectSpace = Me.View.ObjectSpace
            Dim obj As MoveLocationOtherLocation_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), MoveLocationOtherLocation_PopUp)
            Dim wlStorageLocation As StorageLocation = ossource.GetObjectByKey(Of StorageLocation)(obj.NewStorageLocation.Oid)
            ' Collects every row whose location equals the first selected row's location, not only
            ' the selected rows, so the whole location's contents move. The count check fails only
            ' when no row has that location.
            Dim xpc As XPCollection(Of StorageComputedLocations) = New XPCollection(Of StorageComputedLocations)(ossource.Session, CriteriaOperator.Parse("StorageLocation=?", TryCast(Me.View.SelectedObjects(0), AlroNix.[Module].StorageComputedLocations).StorageLocation))
            If xpc.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem, így nem lehet azonosítani a mozgatásra váró lokációt!")
            End If
            For Each row As StorageComputedLocations In xpc
                row.StorageLocation = wlStorageLocation
            Next
            ' Commits before refreshing, so the list reloads with the rows already moved.
            ossource.CommitChanges()
            Me.View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
