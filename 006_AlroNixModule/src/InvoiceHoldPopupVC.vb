' Maintains the InvoiceHold rows of an invoice header from a popup: Hold rows entered by the user
' and a Normal row that carries what is left of the header's gross HUF and DEV totals. Adding a
' row and deleting selected rows both drop the Normal row and commit. They then sum the remaining
' rows and write a new Normal row holding the total minus that sum, committing after each step so
' the next query reads the stored state. The third action copies a selected row back into the
' popup's row_ fields, which the add action reads. All three take View.SelectedObjects(0) as the
' InvoiceHoldPopup and use the ListPropertyEditor named InvoiceHold.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions


Partial Public Class InvoiceHoldPopupVC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' RegisterActions adds the actions held in components to the controller, so the framework
        ' can show them and run the handlers below.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    '------------------------
    Private Sub aToTable_InvoiceHold_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTable_InvoiceHold.Execute

        Dim xpObjectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim InvoiceHoldPopup As InvoiceHoldPopup = TryCast(View.SelectedObjects(0), InvoiceHoldPopup)

        Dim InvoiceHold As InvoiceHold = Nothing

        ' These start values are reduced by every stored row of the header, the new Hold row
        ' included, to give the remainder.
        Dim RateBrutto As Double = InvoiceHoldPopup.InvoiceHeader.TotalBruttoHUF
        Dim RateBruttoDEV As Double = InvoiceHoldPopup.InvoiceHeader.TotalBruttoDEV

        'Maradék sor törlése

        InvoiceHold = xpObjectSpace.FindObject(Of InvoiceHold)(CriteriaOperator.Parse("RowType='Normal' and InvoiceHeader.Oid=?", InvoiceHoldPopup.InvoiceHeader.Oid), True)
        ' The old Normal row must be gone before the sum, or it is subtracted too: for a total of
        ' 100000 with Hold 30000, old remainder 70000 and new Hold 20000, the result is -20000
        ' instead of 50000. FindObject returns one match, so only one Normal row is removed.
        If Not InvoiceHold Is Nothing Then
            xpObjectSpace.Delete(InvoiceHold)
        End If

        xpObjectSpace.CommitChanges()

        'A kiszámolt értékkel, maradék berakása sorba
        InvoiceHold = xpObjectSpace.CreateObject(Of InvoiceHold)()
        ' The Hold row takes the popup's row_ values as they stand, whether typed in or loaded by
        ' aBackToRowEdit_InvoiceHold_Execute.
        InvoiceHold.RowType = eHoldRowType.Hold
        InvoiceHold.InvoiceHeader = InvoiceHoldPopup.InvoiceHeader
        InvoiceHold.ShortName = InvoiceHoldPopup.row_ShortName
        InvoiceHold.AmountHUF = InvoiceHoldPopup.row_AmountHUF
        InvoiceHold.AmountDEV = InvoiceHoldPopup.row_AmountDEV
        InvoiceHold.DatePayment = InvoiceHoldPopup.row_DatePayment
        xpObjectSpace.CommitChanges()

        'Kiszámolt sor füzetése.
        Dim query As XPCollection(Of InvoiceHold) = New XPCollection(Of InvoiceHold)(PersistentCriteriaEvaluationBehavior.InTransaction, xpObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader.Oid=?", InvoiceHoldPopup.InvoiceHeader.Oid))
        ' The query runs after the commits, so it sees every Hold row of the header, the new one
        ' included, and not the removed Normal row.
        For Each InvoiceHold In query
            RateBrutto = RateBrutto - InvoiceHold.AmountHUF
            RateBruttoDEV = RateBruttoDEV - InvoiceHold.AmountDEV
        Next

        ' maradék sor berakása
        InvoiceHold = xpObjectSpace.CreateObject(Of InvoiceHold)()
        ' The remainder gets an empty short name and the header's payment date, and it is negative
        ' when the Hold rows exceed the totals.
        InvoiceHold.RowType = eHoldRowType.Normal
        InvoiceHold.InvoiceHeader = InvoiceHoldPopup.InvoiceHeader
        InvoiceHold.ShortName = ""
        InvoiceHold.AmountHUF = RateBrutto
        InvoiceHold.AmountDEV = RateBruttoDEV
        InvoiceHold.DatePayment = InvoiceHoldPopup.InvoiceHeader.DatePayment
        xpObjectSpace.CommitChanges()

        Dim popupDetailView As DetailView = TryCast(View, DetailView)
        If Not popupDetailView Is Nothing Then
            ' Reloading the embedded list shows the rows just committed.
            Dim lpe As ListPropertyEditor = DirectCast(popupDetailView.FindItem("InvoiceHold"), ListPropertyEditor)
            If Not lpe Is Nothing Then
                lpe.ListView.CollectionSource.Reload()
            End If
        End If
    End Sub

    '------------------------
    Private Sub aToTableD_InvoiceHold_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aToTableD_InvoiceHold.Execute

        Dim xpObjectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim InvoiceHoldPopup As InvoiceHoldPopup = TryCast(View.SelectedObjects(0), InvoiceHoldPopup)

        Dim query As XPCollection(Of InvoiceHold) = Nothing
        Dim InvoiceHold As InvoiceHold = Nothing

        Dim RateBrutto As Double = InvoiceHoldPopup.InvoiceHeader.TotalBruttoHUF
        Dim RateBruttoDEV As Double = InvoiceHoldPopup.InvoiceHeader.TotalBruttoDEV

        Dim popupDetailView As DetailView = TryCast(View, DetailView)
        Dim lpe As ListPropertyEditor = DirectCast(popupDetailView.FindItem("InvoiceHold"), ListPropertyEditor)
        Dim IsDeleted As Boolean = False

        If Not lpe Is Nothing Then
            Dim lv As ListView = lpe.ListView

            ' Only Hold rows in the selection are deleted; a selected Normal row is skipped here
            ' and handled separately below.
            For Each InvoiceHold In lv.SelectedObjects
                If InvoiceHold.RowType = eHoldRowType.Hold Then
                    xpObjectSpace.Delete(InvoiceHold)
                End If
            Next

            xpObjectSpace.CommitChanges()

            'Töröljuk a füzött sort
            InvoiceHold = xpObjectSpace.FindObject(Of InvoiceHold)(CriteriaOperator.Parse("RowType='Normal' and InvoiceHeader.Oid=?", InvoiceHoldPopup.InvoiceHeader.Oid), True)
            ' The remainder row is dropped whether or not a Hold row was deleted.
            If Not InvoiceHold Is Nothing Then
                xpObjectSpace.Delete(InvoiceHold)
            End If
            xpObjectSpace.CommitChanges()

            'Újra számoljuk a füzött értéket
            query = New XPCollection(Of InvoiceHold)(PersistentCriteriaEvaluationBehavior.InTransaction, xpObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader.Oid=?", InvoiceHoldPopup.InvoiceHeader.Oid))
            For Each InvoiceHold In query
                RateBrutto = RateBrutto - InvoiceHold.AmountHUF
                RateBruttoDEV = RateBruttoDEV - InvoiceHold.AmountDEV
                ' IsDeleted becomes True when at least one row is left, not when something was
                ' deleted.
                IsDeleted = True
            Next

            'Maradék sor berakása
            If IsDeleted = True Then
                InvoiceHold = xpObjectSpace.CreateObject(Of InvoiceHold)()
                InvoiceHold.RowType = eHoldRowType.Normal
                InvoiceHold.InvoiceHeader = InvoiceHoldPopup.InvoiceHeader
                InvoiceHold.ShortName = ""
                InvoiceHold.AmountHUF = RateBrutto
                InvoiceHold.AmountDEV = RateBruttoDEV
                InvoiceHold.DatePayment = InvoiceHoldPopup.InvoiceHeader.DatePayment
                xpObjectSpace.CommitChanges()
            End If

            lv.CollectionSource.Reload()

        End If


    End Sub
    ''' <summary>
    ''' Copies the first selected row into the popup's row_ fields without removing or committing
    ''' anything. Nothing changes when no row is selected.
    ''' </summary>
    Private Sub aBackToRowEdit_InvoiceHold_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBackToRowEdit_InvoiceHold.Execute
        Dim xpObjectSpace As XPObjectSpace = (TryCast(View.ObjectSpace, XPObjectSpace))
        Dim InvoiceHoldPopup As InvoiceHoldPopup = TryCast(View.SelectedObjects(0), InvoiceHoldPopup)

        Dim query As XPCollection(Of InvoiceHold) = Nothing
        Dim InvoiceHold As InvoiceHold = Nothing
        Dim popupDetailView As DetailView = TryCast(View, DetailView)
        Dim lpe As ListPropertyEditor = DirectCast(popupDetailView.FindItem("InvoiceHold"), ListPropertyEditor)
        Dim IsDeleted As Boolean = False
        If Not lpe Is Nothing Then
            Dim lv As ListView = lpe.ListView
            If Not lv Is Nothing AndAlso lv.SelectedObjects.Count > 0 Then
                InvoiceHold = TryCast(lv.SelectedObjects(0), InvoiceHold)
                If Not InvoiceHold Is Nothing Then
                    InvoiceHoldPopup.row_AmountHUF = InvoiceHold.AmountHUF
                    InvoiceHoldPopup.row_AmountDEV = InvoiceHold.AmountDEV
                    InvoiceHoldPopup.row_DatePayment = InvoiceHold.DatePayment
                    InvoiceHoldPopup.row_ShortName = InvoiceHold.ShortName
                End If
            End If
        End If
    End Sub
End Class
