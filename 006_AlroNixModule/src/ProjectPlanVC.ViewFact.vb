' Opens the general-ledger rows behind one selected project plan row as a list. The view-fact
' action copies the selected ProjectPlanRows into a fresh object space and builds a GLRows
' collection source from it. The source's named criteria mirror the row's account, its five cost
' dimensions, its year and month and the plan's CustomersFrom. A list view over that source is
' then handed to the framework through ShowViewParameters.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports System.Reflection
Partial Public Class ProjectPlanVC
    Inherits ViewController

    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    Public Delegate Sub InitWorkEventHandler(_Minimum As Long, _Step As Long, _Maximum As Long)

    Private Sub aProjectPlanGeneratePlan_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProjectPlanEditPlan.Execute
    End Sub

    Private Sub aProjectPlanShowPlan_Execute(sender As Object, e As SimpleActionExecuteEventArgs)
    End Sub

    Private Sub aProjectPlanViewFact_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProjectPlanViewFact.Execute
        Dim nObjectSpace As XPObjectSpace = Application.CreateObjectSpace

        ' Only the first selected object is read, so at least one row must be selected; GetObject
        ' re-fetches it into the new object space so every criterion parameter belongs to the same
        ' space as the collection.
        Dim vProjectPlanRows As ProjectPlanRows = nObjectSpace.GetObject(Of ProjectPlanRows)(TryCast(View.SelectedObjects(0), ProjectPlanRows))


        Dim xcollectionSource As CollectionSource = New CollectionSource(nObjectSpace, GetType(GLRows))

        With xcollectionSource


            ' Criteria set between BeginUpdateCriteria and EndUpdateCriteria are applied together
            ' once, not after each assignment; each named key replaces any earlier criterion under
            ' that name.
            .BeginUpdateCriteria()

            ' A GL row matches when the plan row's account number is on either its debit or its
            ' credit side.
            .Criteria("Plan1") = DevExpress.Data.Filtering.CriteriaOperator.Parse("(DebitChartOfAccounts.AccountNumber=? or CreditChartOfAccounts.AccountNumber=?)", vProjectPlanRows.AccountNumber, vProjectPlanRows.AccountNumber)

            ' An empty dimension on the plan row matches only GL rows whose dimension is also
            ' empty, not every value; the same pattern repeats for the four dimensions below.
            If vProjectPlanRows.Controlling Is Nothing Then
                .Criteria("Controlling") = DevExpress.Data.Filtering.CriteriaOperator.Parse("isnull(Controlling)=True")
            Else
                .Criteria("Controlling") = DevExpress.Data.Filtering.CriteriaOperator.Parse("Controlling=?", vProjectPlanRows.Controlling)
            End If

            If vProjectPlanRows.CostHolder Is Nothing Then
                .Criteria("CostHolder") = DevExpress.Data.Filtering.CriteriaOperator.Parse("isnull(CostHolder)=True")
            Else
                .Criteria("CostHolder") = DevExpress.Data.Filtering.CriteriaOperator.Parse("CostHolder=?", vProjectPlanRows.CostHolder)
            End If

            If vProjectPlanRows.CostPlace Is Nothing Then
                .Criteria("CostPlace") = DevExpress.Data.Filtering.CriteriaOperator.Parse("isnull(CostPlace)=True")
            Else
                .Criteria("CostPlace") = DevExpress.Data.Filtering.CriteriaOperator.Parse("CostPlace=?", vProjectPlanRows.CostPlace)
            End If

            If vProjectPlanRows.JobNumberObjects Is Nothing Then
                .Criteria("JobNumberObjects") = DevExpress.Data.Filtering.CriteriaOperator.Parse("isnull(JobNumberObjects)=True")
            Else
                .Criteria("JobNumberObjects") = DevExpress.Data.Filtering.CriteriaOperator.Parse("JobNumberObjects=?", vProjectPlanRows.JobNumberObjects)
            End If


            If vProjectPlanRows.UniqueObjects Is Nothing Then
                .Criteria("UniqueObjects") = DevExpress.Data.Filtering.CriteriaOperator.Parse("isnull(UniqueObjects)=True")
            Else
                .Criteria("UniqueObjects") = DevExpress.Data.Filtering.CriteriaOperator.Parse("UniqueObjects=?", vProjectPlanRows.UniqueObjects)
            End If

            ' Only headers with IsEditable False count, and their execution date must fall in the
            ' plan row's year and month for the plan's CustomersFrom; for example, DateMonth 3
            ' keeps only March postings of DateYear.
            .Criteria("DateExecution") = DevExpress.Data.Filtering.CriteriaOperator.Parse("GetYear(GLHeader.DateExecution)=? and GetMonth(GLHeader.DateExecution)=? and GLHeader.IsEditable=False and GLHeader.CustomersFrom=?", vProjectPlanRows.DateYear, vProjectPlanRows.DateMonth, vProjectPlanRows.ProjectPlan.CustomersFrom)

            .EndUpdateCriteria()
        End With


        ' The True argument makes this list view the root view of the new object space.
        e.ShowViewParameters.CreatedView = Application.CreateListView("GLRows_ListView_ProjectPlan", xcollectionSource, True)

    End Sub

End Class
