' A view controller with a popup action that lists earlier versions of an RTF document's body and
' opens a chosen one as a new record. CustomizePopupWindowParams builds an unsaved
' RTFDocumentsAuditBody row for each audit trail entry of the selected RTFDocumentsHandler that
' changed DocumentBody, and shows those rows in a list view. Execute copies ShortName and the
' chosen body into a new RTFDocumentsHandler in a fresh object space, then shows its detail view
' in a separate window.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Partial Public Class RTFDocumentsHandlerVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        ' Register your components here.
        Me.RegisterActions(components)
    End Sub
   

    Private Sub aRTFDocumentsHandlerOpenPreviousDocument_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aRTFDocumentsHandlerOpenPreviousDocument.CustomizePopupWindowParams
        Dim myos As DevExpress.ExpressApp.Xpo.XPObjectSpace = Nothing
        Try
            ' A separate object space holds the temporary audit rows. It is disposed together with
            ' the popup view, or in the Catch if no view was made.
            myos = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            ' Only the first selected row is used; with no selection the index throws and the
            ' Catch shows the message.
            Dim MyRTFDocumentsHandler As RTFDocumentsHandler = TryCast(View.SelectedObjects(0), RTFDocumentsHandler)
            If MyRTFDocumentsHandler Is Nothing Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            Dim objds As New CollectionSource(myos, GetType(RTFDocumentsAuditBody))
            Dim auditBody As RTFDocumentsAuditBody
            ' Each entry whose PropertyName is "DocumentBody" becomes one row carrying the value
            ' that entry wrote; changes to other properties are skipped.
            For Each ia As AuditDataItemPersistent In MyRTFDocumentsHandler.AuditTrail
                If ia.PropertyName = "DocumentBody" Then
                    ' These rows are created in the object space but never committed, so they
                    ' exist only for the popup list.
                    auditBody = myos.CreateObject(Of RTFDocumentsAuditBody)()
                    auditBody.ModifiedOn = ia.ModifiedOn
                    auditBody.UserName = ia.UserName
                    auditBody.DocumentBody = ia.NewValue
                    objds.Add(auditBody)
                End If
            Next
            
            e.View = Application.CreateListView("RTFDocumentsAuditBody_ListView",
                                                 objds,
                                                 False)
            Dim popupos As DevExpress.ExpressApp.Xpo.XPObjectSpace = myos
            ' The lambda captures a local copy, which ties the object space's lifetime to the
            ' popup view.
            AddHandler e.View.Disposing, Sub() popupos.Dispose()


        Catch ex As Exception
            If myos IsNot Nothing AndAlso e.View Is Nothing Then myos.Dispose()
            MsgBox(ex.Message)
        End Try


    End Sub
    Private Sub aRTFDocumentsHandlerOpenPreviousDocument_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aRTFDocumentsHandlerOpenPreviousDocument.Execute
        Try
            Dim myos As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim newObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)


            Dim MyRTFDocumentsHandler As RTFDocumentsHandler = TryCast(View.SelectedObjects(0), RTFDocumentsHandler)
            If MyRTFDocumentsHandler Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' The version selected in the popup list supplies the body that is copied below.
            Dim chosenVersion As RTFDocumentsAuditBody = TryCast(e.PopupWindow.View.SelectedObjects(0), RTFDocumentsAuditBody)



            ' The new record is built in newObjectSpace rather than the current view's object
            ' space, so the current record stays unchanged.
            Dim newrecord As RTFDocumentsHandler = newObjectSpace.CreateObject(Of RTFDocumentsHandler)()
            newrecord.ShortName = MyRTFDocumentsHandler.ShortName
            newrecord.DocumentBody = chosenVersion.DocumentBody
            Dim svp As New ShowViewParameters

            Dim svs As New ShowViewSource(Frame, Nothing)
            ' True makes the view own newObjectSpace, so nothing is saved until the user saves the new
            ' record.
            svp.CreatedView = Application.CreateDetailView(newObjectSpace, "RTFDocumentsHandler_DetailView", True, newrecord)

            ' The separate window target keeps the new record apart from the current view.
            svp.NewWindowTarget = NewWindowTarget.Separate
            svp.TargetWindow = TargetWindow.NewWindow
            Application.ShowViewStrategy.ShowView(svp, svs)




        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
