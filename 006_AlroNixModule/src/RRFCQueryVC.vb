' Controller for the query-header views and their rows list. On activation it switches off the
' standard new, link, delete and clone controllers in the embedded rows list. It also limits
' delete, and in the detail view the query action, to headers created by the current user;
' OnDeactivated undoes the clone switch and the delete limit. The query action rebuilds the
' selected header's rows in its own UnitOfWork, raising InitWork, DoWork and FinalWork so a
' listener can show progress, and then refreshes the view. Two further actions pass the selected
' row's registry header data to the attachment and registry viewers.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base


Public Class RRFCQueryVC

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Registers the actions set up by InitializeComponent, so it has to follow that call.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'hide or show action delete
        'Actions allowed only for the owner
        Dim currentObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim currentUserAuthentication As DevExpress.Persistent.BaseImpl.User
        If currentObjectSpace IsNot Nothing Then
            ' Loads the current security user into this view's object space so its Oid can be
            ' written into the criteria strings below. It stays Nothing when the object space is
            ' not an XPObjectSpace.
            currentUserAuthentication = currentObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(currentObjectSpace.GetKeyValue(SecuritySystem.CurrentUser))
        End If


        ' In the rows list nested in a header, rows are meant to change only through the query
        ' action, so new, link/unlink, delete and clone are deactivated.
        If View.Id = "RRFCQueryHeader_RRFCQueryRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            'disactive clone
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

        If View.Id = "RRFCQueryHeader_ListView" Then
            'Disactivate Clone for this view because needn't it
            'CURRENTLY NOT ALLOWED CLONING A GROUP OF AT LEAST ONE QUERY
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)

            'Actions allowed only for the owner
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "UserCreated.Oid='" + currentUserAuthentication.Oid.ToString + "'"
        End If

        ' The criteria compares UserCreated.Oid with the user's Oid as text, so delete and the
        ' query action are enabled only for headers whose creator is the logged-in user.
        If View.Id = "RRFCQueryHeader_DetailView" Then
            'Actions allowed only for the owner
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "UserCreated.Oid='" + currentUserAuthentication.Oid.ToString + "'"
            Frame.GetController(Of RRFCQueryVC).aQueryRRFC.TargetObjectsCriteria = "UserCreated.Oid='" + currentUserAuthentication.Oid.ToString + "'"
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "RRFCQueryHeader_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        ' Clears the owner limit so the frame's delete action is unrestricted in the next view.
        If View.Id = "RRFCQueryHeader_ListView" OrElse View.Id = "RRFCQueryHeader_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = Nothing
        End If
    End Sub

    Private Sub aQueryRRFC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aQueryRRFC.Execute

        ' The rebuild works in a separate UnitOfWork on the same data layer, so deletions and new
        ' rows are saved without going through the view's object space.
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        'OBLIGED TO DOING THE STEPS MANUALLY TO AVOID APPLICATION-WIDE MODEL CHANGES
        'OTHERWISE YOU MUST FROCE THE SAVING
        Using uow As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)

        'We instance the main object that comes from one obtained by the ObjectSpace
        Dim mv_newCurrentRRFCQueryHeader As RRFCQueryHeader = uow.GetObjectByKey(Of RRFCQueryHeader)((TryCast(View.SelectedObjects(0), RRFCQueryHeader)).Oid)

        'Connect with Session to the XPCollection
        Dim colRRFCQueryRows As XPCollection = New XPCollection(uow, GetType(RRFCQueryRows), CriteriaOperator.Parse("RRFCQueryHeader=?", mv_newCurrentRRFCQueryHeader))

        'We Delete all lines that exist in the query
        'Because when the query is executed again results must be different
        uow.Delete(colRRFCQueryRows)

        Dim RRFCQueryRowsNew As RRFCQueryRows

        Dim i As Long = 0

        ' Picks registry rows whose header has the same CustomersFrom as the selected header and
        ' whose linked invoice row exists and belongs to a non-editable invoice header. Only the
        ' registry row's Oid is projected, so it is reloaded by key further down.
        Dim MyQuery = From _RRFC In New XPQuery(Of AlroNix.Module.RegistryRowsFinancialControlling)(uow)
                      Where _RRFC.RegistryHeader.CustomersFrom Is mv_newCurrentRRFCQueryHeader.CustomersFrom And _RRFC.ReInvoice_ContractRows.InvoiceRows IsNot Nothing And _RRFC.ReInvoice_ContractRows.InvoiceRows.InvoiceHeader.IsEditable = False
                      Select New With {.CustomersFrom = _RRFC.RegistryHeader.CustomersFrom, .RegistryHeader = _RRFC.RegistryHeader, .RegistryRowsFinancialControlling = _RRFC.Oid, .InvoiceRows = _RRFC.ReInvoice_ContractRows.InvoiceRows}


        ' Count runs as its own query before the loop; with minimum 1, step 1 and maximum equal to
        ' the count, each DoWork advances progress by one row.
        RaiseEvent InitWork(1, 1, MyQuery.Count)

        For Each _regrowQuery In MyQuery

            RaiseEvent DoWork()


            RRFCQueryRowsNew = New RRFCQueryRows(uow)

            ' Links the new row to the header loaded in this UnitOfWork, not to the view's copy,
            ' so both objects belong to the same session.
            RRFCQueryRowsNew.RRFCQueryHeader = mv_newCurrentRRFCQueryHeader
            RRFCQueryRowsNew.RegistryHeader = _regrowQuery.RegistryHeader
            RRFCQueryRowsNew.InvoiceRows = _regrowQuery.InvoiceRows
            RRFCQueryRowsNew.RegistryRowsFinancialControlling = uow.GetObjectByKey(Of RegistryRowsFinancialControlling)(_regrowQuery.RegistryRowsFinancialControlling)

            i += 1
            'The UnitOfWork is committed
            If i Mod 100 = 0 Then
                uow.CommitChanges()
            End If

        Next

        ' Saves whatever the periodic commits left, which is everything, including the deletions,
        ' when fewer than 100 rows were created.
        uow.CommitTransaction()
        End Using


        RaiseEvent FinalWork()

        ' The rows were written outside the view's object space, so a refresh is needed for the
        ' list to show them; it runs only when the refresh action is enabled.
        If Me.Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

    Private Sub aViewAttachments_RRFC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAttachments_RRFC.Execute
        ' Uses only the first selected row; its registry header supplies customer-from, customer
        ' and document number.
        Dim a_mv_currentRRFCQueryRows As RRFCQueryRows = (TryCast(View.SelectedObjects(0), RRFCQueryRows))

        ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Frame, a_mv_currentRRFCQueryRows.RegistryHeader.CustomersFrom, a_mv_currentRRFCQueryRows.RegistryHeader.Customers, a_mv_currentRRFCQueryRows.RegistryHeader.DocumentNumber, "", Nothing)
    End Sub

    Private Sub aViewRegistry_RRFC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewRegistry_RRFC.Execute
        ' Same selection rule as the attachments action; the event arguments are passed on so the
        ' registry viewer can open its view from this action.
        Dim a_mv_currentRRFCQueryRows As RRFCQueryRows = (TryCast(View.SelectedObjects(0), RRFCQueryRows))

        ViewRegistry.ViewRegistry(CType(View.ObjectSpace, XPObjectSpace), Application, e, a_mv_currentRRFCQueryRows.RegistryHeader.CustomersFrom, a_mv_currentRRFCQueryRows.RegistryHeader.Customers, a_mv_currentRRFCQueryRows.RegistryHeader.DocumentNumber)
    End Sub

#Region "Event"

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

#End Region

End Class
