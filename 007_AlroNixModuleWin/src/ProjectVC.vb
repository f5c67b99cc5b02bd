' A project Gantt chart on the ProjectHeader detail view, plus actions that add, edit and delete
' project rows and notify project participants by e-mail. When the chart control is created, its
' columns and bar styles are set up, and the refresh action is run to fill it. Each ProjectRows
' record becomes one chart item whose hidden first column holds its Oid string. The edit, delete
' and event actions use that column to find the selected records again. The question and event
' actions gather users from the project's contacts and HR persons, store Question, Events and
' ProjectQuestion records, and send mail through the SMTP settings in WebParameters.
Option Explicit On

Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports System
Imports System.Collections
Imports System.Linq
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraEditors
Imports exontrol
Imports exontrol.EXG2ANTTLib
Imports DevExpress.Spreadsheet
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports AlroNix.[Module]
Imports DevExpress.XtraSpreadsheet
Imports Gnostice.PDFOne

Partial Public Class ProjectVC
    Inherits AlroNix.[Module].ProjectVC
    ''' <summary>
    ''' Exontrol Gantt control taken from the G2antt view item when its control is created; it stays
    ''' Nothing until then, so every chart-dependent action first checks it or depends on it being
    ''' set.
    ''' </summary>
    Dim _GanttControl As exontrol.EXG2ANTTLib.exg2antt

    ''' <summary>
    ''' Tracks whether Ctrl is held on the chart; KeyDown sets it, KeyUp clears it, and MouseDown
    ''' reads it to mark the clicked item selectable.
    ''' </summary>
    Dim _CtrlDownYes As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' Registers the actions declared in the designer components so the Handles clauses below
        ' receive their Execute events.
        Me.RegisterActions(Me.components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The chart wiring applies only to this view id; other views handled by the base
        ' controller skip it.
        If Me.View.Id = "ProjectHeader_DetailView" Then
            Dim _DetailView As DetailView = TryCast(Me.View, DetailView)
            Dim _GanttContolViewItem As ViewItem = _DetailView.FindItem("G2antt")
            If _GanttContolViewItem IsNot Nothing Then
                ' The chart control does not exist yet at activation, so the setup is deferred to
                ' the item's ControlCreated event.
                AddHandler _GanttContolViewItem.ControlCreated, AddressOf GanttContolViewItem_ControlCreated
                ' Hooks the standard refresh so that refreshing the view also reloads the chart
                ' items from the database.
                AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.Executing, AddressOf RefreshAction_Executing
            End If
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "ProjectHeader_DetailView" Then
            ' Unhooks the refresh handler under the same view-id condition it was added with, so
            ' the frame's shared RefreshController does not keep calling this controller.
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.Executing, AddressOf RefreshAction_Executing
        End If
    End Sub
    Private Sub aProjectAddRow_Execute_1(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectAddRow.Execute
        ' Uses the first selected object as the parent header; the action assumes a selection
        ' exists.
        Dim _CurrentObject As ProjectHeader = TryCast(View.SelectedObjects(0), ProjectHeader)
        Dim _NewObject As ProjectRows
        Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        _NewObject = _NewObjectSpace.CreateObject(Of ProjectRows)()
        ' The header belongs to the view's object space, so it is re-fetched into the new object
        ' space before being assigned; objects from two spaces cannot be linked directly.
        _NewObject.ProjectHeader = _NewObjectSpace.GetObject(_CurrentObject)
        ' The new row opens in its own detail view over a separate object space, so it is saved or
        ' discarded there without touching the header view's pending changes.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "ProjectRows_DetailView", True, _NewObject)
    End Sub
    Private Sub aProjectEditRow_Execute_1(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectEditRow.Execute
        Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _NewObject As ProjectRows
        Dim _item As Long = 0
        If _GanttControl IsNot Nothing Then
            ' Only the first selected chart item is edited, even when several are selected.
            _item = _GanttControl.Items.SelectedItem(0)
            ' Column 0 is the hidden Oid column filled by SetItemData; its string is the only link
            ' from a chart item back to its record.
            Dim _ObjectdId As String = CStr(_GanttControl.Items.CellValue(_item, 0))
            ' The lookup runs in a fresh object space so the edit view gets its own copy; if no
            ' record matches, no view is shown.
            _NewObject = _NewObjectSpace.FindObject(Of ProjectRows)(CriteriaOperator.Parse("Oid=?", _ObjectdId))
            If _NewObject IsNot Nothing Then
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(_NewObjectSpace, "ProjectRows_DetailView", True, _NewObject)
            End If
        End If
    End Sub
    Private Sub aProjectRefreshG2antt_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProjectRefreshG2antt.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _CurrentObject As ProjectHeader = TryCast(View.SelectedObjects(0), ProjectHeader)
        If _CurrentObject IsNot Nothing Then
            ' Loads every row of the current header through the view's own session, so unsaved
            ' rows of that session are included.
            Dim _XPCollection As DevExpress.Xpo.XPCollection(Of ProjectRows) = New DevExpress.Xpo.XPCollection(Of ProjectRows)(_ObjectSpace.Session, CriteriaOperator.Parse("ProjectHeader=?", _CurrentObject))
            ' With no rows, the chart is only cleared.
            If _XPCollection.Count > 0 Then
                ' Rows are fed to the loader in RowPos order, which sets the order of root items
                ' and of siblings under a parent.
                _XPCollection.Sorting.Add(New SortProperty("RowPos", DevExpress.Xpo.DB.SortingDirection.Ascending))
                If _GanttControl IsNot Nothing Then
                    _GanttControl.BeginUpdate()
                    ' The chart is emptied first because RecursiveLoadItems skips any Oid already
                    ' present; stale items would otherwise block reloading.
                    _GanttControl.Items.RemoveAllItems()
                    ' Every row is passed in, but rows already added as another row's parent are
                    ' skipped on arrival by RecursiveLoadItems.
                    For Each _SubObject As ProjectRows In _XPCollection
                        RecursiveLoadItems(_SubObject)
                    Next
                    ' The same collection is re-sorted only to read its first element: ascending
                    ' DateStart gives the earliest start. For rows starting on days 5, 2 and 9,
                    ' day 2 becomes the first visible and first printed date.
                    _XPCollection.Sorting.Clear()
                    _XPCollection.Sorting.Add(New SortProperty("DateStart", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    _GanttControl.Chart.FirstVisibleDate = _XPCollection(0).DateStart
                    _GanttControl.Chart.StartPrintDate = _XPCollection(0).DateStart
                    _XPCollection.Sorting.Clear()
                    _XPCollection.Sorting.Add(New SortProperty("DateEnd", DevExpress.Xpo.DB.SortingDirection.Descending))
                    ' Sorting DateEnd descending makes element 0 the latest end. For ends on days
                    ' 10, 20 and 15, printing runs to day 20.
                    _GanttControl.Chart.EndPrintDate = _XPCollection(0).DateEnd

                    ' Highlights the date returned by GeneralFunction.GetSQLTime for the view's
                    ' session, inside the same BeginUpdate/EndUpdate batch.
                    _GanttControl.Chart.SelectDate(GeneralFunction.GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session)) = True
                    _GanttControl.EndUpdate()

                End If
            ElseIf _GanttControl IsNot Nothing Then
                ' With no rows the chart is only cleared. The date range and the highlighted date
                ' are left as they were.
                _GanttControl.Items.RemoveAllItems()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one row to the chart, first adding its parent chain when that is missing, so a child
    ''' always has a parent item to nest under whatever order rows arrive in.
    ''' </summary>
    Private Sub RecursiveLoadItems(ByVal _ProjectRows As ProjectRows)
        ' Search column 0 for this row's Oid; a positive handle is treated as already present and
        ' the row is not added twice.
        Dim _item As Long = _GanttControl.Items.FindItem(_ProjectRows.Oid.ToString(), 0)
        If _item > 0 Then Exit Sub
        ' A row with no parent row becomes a root item appended at the end.
        If _ProjectRows.ProjectRows Is Nothing Then
            _item = _GanttControl.Items.AddItem()
            SetItemData(_item, _ProjectRows)
        Else
            ' If the parent is already in the chart, the new item is inserted under the parent's
            ' handle, so it nests beneath it in the tree column.
            _item = _GanttControl.Items.FindItem(_ProjectRows.ProjectRows.Oid.ToString(), 0)
            If _item > 0 Then
                _item = _GanttControl.Items.InsertItem(_item, "")
                SetItemData(_item, _ProjectRows)
            Else
                ' The parent is missing, so it is loaded first (recursively up its own chain) and
                ' then looked up again. Example: a child with RowPos 1 whose parent has RowPos 2
                ' loads the parent here. When the loop later reaches the parent, the check at the
                ' top exits.
                RecursiveLoadItems(_ProjectRows.ProjectRows)
                _item = _GanttControl.Items.FindItem(_ProjectRows.ProjectRows.Oid.ToString(), 0)
                If _item > 0 Then
                    _item = _GanttControl.Items.InsertItem(_item, "")
                    SetItemData(_item, _ProjectRows)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the six cells of an item, in the column order built in
    ''' GanttContolViewItem_ControlCreated, and adds one bar according to ProjectBarType.
    ''' </summary>
    Private Sub SetItemData(ByVal _item As Long, ByVal _ProjectRows As ProjectRows)
        ' Root rows get their task name wrapped in bold tags and the cell format switched to HTML
        ' so the tags render; child rows show plain text.
        If _ProjectRows.ProjectRows Is Nothing Then
            _GanttControl.Items.CellValue(_item, 0) = _ProjectRows.Oid.ToString()
            _GanttControl.Items.CellValue(_item, 1) = _ProjectRows.RowPos
            _GanttControl.Items.CellValue(_item, 2) = "<b>" & _ProjectRows.TaskName & "</b>"
            _GanttControl.Items.CellValueFormat(_item, 2) = exontrol.EXG2ANTTLib.ValueFormatEnum.exHTML
            _GanttControl.Items.CellValue(_item, 3) = _ProjectRows.DateStart
            _GanttControl.Items.CellValue(_item, 4) = _ProjectRows.DateEnd
            _GanttControl.Items.CellValue(_item, 5) = _ProjectRows.SumDay
        Else
            _GanttControl.Items.CellValue(_item, 0) = _ProjectRows.Oid.ToString()
            _GanttControl.Items.CellValue(_item, 1) = _ProjectRows.RowPos
            _GanttControl.Items.CellValue(_item, 2) = _ProjectRows.TaskName
            _GanttControl.Items.CellValue(_item, 3) = _ProjectRows.DateStart
            _GanttControl.Items.CellValue(_item, 4) = _ProjectRows.DateEnd
            _GanttControl.Items.CellValue(_item, 5) = _ProjectRows.SumDay
        End If

        ' The bar key passed to AddBar must match a bar type known to the chart. A ProjectBarType
        ' with no Case here adds no bar, and the row shows only its cells.
        Select Case _ProjectRows.ProjectBarType

            Case eProjectBarType.eDeadline
                _GanttControl.Items.AddBar(_item, "Deadline", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eMilestone
                _GanttControl.Items.AddBar(_item, "Milestone", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eProgress
                _GanttControl.Items.AddBar(_item, "Progress", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eProjectSummary
                _GanttControl.Items.AddBar(_item, "ProjectSummary", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eSplit
                _GanttControl.Items.AddBar(_item, "Split", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eSummary
                _GanttControl.Items.AddBar(_item, "Summary", _ProjectRows.DateStart, _ProjectRows.DateEnd)
            Case eProjectBarType.eTask
                ' Task bars use the combined Task%Progress type registered at control setup and
                ' get the key P1. The color and percent settings below address the bar by that
                ' key.
                _GanttControl.Items.AddBar(_item, "Task%Progress", _ProjectRows.DateStart, _ProjectRows.DateEnd, "P1")

                ' The bar color comes from the project's ProjectType, chosen by the row's duty. A
                ' duty value outside these four keeps the default color.
                Select Case _ProjectRows.TaskDuty
                    Case eTaskDuty.eMyTask
                        _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarColor) = _ProjectRows.ProjectHeader.ProjectType.DutyColorMyTask_NP
                    Case eTaskDuty.eNotSet
                        _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarColor) = _ProjectRows.ProjectHeader.ProjectType.DutyColorNotSet_NP
                    Case eTaskDuty.ePartnerTask
                        _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarColor) = _ProjectRows.ProjectHeader.ProjectType.DutyColorPartnerTask_NP
                    Case eTaskDuty.eSubcontractorTask
                        _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarColor) = _ProjectRows.ProjectHeader.ProjectType.DutyColorSubcontractorTask_NP
                End Select

                ' Percent is set only when positive; zero or negative values leave the bar without
                ' a progress fill or caption.
                If _ProjectRows.PercentCompleted > 0 Then
                    ' PercentCompleted is stored as 0 to 100 while the bar expects a fraction: 40
                    ' becomes 0.4.
                    _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarPercent) = _ProjectRows.PercentCompleted / 100
                    _GanttControl.Items.ItemBar(_item, "P1", ItemBarPropertyEnum.exBarShowPercentCaption) = True
                End If
        End Select
    End Sub
    Private Sub GanttContolViewItem_ControlCreated(sender As Object, e As EventArgs)
        Dim _Control = TryCast(sender, ViewItem).Control
        Dim _item As Long = 0
        ' The view item hosts a G2anttUserControl; the Gantt component inside it is kept in the
        ' field for all later actions.
        _GanttControl = TryCast(_Control, G2anttUserControl).Exg2antt
        ' Mouse and key events feed the Ctrl-click handling that makes clicked items selectable.
        AddHandler _GanttControl.MouseDownEvent, AddressOf GanttControl_MouseDownEvent
        AddHandler _GanttControl.KeyDown, New exontrol.EXG2ANTTLib.exg2antt.KeyDownEventHandler(AddressOf GanttControl_KeyDown)
        AddHandler _GanttControl.KeyUp, New exontrol.EXG2ANTTLib.exg2antt.KeyUpEventHandler(AddressOf GanttControl_KeyUp)
        ' Columns are rebuilt each time the control is created, so their indexes 0 to 5 always
        ' match the cell indexes written by SetItemData.
        If _GanttControl IsNot Nothing Then
            _GanttControl.BeginUpdate()
            _GanttControl.Columns.Clear()
            ' Column 0 holds the Oid string used by FindItem and by the edit, delete and event
            ' actions; it is hidden but must stay at index 0.
            _GanttControl.Columns.Add("Oid")
            _GanttControl.Columns(0).Visible = False

            _GanttControl.Columns.Add("Pos")
            _GanttControl.Columns(1).Width = 10

            _GanttControl.Columns.Add("TaskName")

            _GanttControl.Columns.Add("DateStart")
            _GanttControl.Columns(3).Width = 20

            _GanttControl.Columns.Add("DateEnd")
            _GanttControl.Columns(4).Width = 20

            _GanttControl.Columns.Add("Day")
            _GanttControl.Columns(5).Width = 5

            ' Tree lines are shown at root level in the TaskName column, index 2, which displays
            ' the parent/child nesting built by RecursiveLoadItems.
            _GanttControl.LinesAtRoot = exontrol.EXG2ANTTLib.LinesAtRootEnum.exLinesAtRoot
            _GanttControl.TreeColumnIndex = 2

            _GanttControl.HeaderHeight = 36

            _GanttControl.Columns(2).Editor.ExpandAll()

            ' Registers the Task%Progress bar type that SetItemData uses for task rows; adding
            ' such a bar before this point would have no matching type.
            _GanttControl.Chart.Bars.Add("Task%Progress")
            _GanttControl.Chart.PaneWidthRight = 500
            _GanttControl.Chart.FirstWeekDay = exontrol.EXG2ANTTLib.WeekDayEnum.exMonday
            _GanttControl.Chart.UnitWidth = 36
            ' Two time-scale levels: the upper one is set to weeks starting on Monday, and each
            ' level's tooltip repeats its label.
            _GanttControl.Chart.LevelCount = 2
            _GanttControl.Chart.Level(0).ToolTip = _GanttControl.Chart.Level(0).Label
            _GanttControl.Chart.Level(0).Unit = UnitEnum.exWeek
            _GanttControl.Chart.Level(1).ToolTip = _GanttControl.Chart.Level(1).Label
            _GanttControl.Chart.OverviewVisible = OverviewVisibleEnum.exOverviewShowAll
            _GanttControl.Chart.AllowOverviewZoom = OverviewZoomEnum.exAlwaysZoom

            ' Multiple selection is enabled, because the new-events action collects every selected
            ' item.
            _GanttControl.SingleSel = False

            _GanttControl.EndUpdate()
            ' Runs the refresh action once the control is configured so the chart is filled
            ' without user action.
            Frame.GetController(Of ProjectVC)().aProjectRefreshG2antt.DoExecute()
        End If
    End Sub
    ''' <summary>
    ''' The standard refresh reloads the chart through the same action, so both paths fill it
    ''' identically.
    ''' </summary>
    Private Sub RefreshAction_Executing(sender As Object, e As CancelEventArgs)
        Frame.GetController(Of ProjectVC)().aProjectRefreshG2antt.DoExecute()
    End Sub
    Private Sub aProjectG2anttPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectG2anttPrint.Execute
        Dim oExprint1 As exontrol.EXPRINTLib.exprint = New exontrol.EXPRINTLib.exprint
        ' Asks the print component to repeat the grid columns on every page; the printed date
        ' range comes from StartPrintDate and EndPrintDate set during refresh.
        oExprint1.Options = "ColumnsOnEveryPage=1"
        ' The print preview renders the chart held in the field, so the chart must have been
        ' created first.
        oExprint1.PrintExt = _GanttControl
        oExprint1.Preview()
        oExprint1 = Nothing
    End Sub
#Region "G2antt Control eventek és métódusok"
    Private Sub GanttControl_KeyDown(sender As Object, ByRef KeyCode As Short, Shift As Short)
        Try
            ' Key code 17 is the Windows virtual-key code for Ctrl.
            Select Case KeyCode
                Case 17
                    '--- Ctrl gomb lenyomása
                    If Not _CtrlDownYes Then
                        _CtrlDownYes = True
                    End If

            End Select
        Catch ex As Exception
            ' Any exception is shown to the user in a message box with a localized caption instead
            ' of propagating out of the control's event.
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                         String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    Private Sub GanttControl_KeyUp(sender As Object, ByRef KeyCode As Short, Shift As Short)
        Try
            Select Case KeyCode
                Case 17
                    '--- Ctrl gomb felengedése
                    If _CtrlDownYes Then
                        _CtrlDownYes = False
                    End If
            End Select
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                             String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' The Shift argument is not used; the Ctrl state comes from the flag kept by the key handlers.
    ''' </summary>
    Private Sub GanttControl_MouseDownEvent(ByVal sender As Object, ByVal Button As Short, ByVal Shift As Short, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Only while Ctrl is held is the clicked item explicitly made selectable; ordinary
            ' clicks keep the control's default behavior.
            If _CtrlDownYes Then
                Dim _Item As Long = _GanttControl.ItemFromPoint(X, Y)
                ' ItemFromPoint maps the click coordinates to an item handle.
                _GanttControl.Items.SelectableItem(_Item) = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                            String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Rebuilds the project's question links: earlier ProjectQuestion records are deleted, then
    ''' each gathered user gets a Question (reused or created), an opening event, a link record and
    ''' a mail.
    ''' </summary>
    Private Sub aProject_GenerateProjectQuestions_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProject_GenerateProjectQuestions.Execute
        Try
            Dim _MainObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim _CurrentObject As ProjectHeader = TryCast(View.SelectedObjects(0), ProjectHeader)
            ' A missing selection aborts with an exception that the catch below reports in a
            ' message box.
            If _CurrentObject Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' The filter uses the header re-fetched into the new object space, because the
            ' criteria parameter must belong to the session being queried.
            Dim _ProjectQuestionXPCollection As XPCollection(Of ProjectQuestion) = New XPCollection(Of ProjectQuestion)(_NewObjectSpace.Session, CriteriaOperator.Parse("ProjectHeader=?", _NewObjectSpace.GetObjectByKey(Of ProjectHeader)(_CurrentObject.Oid)))
            If _ProjectQuestionXPCollection.Count > 0 Then
                ' The old links are deleted and committed before new ones are built, so a later
                ' failure still leaves the old links removed.
                _NewObjectSpace.Delete(_ProjectQuestionXPCollection)
                _NewObjectSpace.CommitChanges()
            End If
            _ProjectQuestionXPCollection.Dispose()

            ' Both lists are filled by UsersUppload; only the user list is used in this loop.
            Dim User_Collection As ArrayList = New ArrayList
            Dim HRPerson_Collection As ArrayList = New ArrayList
            UsersUppload(User_Collection, HRPerson_Collection, _CurrentObject)

            For Each _User As DevExpress.Persistent.BaseImpl.User In User_Collection
                ' An existing Question is matched by alias user and project document number, so
                ' repeated runs reuse one question per user and project.
                Dim _Question As Question = _NewObjectSpace.FindObject(Of Question)(CriteriaOperator.Parse("AliasUser=? AND DocumentNumber=?", _NewObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_User.Oid), _CurrentObject.DocumentNumber))
                If _Question Is Nothing Then
                    _Question = New Question(_NewObjectSpace.Session)
                    With _Question
                        .QuestionStatus = eQuestionStatus.eActive
                        .QuestionClosed = eQuestionClosed.eOpen
                        .IssueType = eIssueType.NotSet
                        .DocumentNumber = _CurrentObject.DocumentNumber
                        .Subject = String.Format("{0} számú project.", _CurrentObject.DocumentNumber)
                        .Description = String.Format("{0} számú project.", _CurrentObject.DocumentNumber)
                        ' User, creator and alias are all set to the same user, each re-fetched
                        ' into the new object space by Oid.
                        .User = _NewObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_User.Oid)
                        .UserCreated = _NewObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_User.Oid)
                        .AliasUser = _NewObjectSpace.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(_User.Oid)

                        ' The contact is looked up in the view's object space; its customer is
                        ' then fetched into the new object space by Oid before being assigned.
                        Dim _Contact As Contacts = _MainObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", _User))
                        If _Contact IsNot Nothing Then
                            .Customers = _NewObjectSpace.GetObjectByKey(Of Customers)(_Contact.Customers.Oid)
                        End If
                    End With
                End If
                ' A new outgoing event is added on each run, whether the Question was found or
                ' created.
                Dim _Events As Events = New Events(_NewObjectSpace.Session)
                With _Events
                    .Question = _Question
                    .QuestionStatus = eQuestionStatus.eActive
                    .EventDirection = eEventDirection.eOut
                    .Description = String.Format("{0} szmú projekt megnyitása.", _CurrentObject.DocumentNumber)

                End With
                ' The link record ties the header to this user's Question; together with the
                ' delete above it leaves one link per user.
                Dim _ProjectQuestion As ProjectQuestion = New ProjectQuestion(_NewObjectSpace.Session)
                With _ProjectQuestion
                    .ProjectHeader = _NewObjectSpace.GetObjectByKey(Of ProjectHeader)(_CurrentObject.Oid)
                    .Question = _Question
                End With
                ' SendEmail catches and logs its own failures, so a mail error does not stop the
                ' loop or the commit below.
                SendEmail(_Events, _User, _CurrentObject)
            Next
            ' A single commit stores all questions, events and links created in the loop.
            _NewObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                        String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the popup with a new ProjectNewEvents object in its own object space; Execute reads
    ''' its Description as the event text and mail body.
    ''' </summary>
    Private Sub aProject_GenerateNewEvents_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProject_GenerateNewEvents.CustomizePopupWindowParams
        Try
            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' The object is created through the session of the popup's object space, so it lives
            ' only in that space.
            Dim _NewObject As New ProjectNewEvents(_NewObjectSpace.Session)
            e.View = Application.CreateDetailView(_NewObjectSpace, "ProjectNewEvents_DetailView", True, _NewObject)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                        String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Creates an event for each user who already has a Question for this project, mails it, then
    ''' mails the same text to HR persons, and finally commits the events.
    ''' </summary>
    Private Sub aProject_GenerateNewEvents_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProject_GenerateNewEvents.Execute
        Try
            Dim _MainObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _CurrentObject As ProjectHeader = TryCast(View.SelectedObjects(0), ProjectHeader)
            Dim _User_Collection As ArrayList = New ArrayList
            Dim _HRPerson_Collection As ArrayList = New ArrayList
            Dim _ProjectRows_Collection As ArrayList = New ArrayList
            ' Every selected chart item is read through its hidden Oid column; selection order
            ' does not matter because duplicates are dropped.
            For i As Integer = 0 To _GanttControl.Items.SelectCount - 1
                Dim _item As Long = _GanttControl.Items.SelectedItem(i)
                Dim _ObjectdId As String = CStr(_GanttControl.Items.CellValue(_item, 0))

                ' Rows are looked up in the view's object space, so the users gathered from them
                ' belong to that same space as the events created below.
                Dim _ProjectRows As ProjectRows = _MainObjectSpace.FindObject(Of ProjectRows)(CriteriaOperator.Parse("Oid=?", _ObjectdId))
                If _ProjectRows IsNot Nothing Then
                    ' The Count = 0 branch and the Contains branch both add the row; Contains
                    ' keeps one copy of each object.
                    If _ProjectRows_Collection.Count = 0 Then
                        _ProjectRows_Collection.Add(_ProjectRows)
                    Else
                        If _ProjectRows_Collection.Contains(_ProjectRows) = False Then
                            _ProjectRows_Collection.Add(_ProjectRows)
                        End If
                    End If
                End If
            Next
            ' Users come from the header's contacts and HR persons plus those of the selected rows
            ' only, unlike UsersUppload, which reads all rows.
            UsersUppload_Selected(_User_Collection, _HRPerson_Collection, _ProjectRows_Collection, _CurrentObject)

            For Each _User As DevExpress.Persistent.BaseImpl.User In _User_Collection

                ' No Question is created here; users without one for this document number get
                ' neither an event nor a mail.
                Dim _Question As Question = _MainObjectSpace.FindObject(Of Question)(CriteriaOperator.Parse("DocumentNumber=? And AliasUser=?", _CurrentObject.DocumentNumber, _User))
                If _Question IsNot Nothing Then

                    Dim _Events As Events = New Events(_MainObjectSpace.Session)
                    With _Events
                        .Question = _Question
                        ' The text comes from the popup's ProjectNewEvents object.
                        .Description = TryCast(e.PopupWindow.View.SelectedObjects(0), ProjectNewEvents).Description
                        .EventDirection = eEventDirection.eOut
                        .QuestionStatus = eQuestionStatus.eActive
                    End With
                    ' Mail failures are logged by SendEmail and do not stop the loop.
                    SendEmail(_Events, _User, _CurrentObject)
                End If
            Next
            ' HR-person mailing has its own Try, so a failure here is logged and the events are
            ' still committed at the end.
            Try
                ' The criteria 1=1 matches any record, so the first WebParameters found supplies
                ' the mail settings; each check below throws a message that the catch logs.
                Dim _WebParameters As WebParameters = _MainObjectSpace.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                If _WebParameters Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                If _WebParameters.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                If _WebParameters.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                If _WebParameters.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")
                ' HR persons are held as User objects. Those without an e-mail address are
                ' skipped.
                For Each _HRPerson As DevExpress.Persistent.BaseImpl.User In _HRPerson_Collection
                    If Not String.IsNullOrEmpty(_HRPerson.Email) Then
                        ' Each recipient is sent inside its own Try, so one failed address is
                        ' logged and the rest are still mailed.
                        Try
                            Using _Mailmessage As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
                            Using _client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient(_WebParameters.SMTPHost)

                            _Mailmessage.From = New System.Net.Mail.MailAddress(_WebParameters.Email_SupportAdmin)
                            _Mailmessage.To.Add(_HRPerson.Email)
                            _Mailmessage.Subject = String.Format("{0} számú projekt", _CurrentObject.DocumentNumber)
                            _Mailmessage.IsBodyHtml = True
                            _Mailmessage.Body = TryCast(e.PopupWindow.View.SelectedObjects(0), ProjectNewEvents).Description

                            _client.Port = CType(_WebParameters.SMTPPort, Integer)
                            _client.Credentials = New System.Net.NetworkCredential(_WebParameters.SMTPUserName, _WebParameters.SMTPPassword)
                            _client.EnableSsl = _WebParameters.EnableSsl
                            _client.Send(_Mailmessage)
                            End Using
                            End Using
                        Catch ex As Exception
                            ' The log is written through a fresh object space and committed there,
                            ' so it is saved independently of the main space's pending events.
                            Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
                            Dim _Stack As System.Diagnostics.StackFrame = New System.Diagnostics.StackFrame
                            Dim _NewLog As ErrorLog = _NewObjectSpace.CreateObject(Of ErrorLog)()
                            _NewLog.Description = ex.Message
                            _NewLog.SubName = _Stack.GetMethod.Name
                            _NewObjectSpace.CommitChanges()
                        End Try
                    End If
                Next
            Catch ex As Exception
                ' Failures in the settings checks end the HR mailing for this run; they are logged
                ' the same way as the per-recipient errors.
                Dim _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
                Dim _Stack As System.Diagnostics.StackFrame = New System.Diagnostics.StackFrame
                Dim _NewLog As ErrorLog = _NewObjectSpace.CreateObject(Of ErrorLog)()
                _NewLog.Description = ex.Message
                _NewLog.SubName = _Stack.GetMethod.Name
                _NewObjectSpace.CommitChanges()
            End Try

            ' Commits the events created in the first loop. The HR mails above create no records.
            _MainObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical,
                        String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Fills the two lists in place from the header's contacts and HR persons and from those of
    ''' every project row. Users go to the first list and HR persons' users to the second, each
    ''' without duplicates.
    ''' </summary>
    Private Sub UsersUppload(ByVal _User_Collection As ArrayList, ByVal _HRPerson_Collection As ArrayList, _ProjectHeader As ProjectHeader)
        ' Contains compares objects with Equals, so a user reached through both the header and a
        ' row is added once.
        For Each _ProjectContacts As ProjectContacts In _ProjectHeader.ProjectContacts
            If _User_Collection.Count = 0 Then
                _User_Collection.Add(_ProjectContacts.Contacts.User)
            Else
                If _User_Collection.Contains(_ProjectContacts.Contacts.User) = False Then
                    _User_Collection.Add(_ProjectContacts.Contacts.User)
                End If
            End If
        Next
        ' HR persons are stored as their User objects, which is how callers read them back.
        For Each _ProjectHRPerson As ProjectHRPerson In _ProjectHeader.ProjectHRPerson
            If _HRPerson_Collection.Count = 0 Then
                _HRPerson_Collection.Add(_ProjectHRPerson.HRPerson.User)
            Else
                If _HRPerson_Collection.Contains(_ProjectHRPerson.HRPerson.User) = False Then
                    _HRPerson_Collection.Add(_ProjectHRPerson.HRPerson.User)
                End If
            End If
        Next
        ' Every row of the header is read here, not only chart-selected rows.
        For Each _ProjectRows As ProjectRows In _ProjectHeader.ProjectRows
            For Each _ProjectRowsContacts As ProjectRowsContacts In _ProjectRows.ProjectRowsContacts
                If _User_Collection.Count = 0 Then
                    _User_Collection.Add(_ProjectRowsContacts.Contacts.User)
                Else
                    If _User_Collection.Contains(_ProjectRowsContacts.Contacts.User) = False Then
                        _User_Collection.Add(_ProjectRowsContacts.Contacts.User)
                    End If
                End If
            Next

            For Each _ProjectRowsHRPerson As ProjectRowsHRPerson In _ProjectRows.ProjectRowsHRPerson
                If _HRPerson_Collection.Count = 0 Then
                    _HRPerson_Collection.Add(_ProjectRowsHRPerson.HRPerson.User)
                Else
                    If _HRPerson_Collection.Contains(_ProjectRowsHRPerson.HRPerson.User) = False Then
                        _HRPerson_Collection.Add(_ProjectRowsHRPerson.HRPerson.User)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same gathering as UsersUppload except that row-level contacts and HR persons come only from
    ''' the rows passed in, typically the chart selection.
    ''' </summary>
    Private Sub UsersUppload_Selected(ByVal _User_Collection As ArrayList, ByVal _HRPerson_Collection As ArrayList, _ProjectRows_Collection As ArrayList, _ProjectHeader As ProjectHeader)
        For Each _ProjectContacts As ProjectContacts In _ProjectHeader.ProjectContacts
            If _User_Collection.Count = 0 Then
                _User_Collection.Add(_ProjectContacts.Contacts.User)
            Else
                If _User_Collection.Contains(_ProjectContacts.Contacts.User) = False Then
                    _User_Collection.Add(_ProjectContacts.Contacts.User)
                End If
            End If

        Next
        For Each _ProjectHRPerson As ProjectHRPerson In _ProjectHeader.ProjectHRPerson
            If _HRPerson_Collection.Count = 0 Then
                _HRPerson_Collection.Add(_ProjectHRPerson.HRPerson.User)
            Else
                If _HRPerson_Collection.Contains(_ProjectHRPerson.HRPerson.User) = False Then
                    _HRPerson_Collection.Add(_ProjectHRPerson.HRPerson.User)
                End If
            End If
        Next

        ' An empty row list leaves only the header-level contacts and HR persons in the lists.
        For Each _ProjectRows As ProjectRows In _ProjectRows_Collection
            For Each _ProjectRowsContacts As ProjectRowsContacts In _ProjectRows.ProjectRowsContacts
                If _User_Collection.Count = 0 Then
                    _User_Collection.Add(_ProjectRowsContacts.Contacts.User)
                Else
                    If _User_Collection.Contains(_ProjectRowsContacts.Contacts.User) = False Then
                        _User_Collection.Add(_ProjectRowsContacts.Contacts.User)
                    End If
                End If
            Next

            For Each _ProjectRowsHRPerson As ProjectRowsHRPerson In _ProjectRows.ProjectRowsHRPerson
                If _HRPerson_Collection.Count = 0 Then
                    _HRPerson_Collection.Add(_ProjectRowsHRPerson.HRPerson.User)
                Else
                    If _HRPerson_Collection.Contains(_ProjectRowsHRPerson.HRPerson.User) = False Then
                        _HRPerson_Collection.Add(_ProjectRowsHRPerson.HRPerson.User)
                    End If
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Sends one HTML mail to the user with the event description as body and the project number in
    ''' the subject; every failure, including missing settings, is written to ErrorLog instead of
    ''' being thrown.
    ''' </summary>
    Private Sub SendEmail(ByVal _Events As Events, _User As DevExpress.Persistent.BaseImpl.User, _ProjectHeader As ProjectHeader)
        Try
            Using _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' The settings are read through a disposable object space, closed when the Using block
            ' ends.
            Dim _WebParameters As WebParameters = _NewObjectSpace.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
            ' Each missing setting raises an exception with its own message, which the catch
            ' stores in the log.
            If _WebParameters Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
            If _WebParameters.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
            If _WebParameters.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
            If _WebParameters.SMTPPort = 0 Then Throw New Exception("*Nincs SMTP port beállítva!")

            ' A user without an e-mail address is skipped without a log entry.
            If Not String.IsNullOrEmpty(_User.Email) Then
                Using _Mailmessage As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
                Using _client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient(_WebParameters.SMTPHost)

                ' The sender is the support-admin address from the settings; the SMTP login comes
                ' from separate settings fields.
                _Mailmessage.From = New System.Net.Mail.MailAddress(_WebParameters.Email_SupportAdmin)
                _Mailmessage.To.Add(_User.Email)
                _Mailmessage.Subject = String.Format("{0} számú projekt", _ProjectHeader.DocumentNumber)
                _Mailmessage.IsBodyHtml = True
                ' The body is sent as HTML, so markup typed into the description is rendered by
                ' the mail client.
                _Mailmessage.Body = _Events.Description

                _client.Port = CType(_WebParameters.SMTPPort, Integer)
                _client.Credentials = New System.Net.NetworkCredential(_WebParameters.SMTPUserName, _WebParameters.SMTPPassword)
                _client.EnableSsl = _WebParameters.EnableSsl
                _client.Send(_Mailmessage)
                End Using
                End Using
            End If
            End Using
        Catch ex As Exception
            ' The error is stored through its own object space and committed immediately,
            ' independent of the caller's uncommitted changes.
            Using _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _Stack As System.Diagnostics.StackFrame = New System.Diagnostics.StackFrame
            Dim _NewLog As ErrorLog = _NewObjectSpace.CreateObject(Of ErrorLog)()
            _NewLog.Description = ex.Message
            ' The StackFrame created here gives the name of the method that creates it, recorded
            ' with the message.
            _NewLog.SubName = _Stack.GetMethod.Name
            _NewObjectSpace.CommitChanges()
            End Using
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the record behind the first selected chart item in a disposable object space and
    ''' commits at once.
    ''' </summary>
    Private Sub aProjectDeleteRow_Execute_1(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProjectDeleteRow.Execute
        Using _NewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _NewObject As ProjectRows
        Dim _item As Long = 0
        If _GanttControl IsNot Nothing Then
            ' Only the first selected item is deleted, even when several are selected.
            _item = _GanttControl.Items.SelectedItem(0)
            Dim _ObjectdId As String = CStr(_GanttControl.Items.CellValue(_item, 0))
            _NewObject = _NewObjectSpace.FindObject(Of ProjectRows)(CriteriaOperator.Parse("Oid=?", _ObjectdId))
            If _NewObject IsNot Nothing Then
                ' Deletion and commit happen in the separate space, outside the view's object
                ' space.
                _NewObjectSpace.Delete(_NewObject)
                _NewObjectSpace.CommitChanges()
            End If
        End If
        End Using
    End Sub

End Class
