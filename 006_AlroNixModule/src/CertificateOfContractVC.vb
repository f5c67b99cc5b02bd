' Controls which actions are available for certificate-of-contract headers and their rows, and
' carries out those actions. OnActivated first hides the seven actions of this controller. It then
' re-enables some of them by view id and switches framework controllers (new, delete, save, clone,
' link) on or off according to the header's IsEditable flag. OnDeactivated switches those
' framework controllers back on under the same "" key. The action handlers move a header between
' an editable, a locked and a storno state by setting IsEditable and IsStorno and committing. They
' also print a header through a report, open registry data or attachments for a row, and
' recalculate selected headers in a separate unit of work while raising progress events.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Editors
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Security.Strategy
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
''' <summary>
''' The handlers use three header states: editable (IsEditable True), locked (both flags False) and
''' storno (IsStorno True, IsEditable False). Final goes from editable to locked, MakeEditable from
''' locked to editable, and Storno from locked to storno. No handler here leaves storno, because
''' MakeEditable rejects a storno header and Final is offered only for editable headers.
''' </summary>
Public Class CertificateOfContractVC
    Inherits DevExpress.ExpressApp.ViewController

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Each activation starts with all seven own actions hidden, so an action shown for one
        ' view id does not stay visible when the controller is activated for another view. The
        ' blocks below re-enable only what suits the current view. Every call in this class uses
        ' the same key "", so a later SetItemValue overwrites the earlier value instead of adding
        ' another condition.
        With Frame.GetController(Of CertificateOfContractVC)
            .aFinalCOC.Active.SetItemValue("", False)
            .aPrintCertificateOfContract.Active.SetItemValue("", False)
            .aMakeEditableCOC.Active.SetItemValue("", False)
            .aStornoCOC.Active.SetItemValue("", False)
            .aViewAttachments_COC.Active.SetItemValue("", False)
            .aViewRegistry_COC.Active.SetItemValue("", False)
            .aRecalculateCOC.Active.SetItemValue("", False)
       
        End With

        ' In the read-only header list, the print and state-changing actions are offered and
        ' deletion is blocked. Each handler checks again whether its action applies to the chosen
        ' header; for example, MakeEditable exits for an editable or storno header.
        If View.Id = "CertificateofContractHeader_ListView_NotEditable" Then
            With Frame.GetController(Of CertificateOfContractVC)
                .aPrintCertificateOfContract.Active.SetItemValue("", True)
                .aMakeEditableCOC.Active.SetItemValue("", True)
                .aStornoCOC.Active.SetItemValue("", True)
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                .aRecalculateCOC.Active.SetItemValue("", True)
            End With
        End If
        If View.Id = "CertificateofContractHeader_DetailView" Then
            'DeleteObjectsViewController
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            ' The first selected object is cast with CType, so the detail view is expected to hold
            ' one header. An editable header gets the Final action and all three save actions; a
            ' locked or storno header gets none of them.
            Dim mcoc = CType(View.SelectedObjects(0), CertificateofContractHeader)
            If mcoc IsNot Nothing Then
                If mcoc.IsEditable Then
                    With Frame.GetController(Of CertificateOfContractVC)
                        .aFinalCOC.Active.SetItemValue("", True)
                        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("", True)
                        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
                    End With
                Else
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
                End If
            End If

        End If
        ' For rows shown inside a header, the header is the master object of the property
        ' collection source. The new, delete and modification controllers follow its IsEditable
        ' flag. When there is no master header, those controllers keep whatever state they already
        ' had.
        If View.Id = "CertificateofContractHeader_CertificateofContractRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

            With Frame.GetController(Of CertificateOfContractVC)
                .aViewAttachments_COC.Active.SetItemValue("", True)
                .aViewRegistry_COC.Active.SetItemValue("", True)
            End With
            Dim mCertificateofContractRows = TryCast(View, DevExpress.ExpressApp.ListView)
            If TryCast(mCertificateofContractRows.CollectionSource, PropertyCollectionSource).MasterObject IsNot Nothing Then
                Dim mcoc = TryCast(TryCast(mCertificateofContractRows.CollectionSource, PropertyCollectionSource).MasterObject, CertificateofContractHeader)
                If mcoc IsNot Nothing Then
                    If Not mcoc.IsEditable Then
                        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
                        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                        Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                    Else
                        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
                        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                        Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
                    End If
                End If
            End If

        End If
        If View.Id = "Contracts_LookupListView" Then

        End If
        ' In a standalone row detail view, the row editing controllers are disabled only when the
        ' row has a header that is not editable. A row without a header is treated as editable,
        ' while the save actions are set only when a header exists.
        If View.Id = "CertificateofContractRows_DetailView" Then
            Dim X = TryCast(View.SelectedObjects(0), CertificateofContractRows)
            If X.CertificateofContractHeader IsNot Nothing AndAlso Not X.CertificateofContractHeader.IsEditable Then
                Frame.GetController(Of NewItemRowListViewController).Active.SetItemValue("", False)
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
                Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)

            Else
                Frame.GetController(Of NewItemRowListViewController).Active.SetItemValue("", True)
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
                Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)

            End If
            With Frame.GetController(Of CertificateOfContractVC)
                .aViewAttachments_COC.Active.SetItemValue("", True)
                .aViewRegistry_COC.Active.SetItemValue("", True)

            End With
            If X.CertificateofContractHeader IsNot Nothing Then
                If Not X.CertificateofContractHeader.IsEditable Then
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
                Else
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("", True)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                    Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
                End If
            End If
        End If
       
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Only framework controllers are restored here; this controller's own actions are reset by
        ' the next OnActivated, which hides all seven before enabling any.
        MyBase.OnDeactivated()
        ' These framework controllers are shared by the frame and were switched off under key ""
        ' in OnActivated. They are all switched back on here.
        Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
        Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        Frame.GetController(Of NewItemRowListViewController).Active.SetItemValue("", True)


    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Only the first selected header is printed. The report layout comes from the header's
    ''' contract template (COC_ReportData) and is reloaded by Oid in this view's object space;
    ''' passing True lets FindObject also see objects not yet saved there. The preview is filtered
    ''' by DocumentNumber, so headers that share a document number print together. When there is no
    ''' template layout, the handler exits without a message.
    ''' </summary>
    Private Sub aPrintCertificateOfContract_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintCertificateOfContract.Execute
        Dim objectspace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If e.SelectedObjects.Count > 0 Then
            Dim mCOC As CertificateofContractHeader = CType(e.SelectedObjects(0), CertificateofContractHeader)
            If mCOC Is Nothing OrElse mCOC.Contracts.ContractTemplate.COC_ReportData Is Nothing Then
                Exit Sub
            End If
            Dim rptData As ReportData = objectspace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", mCOC.Contracts.ContractTemplate.COC_ReportData.Oid), True)

            If rptData Is Nothing Then
                'no template
                Exit Sub
            End If
            If mCOC Is Nothing Then
                Exit Sub
            End If


            Frame.GetController(Of ReportServiceController).ShowPreview(rptData, CriteriaOperator.Parse("CertificateofContractHeader.DocumentNumber =?", mCOC.DocumentNumber), True)
        End If


    End Sub

    ''' <summary>
    ''' Moves a header from editable to locked by clearing both flags, then commits and closes the
    ''' detail view. Clearing IsStorno as well means a finalised header always ends up in the plain
    ''' locked state.
    ''' </summary>
    Private Sub aFinalCOC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aFinalCOC.Execute
        Dim objectspace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mcoc = TryCast(View.SelectedObjects(0), CertificateofContractHeader)
        If mcoc Is Nothing Then
            Exit Sub
        End If
        mcoc.IsEditable = False
        mcoc.IsStorno = False
        objectspace.CommitChanges()
        View.Close()
    End Sub

    ''' <summary>
    ''' Reopens a locked header only. An editable or storno header is left unchanged without a
    ''' message. After the commit, the view is refreshed so it rereads the object.
    ''' </summary>
    Private Sub aMakeEditableCOC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aMakeEditableCOC.Execute
        Dim objectspace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mcoc = TryCast(View.SelectedObjects(0), CertificateofContractHeader)
        If mcoc Is Nothing Then
            Exit Sub
        End If
        If mcoc.IsEditable Or mcoc.IsStorno Then
            Exit Sub
        End If
        mcoc.IsEditable = True

        objectspace.CommitChanges()
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Storno applies only to a locked header. Each row is first detached from its contract row by
    ''' setting ContractRows to Nothing, and then the header is marked storno. CommitChanges runs
    ''' even when the state check fails, so any other pending edits in the object space are saved.
    ''' </summary>
    Private Sub aStornoCOC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aStornoCOC.Execute
        Dim objectspace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mcoc = TryCast(View.SelectedObjects(0), CertificateofContractHeader)
        If mcoc Is Nothing Then
            Exit Sub
        End If
        If Not mcoc.IsEditable And Not mcoc.IsStorno Then
            For Each row As CertificateofContractRows In mcoc.CertificateofContractRows
                row.ContractRows = Nothing
            Next
            mcoc.IsStorno = True
            mcoc.IsEditable = False
        End If

        objectspace.CommitChanges()
        View.Refresh()

    End Sub

    ''' <summary>
    ''' Follows the row's ContractRows, then RegistryRowsFinancialControlling, then RegistryHeader,
    ''' and passes that header's CustomersFrom, Customers and DocumentNumber to ViewRegistry. If the
    ''' row has no contract row or no registry row, nothing happens. For example, after storno
    ''' ContractRows is Nothing, so the action does nothing.
    ''' </summary>
    Private Sub aViewRegistry_COC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewRegistry_COC.Execute
        Dim mCertificateofContractRows = TryCast(View.SelectedObjects(0), CertificateofContractRows)
        If mCertificateofContractRows IsNot Nothing Then
            If mCertificateofContractRows.ContractRows IsNot Nothing Then
                If mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling IsNot Nothing Then
                    ViewRegistry.ViewRegistry(CType(View.ObjectSpace, XPObjectSpace), Application, e, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.Customers, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.DocumentNumber)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the same navigation as the registry action and hands the frame and the three
    ''' registry-header values to ViewAttachments, with an empty string and Nothing as its last two
    ''' arguments.
    ''' </summary>
    Private Sub aViewAttachments_COC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewAttachments_COC.Execute
        Dim mCertificateofContractRows = TryCast(View.SelectedObjects(0), CertificateofContractRows)
        If mCertificateofContractRows IsNot Nothing Then
            If mCertificateofContractRows.ContractRows IsNot Nothing Then
                If mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling IsNot Nothing Then
                    ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Frame, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.CustomersFrom, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.Customers, mCertificateofContractRows.ContractRows.RegistryRowsFinancialControlling.RegistryHeader.DocumentNumber, "", Nothing)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Recalculation runs in a new UnitOfWork over the same data layer, not in the view's object
    ''' space. Each header is therefore loaded again by Oid inside that unit of work, and all
    ''' changes are committed once after the loop. Example: with three headers selected, InitWork(1,
    ''' 1, 3) is raised, then DoWork three times, then FinalWork. If Recalculate throws, the unit of
    ''' work is disposed without a commit and FinalWork is not raised.
    ''' </summary>
    Private Sub aRecalculateCOC_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRecalculateCOC.Execute
        Dim objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Using _uof As UnitOfWork = New UnitOfWork(objectspace.Session.DataLayer)
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each _cOfc As CertificateofContractHeader In Me.View.SelectedObjects
            RaiseEvent DoWork()
            _cOfc.Recalculate(_uof, _uof.GetObjectByKey(Of CertificateofContractHeader)(_cOfc.Oid), False)
        Next
        _uof.CommitChanges()
        End Using
        RaiseEvent FinalWork()
        ' The view is refreshed because the committed data was written through a different session
        ' than the view's own.
        Me.View.Refresh()
    End Sub

#Region "MyWaitForm COC"
    ''' <summary>
    ''' Progress events for a wait form: InitWork gives the minimum, step and maximum, DoWork marks
    ''' one processed item, and FinalWork marks the end. Only aRecalculateCOC raises them.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
#End Region

End Class
