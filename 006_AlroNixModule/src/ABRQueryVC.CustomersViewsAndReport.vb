' Adds actions to the ABR query screens. A popup lists CustomersFrom records, and each record the
' user picks is linked to the current query header as a new ABRQueryCustomersFrom row, saved
' through a separate unit of work. Other actions act on the first selected ABRQueryRowsDetail:
' they open its attachments, registry, PDCI or GL detail views. A report preview is filtered to
' the selected header. A bulk PCI reconfiguration reports its progress through the InitWork,
' DoWork and FinalWork events.
#Region "Usings"

Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports System.Drawing
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

#End Region

Partial Public Class ABRQueryVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Handler signatures for progress events. InitWork sets a range (minimum, step, maximum),
    ''' DoWork advances it once per item, and FinalWork closes it.
    ''' </summary>
    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)


#Region "aSelectCustomersFromABR"

    'SelectCustomersFromABR
    Private Sub aSelectCustomersFromABR_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectCustomersFromABR.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup list gets its own new object space, so browsing and selecting in it does not
        ' touch the host view's pending changes.
        Dim detailobjectspace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)

        Dim CollectionSource As New CollectionSource(detailobjectspace, GetType(CustomersFrom))
        ' The list view uses the "CustomersFrom_ListView_Select" model node and is created as a
        ' root view.
        e.View = Application.CreateListView("CustomersFrom_ListView_Select", CollectionSource, True)

    End Sub

    Private Sub aSelectCustomersFromABR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomersFromABR.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The unit of work shares only the data layer with the view's object space. Objects it
        ' creates are invisible to the view until they are committed and the view is refreshed.
        Using unitofwork As New UnitOfWork(os.Session.DataLayer)

        Dim CustomerFrom As CustomersFrom
        ' The header is the master object of the nested list's property collection source, so the
        ' action assumes it runs inside a header's nested list view.
        Dim masterobject As ABRQueryHeader = CType(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ABRQueryHeader)
        If (masterobject Is Nothing) Then
            ' There is no currently selected object in the Master View.
            Return
        End If
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            ' The unit of work loads the header by key, so a header not yet saved is saved first.
            If os.Session.IsNewObject(masterobject) Then
                ' This commits the whole view object space, so any other unsaved edits in that
                ' view are saved at the same time.
                os.CommitChanges()
            End If
            ' Each selected record becomes one new detail row. Existing links are not checked, so
            ' picking an already linked customer again adds a duplicate row.
            For Each _obj As Object In e.PopupWindow.View.SelectedObjects
                CustomerFrom = CType(_obj, CustomersFrom)
                'Create a new DetailObject in the context of the DetailObjectSpace.
                Dim newdetail As New ABRQueryCustomersFrom(unitofwork)
                'Assigne properties.
                newdetail.ABRQueryHeader = unitofwork.GetObjectByKey(Of ABRQueryHeader)(masterobject.Oid)
                ' XPO does not allow references across sessions, so both the header and the
                ' customer are reloaded by Oid inside the unit of work instead of being assigned
                ' directly.
                newdetail.CustomersFrom = unitofwork.GetObjectByKey(Of CustomersFrom)(CustomerFrom.Oid)
            Next
            'Commit the transaction.
            unitofwork.CommitChanges()
        End If
        End Using


        ' The rows were committed outside the nested frame's object space, so it is refreshed to
        ' make the new rows show up in the list.
        Dim NestedFrame As NestedFrame = TryCast(Frame, NestedFrame)
        If (NestedFrame IsNot Nothing) Then
            NestedFrame.View.ObjectSpace.Refresh()
        End If

    End Sub

#End Region


#Region "aViewAttachmentsABR"

    Private Sub aViewAttachmentsABR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachmentsABR.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' Only the first selected row is used, even if several are selected.
        Dim _ABRQueryRowsDetail As ABRQueryRowsDetail = TryCast(View.SelectedObjects(0), ABRQueryRowsDetail)

        If _ABRQueryRowsDetail Is Nothing Then Return
        ViewAttachments.ViewAttachments(os, Frame, _ABRQueryRowsDetail.CustomersFrom, _ABRQueryRowsDetail.Customers, _ABRQueryRowsDetail.ConnectInfo, "", Nothing)

    End Sub

#End Region

#Region "aViewRegistryHetiUzemiABR"
    Private Sub aViewRegistryABR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistryABR.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _ABRQueryRowsDetail As ABRQueryRowsDetail = TryCast(View.SelectedObjects(0), ABRQueryRowsDetail)
        If _ABRQueryRowsDetail Is Nothing Then Return
        ViewRegistry.ViewRegistry(os, Application, e, _ABRQueryRowsDetail.CustomersFrom, _ABRQueryRowsDetail.Customers, _ABRQueryRowsDetail.ConnectInfo)

    End Sub

    Private Sub aViewPCIDABR_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDABR.Execute
        ' The PDCI detail opens in a fresh object space rather than the view's own.
        Dim objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim obj As ABRQueryRowsDetail = TryCast(View.SelectedObjects(0), ABRQueryRowsDetail)
        ViewPDCI.ViewPDCIDetail(objectSpace, Application, e, obj.CustomersFrom, obj.Customers, obj.PartnerType, obj.ConnectInfo)
    End Sub
#End Region

#Region "ABR-hez kapcsolódó"
    Private Sub aPrintABRReport_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintABRReport.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If View.SelectedObjects.Count = 0 Then Return
        Dim _ABR As ABRQueryHeader = TryCast(View.SelectedObjects(0), ABRQueryHeader)
        If _ABR Is Nothing Then Return
        Dim r As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "Korosított kinnlévőség Riport"))
        If r IsNot Nothing Then
            ' The criteria limits the report to the rows of the selected header.
            Frame.GetController(Of ReportServiceController).ShowPreview(r, CriteriaOperator.Parse("ABRQueryHeader=?", _ABR), True)
        Else
            Throw New UserFriendlyException("Nincs beállítva a Korosított kinnlévőség Riport nyomtatvány !")
        End If

    End Sub

    Private Sub aPCICheck_ABRReport_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheck_ABRReport.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using unitOfWork As New UnitOfWork(os.Session.DataLayer)

        ' Progress runs from 1 in steps of 1 up to the number of selected rows. For example, 5
        ' selected rows give InitWork(1, 1, 5), then five DoWork events, then one FinalWork.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        ' Every selected object is cast to ABRQueryRowsDetail as the loop iterates.
        For Each _obj As ABRQueryRowsDetail In View.SelectedObjects
            RaiseEvent DoWork()
            ' Every row is reconfigured through the same unit of work, which is disposed when the
            ' Using block ends.
            Call GLFunctions.ReconfigurePCI(unitOfWork, _obj.CustomersFrom, _obj.Customers, _obj.PartnerType, _obj.ConnectInfo)
        Next
        RaiseEvent FinalWork()
        End Using
    End Sub

#Region "ABRQueryGLDetails_ListView_Popup"
    'View_GLDetails
    Private Sub aViewPCIDABR_GLDetails_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDABR_GLDetails.Execute
        ' Like the PDCI action, but opens the GL details for the first selected row in a new
        ' object space.
        Dim objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim obj As ABRQueryRowsDetail = TryCast(View.SelectedObjects(0), ABRQueryRowsDetail)
        ViewPDCI.ViewGLDetails(objectSpace, Application, e, obj.CustomersFrom, obj.Customers, obj.PartnerType, obj.ConnectInfo)
    End Sub

#End Region


#End Region
End Class
