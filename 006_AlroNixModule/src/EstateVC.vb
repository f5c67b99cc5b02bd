' Adds behaviour to the Immovables views and to the group-change popup. On the Immovables list
' view it turns off the New action, and it turns it back on when the view deactivates. Two popup
' actions show the ContractRows and InvoiceRows linked to the first selected estate through its
' UniqueObjects Oid, each in a fresh object space. The group-change action creates an
' Immovables_ChangeGroup_PopUp in its own object space, and a guard on the popup's accept button
' blocks acceptance until at least one change flag is set. Execute then copies only the flagged
' values onto every selected Immovables and commits once.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base

Public Class EstateVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()

        ' Required for Controller Designer support
        InitializeComponent()
        ' Register your components in the Components container using the RegisterActions() method, if required:
        Me.RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If View.Id = "Immovables_ListView" Then
            ' The "" key disables the action, and OnDeactivated re-enables it with the same key,
            ' so the two calls must stay paired.
            Frame.GetController(Of NewObjectViewController)().Active("") = False
        End If

        If View.Id = "Immovables_ChangeGroup_PopUp_DetailView" Then
            ' The guard is attached only while this controller runs on the popup detail view.
            ' OnDeactivated removes the same delegate, so handlers do not pile up when the popup
            ' is opened repeatedly.
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf Immovables_ChangeGroup_PopUp_DetailView_AcceptAction_Executing
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "Immovables_ListView" Then
            Frame.GetController(Of NewObjectViewController)().Active("") = True
        End If

        If View.Id = "Immovables_ChangeGroup_PopUp_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf Immovables_ChangeGroup_PopUp_DetailView_AcceptAction_Executing
        End If
    End Sub

    Private Sub aImmovables_ContractRows_Info_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImmovables_ContractRows_Info.CustomizePopupWindowParams
        Try
            ' The popup list loads from a new object space rather than the list view's space.
            Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' Only the first selected estate is used, even when several rows are selected.
            Dim obj_Estate As Immovables = TryCast(View.SelectedObjects(0), Immovables)

            If obj_Estate Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim cs As New CollectionSource(xos, GetType(ContractRows))
            cs.BeginUpdateCriteria()
            ' Contract rows count as belonging to the estate when their UniqueObjects has the same
            ' Oid as the estate's UniqueObjects.
            cs.Criteria("1") = CriteriaOperator.Parse("UniqueObjects.Oid=?", obj_Estate.UniqueObjects.Oid)
            cs.EndUpdateCriteria()
            e.View = Application.CreateListView("ContractRows_ListView_Immovables", cs, True)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aImmovables_ContractRows_Info_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImmovables_ContractRows_Info.Execute
        Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aImmovables_InvoiceRows_Info_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImmovables_InvoiceRows_Info.CustomizePopupWindowParams
        Try
            Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim obj_Estate As Immovables = TryCast(View.SelectedObjects(0), Immovables)

            If obj_Estate Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim cs As New CollectionSource(xos, GetType(InvoiceRows))
            cs.BeginUpdateCriteria()
            ' An invoice row matches if it points to the estate's UniqueObjects directly or
            ' through its contract row. Each ? takes one argument in order, so the Oid is passed
            ' twice.
            cs.Criteria("1") = CriteriaOperator.Parse("UniqueObjects.Oid=? OR ContractRows.UniqueObjects.Oid=?", obj_Estate.UniqueObjects.Oid, obj_Estate.UniqueObjects.Oid)
            cs.EndUpdateCriteria()
            e.View = Application.CreateListView("InvoiceRows_ListView_Immovables", cs, True)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aImmovables_InvoiceRows_Info_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImmovables_InvoiceRows_Info.Execute
        Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each opening of the popup builds a new, blank settings object, so earlier choices are not
    ''' carried over.
    ''' </summary>
    Private Sub aImmovables_ChangeGroup_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImmovables_ChangeGroup.CustomizePopupWindowParams
        Try
            Dim xos As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim obj_Immovables_ChangeGroup_PopUp As Immovables_ChangeGroup_PopUp = xos.CreateObject(Of Immovables_ChangeGroup_PopUp)()
            e.View = Application.CreateDetailView(xos, "Immovables_ChangeGroup_PopUp_DetailView", True, obj_Immovables_ChangeGroup_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aImmovables_ChangeGroup_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImmovables_ChangeGroup.Execute
        Try
            ' Changes are applied in the list view's object space, the space the selected
            ' Immovables belong to, and are not made in the popup's space.
            Dim xos As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' GetObject maps the popup's settings object into the list view's space so its values
            ' can be read there.
            Dim obj_Immovables_ChangeGroup_PopUp As Immovables_ChangeGroup_PopUp = _
                xos.GetObject(Of Immovables_ChangeGroup_PopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), Immovables_ChangeGroup_PopUp))

            If obj_Immovables_ChangeGroup_PopUp Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            For Each item As Immovables In View.SelectedObjects
                ' Each field is overwritten only when its IsChange flag is set. For example, if
                ' only IsChange_CanForRent is ticked, only CanForRent is written on each item and
                ' the other fields keep their values.
                If obj_Immovables_ChangeGroup_PopUp.IsChange_CanForRent Then
                    item.CanForRent = obj_Immovables_ChangeGroup_PopUp.CanForRent
                End If
                If obj_Immovables_ChangeGroup_PopUp.IsChange_CanforSale Then
                    item.CanForSale = obj_Immovables_ChangeGroup_PopUp.CanForSale
                End If
                If obj_Immovables_ChangeGroup_PopUp.IsChange_CustomersLessor Then
                    ' The Customers chosen in the popup belong to the popup's space, so each is
                    ' reloaded by Oid into xos before it is assigned. A Nothing selection clears
                    ' the reference.
                    item.CustomersLessor = If(obj_Immovables_ChangeGroup_PopUp.CustomersLessor Is Nothing, Nothing, xos.GetObjectByKey(Of Customers)(obj_Immovables_ChangeGroup_PopUp.CustomersLessor.Oid))
                End If
                If obj_Immovables_ChangeGroup_PopUp.IsChange_CustomersOwner Then
                    item.CustomersOwner = If(obj_Immovables_ChangeGroup_PopUp.CustomersOwner Is Nothing, Nothing, xos.GetObjectByKey(Of Customers)(obj_Immovables_ChangeGroup_PopUp.CustomersOwner.Oid))
                End If
                If obj_Immovables_ChangeGroup_PopUp.IsChange_ImmovableSoldState Then
                    item.ImmovableSoldState = obj_Immovables_ChangeGroup_PopUp.ImmovableSoldState
                End If
                If obj_Immovables_ChangeGroup_PopUp.IsChange_ImmovablesRentState Then
                    item.ImmovablesRentState = obj_Immovables_ChangeGroup_PopUp.ImmovablesRentState
                End If
            Next

            ' A single commit covers all selected items. An exception raised earlier skips this
            ' commit and only shows its message.
            xos.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs before the popup's accept action, and returns as soon as it finds one set flag. If no
    ''' flag is set, the throw below reaches the catch, which sets Cancel. The popup then stays open
    ''' and the Execute handler above does not run.
    ''' </summary>
    Private Sub Immovables_ChangeGroup_PopUp_DetailView_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' View here is the popup detail view, because the handler is attached only when this
            ' controller is active on that view.
            Dim obj_Immovables_ChangeGroup_PopUp As Immovables_ChangeGroup_PopUp = _
                TryCast(View.SelectedObjects(0), Immovables_ChangeGroup_PopUp)

            If obj_Immovables_ChangeGroup_PopUp.IsChange_CanForRent Then
                Exit Sub
            End If
            If obj_Immovables_ChangeGroup_PopUp.IsChange_CanforSale Then
                Exit Sub
            End If
            If obj_Immovables_ChangeGroup_PopUp.IsChange_CustomersLessor Then
                Exit Sub
            End If
            If obj_Immovables_ChangeGroup_PopUp.IsChange_CustomersOwner Then
                Exit Sub
            End If
            If obj_Immovables_ChangeGroup_PopUp.IsChange_ImmovableSoldState Then
                Exit Sub
            End If
            If obj_Immovables_ChangeGroup_PopUp.IsChange_ImmovablesRentState Then
                Exit Sub
            End If

            Throw New Exception("*Nincs beállítva egyetlen változtatás sem!")

        Catch ex As Exception
            ' Cancel must be set before the message is shown so that the accept is stopped
            ' whatever the message says.
            e.Cancel = True
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
