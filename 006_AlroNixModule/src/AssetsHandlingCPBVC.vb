' Runs three actions on a detail view. aToTable_AHCPB copies the row_ fields of the selected
' AssetsHandlingCPB into a new activity, writes the customer note back to the customer, and
' commits. It then reloads the embedded activity list. aToTableD_AHCPB deletes the activities
' selected in that list, and aViewAtachments_AHCPB opens attachments for a selected PCIGroup.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports System.ComponentModel

Public Class AssetsHandlingCPBVC
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Register the Windows Form Designer controls.
        Me.RegisterActions(components)
    End Sub

    Private Sub aToTable_AHCPB_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTable_AHCPB.Execute
        ' A separate object space commits independently of the view, so the view's embedded list
        ' does not see the change until it is reloaded.
        Using _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objFrom As AssetsHandlingCPB
        ' Only the first selected object is copied, and any other selection is ignored.
        objFrom = TryCast(View.SelectedObjects(0), AssetsHandlingCPB)

        If objFrom IsNot Nothing Then
            Dim newRecord As AssetsHandlingCPBActivity = _objectSpace.CreateObject(Of AssetsHandlingCPBActivity)()

            ' GetObject brings the customer into the new object space, because XPO rejects
            ' references to objects from another session.
            newRecord.Customers = _objectSpace.GetObject(Of Customers)(objFrom.Customers)
            newRecord.Amount = objFrom.row_Amount
            newRecord.AmountPercent = objFrom.row_AmountPercent
            newRecord.ConversationType = objFrom.row_ConversationType
            newRecord.DateDeadline = objFrom.row_DateDeadline
            newRecord.NoteCustomers = objFrom.row_NoteCustomers
            newRecord.NotePrivate = objFrom.row_NotePrivate

            'WriteBack
            newRecord.Customers.AssetsHandling_Note = objFrom.row_NoteCustomers

            ' One commit saves both the new activity and the changed customer note.
            _objectSpace.CommitChanges()

            Dim dv As DetailView = TryCast(Me.View, DetailView)

            If dv IsNot Nothing Then
                ' "AssetsHandlingCPBActivity" is the item id of the embedded list editor in this
                ' detail view.
                Dim lp As ListPropertyEditor = DirectCast(dv.FindItem("AssetsHandlingCPBActivity"), ListPropertyEditor)

                If lp IsNot Nothing AndAlso lp.ListView IsNot Nothing Then
                    lp.ListView.CollectionSource.Reload()
                End If
            End If
        End If
        End Using
    End Sub

    Private Sub aToTableD_AHCPB_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTableD_AHCPB.Execute
        Using _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _objectList As New List(Of AssetsHandlingCPBActivity)

        Dim dv As DetailView = TryCast(Me.View, DetailView)

        If dv IsNot Nothing Then
            Dim lp As ListPropertyEditor = DirectCast(dv.FindItem("AssetsHandlingCPBActivity"), ListPropertyEditor)

            If lp IsNot Nothing Then
                Dim oVIew As ListView
                oVIew = lp.ListView

                If oVIew IsNot Nothing Then
                    Dim activity As AssetsHandlingCPBActivity

                    For Each activity In oVIew.SelectedObjects
                        ' Each selected row is re-fetched into the local object space, so the
                        ' delete and the commit act on that space's copies.
                        _objectList.Add(_objectSpace.GetObject(Of AssetsHandlingCPBActivity)(activity))
                    Next
                    _objectSpace.Delete(_objectList)

                    _objectSpace.CommitChanges()

                    lp.ListView.CollectionSource.Reload()
                End If
            End If
        End If
        End Using
    End Sub

    Private Sub aViewAtachments_AHCPB_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAtachments_AHCPB.Execute
        Dim obj As PCIGroup
        obj = TryCast(View.SelectedObjects(0), PCIGroup)

        Dim viewCustomers As CustomersFrom = obj.CustomersFrom
        Dim viewCustomers2 As Customers = obj.Customers

        ' Uses the view's own object space, and passes an empty string and Nothing for the last
        ' two arguments.
        ViewAttachments.ViewAttachments(DirectCast(View.ObjectSpace, XPObjectSpace), Frame, viewCustomers, viewCustomers2, obj.ConnectInfo, "", Nothing)
    End Sub
End Class
