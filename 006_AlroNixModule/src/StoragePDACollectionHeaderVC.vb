' Manages the views of PDA collection headers and their rows: it switches standard and custom
' actions on or off per view and adds or deletes row records from a header's detail view. It also
' books a localized collection into computed storage locations, closes a collection and validates
' the popup's selection before it is accepted. OnActivated and OnDeactivated mirror each other, so
' whatever one switches off for a view ID the other switches back on. Every action handler catches
' its own exceptions and shows the message in a message box, so a failure aborts before any
' commit.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports System.ComponentModel

Partial Public Class StoragePDACollectionHeaderVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' RegisterActions attaches the designer-created actions held in components to this controller,
    ''' so the Handles clauses below receive their events.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Both row actions are hidden for every view first and switched back on only for the
        ' header detail view below; the same empty key is used, so the later call overrides this
        ' one.
        Frame.GetController(Of StoragePDACollectionHeaderVC).aInsertStoragePDARows.Active.SetItemValue("", False)
        Frame.GetController(Of StoragePDACollectionHeaderVC).aDeleteStoragePDARows.Active.SetItemValue("", False)

        If View.Id = "StoragePDACollectionHeader_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' In the nested rows list, rows must be changed only through this controller's insert and
        ' delete actions, so the standard link, new, delete, clone, open and audit-trail actions
        ' are suppressed.
        If View.Id = "StoragePDACollectionHeader_StoragePDACollectionRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
        End If

        If View.Id = "StoragePDACollectionHeader_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of StoragePDACollectionHeaderVC).aInsertStoragePDARows.Active.SetItemValue("", True)
            Frame.GetController(Of StoragePDACollectionHeaderVC).aDeleteStoragePDARows.Active.SetItemValue("", True)
        End If

        ' The Executing handler is attached only for this popup and removed in OnDeactivated with
        ' the same view check, so it is never attached twice.
        If View.Id = "StorageInFromPDACollectionPopup_DetailView" Then
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

    End Sub

    ''' <summary>
    ''' Undoes exactly what OnActivated switched for the same view ID, so other views sharing these
    ''' controllers get their actions back.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "StoragePDACollectionHeader_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "StoragePDACollectionHeader_StoragePDACollectionRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
        End If

        If View.Id = "StoragePDACollectionHeader_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of StoragePDACollectionHeaderVC).aInsertStoragePDARows.Active.SetItemValue("", False)
            Frame.GetController(Of StoragePDACollectionHeaderVC).aDeleteStoragePDARows.Active.SetItemValue("", False)
        End If

        If View.Id = "StorageInFromPDACollectionPopup_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

    End Sub

    ''' <summary>
    ''' Runs the Delete-context validation rules on the popup's selected objects before Accept
    ''' proceeds; a failed rule raises a validation exception, which stops the accept.
    ''' </summary>
    Private Sub AcceptAction_Executing(sender As Object, e As CancelEventArgs)
        DevExpress.Persistent.Validation.Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DevExpress.Persistent.Validation.DefaultContexts.Delete)
    End Sub

    Private Sub aInsertStoragePDARows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInsertStoragePDARows.CustomizePopupWindowParams
        ' The popup gets its own object space, so the new row it edits stays outside the header's
        ' object space; the Disposing handler frees that space when the popup view closes.
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim createdObject As StoragePDACollectionRows = objectSpace.CreateObject(Of StoragePDACollectionRows)()
        e.View = Application.CreateDetailView(objectSpace, "StoragePDACollectionRows_DetailView", False, createdObject)
        AddHandler e.View.Disposing, Sub(s, a) objectSpace.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the row entered in the popup into a fresh object space and commits it there, because
    ''' the popup's object space is never committed itself.
    ''' </summary>
    Private Sub aInsertStoragePDARows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInsertStoragePDARows.Execute
        Try
            Using os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim pa As StoragePDACollectionHeader = TryCast(Me.View.SelectedObjects(0), StoragePDACollectionHeader)
            Dim pr As StoragePDACollectionRows = TryCast(e.PopupWindow.View.SelectedObjects(0), StoragePDACollectionRows)

            ' An empty popup selection aborts with a message before anything is created.
            If pr Is Nothing Then Throw New Exception("*")

            Dim sr As StoragePDACollectionRows = os.CreateObject(Of StoragePDACollectionRows)

            ' GetObject reloads the header and product into os, because objects from another
            ' object space cannot be assigned directly.
            sr.StoragePDACollectionHeader = os.GetObject(Of StoragePDACollectionHeader)(pa)
            sr.Products = os.GetObject(Of Products)(pr.Products)
            sr.QTT = pr.QTT
            sr.Description = pr.Description

            os.CommitChanges()

            ' After the commit, the nested rows list is refreshed so the new row appears in the
            ' open detail view.
            Dim lpeRows As ListPropertyEditor = TryCast(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("StoragePDACollectionRows"), ListPropertyEditor)
            If lpeRows IsNot Nothing AndAlso lpeRows.ListView IsNot Nothing Then lpeRows.ListView.ObjectSpace.Refresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the rows selected in the nested list through the detail view's own object space, so
    ''' the commit also saves any other pending edits in that view.
    ''' </summary>
    Private Sub aDeleteStoragePDARows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aDeleteStoragePDARows.Execute
        Try
            Dim ctlProductReceptionRows As ListPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("StoragePDACollectionRows"), ListPropertyEditor)
            If ctlProductReceptionRows Is Nothing Then Throw New Exception("*Váratlan hiba történt, művelet megszakadt!")

            Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim p As New ArrayList

            ' Copying the selection into a separate list lets Delete take all the rows at once.
            For Each i As StoragePDACollectionRows In ctlProductReceptionRows.ListView.SelectedObjects
                p.Add(i)
            Next

            os.Delete(p)
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Books every row of a localized collection into computed storage locations, then closes the
    ''' collection in one commit.
    ''' </summary>
    Private Sub aLocatePDACollectionIn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aLocatePDACollectionIn.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim pa As StoragePDACollectionHeader = TryCast(Me.View.SelectedObjects(0), StoragePDACollectionHeader)
            If pa Is Nothing Then Throw New Exception("*Nincs kijelölve egyetlen PDA kollekció sem!")

            ' Only a status other than closed or open passes these checks, so a collection can be
            ' booked only once.
            If pa.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eClosed Then
                Throw New Exception("*A kollekció már fel lett dolgozva!")
            ElseIf pa.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eOpen Then
                Throw New Exception("*A kollekció még nem lett lokalizálva!")
            End If

            Dim sc As StorageComputedLocations = Nothing

            For Each i As StoragePDACollectionRows In pa.StoragePDACollectionRows

                ' Rows without a storage location are skipped and add nothing.
                If i.StorageLocation IsNot Nothing Then

                    Dim pt As StorageComputed = os.FindObject(Of StorageComputed)(CriteriaOperator.Parse("Storage=? AND Products=?", i.StorageLocation.Storage, i.Products))
                    ' A missing computed stock record for this storage and product aborts the
                    ' whole run; CommitChanges is never reached.
                    If pt Is Nothing Then Throw New Exception("*Végzetes hiba történt, a folymat megszakadt!")

                    ' Serial- and packet-tracked products get one new location record per row, so
                    ' each number stays separate.
                    If i.Products.ProductType = eProductType.ePacketNumber Or i.Products.ProductType = eProductType.eSerialNumber Then
                        sc = os.CreateObject(Of StorageComputedLocations)
                        sc.StorageComputed = pt
                        sc.QTT = i.QTT
                        sc.StorageLocation = i.StorageLocation
                        sc.SerialNumber = i.SerialNumber
                        sc.PacketNumber = i.PacketNumber
                    Else
                        ' The True argument also searches uncommitted objects, so records created
                        ' earlier in this loop are found. Example: two rows of the same product at
                        ' the same location with QTT 5 and 3, and no existing record, yield one
                        ' record with QTT 8.
                        sc = os.FindObject(Of StorageComputedLocations)(CriteriaOperator.Parse("StorageComputed=? AND StorageLocation=?", pt, i.StorageLocation), True)
                        If sc Is Nothing Then
                            sc = os.CreateObject(Of StorageComputedLocations)
                            sc.StorageComputed = pt
                            sc.QTT = i.QTT
                            sc.StorageLocation = i.StorageLocation
                        Else
                            sc.QTT += i.QTT
                        End If
                    End If


                End If

            Next

            ' The status change and all location records are saved together in the single commit
            ' below.
            pa.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eClosed

            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the selected collection without checking its current status and without booking any
    ''' location records.
    ''' </summary>
    Private Sub aLocatePDACollectionOut_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aLocatePDACollectionOut.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim pa As StoragePDACollectionHeader = TryCast(Me.View.SelectedObjects(0), StoragePDACollectionHeader)
            If pa Is Nothing Then Throw New Exception("*Nincs kijelölve egyetlen PDA kollekció sem!")

            pa.StoragePDACollectionHeaderStatus = eStoragePDACollectionHeaderStatus.eClosed

            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
