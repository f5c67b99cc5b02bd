' Fills Last_ContractsRows on each immovable in the current list view with its most recent signed
' receivables contract row. While the handler runs, persistence validation is switched off, and
' progress is reported through InitWork, DoWork and FinalWork. Validation is switched back on at
' the end, and OnDeactivated switches it on again whenever the controller is deactivated.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base

Public Class ImmovablesVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(Components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub


    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

    End Sub

    'Legge l'ultimo rapporto contrattuale
    Private Sub aIRentGetContracts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aIRentGetContracts.Execute

        Dim obs As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", False)

        ' Progress runs from 1 in steps of 1 up to the list count, e.g. 40 immovables give 40
        ' DoWork calls.
        RaiseEvent InitWork(1, 1, TryCast(Me.View, DevExpress.ExpressApp.ListView).CollectionSource.List.Count)

        For Each _CurrentObjectImmovables As Immovables In TryCast(Me.View, DevExpress.ExpressApp.ListView).CollectionSource.List

            RaiseEvent DoWork()

            ' Cleared first, so an immovable with no matching contract row ends up with Nothing
            ' instead of an old value.
            _CurrentObjectImmovables.Last_ContractsRows = Nothing
            Dim _ContractRows As New DevExpress.Xpo.XPCollection(Of ContractRows)(obs.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("Contracts.State='Signed'" & " and UniqueObjects=? " & " and Contracts.ContractTemplate.PartnerType='eReceivables'", _CurrentObjectImmovables.UniqueObjects))

            ' GetDate drops the time part, so the newest execution day comes first, and rows from
            ' the same day have no fixed order among themselves.
            _ContractRows.Sorting.Add(New DevExpress.Xpo.SortProperty("GetDate(DateExecution)", DevExpress.Xpo.DB.SortingDirection.Descending))
            For Each _ContractRowsTemp As ContractRows In _ContractRows
                _CurrentObjectImmovables.Last_ContractsRows = _ContractRowsTemp
                Exit For
            Next
        Next

        ' Nothing is committed here; the new references stay as pending changes in the view's
        ' object space until saved.
        RaiseEvent FinalWork()

        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)

    End Sub

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

End Class
