' View controller behind the action that rebuilds a fixed-asset query. It works in a separate
' object space: it takes the selected FixedAssetsQueryHeader into that space and deletes its
' existing rows. It then creates one FixedAssetsQueryRows per FixedAssetsCard that has IsActivated
' true, IsEditable false and the header's CustomersFrom, and copies balances from that card's
' latest plan row up to the closing date. After committing, it refreshes the view's own object
' space and disposes the working one.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class FixedAssetsQueryVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    Private Sub aGenerateFixedAssetsQuery_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateFixedAssetsQuery.Execute
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' SelectedObjects(0) requires at least one selected object; GetObject re-fetches the
        ' header in the working space so the rows created below reference an object from the same
        ' session.
        Dim _Query As FixedAssetsQueryHeader = _ObjectSpace.GetObject(TryCast(View.SelectedObjects(0), FixedAssetsQueryHeader))

        Dim _FixedAssetsCardCol As XPCollection(Of FixedAssetsCard)
        Dim _FixedAssetsCard As FixedAssetsCard = Nothing
        Dim _FixedAssetsQueryRows As FixedAssetsQueryRows = Nothing

        ' Old rows are removed first, so each run starts from an empty result set instead of
        ' appending to the previous one.
        _ObjectSpace.Delete(_Query.FixedAssetsQueryRows)
        _FixedAssetsCardCol = New XPCollection(Of FixedAssetsCard)(_ObjectSpace.Session, CriteriaOperator.Parse("IsEditable=False and IsActivated=True and CustomersFrom=?", _Query.CustomersFrom))

        For Each _FixedAssetsCard In _FixedAssetsCardCol
            _FixedAssetsQueryRows = _ObjectSpace.CreateObject(Of FixedAssetsQueryRows)()
            _FixedAssetsQueryRows.FixedAssetsQueryHeader = _Query
            _FixedAssetsQueryRows.FixedAssetsCard = _FixedAssetsCard

            ' Adding one day to DateClose and comparing with less-than makes the date inclusive: a
            ' DateClose at midnight of day D admits every DateTo up to the end of D.
            Dim _FixedAssetsCardPlanRowsColB As XPCollection(Of FixedAssetsCardPlanRows) = New XPCollection(Of FixedAssetsCardPlanRows)(_ObjectSpace.Session, CriteriaOperator.Parse("FixedAssetsCard=? and FixedAssetsCardPlanRowsType in (1,3) and DateTo<?", _FixedAssetsCard, _Query.DateClose.AddDays(1)))
            ' Descending RowIndex puts the latest plan row first; the loop reads only that row and
            ' exits, and if nothing matches, the row's amounts stay 0.
            _FixedAssetsCardPlanRowsColB.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Descending))
            For Each _FixedAssetsCardPlanRows As FixedAssetsCardPlanRows In _FixedAssetsCardPlanRowsColB
                _FixedAssetsQueryRows.AmountHUFBrutto = _FixedAssetsCardPlanRows.BruttoHUFBallance
                _FixedAssetsQueryRows.AmountHUFNettoA = _FixedAssetsCardPlanRows.NettoHUFBallanceACC
                _FixedAssetsQueryRows.AmountHUFNettoT = _FixedAssetsCardPlanRows.NettoHUFBallanceTAX
                _FixedAssetsQueryRows.AmountHUFDecrepationA = _FixedAssetsQueryRows.AmountHUFBrutto - _FixedAssetsQueryRows.AmountHUFNettoA
                _FixedAssetsQueryRows.AmountHUFDecrepationT = _FixedAssetsQueryRows.AmountHUFBrutto - _FixedAssetsQueryRows.AmountHUFNettoT

                Exit For
            Next

            Dim _FixedAssetsCardPlanRowsB As FixedAssetsCardPlanRows = _ObjectSpace.FindObject(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=? and FixedAssetsCardPlanRowsType in (5) and DateTo<?", _FixedAssetsCard, _Query.DateClose.AddDays(1)))

            If _FixedAssetsCardPlanRowsB IsNot Nothing Then
            End If
        Next

        ' Deletes and new rows are saved together. The view's object space is reloaded because the changes were
        ' made outside its own object space.
        _ObjectSpace.CommitChanges()
        View.ObjectSpace.Refresh()
        _ObjectSpace.Dispose()
    End Sub
End Class
