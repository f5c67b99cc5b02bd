' Controls the approval list view for incoming order headers. On entering the view it switches off
' the standard refresh, clone, delete, link/unlink and new-object commands and forces an empty
' list. On leaving the view it switches them back on. The refresh action then fills the list with
' editable orders that need permission and that SubjectToApproval accepts, by building an Oid list
' criterion. The approval action lets only the user linked to the order parameters' permission
' person flip the approval flag of the selected order, and both actions show any error in a
' critical message box instead of letting it propagate.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils

Partial Public Class OrderInHeader_PermissionVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Everything here applies only to the view with this exact Id; other views are left
        ' untouched.
        If View.Id = "OrderInHeader_ListView_Permission" Then
            'Controller aktívvá tétele / inaktívvá tétele
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            'filter feltöltéséhez
            Dim myCollSource As CollectionSource
            myCollSource = DirectCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, CollectionSource)
            myCollSource.BeginUpdateCriteria()
            ' The criterion 1=2 never holds, so the list opens empty until the refresh action
            ' installs its own filter under the Filter key.
            myCollSource.Criteria("Default") = CriteriaOperator.Parse("1=2")
            myCollSource.EndUpdateCriteria()
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' The same empty key is used as in OnActivated, so setting it to True removes the lock
        ' added there and the standard commands come back when the view is left.
        If View.Id = "OrderInHeader_ListView_Permission" Then
            ' View-t elhagyskori teendők
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub
    Private Sub aOrderInHeader_Permission_Refresh_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOrderInHeader_Permission_Refresh.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim myCollSource As CollectionSource
            myCollSource = DirectCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, CollectionSource)

            ' Candidates are loaded in the view's own session and filtered first on the database
            ' side; SubjectToApproval then decides for each order in memory.
            Dim myOrds = New XPCollection(Of OrderInHeader)(os.Session, _
                                               CriteriaOperator.Parse("IsEditable=True AND OrderInParameters.NeedPermission=True"))
            Dim myCrtr As String = "Oid in("
            'XPlist feltöltése szükséges elemekkel
            For Each myitem As OrderInHeader In myOrds
                Dim isNeed As Boolean = myitem.SubjectToApproval(myitem, os)

                If isNeed Then
                    ' Each accepted Oid is quoted and followed by a comma, for example two orders
                    ' give Oid in('a','b', before trimming.
                    myCrtr = myCrtr + "'" + myitem.Oid.ToString + "',"
                End If
            Next
            ' Dropping the last character removes the trailing comma. With no accepted order it
            ' removes the opening parenthesis instead, leaving Oid in) after the next line.
            myCrtr = myCrtr.Remove(myCrtr.Length - 1, 1)
            myCrtr = myCrtr + ")"
            myCollSource.BeginUpdateCriteria()
            ' Both keys are removed first so repeated runs can Add the Filter key again without a
            ' duplicate-key error, and the empty Default criterion from activation stops hiding
            ' rows.
            myCollSource.Criteria.Remove("Default")
            myCollSource.Criteria.Remove("Filter")
            ' The empty result Oid in) is 7 characters long, so this test separates it from any
            ' real list; that case gets the never-true 1=2 filter instead of parsing the text.
            If myCrtr.Length > 8 Then
                myCollSource.Criteria.Add("Filter", CriteriaOperator.Parse(myCrtr))

            Else
                myCollSource.Criteria.Add("Filter", CriteriaOperator.Parse("1=2"))
            End If

            myCollSource.EndUpdateCriteria()
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aOrderInHeader_SetToApproval_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOrderInHeader_SetToApproval.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Only the first selected object is used; further selected orders are ignored.
            Dim curr As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
            Dim cUser As DevExpress.Persistent.BaseImpl.User
            cUser = TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User)
            ' When no permission person is configured, nothing changes and no message is shown.
            If Not curr.OrderInParameters.NeedPermissionHRPerson Is Nothing Then
                If curr.OrderInParameters.NeedPermissionHRPerson.User.Oid = cUser.Oid Then
                    ' Each execution toggles the flag, so running it twice on the same order
                    ' returns it to its former state. The change is committed at once.
                    curr.PermissionAllowed = Not curr.PermissionAllowed
                    os.CommitChanges()
                Else
                    ' The thrown message reaches the Catch below and is shown to the user like any
                    ' other error.
                    Throw New Exception(String.Format("Ön nem jogosult az ellenőrzésre a(z) {0} megrendelésnél!", curr.DocumentNumber))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
