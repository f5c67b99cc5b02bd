' Fills an OrderOutStockHeader with OrderOutStockRows, and opens stock movement details for a
' chosen row. The generate action works in its own UnitOfWork on the view's data layer. It deletes
' the header's existing rows, loads the Products or StorageComputed records that match the
' header's Criterion, builds one row per record, and commits. Each row also takes the product's
' priority entries with row index 1 and 2. Progress goes out through InitWork, then one DoWork per
' record, then FinalWork, and the view is refreshed last so it shows the committed rows.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

Partial Public Class OrderOutStockVC

#Region "From Background Worker"
    ''' <summary>
    ''' These are raised only inside the branch that matches the header's query type, with minimum
    ''' 1, step 1 and the record count as maximum. For example, 250 matching products give
    ''' InitWork(1, 1, 250), then 250 DoWork calls, then one FinalWork. When the type is neither
    ''' eProduct nor eStorageComputed, none of them fire.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
#End Region

    ''' <summary>
    ''' The actions built by InitializeComponent must exist before RegisterActions hands the
    ''' components container to the controller.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Private Sub aGenerateOrderOutStock_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aGenerateOrderOutStock.Execute
        Dim SessionS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using session As UnitOfWork = New UnitOfWork(SessionS.Session.DataLayer)

        ' This needs at least one selected object, and the first one must be an
        ' OrderOutStockHeader. It is re-read by Oid into the new UnitOfWork so the deletes and the
        ' new rows all belong to that one session.
        Dim anOrderOutStockHeader As OrderOutStockHeader = session.GetObjectByKey(Of OrderOutStockHeader)((TryCast(View.SelectedObjects(0), OrderOutStockHeader)).Oid)
        'Clear list anOrderOutStockHeader.OrderOutStockRows
        Dim aRow As OrderOutStockRows
        Dim DataCount As Long = 0

        ' Old rows are removed first, so running the action again replaces the header's rows
        ' instead of adding to them.
        session.Delete(anOrderOutStockHeader.OrderOutStockRows)
        If anOrderOutStockHeader.OrderOutStockQueryType = eOrderOutStockQueryType.eProduct Then
            Dim xpCol = New XPCollection(Of Products)(session, CriteriaOperator.Parse("1=1"))
            ' The match-all criteria is replaced by the header's Criterion text, parsed against
            ' this session. The collection loads lazily, so the query runs when Count is read on
            ' the next line.
            xpCol.Criteria = XpoObjectInCriteriaProcessingHelper.ParseCriteria(session, anOrderOutStockHeader.Criterion)
            RaiseEvent InitWork(1, 1, xpCol.Count)

            For Each baseObject As Products In xpCol

                RaiseEvent DoWork()

                aRow = New OrderOutStockRows(session)
                aRow.OrderOutStockHeader = anOrderOutStockHeader
                aRow.Products = baseObject
                ' Only priorities with RowIndex 1 or 2 are kept. If several share an index, the
                ' last one enumerated wins, and a product without one leaves that slot as Nothing.
                For Each aCustomersOrderPriority As AlroNix.Module.CustomersOrderPriority In aRow.Products.CustomersOrderPriority
                    If aCustomersOrderPriority.RowIndex = 1 Then
                        aRow.CustomersOrderPriority1 = aCustomersOrderPriority
                    End If
                    If aCustomersOrderPriority.RowIndex = 2 Then
                        aRow.CustomersOrderPriority2 = aCustomersOrderPriority
                    End If
                Next

                DataCount = DataCount + 1

                If DataCount Mod 1000 <> 0 Then
                    session.CommitChanges()
                End If

            Next baseObject
            session.CommitChanges()
            RaiseEvent FinalWork()
        End If

        If anOrderOutStockHeader.OrderOutStockQueryType = eOrderOutStockQueryType.eStorageComputed Then
            Dim xpCol = New XPCollection(Of StorageComputed)(session, CriteriaOperator.Parse("1=1"))
            xpCol.Criteria = XpoObjectInCriteriaProcessingHelper.ParseCriteria(session, anOrderOutStockHeader.Criterion)
            RaiseEvent InitWork(1, 1, xpCol.Count)

            For Each baseObject As StorageComputed In xpCol

                RaiseEvent DoWork()

                aRow = New OrderOutStockRows(session)
                aRow.OrderOutStockHeader = anOrderOutStockHeader
                aRow.Products = baseObject.Products
                aRow.StorageComputed = baseObject
                ' Circulation records for the product are looked up for the database server's
                ' current year Y and, on the next line, for Y - 1. FindObject gives Nothing when
                ' no record matches, which leaves that field of the row empty.
                aRow.StorageOutCirculation_CurrentYear = session.FindObject(Of StorageOutCirculation)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(session, "Products=? and YearExecution=?", baseObject.Products, Year(GeneralFunction.GetSQLTime(session))))
                aRow.StorageOutCirculation_PrevYear = session.FindObject(Of StorageOutCirculation)(XpoObjectInCriteriaProcessingHelper.ParseCriteria(session, "Products=? and YearExecution=?", baseObject.Products, Year(GeneralFunction.GetSQLTime(session)) - 1))

                For Each aCustomersOrderPriority As AlroNix.Module.CustomersOrderPriority In aRow.Products.CustomersOrderPriority
                    If aCustomersOrderPriority.RowIndex = 1 Then
                        aRow.CustomersOrderPriority1 = aCustomersOrderPriority
                    End If
                    If aCustomersOrderPriority.RowIndex = 2 Then
                        aRow.CustomersOrderPriority2 = aCustomersOrderPriority
                    End If
                Next

                DataCount = DataCount + 1

                If DataCount Mod 1000 <> 0 Then
                    session.CommitChanges()
                End If

            Next baseObject
            session.CommitChanges()
            RaiseEvent FinalWork()
        End If

        ' This runs after the final commits so the list reloads the rows just written by the
        ' separate UnitOfWork.
        Frame.GetController(Of RefreshController)().RefreshAction.DoExecute()
        End Using
    End Sub

    Private Sub aCreateOrderfromOrderOutStock_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateOrderfromOrderOutStock.Execute
        Dim SessionS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    End Sub

    Private Sub aViewStorageMoveInfo_OrderOutStockRows_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aViewStorageMoveInfo_OrderOutStockRows.Execute
        ' A fresh object space backs the new detail view, so the selected row's Products must be
        ' fetched into it with GetObject before it is assigned. The StorageMoveInfo shown is new
        ' and unsaved. If the first selected object is not an OrderOutStockRows, no view is shown.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim aSelectedRow = TryCast(View.SelectedObjects(0), OrderOutStockRows)

        If Not (aSelectedRow Is Nothing) Then
            Dim clonedObj = os.CreateObject(Of StorageMoveInfo)()
            clonedObj.Products = os.GetObject(aSelectedRow.Products)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "StorageMoveInfo_DetailView", False, clonedObj)
        End If

    End Sub
End Class
