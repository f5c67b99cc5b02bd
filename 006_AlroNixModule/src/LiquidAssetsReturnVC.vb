' Manages cash-drawer return headers (LiquidAssetsReturnHeader) in several XAF views by deciding,
' per view, which of its own actions and which standard controllers are active, and undoing those
' switches when the view is left. Its actions rebuild a header's rows from matching GLCassa
' entries, print the return report, close a period by stamping a new GLClosingTime with an
' attached PDF onto the header and the drawer's GLCassa entries in the date range, and reopen a
' closed period by clearing those links. In the detail view, printing and closing first pass
' through DenominationCheck, which compares the summed denomination list with the header's
' balance. The long operations raise InitWork, then DoWork once per processed entry, then
' FinalWork, so a listener can show progress.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports System.Data.Common

Partial Public Class LiquidAssetsReturnVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Registers the actions held in the designer's components container with this controller,
        ' so the Handles-bound actions below belong to it.
        RegisterActions(components)
    End Sub

#Region "InitWork DoWork FinalWork"
    ''' <summary>
    ''' Raised before a loop with 1, 1 and the number of entries to process; every shown caller
    ''' passes 1 as both _Minimum and _Step.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    ''' <summary>
    ''' Raised once per processed entry, inside each loop.
    ''' </summary>
    Public Event DoWork()
    ''' <summary>
    ''' Raised after the operation's changes have been committed.
    ''' </summary>
    Public Event FinalWork()
#End Region

    ''' <summary>
    ''' Runs for every view this controller is activated on; only the View.Id branches below turn
    ''' any of its own actions back on.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'Ha bármely objectViewre jön akkor az összes actuion nem látszik
        Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", False)
        ' Every switch in this class uses the empty key, so a later SetItemValue with that key
        ' overrides the earlier one; the four own actions start inactive on each activation.
        Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClose.Active.SetItemValue("", False)
        Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaCloseBack.Active.SetItemValue("", False)
        Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClosePreviewPDF.Active.SetItemValue("", False)

        ' Main list view: only printing is offered, and cloning headers is turned off.
        If View.Id = "LiquidAssetsReturnHeader_ListView_Cassa" Then
            Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' Detail view: creating, deleting and cloning are turned off, and printing is always
        ' offered.
        If View.Id = "LiquidAssetsReturnHeader_DetailView_Cassa" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", True)
            ' Only the first selected object is read; in a detail view this is the displayed
            ' header.
            Dim liquidAssetsExpense As LiquidAssetsReturnHeader = TryCast(View.SelectedObjects(0), LiquidAssetsReturnHeader)
            If liquidAssetsExpense IsNot Nothing Then
                ' A header already linked to a GLClosingTime belongs to a closed period, so
                ' ModificationsController is switched off to prevent editing, and the close action
                ' stays hidden; otherwise the close action is offered.
                If liquidAssetsExpense.GLClosingTime IsNot Nothing Then
                    Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Else
                    Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClose.Active.SetItemValue("", True)
                End If
            End If
            ' The Executing handlers run DenominationCheck before each action's Execute. They are
            ' attached only for this view id and detached in OnDeactivated for the same id, so
            ' each activation is paired with one removal.
            AddHandler Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Executing, AddressOf LiquidAssetsReturnHeader_ListView_Cassa_PrintLiquidAssetsReturn_Cassa_Executing
            AddHandler Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClose.Executing, AddressOf LiquidAssetsReturnHeader_ListView_Cassa_GLCassaClose_Executing
        End If

        ' List of closed headers: creating, deleting and cloning are off, while printing,
        ' reopening and PDF preview are offered.
        If View.Id = "LiquidAssetsReturnHeader_ListView_Cassa_Closed" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", True)
            Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaCloseBack.Active.SetItemValue("", True)
            Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClosePreviewPDF.Active.SetItemValue("", True)
        End If

        ' Nested rows list: every editing, linking, exporting and navigation controller is turned
        ' off, so the rows are only shown.
        If View.Id = "LiquidAssetsReturnHeader_LiquidAssetsReturnRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
        End If

        ' Nested denomination list: the same controllers are switched off as for the rows list,
        ' plus opening the current object from the list.
        If View.Id = "LiquidAssetsReturnHeader_LiquidAssetsReturnDenomination_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Reverses the switches made in OnActivated for the same View.Id; because every call uses the
    ''' empty key, setting True here cancels the False set on activation.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        'Ha elhagyja a objectViewt akkor minden action nem látszik
        Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", False)

        If View.Id = "LiquidAssetsReturnHeader_ListView_Cassa" Then
            Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "LiquidAssetsReturnHeader_DetailView_Cassa" Then
            Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Active.SetItemValue("", False)
            Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClose.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of LiquidAssetsReturnVC).aPrintLiquidAssetsReturn_Cassa.Executing, AddressOf LiquidAssetsReturnHeader_ListView_Cassa_PrintLiquidAssetsReturn_Cassa_Executing
            RemoveHandler Frame.GetController(Of LiquidAssetsReturnVC).aGLCassaClose.Executing, AddressOf LiquidAssetsReturnHeader_ListView_Cassa_GLCassaClose_Executing
        End If

        If View.Id = "LiquidAssetsReturnHeader_ListView_Cassa_Closed" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "LiquidAssetsReturnHeader_LiquidAssetsReturnRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
        End If

        If View.Id = "LiquidAssetsReturnHeader_LiquidAssetsReturnDenomination_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the selected header's rows in a separate UnitOfWork on the same data layer, so the
    ''' work stays apart from the view's object space until committed; the final refresh makes the
    ''' view reload the result.
    ''' </summary>
    Private Sub aGetReturn_Cassa_LiquidAssetsReturn_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGetReturn_Cassa.Execute
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim uow As New DevExpress.Xpo.UnitOfWork(objectSpace.Session.DataLayer) 'ez isolalja és kikapcsolja a figyelést; elvileg a findObjectterugrik; ez egy collectio-ba vagy uow csinál csak egy objectspace

        Dim liquidAssetsReturnHeader As LiquidAssetsReturnHeader = uow.GetObjectByKey(Of LiquidAssetsReturnHeader)((TryCast(View.SelectedObjects(0), LiquidAssetsReturnHeader)).Oid)
        If liquidAssetsReturnHeader IsNot Nothing Then
            ' Existing rows are deleted first, so running the action twice does not produce
            ' duplicate rows.
            uow.Delete(liquidAssetsReturnHeader.LiquidAssetsReturnRows)

            Dim glCassa As GLCassa
            ' GetDate drops the time part, so an entry made late in the evening of the DateTo day
            ' still matches; for example, DateFrom and DateTo on the same day select only that
            ' day's entries of this drawer. Entries with an empty DocumentNumber are left out.
            Dim glCassas As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)(uow, CriteriaOperator.Parse("GetDate(DateExecution)>=? and GetDate(DateExecution)<=? and LiquidAssets_Cassa=? and DocumentNumber<>''", liquidAssetsReturnHeader.DateFrom.Date, liquidAssetsReturnHeader.DateTo.Date, liquidAssetsReturnHeader.LiquidAssets))
            glCassas.Sorting.Add(New DevExpress.Xpo.SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))

            ' The entries are sorted by DateExecution before the loop, so rows are created in
            ' execution order.
            RaiseEvent InitWork(1, 1, glCassas.Count)
            For Each glCassa In glCassas
                RaiseEvent DoWork()

                Dim liquidAssetsReturnRows As LiquidAssetsReturnRows = New LiquidAssetsReturnRows(uow)
                ' The header is resolved again by key in uow, so the row references an object of
                ' the same session as the row itself.
                liquidAssetsReturnRows.LiquidAssetsReturnHeader = uow.GetObjectByKey(Of LiquidAssetsReturnHeader)(liquidAssetsReturnHeader.Oid)
                liquidAssetsReturnRows.GLCassa = glCassa
            Next
            ' The deletions and new rows are committed before RecalculateBallance runs; the second
            ' commit then stores whatever the recalculation changed.
            uow.CommitChanges()
            liquidAssetsReturnHeader.RecalculateBallance()
            uow.CommitChanges()

            RaiseEvent FinalWork()

            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    Private Sub aPrintLiquidAssetsReturn_Cassa_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintLiquidAssetsReturn_Cassa.Execute
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' With nothing selected the action does nothing.
        If e.SelectedObjects.Count > 0 Then
            Dim liquidAssetsReturnHeader As LiquidAssetsReturnHeader = CType(e.SelectedObjects(0), LiquidAssetsReturnHeader)

            Dim liquidAssetsReturnRowCollectionSource As CollectionSource = New CollectionSource(objectSpace, GetType(LiquidAssetsReturnRows))
            liquidAssetsReturnRowCollectionSource.BeginUpdateCriteria()
            liquidAssetsReturnRowCollectionSource.Criteria.Clear()
            liquidAssetsReturnRowCollectionSource.Criteria.Add("Empty", CriteriaOperator.Parse("LiquidAssetsReturnHeader.Oid =?", liquidAssetsReturnHeader.Oid))
            liquidAssetsReturnRowCollectionSource.EndUpdateCriteria()

            ' Without a report assigned to the drawer, pending changes are rolled back and the
            ' action stops with an error message.
            If liquidAssetsReturnHeader.LiquidAssets.ReportData_Return Is Nothing Then
                objectSpace.Rollback()
                Throw New Exception("*Nincs megadva a pénztári forgalmi nyomtatvány !")
            End If

            ' The true flag makes FindObject also search objects in the object space that are not
            ' yet saved.
            Dim reportData As ReportData = objectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", liquidAssetsReturnHeader.LiquidAssets.ReportData_Return.Oid), True)
            If reportData Is Nothing Or liquidAssetsReturnHeader Is Nothing Then
            Else
                ' The preview is filtered to the chosen header's Oid, so the report shows only
                ' that header's data.
                Frame.GetController(Of ReportServiceController).ShowPreview(reportData, CriteriaOperator.Parse("LiquidAssetsReturnHeader =?", liquidAssetsReturnHeader.Oid), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the header's period: it refuses if any entry of the drawer in the range is already
    ''' closed or still editable, then links one new GLClosingTime to the header and to every entry
    ''' in the range, attaches the exported report as a PDF and commits everything at once.
    ''' </summary>
    Private Sub aGLCassaClose_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCassaClose.Execute
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim xPCollection As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)

        Dim liquidAssetsReturnHeader As LiquidAssetsReturnHeader = TryCast(View.SelectedObjects(0), LiquidAssetsReturnHeader)
        If liquidAssetsReturnHeader IsNot Nothing Then
            ' The upper bound is DateTo at midnight plus 1439 minutes, i.e. 23:59 of the DateTo
            ' day; since GetDate yields midnight, this keeps every entry of that day.
            ' InTransaction makes the query also see unsaved changes in the session.
            xPCollection = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("isnull(GLClosingTime)=False and LiquidAssets_Cassa.Oid=? and GetDate(DateExecution) >=? and GetDate(DateExecution)<=?", liquidAssetsReturnHeader.LiquidAssets.Oid, liquidAssetsReturnHeader.DateFrom.Date, DateAdd(DateInterval.Minute, 1439, liquidAssetsReturnHeader.DateTo.Date)))
            If xPCollection.Count > 0 Then
                Throw New Exception("*Van olyan pénztári tétel amely már ezen időszakon belül le lett zárva !")
            End If

            ' Entries still marked editable would change after the closing, so the closing is
            ' refused while any exist in the range.
            xPCollection = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("IsEditable=True and LiquidAssets_Cassa.Oid=? and GetDate(DateExecution) >=? and GetDate(DateExecution)<=?", liquidAssetsReturnHeader.LiquidAssets.Oid, liquidAssetsReturnHeader.DateFrom.Date, DateAdd(DateInterval.Minute, 1439, liquidAssetsReturnHeader.DateTo.Date)))
            If xPCollection.Count > 0 Then
                Throw New Exception("*Van olyan pénztári tétel amely szerkeszthető ezen időszakon belül !")
            End If

            Dim glClosingTime As GLClosingTime = objectSpace.CreateObject(Of GLClosingTime)
            glClosingTime.DateFrom = liquidAssetsReturnHeader.DateFrom
            glClosingTime.DateTo = liquidAssetsReturnHeader.DateTo
            glClosingTime.GLClosingType = eGLClosingType.eCassa
            liquidAssetsReturnHeader.GLClosingTime = glClosingTime

            ' This query has no closing or editability filter; after the two checks above, each
            ' entry it returns is unclosed and not editable.
            xPCollection = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("LiquidAssets_Cassa.Oid=? and GetDate(DateExecution) >=? and GetDate(DateExecution) <=?", liquidAssetsReturnHeader.LiquidAssets.Oid, liquidAssetsReturnHeader.DateFrom.Date, DateAdd(DateInterval.Minute, 1439, liquidAssetsReturnHeader.DateTo.Date)))

            RaiseEvent InitWork(1, 1, xPCollection.Count)
            For Each glCassa As GLCassa In xPCollection
                RaiseEvent DoWork()

                glCassa.GLClosingTime = glClosingTime
            Next

            'itt hozza létre a pdf filet
            Dim reportBase As XafReport = DirectCast(liquidAssetsReturnHeader.LiquidAssets.ReportData_Return.LoadReport(objectSpace), XafReport)
            ' The report filter limits the export to the rows of this header.
            reportBase.FilterString = "[LiquidAssetsReturnHeader.Oid]='" & liquidAssetsReturnHeader.Oid.ToString & "'"

            Dim tempFolder As String = IO.Path.GetTempPath()
            ' The fixed name in the temp folder is overwritten on each closing, because
            ' FileMode.Create truncates an existing file.
            Dim destPathReportPdf As String = tempFolder & "Report.pdf"
            Dim fileStream As New IO.FileStream(destPathReportPdf, IO.FileMode.Create)
            Try
                reportBase.ExportToPdf(fileStream)

                glClosingTime.DocumentFile = New FileData(objectSpace.Session)
                ' Exporting leaves the stream position at its end, so it is rewound before
                ' LoadFromStream reads the whole PDF.
                fileStream.Position = 0
                glClosingTime.DocumentFile.LoadFromStream("Report.pdf", fileStream)
                glClosingTime.DocumentFile.FileName = "Report.pdf"
            Finally
                ' The file is closed even when the export or loading fails, so the handle is not
                ' left open.
                fileStream.Close()
            End Try

            ' One commit stores the GLClosingTime, its file, the header link and every entry link
            ' together.
            objectSpace.CommitChanges()

            RaiseEvent FinalWork()

            View.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reopens a closed period by clearing the GLClosingTime link on the header and on each entry
    ''' of the same drawer that carries it; the GLClosingTime object and its file are left in place.
    ''' </summary>
    Private Sub aGLCassaCloseBack_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLCassaCloseBack.Execute
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim xPCollection As XPCollection(Of GLCassa) = New XPCollection(Of GLCassa)

        Dim liquidAssetsReturnHeader As LiquidAssetsReturnHeader = TryCast(View.SelectedObjects(0), LiquidAssetsReturnHeader)

        xPCollection = New XPCollection(Of GLCassa)(PersistentCriteriaEvaluationBehavior.InTransaction, objectSpace.Session, CriteriaOperator.Parse("LiquidAssets_Cassa.Oid=? and GLClosingTime.Oid=?", liquidAssetsReturnHeader.LiquidAssets.Oid, liquidAssetsReturnHeader.GLClosingTime.Oid))

        RaiseEvent InitWork(1, 1, xPCollection.Count)
        For Each glCassa As GLCassa In xPCollection
            RaiseEvent DoWork()

            glCassa.GLClosingTime = Nothing
        Next
        liquidAssetsReturnHeader.GLClosingTime = Nothing

        objectSpace.CommitChanges()

        RaiseEvent FinalWork()

        ' The refresh reloads the list, so the reopened header shows its cleared closing link.
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub

#Region "DenominationCheck"
    ''' <summary>
    ''' On mismatch this only warns; e.Cancel is not set, so printing still goes on.
    ''' </summary>
    Private Sub LiquidAssetsReturnHeader_ListView_Cassa_PrintLiquidAssetsReturn_Cassa_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'Pénztári pénz kintlévőség és a címletjegyzékben feltüntetett pénzkészlet összeadva  kivonva az ATM készpénzszállításon levő készpénztől értékének egyeznie kell!! 
        Dim returnBallanceMatch As Boolean = DenominationCheck()
        If returnBallanceMatch = False Then
            MsgBox("A pénztári pénzkészlet és a címletjegyzékben feltüntetett pénzkészlet értéke nem egyezik!")
        End If
    End Sub

    ''' <summary>
    ''' The exception stops the close action before its Execute handler runs, so nothing is closed
    ''' while the denominations and the balance differ.
    ''' </summary>
    Private Sub LiquidAssetsReturnHeader_ListView_Cassa_GLCassaClose_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        'Pénztári pénz kintlévőség és a címletjegyzékben feltüntetett pénzkészlet összeadva  kivonva az ATM készpénzszállításon levő készpénztől értékének egyeznie kell!! 
        Dim returnBallanceMatch As Boolean = DenominationCheck()
        If returnBallanceMatch = False Then
            Throw New Exception("*A pénztári pénzkészlet és a címletjegyzékben feltüntetett pénzkészlet értéke nem egyezik!")
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the summed SumValue of the header's denomination rows exactly equals
    ''' the balance field matching the drawer's currency.
    ''' </summary>
    Private Function DenominationCheck() As Boolean
        ' Pending edits are saved first, because the UnitOfWork below reads from the data layer
        ' and would not see unsaved changes of the view.
        If Frame.GetController(Of ModificationsController).SaveAction.Enabled = True Then
            Frame.GetController(Of ModificationsController).SaveAction.DoExecute()
        End If

        Dim returnBallanceMatch As Boolean = False

        Dim ballanceFromTransactions As Decimal = 0
        Dim objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New DevExpress.Xpo.UnitOfWork(objectSpace.Session.DataLayer) 'ez isolalja és kikapcsolja a figyelést; elvileg a findObjectterugrik; ez egy collectio-ba vagy uow csinál csak egy objectspace
        Dim liquidAssetsReturnHeader As LiquidAssetsReturnHeader = uow.GetObjectByKey(Of LiquidAssetsReturnHeader)((TryCast(View.SelectedObjects(0), LiquidAssetsReturnHeader)).Oid)
        ' An empty denomination list sums to 0, so it matches only a balance of exactly 0.
        For Each liquidAssetsReturnDenomination As LiquidAssetsReturnDenomination In liquidAssetsReturnHeader.LiquidAssetsReturnDenomination
            ballanceFromTransactions += liquidAssetsReturnDenomination.SumValue
        Next
        If liquidAssetsReturnHeader.LiquidAssets.CurrencyName.ShortName = "HUF" Then
            ' This is a Decimal comparison. HUF drawers are checked against BallanceToHUF,
            ' and every other currency against BallanceToDEV.
            If ballanceFromTransactions = CDec(liquidAssetsReturnHeader.BallanceToHUF) Then
                returnBallanceMatch = True
            End If
        Else
            ' Example: denominations summing to 1500.00 against a BallanceToDEV of 1500.00 match,
            ' while 1499.99 does not; there is no tolerance.
            If ballanceFromTransactions = CDec(liquidAssetsReturnHeader.BallanceToDEV) Then
                returnBallanceMatch = True
            End If
        End If
        Return returnBallanceMatch
    End Function
#End Region
End Class
