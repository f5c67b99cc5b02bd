' Drives the Windows editors of detail and list views against the test database as a user would,
' then checks the business objects behind them. Each test gets an application from TestDatabase,
' creates objects in an object space, and builds a view that WinViews turns into Windows controls
' before any control is touched. The private Editor helper hands the two date tests the control of
' a single property editor. The controller tests show views in a window, run actions through
' TestDatabase.Run or AcceptPopup, and read the results back from a new object space or from the
' control itself.
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win
Imports AlroNix.Module

''' <summary>
''' The Windows editors as a user works them: a date typed into a date field is stored in the
''' object (a cleared one leaves it blank, an event's start keeps its time); a list sorted by a column header selects and opens the
''' object of the row shown; the controllers find the editors and controls they cast in the
''' items the model gives them (a project's row edited in its own window shows so in the chart).
''' </summary>
Public Class EditorChainTests
    <Fact>
    Public Sub TypedDateIsStoredInTheDateMember()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim offer = os.CreateObject(Of OfferOutHeader)()
            Dim edit = Editor(app, os, offer, "DateDue")
            ' Setting the text is enough to write DateDue, which is checked at once with no save
            ' in between.
            edit.Text = "2026.12.20"
            Assert.Equal(New DateTime(2026, 12, 20), offer.DateDue)
            ' The bad date is typed one character at a time, as keystrokes would arrive, so the
            ' editor sees prefixes such as "2026.1" and "2026.13". DateDue must still hold
            ' 2026-12-20 afterwards, meaning no partial or invalid text may overwrite it.
            Dim mistake = "2026.13.45"
            For i = 1 To mistake.Length
                edit.Text = mistake.Substring(0, i)
            Next
            Assert.Equal(New DateTime(2026, 12, 20), offer.DateDue)
            ' Clearing the field stores DateTime.MinValue rather than keeping the previous date.
            edit.Text = ""
            Assert.Equal(DateTime.MinValue, offer.DateDue)
        End Using
    End Sub

    <Fact>
    Public Sub TypedEventStartKeepsItsTime()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            Dim meeting = os.CreateObject(Of HRPersonEvent)()
            ' The "g" format gives the culture's short date plus short time, so the typed text
            ' carries 09:00 and the assertion fails if the time part is dropped.
            Editor(app, os, meeting, "StartOn").Text = New DateTime(2025, 3, 12, 9, 0, 0).ToString("g")
            Assert.Equal(New DateTime(2025, 3, 12, 9, 0, 0), meeting.StartOn)
        End Using
    End Sub

    ''' <summary>The Windows editor of the object's member on its detail view.</summary>
    Private Shared Function Editor(ByVal app As XafApplication, ByVal os As IObjectSpace, ByVal obj As Object, ByVal member As String) As Control
        ' Windows editors are switched on before any item builds its control. First throws if no
        ' property editor has that name, and CreateControl must run before Control holds anything.
        Dim view = app.CreateDetailView(os, obj)
        WinViews.UseWindowsEditors(view)
        Dim pe = view.GetItems(Of PropertyEditor)().First(Function(p) p.PropertyName = member)
        pe.CreateControl()
        Return CType(pe.Control, Control)
    End Function

    <Fact>
    Public Sub SortedListSelectsTheRowShown()
        Using app = TestDatabase.UpdatedApplication(), os = app.CreateObjectSpace()
            ' The "ZZ-" and "AA-" prefixes fix the order of the two names whatever random suffix
            ' follows. The suffixes make the names differ from run to run.
            Dim first = os.CreateObject(Of NumberGenerator)(), second = os.CreateObject(Of NumberGenerator)()
            first.ShortName = "ZZ-" & Guid.NewGuid().ToString("N").Substring(0, 6)
            second.ShortName = "AA-" & Guid.NewGuid().ToString("N").Substring(0, 6)
            os.CommitChanges()
            Dim list = app.CreateListView(os, GetType(NumberGenerator), True)
            ' The criterion limits the list to the two new objects, so the grid holds exactly two
            ' rows.
            list.CollectionSource.Criteria("test") = DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid in (?, ?)", first.Oid, second.Oid)
            Dim window = app.CreateWindow(DevExpress.ExpressApp.TemplateContext.View, Nothing, False)
            window.SetView(list)
            ' The form is shown and DoEvents pumps messages so the grid creates its rows before it
            ' is sorted.
            Using form As New Form With {.Width = 800, .Height = 400}
                Dim control = CType(WinViews.CreateViewControl(list, CType(app.ShowViewStrategy, WinShowViewStrategy)), Control)
                control.Dock = DockStyle.Fill
                form.Controls.Add(control)
                form.Show()
                Application.DoEvents()
                ' the header sorts the shown rows so that the list's first object is shown last
                Dim listed = CType(list.CollectionSource.List(0), NumberGenerator)
                ' Single throws unless the grid holds exactly one DataGridView. Each column's Tag
                ' carries its GridColumn, which is how the ShortName column is found.
                Dim table = CType(list.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor).Grid.Controls.OfType(Of DataGridView)().Single()
                Dim column = table.Columns.Cast(Of DataGridViewColumn)().First(Function(c) CType(c.Tag, DevExpress.XtraGrid.Columns.GridColumn).FieldName = "ShortName")
                ' The direction puts on row 0 the object that is not at index 0 of the list. If
                ' list(0) is second ("AA-"), descending puts first ("ZZ-") on top. Otherwise
                ' ascending puts second ("AA-") on top.
                table.Sort(column, If(listed Is second, System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending))
                ' Making row 0 current is the user's pick; CurrentObject and SelectedObjects must
                ' follow the displayed row rather than the list's index 0.
                table.CurrentCell = table.Rows(0).Cells(column.Index)
                Dim shown = If(listed Is second, first, second)
                Assert.Equal(shown.ShortName, table.Rows(0).Cells(column.Index).Value)
                Assert.Same(shown, list.CurrentObject)
                Assert.Equal(New Object() {shown}, list.SelectedObjects.Cast(Of Object)().ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ControllersWorkInTheEditorsOfTheirItems()
        Using app = LoggedOnApplication()
            ' This one object space backs every view in the test except the project view, which
            ' gets its own.
            Dim os = TestDatabase.NewObjectSpace(app), strategy = CType(app.ShowViewStrategy, WinShowViewStrategy)
            ' an RTF document typed, a variable inserted at the caret, saved and reopened
            Dim doc = os.CreateObject(Of RTFDocumentsHandler)()
            doc.ShortName = "Letter " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim view = app.CreateDetailView(os, "RTFDocumentsHandler_DetailView", True, doc)
            Dim window = TestDatabase.Show(app, view)
            WinViews.CreateViewControl(view, strategy)
            ' The rich edit control is found among the children of the DocumentBody item's
            ' control; Single requires exactly one.
            Dim editor = CType(view.FindItem("DocumentBody").Control, Control).Controls.OfType(Of DevExpress.XtraRichEdit.RichEditControl)().Single()
            editor.Text = "Dear "
            ' AcceptPopup runs the action and fills DocVariableString on the popup's object before
            ' accepting it, so the variable lands at the caret after "Dear ".
            TestDatabase.AcceptPopup(Of AlroNix.Module.Win.RTFDocumentsHandlerVC)(app, window, "aRTFDocuments_InsertRTFDocVariable",
                Sub(v) CType(v.CurrentObject, AlroNix.Module.Win.RTFDocumanetsHandler_DocVariable_PopUp).DocVariableString = "PartnerName")
            window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute()
            ' A new object space reads the committed body from the database, and a separate
            ' RichEditControl parses it through RtfText.
            Dim stored As New DevExpress.XtraRichEdit.RichEditControl With {.RtfText = TestDatabase.NewObjectSpace(app).GetObjectByKey(Of RTFDocumentsHandler)(doc.Oid).DocumentBody}
            Assert.Contains("Dear", stored.Document.GetText(stored.Document.Range))
            ' The first field's code range must read exactly the DOCVARIABLE code with the chosen
            ' name.
            Assert.Equal("DOCVARIABLE PartnerName", stored.Document.GetText(stored.Document.Fields(0).CodeRange))
            ' a project's chart drawn with its row; Edit Row opens the row picked in it
            Dim project = os.CreateObject(Of ProjectHeader)()
            project.ProjectType = os.CreateObject(Of ProjectType)()
            ' Any number generator that has groups is taken from the database for the project
            ' type.
            project.ProjectType.NumberGenerator = os.FindObject(Of NumberGenerator)(CriteriaOperator.Parse("NumberGeneratorGroups is not null"))
            Dim row = os.CreateObject(Of ProjectRows)()
            row.ProjectHeader = project
            row.TaskName = "Foundations"
            row.DateStart = New Date(2026, 12, 16)
            row.DateEnd = New Date(2026, 12, 30)
            row.ProjectBarType = eProjectBarType.eTask
            os.CommitChanges()
            ' The view gets a new object space, so the chart loads what was just committed.
            view = app.CreateDetailView(TestDatabase.NewObjectSpace(app), "ProjectHeader_DetailView", True, project)
            window.SetView(view)
            WinViews.CreateViewControl(view, strategy)
            ' The chart control is picked by its runtime type name and held as Object, so its
            ' Items calls are bound late.
            Dim gantt As Object = CType(view.FindItem("G2antt").Control, AlroNix.Module.Win.G2anttUserControl).Controls.Cast(Of Object)().Single(Function(c) c.GetType().Name = "exg2antt")
            ' FindItem looks up the row's Oid text in column 0; a result of 0 means no item, as
            ' the deletion test relies on.
            Dim item = gantt.Items.FindItem(row.Oid.ToString(), 0)
            Assert.NotEqual(0, item)
            gantt.Items.SelectItem(item) = True
            Dim opened As DevExpress.ExpressApp.View = Nothing
            ' The handler captures the view that the action creates so its object can be compared.
            AddHandler window.GetController(Of AlroNix.Module.Win.ProjectVC)().Actions("aProjectEditRow").Executed, Sub(s, e) opened = e.ShowViewParameters.CreatedView
            TestDatabase.Run(Of AlroNix.Module.Win.ProjectVC)(window, view, "aProjectEditRow")
            Assert.Equal(row.Oid, CType(opened.CurrentObject, ProjectRows).Oid)
            ' renamed there and saved, the row shows its new name at the chart's next refresh
            CType(opened.CurrentObject, ProjectRows).TaskName = "Walls"
            opened.ObjectSpace.CommitChanges()
            TestDatabase.Run(Of AlroNix.Module.Win.ProjectVC)(window, view, "aProjectRefreshG2antt")
            ' Column 2 holds the task name wrapped in bold markup, and it shows the new name only
            ' after the refresh action runs.
            Assert.Equal("<b>Walls</b>", gantt.Items.CellValue(gantt.Items.FindItem(row.Oid.ToString(), 0), 2))
            ' Print opens the chart's preview, with no printer needed
            TestDatabase.Dialogs.Messages.Clear()
            TestDatabase.Run(Of AlroNix.Module.Win.ProjectVC)(window, view, "aProjectG2anttPrint")
            ' Dialogs.Messages collects the captions shown, and the preview must be the only one.
            Assert.Equal({"Print Preview"}, TestDatabase.Dialogs.Messages)
            ' an offer in's sheet filled becomes its Excel file as Save starts (the empty header then stops it)
            Dim offer = os.CreateObject(Of OfferInHeader)()
            view = app.CreateDetailView(os, "OfferInHeader_DetailView", True, offer)
            window.SetView(view)
            WinViews.CreateViewControl(view, strategy)
            ' The value is written straight into the first cell of the spreadsheet control's
            ' active sheet.
            CType(view.FindItem("ExcelProperty").Control, AlroNix.Module.Win.ExcelUserControl).FpSpreadControl.ActiveSheet.Cells(0, 0).Value = "Steel"
            ' Save is expected to fail validation because the header is empty, yet ExcelFile must
            ' already hold the sheet by then.
            Assert.Throws(Of DevExpress.Persistent.Validation.ValidationException)(Sub() window.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController)().SaveAction.DoExecute())
            Dim sheet As New FarPoint.Win.Spread.FpSpread()
            Using file As New IO.MemoryStream()
                offer.ExcelFile.SaveToStream(file)
                ' The stream is rewound so OpenExcel reads from the start of the saved bytes.
                file.Position = 0
                sheet.OpenExcel(file)
            End Using
            Assert.Equal("Steel", sheet.ActiveSheet.Cells(0, 0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectsLastRowDeletedLeavesTheChartEmptyAtTheNextRefresh()
        Using app = LoggedOnApplication(), os = TestDatabase.NewObjectSpace(app)
            Dim row = os.CreateObject(Of ProjectRows)()
            row.ProjectHeader = os.CreateObject(Of ProjectHeader)()
            row.ProjectHeader.ProjectType = os.CreateObject(Of ProjectType)()
            row.ProjectHeader.ProjectType.NumberGenerator = os.FindObject(Of NumberGenerator)(CriteriaOperator.Parse("NumberGeneratorGroups is not null"))
            row.DateStart = New Date(2026, 12, 16)
            row.DateEnd = New Date(2026, 12, 30)
            os.CommitChanges()
            Dim view = app.CreateDetailView(os, "ProjectHeader_DetailView", True, row.ProjectHeader)
            Dim window = TestDatabase.Show(app, view)
            WinViews.CreateViewControl(view, CType(app.ShowViewStrategy, WinShowViewStrategy))
            Dim gantt As Object = CType(view.FindItem("G2antt").Control, AlroNix.Module.Win.G2anttUserControl).Controls.Cast(Of Object)().Single(Function(c) c.GetType().Name = "exg2antt")
            ' The selection made in the chart is what the delete action works on.
            gantt.Items.SelectItem(gantt.Items.FindItem(row.Oid.ToString(), 0)) = True
            TestDatabase.Run(Of AlroNix.Module.Win.ProjectVC)(window, view, "aProjectDeleteRow")
            TestDatabase.Run(Of AlroNix.Module.Win.ProjectVC)(window, view, "aProjectRefreshG2antt")
            ' After the refresh, FindItem returns 0, so the deleted row no longer appears in the
            ' chart.
            Assert.Equal(0, gantt.Items.FindItem(row.Oid.ToString(), 0))
        End Using
    End Sub

    <Fact>
    Public Sub RichTextSaveAndCloseKeepsTheEditOpenWhenTheTemplateIsGone()
        Using app = LoggedOnApplication()
            Dim os = TestDatabase.NewObjectSpace(app)
            Dim template = os.CreateObject(Of ContractTemplate)()
            ' A minimal RTF body gives the view action text to open.
            template.DocumentBody = "{\rtf1 Terms\par}"
            os.CommitChanges()
            Dim window = TestDatabase.Show(app, app.CreateDetailView(os, "ContractTemplate_DetailView", True, template))
            Dim opened As DevExpress.ExpressApp.View = Nothing
            ' The handler captures the editing view that aViewRichText creates.
            AddHandler window.GetController(Of AlroNix.Module.Win.RichTextViewVC)().Actions("aViewRichText").Executed, Sub(s, e) opened = e.ShowViewParameters.CreatedView
            TestDatabase.Run(Of AlroNix.Module.Win.RichTextViewVC)(window, window.View, "aViewRichText")
            Dim edit = TestDatabase.Show(app, opened)
            ' the template deleted meanwhile by another user: the edited text stays on screen, not closed unsaved
            Dim other = TestDatabase.NewObjectSpace(app)
            ' A separate object space deletes and commits the template, acting as another user.
            other.Delete(other.GetObjectByKey(Of ContractTemplate)(template.Oid))
            other.CommitChanges()
            CType(opened.CurrentObject, AlroNix.Module.Win.RichTextView).RichText = "{\rtf1 New terms\par}"
            Dim closed = False
            AddHandler opened.Closed, Sub(s, e) closed = True
            TestDatabase.Run(Of AlroNix.Module.Win.RichTextViewVC)(edit, opened, "aViewRichText_SaveAndClose")
            ' The view must stay open, leaving the unsaved text on screen.
            Assert.False(closed)
        End Using
    End Sub
End Class
