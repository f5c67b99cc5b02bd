' Runs project planning, support chat, scheduler, task cloning, person merging and fixed asset
' chains through controller actions on views placed in windows with Show. Objects are created and
' committed first, the view is shown so its controllers exist, actions run by id, and a fresh
' object space reads the results back. RunPopup fills a popup action's view before putting it in a
' dialog window and executing; CloneTask, NewCards, ActivatedCard and PlanRows build the task and
' fixed asset cases the tests share. Fixed asset dates are taken relative to Today's year or
' month.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' Job chains of projects, support chat, HR and fixed assets, run through the program's own
''' controllers on views of a window, as a user's form would: objects are filled in code, the
''' controllers' actions run on the view, results are read back from the database.
''' </summary>
Public Class HrProjectChainTests
    Private Shared Function NewName() As String
        ' The result is H plus ten hex digits of a new GUID, so each test's accounts, names and
        ' subjects differ from those of other objects.
        Return "H" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Runs a popup action as its OK button does: its view is filled in a dialog window, then Execute runs.</summary>
    Private Shared Sub RunPopup(ByVal action As PopupWindowShowAction, ByVal fill As Action(Of DevExpress.ExpressApp.View))
        ' The popup's view is created and filled before any window exists; the same view is then
        ' set on a window with a DialogController, and DoExecute receives that window, as the OK
        ' button's path would.
        Dim params = action.GetPopupWindowParams()
        fill(params.View)
        Using popup = action.Application.CreateWindow(TemplateContext.PopupWindow, {New DevExpress.ExpressApp.SystemModule.DialogController()}, False)
            popup.SetView(params.View)
            action.DoExecute(popup)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectPlanGathersThePostedLedgerByAccountAndMonthAndOpensTheFacts()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.Name = name
            Dim cost = os.CreateObject(Of ChartOfAccounts)()
            cost.AccountNumber = name & "5"
            Dim supplier = os.CreateObject(Of ChartOfAccounts)()
            supplier.AccountNumber = name & "4"
            ' two posted entries in March, one in April, one still editable (not counted)
            For Each entry In {New With {.Day = New Date(2032, 3, 5), .Amount = 1000.0, .Posted = True},
                               New With {.Day = New Date(2032, 3, 20), .Amount = 500.0, .Posted = True},
                               New With {.Day = New Date(2032, 4, 2), .Amount = 300.0, .Posted = True},
                               New With {.Day = New Date(2032, 3, 9), .Amount = 70.0, .Posted = False}}
                Dim header = os.CreateObject(Of GLHeader)()
                header.CustomersFrom = company
                header.DateExecution = entry.Day
                ' IsEditable is the reverse of posted, so only the 70 row's header stays editable.
                header.IsEditable = Not entry.Posted
                Dim row = os.CreateObject(Of GLRows)()
                row.GLHeader = header
                row.DebitChartOfAccounts = cost
                row.CreditChartOfAccounts = supplier
                row.AmountHUF = entry.Amount
            Next
            Dim plan = os.CreateObject(Of ProjectPlan)()
            plan.ShortName = name
            plan.CustomersFrom = company
            plan.DateFrom = New Date(2032, 1, 1)
            plan.DateTo = New Date(2033, 1, 1)
            os.CommitChanges()
            Dim window = Show(app, app.CreateDetailView(os, "ProjectPlan_DetailView", True, plan))
            CType(window.GetController(Of AlroNix.Module.ProjectPlanVC)().Actions("aProjectPlanGenerateFact"), SimpleAction).DoExecute()

            Dim check = TestDatabase.NewObjectSpace(app)
            Dim rows = check.GetObjects(Of ProjectPlanRows)(CriteriaOperator.Parse("ProjectPlan.Oid=?", plan.Oid)).ToList()
            Dim march = rows.Single(Function(r) r.AccountNumber = cost.AccountNumber AndAlso r.DateMonth = 3)
            Assert.Equal(1500.0, march.DebitAmountFactHUF)
            Assert.Equal(300.0, rows.Single(Function(r) r.AccountNumber = cost.AccountNumber AndAlso r.DateMonth = 4).DebitAmountFactHUF)
            Assert.Equal(1500.0, rows.Single(Function(r) r.AccountNumber = supplier.AccountNumber AndAlso r.DateMonth = 3).CreditAmountFactHUF)
            ' the plan's rows are shown in the pivot; a row's facts are its month's posted ledger rows
            Dim member = DevExpress.ExpressApp.XafTypesInfo.Instance.FindTypeInfo(GetType(ProjectPlan)).FindMember("ProjectPlanRows")
            ' The plan's rows are listed through the pivot list view's model id, and its editor
            ' must be the pivot grid editor.
            Dim pivot = app.CreateListView("ProjectPlan_ProjectPlanRows_ListView_Pivot", New PropertyCollectionSource(check, GetType(ProjectPlan), check.GetObject(plan), member), False)
            Assert.IsType(Of DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor)(pivot.Editor)
            Dim shown As DevExpress.ExpressApp.View = Nothing
            Dim list = app.CreateListView(check, GetType(ProjectPlanRows), True)
            Dim vc = Show(app, list).GetController(Of AlroNix.Module.ProjectPlanVC)()
            list.SetSelection({march})
            ' The Executed handler keeps the view the action places in ShowViewParameters, so the
            ' facts it opens can be read.
            AddHandler vc.Actions("aProjectPlanViewFact").Executed, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            CType(vc.Actions("aProjectPlanViewFact"), SimpleAction).DoExecute()
            ' March's facts are its two posted rows, 500 and 1,000 in sorted order; the editable
            ' 70 row is not among them.
            Assert.Equal({500.0, 1000.0}, CType(shown, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of GLRows).Select(Function(r) r.AmountHUF).OrderBy(Function(a) a))
        End Using
    End Sub

    <Fact>
    Public Sub PlanRowsEditedFromAPivotCellAreThoseOfTheShownPlanOnly()
        Dim account As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            ' two plans, each with a row of the same account and month
            Dim plans = Enumerable.Range(1, 2).Select(Function(i) os.CreateObject(Of ProjectPlan)()).ToList()
            For Each plan In plans
                Dim row = os.CreateObject(Of ProjectPlanRows)()
                row.ProjectPlan = plan
                row.AccountNumber = account
                row.DateYear = 2033
                row.DateMonth = 3
                row.DebitAmountPlanHUF = 100
            Next
            os.CommitChanges()
            ' the first plan's pivot, its row's total clicked, Edit Plan
            Dim view = app.CreateDetailView(os, "ProjectPlan_DetailView", True, plans(0))
            Show(app, view)
            ' The controls are created so that the pivot's DataGridView exists and can be clicked.
            DevExpress.ExpressApp.Win.WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, DevExpress.ExpressApp.Win.WinShowViewStrategy))
            Dim rows = CType(view.FindItem("ProjectPlanRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor).ListView
            Dim table = CType(rows.Editor, DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor).PivotGridControl.Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
            ' The last column of the first row is the cell the test treats as that row's total.
            Dim cell As New System.Windows.Forms.DataGridViewCellEventArgs(table.Columns.Count - 1, 0)
            ' OnCellClick is protected, so reflection invokes it to raise CellClick as a mouse
            ' click would.
            GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(table, {cell})
            Dim edit = rows.Frame.GetController(Of AlroNix.Module.Win.ProjectPlanVC)().Actions("aProjectPlanEditPlan")
            Dim shown As DevExpress.ExpressApp.View = Nothing
            AddHandler edit.Executed, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            CType(edit, SimpleAction).DoExecute()
            Dim listed = CType(shown, DevExpress.ExpressApp.ListView).CollectionSource.List.Cast(Of ProjectPlanRows)().ToList()
            ' Exactly one row, belonging to the first plan, is listed; the other plan's row with
            ' the same account and month is absent.
            Assert.Equal({plans(0).Oid}, listed.Select(Function(r) r.ProjectPlan.Oid).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub TwoProjectPlansOfOneCompanyEachKeepTheirOwnFactRows()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim company = os.CreateObject(Of CustomersFrom)()
            company.Name = name
            Dim header = os.CreateObject(Of GLHeader)()
            header.CustomersFrom = company
            header.DateExecution = New Date(2033, 3, 5)
            header.IsEditable = False
            Dim row = os.CreateObject(Of GLRows)()
            row.GLHeader = header
            row.DebitChartOfAccounts = os.CreateObject(Of ChartOfAccounts)()
            row.DebitChartOfAccounts.AccountNumber = name & "5"
            row.CreditChartOfAccounts = os.CreateObject(Of ChartOfAccounts)()
            row.CreditChartOfAccounts.AccountNumber = name & "4"
            row.AmountHUF = 1000.0
            Dim plans As New List(Of ProjectPlan)
            For Each shortName In {name & "A", name & "B"}
                Dim plan = os.CreateObject(Of ProjectPlan)()
                plan.ShortName = shortName
                plan.CustomersFrom = company
                plan.DateFrom = New Date(2033, 1, 1)
                plan.DateTo = New Date(2034, 1, 1)
                plans.Add(plan)
            Next
            os.CommitChanges()
            For Each plan In plans
                ' Each plan gets its own window and controller before its action runs.
                Dim window = Show(app, app.CreateDetailView(os, "ProjectPlan_DetailView", True, plan))
                CType(window.GetController(Of AlroNix.Module.ProjectPlanVC)().Actions("aProjectPlanGenerateFact"), SimpleAction).DoExecute()
            Next
            Dim check = TestDatabase.NewObjectSpace(app)
            For Each plan In plans
                Dim rows = check.GetObjects(Of ProjectPlanRows)(CriteriaOperator.Parse("ProjectPlan.Oid=?", plan.Oid)).ToList()
                Assert.Equal(1000.0, rows.Single(Function(r) r.AccountNumber = name & "5").DebitAmountFactHUF)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SupportChatSendsTheTypedMessageAndShowsTheConversation()
        TestDatabase.UpdatedApplication().Dispose()
        TestDatabase.UseSignInService()
        Using app As AlroNixWindowsFormsApplication = AlroNixWindowsFormsApplication.CreateApplication()
            app.Setup()
            Assert.True(app.Logon(New ChangeLogon With {.UserName = "SysAdmin", .Password = "SysAdmin", .Company = "ALRONIX_TEST"}))
            Dim shown As DevExpress.ExpressApp.View = Nothing
            ' A plain ShowViewStrategyBase replaces the application's strategy, so ViewShowing
            ' catches the chat view the action shows.
            app.ShowViewStrategy = New ShowViewStrategyBase(app)
            AddHandler app.ShowViewStrategy.ViewShowing, Sub(s, e) shown = e.ShowViewParameters.CreatedView
            Dim list = app.CreateListView(app.CreateObjectSpace(), GetType(Question), True)
            CType(Show(app, list).GetController(Of AlroNix.Module.SISChatVC)().Actions("aSISChat"), SimpleAction).DoExecute()
            Dim chat = CType(shown.CurrentObject, SISChat)
            Dim text As String = "The printer jams " & NewName()
            chat.HTMLBody = text
            CType(Show(app, shown).GetController(Of AlroNix.Module.SISChatVC)().Actions("aSISChatSubmit"), SimpleAction).DoExecute()
            Assert.Equal("", chat.HTMLBody)
            ' The text is HTML-encoded because the conversation is kept as HTML; the random suffix
            ' stops the check from matching an earlier message.
            Assert.Contains(Net.WebUtility.HtmlEncode(text), chat.HTMLEvents)
            Assert.Contains("SysAdmin", chat.HTMLEvents)
        End Using
    End Sub

    <Fact>
    Public Sub SchedulerShowsTheEventsOfThePeoplePicked()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim people As New List(Of HRPerson)
            For Each who As String In {"Anna", "Bela"}
                Dim person = os.CreateObject(Of HRPerson)()
                person.ShortName = name & who
                Dim ev = os.CreateObject(Of HRPersonEvent)()
                ev.Subject = name & " meets " & who
                ev.StartOn = New Date(2032, 5, 3, 9, 0, 0)
                ev.EndOn = New Date(2032, 5, 3, 10, 0, 0)
                ev.Resources.Add(person)
                people.Add(person)
            Next
            os.CommitChanges()
            Dim list = app.CreateListView(os, "HRPersonEvent_ListView_All", True)
            Dim vc = Show(app, list).GetController(Of AlroNix.Module.Win.HRPersonEventVC)()
            Dim scheduler = CType(list.Editor, DevExpress.ExpressApp.Scheduler.Win.SchedulerListEditor)
            ' The scheduler's data source and controls are set up by hand, as showing the list in
            ' a form would.
            scheduler.SetDataSource(list.CollectionSource.List)
            scheduler.CreateControls()
            RunPopup(vc.Actions("aSelectHRPersonToScheduler"), Sub(v) CType(v, DevExpress.ExpressApp.ListView).SetSelection({v.ObjectSpace.GetObject(people(1))}))
            ' Only subjects starting with this test's name are kept, so events already in the
            ' database do not count.
            Dim subjects = scheduler.SchedulerControl.Storage.Appointments.Select(Function(a) a.Subject).Where(Function(s) s.StartsWith(name))
            Assert.Equal({name & " meets Bela"}, subjects)
            ' the pick is kept for the user and view
            Using check = TestDatabase.NewObjectSpace(app)
                ' The pick is stored as a criteria record for the view id, and its text holds the
                ' chosen person's Oid.
                Dim kept = check.FindObject(Of HRPersonEventCriteria)(CriteriaOperator.Parse("ViewID='HRPersonEvent_ListView_All'"))
                Assert.Contains(people(1).Oid.ToString(), kept.Criteria)
            End Using
        End Using
    End Sub

    ''' <summary>Clones a task due on the given day with the clone popup's frequency, day and count; returns the copies' due dates.</summary>
    Private Shared Function CloneTask(ByVal due As Date, ByVal frequency As eActionFrequency, ByVal day As eDayOfMonth, ByVal count As Long) As List(Of Date)
        ' The task has a due date and both HRPerson and HRPersonAlias set to one new person; the
        ' clone popup's object is a ContractRowsCloneView. The original is left out of the result
        ' by its Oid, and the copies' due dates come back sorted.
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim person = os.CreateObject(Of HRPerson)()
            Dim task = os.CreateObject(Of HRPersonTasks)()
            task.Subject = name
            task.HRPerson = person
            task.HRPersonAlias = person
            task.DueDate = due
            os.CommitChanges()
            Dim vc = Show(app, app.CreateDetailView(os, task)).GetController(Of HRPerson_VC)()
            RunPopup(vc.Actions("aCloneHRPersonTasks"),
                Sub(v)
                    Dim p = CType(v.CurrentObject, ContractRowsCloneView)
                    p.ActionFrequency = frequency
                    p.DayOfExecution = day
                    p.ActionCount = count
                End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Return check.GetObjects(Of HRPersonTasks)(CriteriaOperator.Parse("Subject=? and Oid<>?", name, task.Oid)).Select(Function(t) t.DueDate).OrderBy(Function(d) d).ToList()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub TaskClonedMonthlyFallsOnTheChosenDayOfTheNextMonths()
        ' Due on the 20th of January, three monthly copies on the 5th fall in February, March and
        ' April, all after the original's month.
        Assert.Equal({New Date(2032, 2, 5), New Date(2032, 3, 5), New Date(2032, 4, 5)}, CloneTask(New Date(2032, 1, 20), eActionFrequency.eMonthly, eDayOfMonth.e5, 3))
    End Sub

    <Fact>
    Public Sub TaskClonedForTheLastDayFallsOnTheMonthsEnds()
        ' The last day gives the 29th of a leap-year February and the 31st of March.
        Assert.Equal({New Date(2032, 2, 29), New Date(2032, 3, 31)}, CloneTask(New Date(2032, 1, 20), eActionFrequency.eMonthly, eDayOfMonth.eLastDay, 2))
    End Sub

    <Fact>
    Public Sub TaskClonedMonthlyForThe31stFallsOnTheLastDayOfAShorterMonth()
        ' February has no 31st, so the first copy falls on its last day, the 29th, while March
        ' keeps the 31st.
        Assert.Equal({New Date(2032, 2, 29), New Date(2032, 3, 31)}, CloneTask(New Date(2032, 1, 20), eActionFrequency.eMonthly, eDayOfMonth.e31, 2))
    End Sub

    <Fact>
    Public Sub MergingADeletedPersonMovesOnlyItsOwnReferencesToTheLivePerson()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim user = os.CreateObject(Of DevExpress.Persistent.BaseImpl.User)()
            user.UserName = name
            Dim live = os.CreateObject(Of HRPerson)()
            live.User = user
            Dim gone = os.CreateObject(Of HRPerson)()
            gone.User = user
            Dim other = os.CreateObject(Of HRPerson)()
            Dim task = os.CreateObject(Of HRPersonTasks)()
            task.Subject = name
            task.HRPerson = gone
            task.HRPersonAlias = other
            os.CommitChanges()
            os.Delete(gone)
            os.CommitChanges()
            Dim list = app.CreateListView(TestDatabase.NewObjectSpace(app), "HRPerson_ListView_Deleted", True)
            Dim window = Show(app, list)
            ' Only the deleted person is selected, found by Oid among the list's objects.
            list.SetSelection(list.CollectionSource.List.Cast(Of HRPerson)().Where(Function(p) p.Oid = gone.Oid).ToArray())
            CType(window.GetController(Of HRPerson_VC)().Actions("aMergeHRPerson"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim merged = check.GetObjectByKey(Of HRPersonTasks)(task.Oid)
                Assert.Equal(live.Oid, merged.HRPerson.Oid)
                Assert.Equal(other.Oid, merged.HRPersonAlias.Oid)
            End Using
        End Using
    End Sub

    ''' <summary>New cards of one company and group, with a 12 % a year rate depreciated monthly, activated on the given day.</summary>
    Private Shared Function NewCards(ByVal os As XPObjectSpace, ByVal name As String, ByVal activation As Date, ByVal ParamArray gross As Double()) As List(Of FixedAssetsCard)
        ' Each call makes its own company, rate and group, so two NewCards calls never share a
        ' rate object.
        Dim company = os.CreateObject(Of CustomersFrom)()
        company.Name = name
        Dim rate = os.CreateObject(Of FixedAssetsDecrepationParameter)()
        ' 12% a year depreciated monthly is 1% a month, that is 12,000 a month on 1,200,000.
        rate.DecrepationPercent = 12
        rate.FixedAssetsPeriod = eFixedAssetsPeriod.eMonth
        Dim group = os.CreateObject(Of FixedAssetsGroup1)()
        group.NumberGenerator = os.CreateObject(Of NumberGenerator)()
        group.NumberGenerator.ShortName = name
        Dim cards As New List(Of FixedAssetsCard)
        For Each amount As Double In gross
            Dim card = os.CreateObject(Of FixedAssetsCard)()
            card.ShortName = name
            card.Description = name
            card.CustomersFrom = company
            card.FixedAssetsGroup1 = group
            ' One rate object serves both accounting and tax, so a test that changes
            ' card.DCPAccounting changes the tax rate too.
            card.DCPAccounting = rate
            card.DCPTax = rate
            card.DateActivation = activation
            card.AmountHUFBrutto = amount
            card.IsNew = True
            cards.Add(card)
        Next
        Return cards
    End Function

    ''' <summary>Activates the card on its detail view and, given a day, terminates it on that day; returns the view's controller.</summary>
    Private Shared Function ActivatedCard(ByVal app As DevExpress.ExpressApp.XafApplication, ByVal os As XPObjectSpace, ByVal card As FixedAssetsCard, Optional ByVal terminated As Date? = Nothing) As FixedassetsCardVC
        ' Show puts the card's detail view in a window so its controller's actions exist; when a
        ' termination day is given, the terminate popup runs after the activation.
        Dim vc = Show(app, app.CreateDetailView(os, card)).GetController(Of FixedassetsCardVC)()
        CType(vc.Actions("aFixedAssetsCard_Activate"), SimpleAction).DoExecute()
        If terminated.HasValue Then RunPopup(vc.Actions("aFixedAssetsCard_Terminate"), Sub(v) CType(v.CurrentObject, FixedAssetsTerminatePopup).DateExecution = terminated.Value)
        Return vc
    End Function

    ''' <summary>The card's plan rows in RowIndex order.</summary>
    Private Shared Function PlanRows(ByVal os As XPObjectSpace, ByVal card As FixedAssetsCard) As List(Of FixedAssetsCardPlanRows)
        ' RowIndex order puts the activation row first, and the tests skip it to reach the
        ' depreciation rows.
        Return os.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard.Oid=?", card.Oid)).OrderBy(Function(r) r.RowIndex).ToList()
    End Function

    <Fact>
    Public Sub FixedAssetsQueryGivesEachActiveCardsBalanceAtTheClosingDay()
        Dim name As String = NewName()
        Dim start As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-3)
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cards = NewCards(os, name, start, 1200000.0, 600000.0)
            Dim company = cards(0).CustomersFrom
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(FixedAssetsCard), True)
            Dim activate = CType(Show(app, list).GetController(Of FixedassetsCardVC)().Actions("aFixedAssetsCard_Activate"), SimpleAction)
            list.SetSelection(cards)
            activate.DoExecute()

            Dim query = os.CreateObject(Of FixedAssetsQueryHeader)()
            query.CustomersFrom = company
            query.DateClose = start.AddMonths(2).AddDays(-1)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, query)
            CType(Show(app, view).GetController(Of FixedAssetsQueryVC)().Actions("aGenerateFixedAssetsQuery"), SimpleAction).DoExecute()
            Using check = TestDatabase.NewObjectSpace(app)
                Dim rows = check.GetObjectByKey(Of FixedAssetsQueryHeader)(query.Oid).FixedAssetsQueryRows.Cast(Of FixedAssetsQueryRows).OrderByDescending(Function(r) r.AmountHUFBrutto).ToList()
                ' two months of 1 % a month: 24,000 of 1,200,000 and 12,000 of 600,000
                Assert.Equal({1200000.0, 600000.0}, rows.Select(Function(r) r.AmountHUFBrutto))
                Assert.Equal({24000.0, 12000.0}, rows.Select(Function(r) r.AmountHUFDecrepationA))
                ' Net is gross minus depreciation: 1,200,000 − 24,000 and 600,000 − 12,000.
                Assert.Equal({1176000.0, 588000.0}, rows.Select(Function(r) r.AmountHUFNettoA))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AssetActivatedMidMonthDepreciatesTheDaysLeftOfThatMonth()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim card = NewCards(os, name, New Date(Today.Year - 1, 4, 16), 1200000.0).Single()
            os.CommitChanges()
            CType(Show(app, app.CreateDetailView(os, card)).GetController(Of FixedassetsCardVC)().Actions("aFixedAssetsCard_Activate"), SimpleAction).DoExecute()
            Dim plan = os.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard=?", card)).OrderBy(Function(r) r.RowIndex).ToList()
            ' 15 of April's 30 days of the monthly 12,000, then whole months
            Assert.Equal({6000.0, 12000.0}, plan.Skip(1).Take(2).Select(Function(r) r.DecrepationHUFACC))
            Assert.Equal(New Date(Today.Year - 1, 4, 30), plan(1).DateTo)
        End Using
    End Sub

    <Fact>
    Public Sub AssetActivatedMidMonthIsTerminatedInThatMonth()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim card = NewCards(os, name, New Date(Today.Year - 1, 4, 16), 1200000.0).Single()
            os.CommitChanges()
            ActivatedCard(app, os, card, New Date(Today.Year - 1, 4, 26))
            Using check = TestDatabase.NewObjectSpace(app)
                Dim plan = PlanRows(check, card)
                ' the activation row, April up to the day before, the terminate row; the later months are gone
                Assert.Equal({"eActivated", "eNormal", "eTerminate"}, plan.Select(Function(r) r.FixedAssetsCardPlanRowsType.ToString()))
                Assert.Equal({New Date(Today.Year - 1, 4, 16), New Date(Today.Year - 1, 4, 25)}, {plan(1).DateFrom, plan(1).DateTo})
                Assert.Equal(1200000.0, plan(2).BruttoHUFTerminal)
                Assert.True(check.GetObjectByKey(Of FixedAssetsCard)(card.Oid).IsTerminal)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AssetTerminatedMidMonthIsChargedTheDaysHeldOfThatMonth()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim cards = NewCards(os, name, New Date(Today.Year - 1, 4, 1), 1200000.0, 1200000.0, 1200000.0)
            os.CommitChanges()
            Dim terminals As New List(Of Double)
            For Each day In {26, 2, 1}
                Dim card = cards(terminals.Count)
                ActivatedCard(app, os, card, New Date(Today.Year - 1, 6, day))
                terminals.Add(PlanRows(os, card).Last().NettoHUFTerminalACC)
            Next
            ' April and May at 12,000 each, then June up to the day before: 25 of 30 days, 1 day, none
            Assert.Equal({1166000.0, 1175600.0, 1176000.0}, terminals)
        End Using
    End Sub

    <Fact>
    Public Sub AssetTerminatedInItsMidPeriodActivationPeriodIsRebuiltAsActivatedWhenTheTerminateIsReversed()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim monthly = NewCards(os, name, New Date(Today.Year - 1, 5, 16), 1200000.0).Single()
            Dim quarterly = NewCards(os, name, New Date(Today.Year - 1, 5, 16), 1200000.0).Single()
            ' Each NewCards call has its own rate, so only the second card turns quarterly.
            quarterly.DCPAccounting.FixedAssetsPeriod = eFixedAssetsPeriod.eQuarter
            os.CommitChanges()
            Dim rebuilt As New List(Of List(Of FixedAssetsCardPlanRows))
            For Each card In {monthly, quarterly}
                CType(ActivatedCard(app, os, card, New Date(Today.Year - 1, 5, 26)).Actions("aFixedAssetsCard_Terminate_Storno"), SimpleAction).DoExecute()
                rebuilt.Add(PlanRows(os, card).Skip(1).Take(2).ToList())
            Next
            ' 16 of May's 31 days of the monthly 12,000, then June's; the quarters end with June and September
            Assert.Equal({6194.0, 12000.0}, rebuilt(0).Select(Function(r) r.DecrepationHUFACC))
            Assert.Equal({New Date(Today.Year - 1, 6, 30), New Date(Today.Year - 1, 9, 30)}, rebuilt(1).Select(Function(r) r.DateTo))
        End Using
    End Sub

    <Fact>
    Public Sub AssetActivatedMidQuarterDepreciatesTheDaysLeftOfThatQuarter()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim card = NewCards(os, name, New Date(Today.Year - 1, 5, 16), 1200000.0).Single()
            card.DCPAccounting.FixedAssetsPeriod = eFixedAssetsPeriod.eQuarter
            os.CommitChanges()
            Dim vc = ActivatedCard(app, os, card)
            Dim firstCharges As New List(Of Double) From {PlanRows(os, card)(1).DecrepationHUFACC}
            RunPopup(vc.Actions("aFixedAssetsCard_Terminate"), Sub(v) CType(v.CurrentObject, FixedAssetsTerminatePopup).DateExecution = New Date(Today.Year - 1, 5, 26))
            CType(vc.Actions("aFixedAssetsCard_Terminate_Storno"), SimpleAction).DoExecute()
            firstCharges.Add(PlanRows(os, card)(1).DecrepationHUFACC)
            ' 46 of the second quarter's 91 days of the quarterly 36,000, when activated and when rebuilt
            Assert.Equal({18198.0, 18198.0}, firstCharges)
        End Using
    End Sub

    <Fact>
    Public Sub YearOpenedAddsAYearlyRowOfTheRateOfTheGrossValue()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim card = NewCards(os, name, New Date(Today.Year, 1, 1), 50000000.0).Single()
            card.DCPAccounting.DecrepationPercent = 2
            card.DCPAccounting.FixedAssetsPeriod = eFixedAssetsPeriod.eYear
            os.CommitChanges()
            Dim vc = Show(app, app.CreateDetailView(os, card)).GetController(Of FixedassetsCardVC)()
            CType(vc.Actions("aFixedAssetsCard_Activate"), SimpleAction).DoExecute()
            RunPopup(vc.Actions("aFixedAssetsCard_OpenYear"), Sub(v) CType(v.CurrentObject, FixedAssetsCard_OpenYear_PopUp).TargetYear = Today.Year + 2)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim plan = check.GetObjects(Of FixedAssetsCardPlanRows)(CriteriaOperator.Parse("FixedAssetsCard.Oid=?", card.Oid)).OrderBy(Function(r) r.RowIndex).Skip(1).ToList()
                ' this year's row, then one row for each year opened: 2 % of 50,000,000 a year
                Assert.Equal({Today.Year, Today.Year + 1, Today.Year + 2}, plan.Select(Function(r) r.DateTo.Year))
                Assert.Equal({1000000.0, 1000000.0, 1000000.0}, plan.Select(Function(r) r.DecrepationHUFACC))
                Assert.Equal(47000000.0, plan.Last().NettoHUFBallanceACC)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub YearlyRowsRebuiltWhenATerminationIsReversedTakeTheYearlyRate()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim card = NewCards(os, name, New Date(Today.Year - 1, 1, 1), 50000000.0).Single()
            card.DCPAccounting.DecrepationPercent = 2
            card.DCPAccounting.FixedAssetsPeriod = eFixedAssetsPeriod.eYear
            os.CommitChanges()
            CType(ActivatedCard(app, os, card, New Date(Today.Year - 1, 7, 1)).Actions("aFixedAssetsCard_Terminate_Storno"), SimpleAction).DoExecute()
            ' last year's and this year's rows again at 2 % of 50,000,000 a year
            Assert.Equal({1000000.0, 1000000.0}, PlanRows(os, card).Skip(1).Select(Function(r) r.DecrepationHUFACC))
        End Using
    End Sub

    <Fact>
    Public Sub TakingBackTwoAssetsOfOneCostHolderListsBothAndFreesBoth()
        Dim name As String = NewName()
        Using app = TestDatabase.UpdatedApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim holder = os.CreateObject(Of CostHolder)()
            Dim group = os.CreateObject(Of FixedAssetsGroup1)()
            Dim assets As New List(Of FixedAssets)
            For i As Integer = 1 To 2
                Dim asset = os.CreateObject(Of FixedAssets)()
                asset.ShortName = name & i
                asset.FixedAssetsGroup1 = group
                asset.CostHolder_Using = holder
                assets.Add(asset)
            Next
            Dim settings = os.CreateObject(Of FixedAssetsUsingParameters)()
            settings.NumberGenerator = TestDatabase.Generator(os, name)
            settings.ReportData = New DevExpress.Persistent.BaseImpl.ReportData(os.Session) With {.Name = name}
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(FixedAssets), True)
            Dim window = Show(app, list)
            TestDatabase.Previews(window)
            list.SetSelection(assets)
            RunPopup(window.GetController(Of FixedAssetsVC)().Actions("aToDocumentsD_FixAssets"),
                     Sub(v)
                         ' The settings are fetched into the popup view's own object space before
                         ' they are assigned.
                         CType(v.CurrentObject, FixedAssetsUsingPopup).FixedAssetsUsingParameters = v.ObjectSpace.GetObject(settings)
                         CType(v.CurrentObject, FixedAssetsUsingPopup).DateExecution = Today
                     End Sub)
            Using check = TestDatabase.NewObjectSpace(app)
                Dim header = check.FindObject(Of FixedAssetsUsingHeader)(CriteriaOperator.Parse("FixedAssetsUsingParameters.Oid=?", settings.Oid))
                Assert.Equal(holder.Oid, header.CostHolder.Oid)
                Assert.Equal(2, header.FixedAssetsUsingRows.Count)
                Assert.All(assets, Sub(a) Assert.Null(check.GetObjectByKey(Of FixedAssets)(a.Oid).CostHolder_Using))
            End Using
        End Using
    End Sub
End Class
