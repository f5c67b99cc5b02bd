' Rebuilds the running free quantity of storage move events for each storage and product pair. Two
' actions, one on StorageMoveEvents rows and one on StorageComputed rows, open their own
' UnitOfWork on the view's data layer. For each selected row they call RecalcStorageMoveEvents,
' which reloads every matching event, orders it and chains the before/after quantities, then
' commits. InitWork, DoWork and FinalWork let a subscriber drive a progress bar: one InitWork with
' the selection count, one DoWork per row, then one FinalWork.
Imports DevExpress.Data
Imports DevExpress.Data.Browsing
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports System.ComponentModel

Public Class StorageMoveEventsVC
    Inherits ViewController

    'Use CodeRush to create Controllers and Actions with a few keystrokes.
    'http://www.devexpress.com/coderush

    '///////////////////////Delegates for ProgressBar/////////////////////////////
#Region "Delegates for ProgressBar"
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event InitWork As InitWorkEventHandler
    Public Delegate Sub DoWorkEventHandler()
    Public Event DoWork As DoWorkEventHandler
    Public Delegate Sub FinalWorkEventHandler()
    Public Event FinalWork As FinalWorkEventHandler
#End Region
    '////////////////////////End of Delegates for ProgressBar/////////////////////

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub

    Private Sub aRecalcStorageMoveEvents_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRecalcStorageMoveEvents.Execute
        Dim XPOS As XPObjectSpace
        XPOS = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The UnitOfWork is separate from the view's object space, so the commits in
        ' RecalcStorageMoveEvents write directly through the data layer.
        Using uow As UnitOfWork = New UnitOfWork(XPOS.Session.DataLayer)
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each sme As StorageMoveEvents In View.SelectedObjects
            ' DoWork fires before the skip check, so rows without StorageInRows still advance the
            ' progress count.
            RaiseEvent DoWork()
            If sme.StorageInRows Is Nothing Then Continue For
            RecalcStorageMoveEvents(uow, sme.StorageInRows.StorageInHeader.Storage, sme.StorageInRows.Products)
        Next
        End Using
        RaiseEvent FinalWork()
    End Sub

    Private Sub RecalcStorageMoveEvents(_uow As UnitOfWork, _Storage As Storage, _Products As Products)
        Dim Cntr As Long = 1, Mennyiseg As Double = 0
        ' Only events whose input row and header are not soft-deleted (GCRecord is null) and that
        ' match the storage and product are loaded.
        Dim sme As XPCollection(Of StorageMoveEvents) = New XPCollection(Of StorageMoveEvents)(_uow, CriteriaOperator.Parse("IsNull(StorageInRows.GCRecord)=True and IsNull(StorageInRows.StorageInHeader.GCRecord)=True and StorageInRows.Storage.Oid=? and StorageInRows.Products.Oid=?", _Storage.Oid, _Products.Oid))
        ' GetDate drops the time of day, so events on the same day are ordered by the row index
        ' sort that follows.
        sme.Sorting.Add(New SortProperty("GetDate(ExecutionDate)", SortingDirection.Ascending))
        sme.Sorting.Add(New SortProperty("StorageInRows.RowIndex", SortingDirection.Ascending))
        ' For example, QTT values 5, -2 and 3 give before 0, 5, 3, after 5, 3, 6 and FullIndex 1,
        ' 2, 3.
        For Each itr As StorageMoveEvents In sme
            itr.QTT_Free_Before = Mennyiseg
            itr.QTT_Free_After = itr.QTT_Free_Before + +itr.QTT
            itr.FullIndex = Cntr
            Cntr = Cntr + 1
            Mennyiseg = itr.QTT_Free_After
        Next
        ' There is one commit per pair, and there is no Catch, so a failure aborts the whole
        ' action.
        _uow.CommitChanges()
    End Sub

    ''' <summary>
    ''' This works like the StorageMoveEvents action, but it takes Storage and Products from each
    ''' StorageComputed row with no null check.
    ''' </summary>
    Private Sub aRecalcStorageMoveEvents_StorageComputed_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRecalcStorageMoveEvents_StorageComputed.Execute
        Dim XPOS As XPObjectSpace
        XPOS = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As UnitOfWork = New UnitOfWork(XPOS.Session.DataLayer)
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each _StorageComputed As StorageComputed In View.SelectedObjects
            RaiseEvent DoWork()
            RecalcStorageMoveEvents(uow, _StorageComputed.Storage, _StorageComputed.Products)
        Next
        End Using
        RaiseEvent FinalWork()

    End Sub

End Class
