' Runs a Gantt planning screen for ProductsGant objects in a WinForms XAF application, built on
' the exg2antt control. When the control's view item is created, the code takes the control and
' fills it through the Refresh action. Refresh first recomputes stored bar dates, then reads the
' rows list view model to choose the control's columns and grouping, and adds one tree item per
' ProductsGantRows with its bars. Rotation edits in the control are written back to the database,
' and column widths are written back to the application model; two popup actions edit the column
' layout and the daily reported quantities. A hidden first column holding each row's Oid string
' links control items to database objects, and the _GantChange flag keeps the write-back handlers
' quiet while the control is being rebuilt.
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.TreeListEditors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports exontrol.EXG2ANTTLib
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Adds the WinForms-only behaviour on top of the shared module controller of the same name: Gantt
''' control handling, column persistence and the report popup. The four actions are declared here,
''' and their handlers are wired through Handles clauses.
''' </summary>
Public Class ProductsGant_VC
    Inherits AlroNix.[Module].ProductsGant_VC

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Set only when the G2antt view item creates its control. Every handler that touches the chart
    ''' checks it or assumes it, so before the control exists the actions do nothing or fail.
    ''' </summary>
    Private _GanttControl As exg2antt
    ''' <summary>
    ''' Index of the hidden column that holds the ProductsGantRows Oid. It is always 0, because that
    ''' column is added first, and every FindItem(…, 0) and CellValue(…, 0) call relies on that
    ''' position.
    ''' </summary>
    Private _ProductGandRowsOidindex As Long = 0
    ''' <summary>
    ''' Scratch list of SISGantColumn values built from the list view model during one refresh. It
    ''' is cleared at the end of the refresh, so each rebuild starts empty and no columns are added
    ''' twice.
    ''' </summary>
    Private _GantItemColumn_Array As ArrayList = New ArrayList
    ''' <summary>
    ''' Receives the DoWork, InitWork and FinalWork events of the base controller while the
    ''' controller is active.
    ''' </summary>
    Private _WaitFormClass As WaitFormClass = New WaitFormClass
    ''' <summary>
    ''' False while the control is being rebuilt, so that Change and LayoutChanged, fired by the
    ''' control's own population and layout, do not write to the database or save the model. It is
    ''' set back to True only after EndUpdate.
    ''' </summary>
    Private _GantChange As Boolean = False
    ''' <summary>
    ''' Oid string of the last focused control item, kept so that selection can be restored after a
    ''' refresh wipes and refills the control.
    ''' </summary>
    Private _FocusedItem As String

    ''' <summary>
    ''' Value type holding one visible model column: its model Id, caption, width, model Index,
    ''' whether it is the group column, and the control column it was placed in. Being a Structure,
    ''' each assignment copies it.
    ''' </summary>
    Structure SISGantColumn
        Dim IsGroupColumn As Boolean
        Dim Index As Long
        Dim ColumnID As String
        Dim Caption As String
        Dim Width As Long
        Dim GantColumnIndex As Long
    End Structure

    ''' <summary>
    ''' Designer constructor: runs the parameterless constructor below, so the actions exist, then
    ''' registers with the given container so the container disposes this controller.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes only the designer container that owns the four actions; base disposal runs in
        ' both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aProductsGant_Refresh = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProductsGant_SetGantItemColumn = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProductsGant_CreateCustomersReport = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProductsGant_OpenProducts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aProductsGant_Refresh
        '
        Me.aProductsGant_Refresh.Caption = "aProductsGant_Refresh"
        Me.aProductsGant_Refresh.Category = "aProductsGant_Refresh"
        Me.aProductsGant_Refresh.ConfirmationMessage = Nothing
        Me.aProductsGant_Refresh.Id = "aProductsGant_Refresh"
        Me.aProductsGant_Refresh.ImageName = Nothing
        Me.aProductsGant_Refresh.Shortcut = Nothing
        Me.aProductsGant_Refresh.Tag = Nothing
        Me.aProductsGant_Refresh.TargetObjectsCriteria = Nothing
        Me.aProductsGant_Refresh.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_Refresh.TargetViewId = Nothing
        Me.aProductsGant_Refresh.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProductsGant_Refresh.ToolTip = Nothing
        Me.aProductsGant_Refresh.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProductsGant_SetGantItemColumn
        '
        Me.aProductsGant_SetGantItemColumn.AcceptButtonCaption = Nothing
        Me.aProductsGant_SetGantItemColumn.CancelButtonCaption = Nothing
        Me.aProductsGant_SetGantItemColumn.Caption = "aProductsGant_SetGantItemColumn"
        Me.aProductsGant_SetGantItemColumn.Category = "aProductsGant_SetGantItemColumn"
        Me.aProductsGant_SetGantItemColumn.ConfirmationMessage = Nothing
        Me.aProductsGant_SetGantItemColumn.Id = "aProductsGant_SetGantItemColumn"
        Me.aProductsGant_SetGantItemColumn.ImageName = Nothing
        Me.aProductsGant_SetGantItemColumn.Shortcut = Nothing
        Me.aProductsGant_SetGantItemColumn.Tag = Nothing
        Me.aProductsGant_SetGantItemColumn.TargetObjectsCriteria = Nothing
        Me.aProductsGant_SetGantItemColumn.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_SetGantItemColumn.TargetViewId = Nothing
        Me.aProductsGant_SetGantItemColumn.ToolTip = Nothing
        Me.aProductsGant_SetGantItemColumn.TypeOfView = Nothing
        '
        'aProductsGant_CreateCustomersReport
        '
        Me.aProductsGant_CreateCustomersReport.AcceptButtonCaption = Nothing
        Me.aProductsGant_CreateCustomersReport.CancelButtonCaption = Nothing
        Me.aProductsGant_CreateCustomersReport.Caption = "aProductsGant_CreateCustomersReport"
        Me.aProductsGant_CreateCustomersReport.Category = "aProductsGant_CreateCustomersReport"
        Me.aProductsGant_CreateCustomersReport.ConfirmationMessage = Nothing
        Me.aProductsGant_CreateCustomersReport.Id = "aProductsGant_CreateCustomersReport"
        Me.aProductsGant_CreateCustomersReport.ImageName = Nothing
        Me.aProductsGant_CreateCustomersReport.Shortcut = Nothing
        Me.aProductsGant_CreateCustomersReport.Tag = Nothing
        Me.aProductsGant_CreateCustomersReport.TargetObjectsCriteria = Nothing
        Me.aProductsGant_CreateCustomersReport.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_CreateCustomersReport.TargetViewId = Nothing
        Me.aProductsGant_CreateCustomersReport.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProductsGant_CreateCustomersReport.ToolTip = Nothing
        Me.aProductsGant_CreateCustomersReport.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProductsGant_OpenProducts
        '
        Me.aProductsGant_OpenProducts.Caption = "aProductsGant_OpenProducts"
        Me.aProductsGant_OpenProducts.Category = "aProductsGant_OpenProducts"
        Me.aProductsGant_OpenProducts.ConfirmationMessage = Nothing
        Me.aProductsGant_OpenProducts.Id = "aProductsGant_OpenProducts"
        Me.aProductsGant_OpenProducts.ImageName = Nothing
        Me.aProductsGant_OpenProducts.Shortcut = Nothing
        Me.aProductsGant_OpenProducts.Tag = Nothing
        Me.aProductsGant_OpenProducts.TargetObjectsCriteria = Nothing
        Me.aProductsGant_OpenProducts.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_OpenProducts.TargetViewId = Nothing
        Me.aProductsGant_OpenProducts.ToolTip = Nothing
        Me.aProductsGant_OpenProducts.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' Each action targets ProductsGant. Refresh and CreateCustomersReport are limited to detail
    ''' views, while SetGantItemColumn and OpenProducts have no view type set.
    ''' </summary>
    Friend WithEvents aProductsGant_Refresh As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProductsGant_SetGantItemColumn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProductsGant_CreateCustomersReport As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProductsGant_OpenProducts As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because it creates the actions in the
    ''' components container that RegisterActions receives.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Setup depends on the view Id: the detail view gets the Gantt hooks, and the embedded rows
    ''' list is made read-only for structure. Every change made here is undone in OnDeactivated
    ''' using the same key.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' These subscriptions are added on each activation and removed in OnDeactivated, so
        ' repeated activations do not stack handlers.
        AddHandler Me.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler Me.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler Me.FinalWork, AddressOf _WaitFormClass.FinalWork

        ' In the detail view, cloning is disabled with an empty-string key, and OnDeactivated
        ' re-enables it with the same key.
        If View.Id = "ProductsGant_DetailView" Then

            'CloneObject Controller letiltása
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Dim _DetailView As DetailView = TryCast(View, DetailView)

            ' The Gantt view item is found by its Id "G2antt". If the layout has no such item, no
            ' control hooks are set and all chart actions stay inert.
            Dim _GanttContolViewItem As ViewItem = _DetailView.FindItem("G2antt")
            If _GanttContolViewItem IsNot Nothing Then
                ' The control does not exist yet at activation, so the hooks on the control itself
                ' wait for ControlCreated.
                AddHandler _GanttContolViewItem.ControlCreated, AddressOf GanttContolViewItem_ControlCreated
                ' The standard Refresh is hooked only when the Gantt item exists, so that it moves
                ' the chart back to today first.
                AddHandler Frame.GetController(Of RefreshController).RefreshAction.Executing, AddressOf RefreshAction_Executing
            End If
        End If

        ' The nested rows list may only be edited in place. Deleting, linking and unlinking,
        ' creating and cloning are all switched off, under the same empty key that OnDeactivated
        ' uses to switch them back on.
        If View.Id = "ProductsGant_ProductsGantRows_ListView" Then

            'Deletion letiltása
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)

            'Tárgyak összekapcsolásának/szétkapcsolásának letiltása
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)

            'Új bejegyzés létrehozásának letiltása
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)

            'CloneObject Controller letiltása
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnActivated: it removes the same handlers and re-enables the same controllers,
    ''' chosen again by the view Id.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Without these removals each new activation would add another subscription, and the wait
        ' form would get each event more than once.
        RemoveHandler Me.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler Me.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler Me.FinalWork, AddressOf _WaitFormClass.FinalWork

        If View.Id = "ProductsGant_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            ' Removed without checking whether the G2antt item existed; in VB, RemoveHandler on a
            ' delegate that was never added has no effect.
            RemoveHandler Frame.GetController(Of RefreshController).RefreshAction.Executing, AddressOf RefreshAction_Executing
        End If

        If View.Id = "ProductsGant_ProductsGantRows_ListView" Then

            'Deletion engedélyezése
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)

            'Tárgyak összekapcsolásának/szétkapcsolásának engedélyezése
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)

            'Új bejegyzés létrehozásának engedélyezése
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)

            'CloneObject Controller újbóli engedélyezése
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Runs once the G2antt item has built its control. The control is assumed to be a
    ''' G2anttUserControl wrapping an exg2antt.
    ''' </summary>
    Private Sub GanttContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim _GanttContolViewItem As ViewItem = TryCast(sender, ViewItem)
        Dim _control As Object = _GanttContolViewItem.Control
        Dim _G2anttUserControl As G2anttUserControl = TryCast(_control, G2anttUserControl)
        ' From here on, _GanttControl is non-null, and the guards in the other handlers let them
        ' run.
        _GanttControl = _G2anttUserControl.Exg2antt
        ' EditClose and SelectionChanged are hooked here, once per control. Change and
        ' LayoutChanged are re-hooked on every refresh instead.
        AddHandler _GanttControl.EditCloseEvent, AddressOf _GanttControl_EditCloseEvent
        AddHandler _GanttControl.SelectionChanged, AddressOf _GanttControl_SelectionChanged
        ' Fires this controller's own Refresh action, so the chart is filled as soon as the
        ' control appears, with no user click.
        Frame.GetController(Of ProductsGant_VC).aProductsGant_Refresh.DoExecute()
    End Sub

    ''' <summary>
    ''' Rebuilds the chart in three phases: it recomputes stored bar dates and commits them, it lays
    ''' out the control's columns from the rows list view model, and then it adds one tree item per
    ''' group value with its ProductsGantRows children and their bars. It uses a private object
    ''' space that is disposed at the end.
    ''' </summary>
    Private Sub aProductsGant_Refresh_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProductsGant_Refresh.Execute
        ' A separate object space, so the date recalculation can be committed without touching
        ' unsaved edits in the view's own object space.
        Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)

        ' The current ProductsGant comes from the selection. The fallback reads the master object
        ' of a nested list's property collection source.
        Dim _ProductsGant As ProductsGant = TryCast(View.SelectedObjects(0), ProductsGant)
        If _ProductsGant Is Nothing Then
            _ProductsGant = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ProductsGant)
        End If

        'Az összes már kész/megrendelt rotáció Töltésének, és Feladásának napjának Mától való beállítása
        Dim _ProductsGantRowsBar As XPCollection(Of ProductsGantRowsBar) = New XPCollection(Of ProductsGantRowsBar)(_objectSpace.Session, CriteriaOperator.Parse("BarType=3"))
        ' Every bar with BarType 3 in the database is restarted at today, as given by
        ' GeneralFunction.GetSQLTime for the session, not only the bars of the current
        ' ProductsGant.
        If _ProductsGantRowsBar.Count > 0 Then
            For Each _ProductsGantRowsBarItem As ProductsGantRowsBar In _ProductsGantRowsBar
                With _ProductsGantRowsBarItem
                    ' The time part is dropped, so the bar starts at midnight of the server's
                    ' current day.
                    .FromDate = GeneralFunction.GetSQLTime(_objectSpace.Session).Date

                    ' When the product has order priorities, the one with the lowest RowIndex sets
                    ' the length in whole weeks. For example, DeadlineWeek 3 gives ToDate =
                    ' FromDate + 21 days.
                    If .ProductsGantRows.Products.CustomersOrderPriority.Count > 0 Then
                        ' The sort is added before index 0 is read, so "first" means lowest
                        ' RowIndex and not load order.
                        .ProductsGantRows.Products.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                        .ToDate = .FromDate.AddDays(.ProductsGantRows.Products.CustomersOrderPriority(0).DeadlineWeek * 7)
                    Else
                        ' With no priorities the bar has zero length, starting and ending today.
                        .ToDate = .FromDate
                    End If
                End With
            Next
        End If
        ' For BarType 0 the start is kept and only the end is recomputed from the row's rotation
        ' in days.
        _ProductsGantRowsBar = New XPCollection(Of ProductsGantRowsBar)(_objectSpace.Session, CriteriaOperator.Parse("BarType=0"))
        If _ProductsGantRowsBar.Count > 0 Then
            For Each _ProductsGantRowsBarItem As ProductsGantRowsBar In _ProductsGantRowsBar
                With _ProductsGantRowsBarItem
                    ' ManualRotation takes precedence: ManualRotation 5 with CalculatedRotation 8
                    ' gives FromDate + 5 days. Only when ManualRotation is 0 or less does
                    ' CalculatedRotation apply, and when both are 0 or less the bar lasts 1 day.
                    If _ProductsGantRowsBarItem.ProductsGantRows.ManualRotation > 0 Then
                        .ToDate = .FromDate.AddDays(_ProductsGantRowsBarItem.ProductsGantRows.ManualRotation)
                    ElseIf _ProductsGantRowsBarItem.ProductsGantRows.CalculatedRotation > 0 Then
                        .ToDate = .FromDate.AddDays(_ProductsGantRowsBarItem.ProductsGantRows.CalculatedRotation)
                    Else
                        .ToDate = .FromDate.AddDays(1)
                    End If
                End With
            Next
        End If
        ' The recalculated dates are committed before the rows are read, so the bars drawn below,
        ' loaded through this same object space, show the new ToDate values.
        _objectSpace.CommitChanges()

        ' The detail view cast and the ListPropertyEditor lookup are not used further in this
        ' method.
        Dim _DetailView As DetailView = TryCast(View, DetailView)
        Dim _ProductsGantRows_ListPropertyEditor As ListPropertyEditor = CType(_DetailView.FindItem("ProductsGantRows"), ListPropertyEditor)
        ' The column layout comes from the application model node of the rows list, so user
        ' changes to that list's columns, and the SetGantItemColumn popup, shape the chart.
        Dim _ProductsGantRows_ListView As IModelListView = CType(CType(Application.Model.Views, IModelNode).GetNode("ProductsGant_ProductsGantRows_ListView"), IModelListView)
        ' With no control yet, or no model node, only the date recalculation above takes effect.
        If _GanttControl IsNot Nothing And _ProductsGantRows_ListView IsNot Nothing Then
            ' Write-back is muted here and turned back on after EndUpdate, because filling cells
            ' fires Change and resizing columns fires LayoutChanged.
            _GantChange = False
            ' Removing before adding keeps exactly one subscription each, even though Refresh runs
            ' many times on the same control.
            RemoveHandler _GanttControl.Change, AddressOf GanttControl_Change
            RemoveHandler _GanttControl.LayoutChanged, AddressOf GanttControl_LayoutChanged
            AddHandler _GanttControl.Change, AddressOf GanttControl_Change
            AddHandler _GanttControl.LayoutChanged, AddressOf GanttControl_LayoutChanged
            With _GanttControl
                ' BeginUpdate pairs with the EndUpdate near the end, so the whole rebuild is drawn
                ' once.
                .BeginUpdate()

                ' Columns are cleared and then re-added from the model, so columns from an earlier
                ' refresh or layout never survive.
                .Columns.Clear()

                ' setup the default grid
                .DrawGridLines = GridLinesEnum.exRowLines

                ' adds an extra line at root
                .LinesAtRoot = LinesAtRootEnum.exGroupLinesAtRoot

                ' shows the expand buttons
                .HasButtons = ExpandButtonEnum.exArrow

                ' shows the hierarchy lines
                .HasLines = HierarchyLineEnum.exSolidLine

                ' Chart setup: a red line marks now, the view opens at today's server date as a
                ' yyyy.MM.dd string, and the top time scale is in weeks starting on Monday.
                With .Chart
                    .MarkNowColor = Color.Red
                    .MarkNowWidth = 3

                    .DrawGridLines = GridLinesEnum.exAllLines
                    .FirstVisibleDate = GeneralFunction.GetSQLTime(_objectSpace.Session).ToString("yyyy.MM.dd")

                    'Ennyit kér mindenesetre a chart, igazítani kell mindenkinek...
                    .PaneWidthRight = 500

                    .FirstWeekDay = WeekDayEnum.exMonday
                    .UnitWidth = 36

                    ' Two header levels. Each level's tooltip is set to its own label.
                    .LevelCount = 2

                    .Level(0).ToolTip = _GanttControl.Chart.Level(0).Label
                    .Level(0).Unit = UnitEnum.exWeek
                    .Level(1).ToolTip = _GanttControl.Chart.Level(1).Label

                    ' The overview strip is shown with zoom always allowed, and bars may be
                    ' linked.
                    .OverviewVisible = OverviewVisibleEnum.exShowAll
                    .AllowOverviewZoom = OverviewZoomEnum.exAlwaysZoom

                    .AllowLinkBars = True

                    ' setup the default chart
                    .PaneWidth(True) = 800
                End With

                ''setup the bars
                Dim _Bars As Bars = .Chart.Bars
                ' Four named bar types are derived from the control's built-in Task, Summary and
                ' Milestone bars. SetItemsAndItemData refers to them by these exact names, so
                ' renaming one here without renaming it there leaves those bars undrawn.
                With _Bars
                    ' adds a task bar based on the default one ( Bars.Task )
                    Dim Accounted As Bar = _Bars.Copy("Task", "Accounted")
                    ' "Accounted": a black-outlined yellow task bar, 18 high. Where bars of the
                    ' same type overlap, their intersection is drawn.
                    With Accounted
                        .Color = Color.Black

                        .Shape = ShapeBarEnum.exShapeSolid

                        .StartShape = ShapeCornerEnum.exShapeIconLeft
                        .EndShape = ShapeCornerEnum.exShapeIconRight

                        .StartColor = Color.LightYellow
                        .EndColor = Color.Yellow

                        .Pattern = &H25

                        .Height = 18

                        .HistogramPattern = &H25
                        .HistogramColor = Color.Yellow

                        .OverlaidType = OverlaidBarsTypeEnum.exOverlaidBarsIntersect
                    End With

                    ' adds a task bar based on the default one ( Bars.Task )
                    Dim Ordered As Bar = _Bars.Copy("Task", "Ordered")
                    ' "Ordered": like Accounted but pink, without the end icons.
                    With Ordered
                        .Color = Color.Black

                        .Shape = ShapeBarEnum.exShapeSolid

                        .StartColor = Color.LightPink
                        .EndColor = Color.Pink

                        .Pattern = &H25

                        .Height = 18

                        .HistogramPattern = &H25
                        .HistogramColor = Color.Pink

                        .OverlaidType = OverlaidBarsTypeEnum.exOverlaidBarsIntersect
                    End With

                    ' adds a sumary bar based on the default one ( Bars.Summary )
                    Dim Reported As Bar = _Bars.Copy("Summary", "Reported")
                    ' "Reported": a green bar derived from Summary, also using the intersect
                    ' overlay rule.
                    With Reported
                        .Color = Color.DarkGray

                        .Shape = ShapeBarEnum.exShapeSolid

                        .StartShape = ShapeCornerEnum.exShapeIconLeft

                        .EndShape = ShapeCornerEnum.exShapeIconRight

                        .HistogramRulerLinesColor = Color.Black

                        .StartColor = Color.DarkGreen
                        .EndColor = Color.LightGreen

                        .Pattern = &H25

                        .Height = 18

                        .HistogramPattern = &H25
                        .HistogramColor = Color.Green

                        .OverlaidType = OverlaidBarsTypeEnum.exOverlaidBarsIntersect
                    End With

                    ' adds a milestone bar based on the default one ( Bars.Milestone )
                    Dim OrderArrive As Bar = _Bars.Copy("Milestone", "OrderArrive")
                    ' "OrderArrive": a milestone marker. SetItemsAndItemData places it at a single
                    ' date.
                    With OrderArrive
                        .StartShape = CType(17, ShapeCornerEnum)

                        .StartColor = Color.IndianRed
                        .EndColor = Color.DarkRed

                        .Color = Color.Black

                        .Pattern = &H805

                        .Shape = ShapeBarEnum.exShapeSolidDown

                        'Ezen értéket adom, mint az alap rész magassága ültetésnél
                        .Height = 18

                        .HistogramPattern = &H805
                        .HistogramColor = Color.Red

                        .OverlaidType = OverlaidBarsTypeEnum.exOverlaidBarsIntersect
                    End With

                End With

                ' Only columns visible in the model (Index other than -1) are collected. Hidden
                ' model columns never become chart columns.
                For Each _ProductsGant_ProductsGantRows_ListViewColumn As IModelColumn In _ProductsGantRows_ListView.Columns
                    If _ProductsGant_ProductsGantRows_ListViewColumn.Index <> -1 Then
                        Dim _SISGantColumn As SISGantColumn = Nothing
                        _SISGantColumn.Caption = _ProductsGant_ProductsGantRows_ListViewColumn.Caption
                        _SISGantColumn.ColumnID = _ProductsGant_ProductsGantRows_ListViewColumn.Id
                        _SISGantColumn.Index = _ProductsGant_ProductsGantRows_ListViewColumn.Index
                        _SISGantColumn.Width = _ProductsGant_ProductsGantRows_ListViewColumn.Width
                        ' Only GroupIndex 0 marks the group column here, while the popup treats
                        ' any GroupIndex other than -1 as grouping. A column grouped at level 1
                        ' alone is therefore shown as a normal column.
                        If _ProductsGant_ProductsGantRows_ListViewColumn.GroupIndex = 0 Then
                            _SISGantColumn.IsGroupColumn = True
                        Else
                            _SISGantColumn.IsGroupColumn = False
                        End If

                        _GantItemColumn_Array.Add(_SISGantColumn)
                    End If
                Next

                ' The first group column found wins. If none exists, _GroupColumn stays at its
                ' default, with an empty ColumnID, and no items are loaded below.
                Dim _GroupColumn As SISGantColumn = Nothing
                For Each _GantItemColumn As SISGantColumn In _GantItemColumn_Array
                    If _GantItemColumn.IsGroupColumn = True Then
                        _GroupColumn = _GantItemColumn
                        Exit For
                    End If
                Next

                Dim _GanttColumnIndex As Integer = 0
                ' The tree's expand buttons and lines are drawn in control column 1, which is the
                ' group column added next.
                .TreeColumnIndex = 1

                ' Control column 0 is the hidden Oid column. Its key "ProductGandRowsOid" is what
                ' SetItemsAndItemData matches to write each row's Oid.
                .Columns.Add(_GanttColumnIndex)
                .Columns(_GanttColumnIndex).Caption = "ProductGandRowsOid"
                .Columns(_GanttColumnIndex).Key = "ProductGandRowsOid"
                .Columns(_GanttColumnIndex).Width = 100
                .Columns(_GanttColumnIndex).Visible = False
                _ProductGandRowsOidindex = _GanttColumnIndex

                _GanttColumnIndex += 1

                ' Control column 1 takes the group column's Id as key and its caption and width.
                .Columns.Add(_GanttColumnIndex)
                .Columns(_GanttColumnIndex).Key = _GroupColumn.ColumnID
                .Columns(_GanttColumnIndex).Caption = _GroupColumn.Caption
                .Columns(_GanttColumnIndex).Width = _GroupColumn.Width
                _GroupColumn.GantColumnIndex = _GanttColumnIndex

                _GanttColumnIndex += 1

                ' Places the other visible columns in model Index order, one per pass. For
                ' example, with Customers grouped at Index 0, Products at Index 1 and
                ' ManualRotation at Index 2, control columns become 0 Oid, 1 Customers, 2 Products
                ' and 3 ManualRotation. The group column is skipped even when its Index matches.
                For i = 0 To _GantItemColumn_Array.Count
                    For Each _GantItemColumn As SISGantColumn In _GantItemColumn_Array
                        Dim _SISGantColumn As SISGantColumn = _GantItemColumn
                        If _SISGantColumn.IsGroupColumn = False And _SISGantColumn.Index = i Then
                            .Columns.Add(_GanttColumnIndex)
                            .Columns(_GanttColumnIndex).Key = _SISGantColumn.ColumnID
                            .Columns(_GanttColumnIndex).Caption = _SISGantColumn.Caption
                            .Columns(_GanttColumnIndex).Width = _SISGantColumn.Width
                            ' Customers and Products cells stay read-only. Every other placed
                            ' column gets a text-style editor, so rotations can be typed in the
                            ' chart.
                            If _SISGantColumn.ColumnID <> "Customers" And _SISGantColumn.ColumnID <> "Products" Then
                                .Columns(_GanttColumnIndex).Editor.EditType = EditTypeEnum.EditType
                            End If

                            ' When grouping by Customers or Products, the group column, looked up
                            ' by its caption, is sorted ascending. This is set again each time a
                            ' column is placed.
                            If _GroupColumn.ColumnID = "Customers" Or _GroupColumn.ColumnID = "Products" Then
                                .Columns(_GroupColumn.Caption).SortOrder = SortOrderEnum.SortAscending
                            End If

                            ' Assigns to the local copy of the structure; the list entry keeps its
                            ' earlier value.
                            _SISGantColumn.GantColumnIndex = _GanttColumnIndex
                            _GanttColumnIndex += 1
                            ' Leaves the inner loop after one match, so each model Index places at
                            ' most one column.
                            Exit For
                        End If
                    Next
                Next

                ' Holds the distinct group values: Customers or Products objects from this
                ' ProductsGant's rows, in first-seen order.
                Dim _ProductsGantRows As ArrayList = New ArrayList
                'Ha van csoportosítás, akkor tölteni kell Ügyfélre vagy/és Termékre, máskülönben megy a hunyorral árbócon
                If Not String.IsNullOrEmpty(_GroupColumn.ColumnID) Then
                    ' Only Customers and Products grouping load rows. With any other group column
                    ' the control keeps its columns but gets no items.
                    Select Case _GroupColumn.ColumnID
                        Case "Customers"
                            ' Collects each distinct customer once, compared by Oid. For example,
                            ' rows for customers A, B and A give the list A, B.
                            For Each _ProductsGantRows_Item As ProductsGantRows In _ProductsGant.ProductsGantRows
                                If _ProductsGantRows.Count = 0 Then
                                    _ProductsGantRows.Add(_ProductsGantRows_Item.Customers)
                                Else
                                    Dim _Add As Boolean = True
                                    For Each _ProductsGantRows_Item2 As Customers In _ProductsGantRows
                                        If _ProductsGantRows_Item.Customers.Oid = _ProductsGantRows_Item2.Oid Then
                                            _Add = False
                                            Exit For
                                        End If
                                    Next

                                    If _Add Then
                                        _ProductsGantRows.Add(_ProductsGantRows_Item.Customers)
                                    End If
                                End If
                            Next

                            Dim _Column As Column = Nothing
                            For Each _Column_Item As Column In _GanttControl.Columns
                                If _Column_Item.Key = _GroupColumn.ColumnID Then
                                    _Column = _Column_Item
                                    Exit For
                                End If
                            Next

                            If _Column IsNot Nothing Then
                                ' One top-level item per customer, showing the name in bold blue
                                ' HTML. Column 0 of this item stays empty, so the Oid-based
                                ' handlers treat it as "no row selected".
                                For Each _Customers As Customers In _ProductsGantRows
                                    Dim _item As Long = _GanttControl.Items.AddItem()
                                    _GanttControl.Items.CellValue(_item, _Column.Index) = "<b><fgcolor=0000FF>" & _Customers.FullName & "</fgcolor></b>"
                                    _GanttControl.Items.CellValueFormat(_item, _Column.Index) = ValueFormatEnum.exHTML

                                    ' GetObject brings the customer and the ProductsGant into this
                                    ' object space before they are used as criteria parameters.
                                    ' The query returns only this ProductsGant's rows for that
                                    ' customer.
                                    Dim _ProductsGantRows2 As XPCollection(Of ProductsGantRows) = New XPCollection(Of ProductsGantRows)(_objectSpace.Session, CriteriaOperator.Parse("Customers=? AND ProductsGant=?", _objectSpace.GetObject(_Customers), _objectSpace.GetObject(_ProductsGant)))
                                    For Each _ProductsGantRows_Item As ProductsGantRows In _ProductsGantRows2
                                        ' Searches the hidden Oid column. A result of 0 means the
                                        ' row is not in the control yet, and only then is a child
                                        ' added, so no row appears twice.
                                        Dim _child As Long = _GanttControl.Items.FindItem(_ProductsGantRows_Item.Oid.ToString, 0)
                                        If _child = 0 Then
                                            ' The child is inserted under the customer item with
                                            ' an empty caption. Its cells and bars are filled by
                                            ' SetItemsAndItemData.
                                            _child = .Items.InsertItem(_item, "")
                                            .Items.ExpandItem(_child) = True
                                            SetItemsAndItemData(_child, _ProductsGantRows_Item)
                                        End If
                                    Next

                                    _GanttControl.Items.ExpandItem(_item) = True
                                Next
                            End If
                        ' Same as the Customers branch, but the parent item shows the product's
                        ' ShortName as plain text, and items are not explicitly expanded.
                        Case "Products"
                            For Each _ProductsGantRows_Item As ProductsGantRows In _ProductsGant.ProductsGantRows
                                If _ProductsGantRows.Count = 0 Then
                                    _ProductsGantRows.Add(_ProductsGantRows_Item.Products)
                                Else
                                    Dim _Add As Boolean = True
                                    For Each _ProductsGantRows_Item2 As Products In _ProductsGantRows
                                        If _ProductsGantRows_Item.Products.Oid = _ProductsGantRows_Item2.Oid Then
                                            _Add = False
                                            Exit For
                                        End If
                                    Next

                                    If _Add Then
                                        _ProductsGantRows.Add(_ProductsGantRows_Item.Products)
                                    End If
                                End If
                            Next

                            Dim _Column As Column = Nothing
                            For Each _Column_Item As Column In _GanttControl.Columns
                                If _Column_Item.Key = _GroupColumn.ColumnID Then
                                    _Column = _Column_Item
                                    Exit For
                                End If
                            Next

                            If _Column IsNot Nothing Then
                                For Each _Products As Products In _ProductsGantRows
                                    Dim _item As Long = _GanttControl.Items.AddItem()
                                    _GanttControl.Items.CellValue(_item, _Column.Index) = _Products.ShortName

                                    Dim _ProductsGantRows2 As XPCollection(Of ProductsGantRows) = New XPCollection(Of ProductsGantRows)(_objectSpace.Session, CriteriaOperator.Parse("Products=? AND ProductsGant=?", _objectSpace.GetObject(_Products), _objectSpace.GetObject(_ProductsGant)))
                                    For Each _ProductsGantRows_Item As ProductsGantRows In _ProductsGantRows2
                                        Dim _child As Long = _GanttControl.Items.FindItem(_ProductsGantRows_Item.Oid.ToString, 0)
                                        If _child = 0 Then
                                            _child = _GanttControl.Items.InsertItem(_item, "")
                                            SetItemsAndItemData(_child, _ProductsGantRows_Item)
                                        End If
                                    Next
                                Next
                            End If
                    End Select
                End If

                ' Reselects the row focused before the rebuild. Because the rebuild creates new
                ' items, the item is found again by its Oid string in column 0.
                If Not String.IsNullOrEmpty(_FocusedItem) Then
                    Dim _FocusedGanttItem As Long = _GanttControl.Items.FindItem(_FocusedItem, 0)
                    If _FocusedGanttItem > 0 Then
                        .Items.SelectItem(_FocusedGanttItem) = True
                    End If
                End If

                ' Closes the BeginUpdate above. Only after this is _GantChange set, so the layout
                ' events that EndUpdate raises are not saved.
                .EndUpdate()
                ' Cleared so that the next refresh, which appends to this list again, does not
                ' carry over this refresh's columns.
                Me._GantItemColumn_Array.Clear()
                _GantChange = True
            End With
        End If
        ' Disposed even when the control branch was skipped. The objects read from it are not used
        ' after this point.
        _objectSpace.Dispose()
    End Sub

    ''' <summary>
    ''' Loops over the row's bars without acting on them, and is not called in this class.
    ''' </summary>
    Private Sub SetItemBars(ByVal _item As Long, ByVal _ProductsGantRows As ProductsGantRows)
        For Each _ProductsGantRowsBar As ProductsGantRowsBar In _ProductsGantRows.ProductsGantRowsBar
        Next
    End Sub

    ''' <summary>
    ''' Builds the popup list for column layout. Each column of the rows list view model, hidden
    ''' ones included, becomes an unsaved ProductsGant_SetGantItemColumn_PopUp object in a new
    ''' object space.
    ''' </summary>
    Private Sub aProductsGant_SetGantItemColumn_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aProductsGant_SetGantItemColumn.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)

        Dim _CollectionSource As CollectionSource = New CollectionSource(_objectSpace, GetType(ProductsGant_SetGantItemColumn_PopUp))
        Dim _ProductsGantRows_ListView As IModelListView = CType(CType(Application.Model.Views, IModelNode).GetNode("ProductsGant_ProductsGantRows_ListView"), IModelListView)

        For Each _ModelColumn As IModelColumn In _ProductsGantRows_ListView.Columns
            Dim _ProductsGant_SetGantItemColumn_PopUp As ProductsGant_SetGantItemColumn_PopUp = New ProductsGant_SetGantItemColumn_PopUp(_objectSpace.Session)
            With _ProductsGant_SetGantItemColumn_PopUp
                .ColumnCaption = _ModelColumn.Caption
                ' Visible means the model Index is not -1. Hidden columns appear with IsVisable
                ' False and Index -1.
                If _ModelColumn.Index <> -1 Then
                    .IsVisable = True
                Else
                    .IsVisable = False
                End If
                .Index = _ModelColumn.Index
                ' Any GroupIndex other than -1 counts as grouping here, and the raw GroupIndex is
                ' copied too, so the Execute handler can write it back.
                If _ModelColumn.GroupIndex <> -1 Then
                    .IsGroupColumn = True
                Else
                    .IsGroupColumn = False
                End If
                .Width = _ModelColumn.Width
                .GroupIndex = _ModelColumn.GroupIndex
            End With
            _CollectionSource.Add(_ProductsGant_SetGantItemColumn_PopUp)
        Next

        ' The popup view is created without being the root view (the last argument is False).
        e.View = Application.CreateListView("ProductsGant_SetGantItemColumn_PopUp_ListView", _CollectionSource, False)
    End Sub

    ''' <summary>
    ''' Writes the edited popup rows back to the model columns, saves the model, and then copies the
    ''' new widths to the live control's columns. The control's columns and grouping change only at
    ''' the next Refresh.
    ''' </summary>
    Private Sub aProductsGant_SetGantItemColumn_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aProductsGant_SetGantItemColumn.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _ProductsGantRows_ListView As IModelListView = CType(CType(Application.Model.Views, IModelNode).GetNode("ProductsGant_ProductsGantRows_ListView"), IModelListView)

        ' Rows are matched to model columns by caption, not by Id, so two model columns with the
        ' same caption would both be matched to the first one found.
        For Each _ProductsGant_SetGantItemColumn_PopUp As ProductsGant_SetGantItemColumn_PopUp In DirectCast(TryCast(e.PopupWindow.View, ListView).CollectionSource.Collection, System.Collections.IEnumerable)
            For Each _ModelColumn As IModelColumn In _ProductsGantRows_ListView.Columns
                If _ModelColumn.Caption = _ProductsGant_SetGantItemColumn_PopUp.ColumnCaption Then
                    _ModelColumn.Index = _ProductsGant_SetGantItemColumn_PopUp.Index
                    ' A row not marked as group gets GroupIndex -1. A marked row keeps the
                    ' GroupIndex it had when the popup was built.
                    If _ProductsGant_SetGantItemColumn_PopUp.IsGroupColumn = True Then
                        _ModelColumn.GroupIndex = _ProductsGant_SetGantItemColumn_PopUp.GroupIndex
                    Else
                        _ModelColumn.GroupIndex = -1
                    End If
                    _ModelColumn.Width = _ProductsGant_SetGantItemColumn_PopUp.Width
                    Exit For
                End If
            Next
        Next

        ' Saves the changes into the user's model, so the next Refresh, and later sessions, read
        ' the new Index, GroupIndex and Width.
        Application.SaveModelChanges()

        If _GanttControl Is Nothing Then Exit Sub
        _GanttControl.BeginUpdate()
        ' Widths are copied by caption match. The hidden Oid column has no model counterpart and
        ' keeps its width.
        For Each _GanttControlColumn As exontrol.EXG2ANTTLib.Column In _GanttControl.Columns
            For Each _ModelColumn As IModelColumn In _ProductsGantRows_ListView.Columns
                If _ModelColumn.Caption = _GanttControlColumn.Caption Then
                    _GanttControlColumn.Width = _ModelColumn.Width
                End If
            Next
        Next
        _GanttControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Runs when an in-place cell editor closes. It reads the selected row's rotation cells and
    ''' saves them on the matching ProductsGantRows in the view's object space.
    ''' </summary>
    Private Sub _GanttControl_EditCloseEvent(ByVal sender As Object)
        'Ha átírunk egy Rotációt, akkor menjen is vissza szépen...
        Dim _Item As Long = _GanttControl.Items.SelectedItem(0)

        ' Column 0 holds the row's Oid. A group header item has no Oid there, so editing on a
        ' header saves nothing.
        Dim _OidFormGanttItem As String = _GanttControl.Items.CellValue(_GanttControl.Items.SelectedItem(0), 0)
        If Not String.IsNullOrEmpty(_OidFormGanttItem) Then
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _ProductsGantRows As ProductsGantRows = _objectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("Oid=?", _OidFormGanttItem))
            If _ProductsGantRows IsNot Nothing Then
                ' Both rotation columns are written from whatever their cells now hold, not only
                ' the cell that was edited.
                For Each _Column As Column In _GanttControl.Columns
                    Dim _ColumnKey As String = _Column.Key
                    Select Case _ColumnKey
                        Case "ManualRotation"
                            _ProductsGantRows.ManualRotation = _GanttControl.Items.CellValue(_GanttControl.Items.SelectedItem(0), _Column.Index)
                        Case "CalculatedRotation"
                            _ProductsGantRows.CalculatedRotation = _GanttControl.Items.CellValue(_GanttControl.Items.SelectedItem(0), _Column.Index)
                    End Select
                Next
            End If

            ' Commits the view's whole object space, which also stores any other pending edits in
            ' this detail view.
            _objectSpace.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the daily report popup for the customer of the selected chart row. Today's date
    ''' comes from GeneralFunction.GetSQLTime, and the popup shows existing reports for that
    ''' customer and date plus a blank entry for each of the customer's rows.
    ''' </summary>
    Private Sub aProductsGant_CreateCustomersReport_CustomizePopupWindowParams1(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aProductsGant_CreateCustomersReport.CustomizePopupWindowParams
        Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)

        Dim _selectDate As Date = GeneralFunction.GetSQLTime(_objectSpace.Session).Date

        'Ki van választva valami?
        Dim _OidFormGanttItem As String = _GanttControl.Items.CellValue(_GanttControl.Items.SelectedItem(0), 0)
        ' An empty Oid, such as when nothing or only a group header is selected, shows a message
        ' and sets no popup view.
        If String.IsNullOrEmpty(_OidFormGanttItem) Then
            MsgBox("Nincs kiválasztva egyetlen sor sem, nem lehet azonosítani az Ügyfelet!", MsgBoxStyle.OkOnly, "Hiba!")
        Else
            Dim _ProductsGantRows As ProductsGantRows = _objectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("Oid=?", _OidFormGanttItem))

            Dim _CollectionSource As CollectionSource = New CollectionSource(_objectSpace, GetType(ProductsGantCustomersReport))
            ' The criterion is replaced inside a Begin/EndUpdateCriteria pair, so the collection
            ' reloads once.
            _CollectionSource.BeginUpdateCriteria()
            _CollectionSource.Criteria.Clear()

            'A megyarázandó idella lesz úgy minden megjelenítve
            _CollectionSource.Criteria("First") = CriteriaOperator.Parse("GetDate(DateExecution)=? AND Customers.Oid=?", _selectDate.Date, _ProductsGantRows.Customers.Oid)
            _CollectionSource.EndUpdateCriteria()
            'Ahoz hogy mindenkinek feltöltsük, meg kell nézni, hogy az ő soraikban van e az adott dátumra rögzített Mennyiség
            If _GanttControl.Items.SelectedItem(0) > 0 Then
                ' The row query filters by customer only, so rows of the same customer in every
                ' ProductsGant receive a blank entry.
                Dim _ProductsGantRows_Customers As XPCollection(Of ProductsGantRows) = New XPCollection(Of ProductsGantRows)(_objectSpace.Session, CriteriaOperator.Parse("Customers=?", _ProductsGantRows.Customers))
                If _ProductsGantRows_Customers.Count > 0 Then
                    For Each _ProductsGantRows_Customers_Item As ProductsGantRows In _ProductsGantRows_Customers
                        'Tball lesz ő a nulla jó is nem is!
                        Dim _ProductsGantCustomersReport As ProductsGantCustomersReport = New ProductsGantCustomersReport(_objectSpace.Session)
                        ' Each blank entry starts with QTT 0, so the Execute handler ignores it
                        ' unless the user enters a quantity.
                        With _ProductsGantCustomersReport
                            .Customers = _ProductsGantRows_Customers_Item.Customers
                            .Products = _ProductsGantRows_Customers_Item.Products
                            .QTT = 0
                            .DateExecution = _selectDate
                        End With

                        _CollectionSource.Add(_ProductsGantCustomersReport)
                    Next
                End If
            End If

            ' The popup uses the ProductsGantCustomersReport_ListView_PopUp view and is not the
            ' root view.
            e.View = Application.CreateListView("ProductsGantCustomersReport_ListView_PopUp", _CollectionSource, False)
        End If
    End Sub

    ''' <summary>
    ''' For each popup entry with a positive quantity, it stores or updates the report in the view's
    ''' object space and records it as a bar on the matching ProductsGantRows of the current
    ''' ProductsGant. Afterwards every stored report with quantity 0 is deleted.
    ''' </summary>
    Private Sub aProductsGant_CreateCustomersReport_Execute_1(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aProductsGant_CreateCustomersReport.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim _ProductsGant As ProductsGant = TryCast(View.SelectedObjects(0), ProductsGant)

        Dim _Customers As Customers = Nothing
        Dim _Products As Products = Nothing
        Dim _QTT As Double = 0
        Dim _DateExecution As Date = Nothing
        ' Entries with QTT 0 or less are skipped entirely, so blank entries never create reports
        ' or bars.
        For Each _ProductsGantCustomersReport As ProductsGantCustomersReport In DirectCast(TryCast(e.PopupWindow.View, ListView).CollectionSource.Collection, System.Collections.IEnumerable)
            If _ProductsGantCustomersReport.QTT > 0 Then
                ' A report is identified by customer, product and exact DateExecution. A match has
                ' its quantity overwritten instead of getting a duplicate.
                Dim _ProductsGantCustomersReport2 As ProductsGantCustomersReport = _objectSpace.FindObject(Of ProductsGantCustomersReport)(CriteriaOperator.Parse("Customers=? AND Products=? AND DateExecution=?", _objectSpace.GetObject(_ProductsGantCustomersReport.Customers), _objectSpace.GetObject(_ProductsGantCustomersReport.Products), _ProductsGantCustomersReport.DateExecution))
                If _ProductsGantCustomersReport2 Is Nothing Then
                    _ProductsGantCustomersReport2 = New ProductsGantCustomersReport(_objectSpace.Session)
                    _ProductsGantCustomersReport2.Customers = _objectSpace.GetObject(_ProductsGantCustomersReport.Customers)
                    _ProductsGantCustomersReport2.Products = _objectSpace.GetObject(_ProductsGantCustomersReport.Products)
                    _ProductsGantCustomersReport2.QTT = _objectSpace.GetObject(_ProductsGantCustomersReport.QTT)
                    _ProductsGantCustomersReport2.DateExecution = _objectSpace.GetObject(_ProductsGantCustomersReport.DateExecution)
                End If
                ' QTT is set for both new and existing reports.
                _ProductsGantCustomersReport2.QTT = _ProductsGantCustomersReport.QTT

                'Ezt a Sort végi megoldást  a módosíthatók része miatt kellett így megcsinálni, nem volt kurva idő, hogy erőforsítsam ezt hitvitákba....
                Dim _ProductsGantRows As ProductsGantRows = _objectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("ProductsGant=? AND Customers.Oid=? AND Products.Oid=?", _ProductsGant, _ProductsGantCustomersReport2.Customers.Oid, _ProductsGantCustomersReport2.Products.Oid))
                ' The bar is attached only if this ProductsGant has a row for that customer and
                ' product. Otherwise only the report is stored.
                If _ProductsGantRows IsNot Nothing Then
                    'Ha jó is van csak nem tud mit csinálni az OS
                    Dim _ProductsGantRowsBar As ProductsGantRowsBar = _objectSpace.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows.Oid=? AND GetDate(FromDate)=? AND BarType=2", _ProductsGantRows.Oid, _ProductsGantCustomersReport.DateExecution.Date))
                    ' A bar is looked up by row, calendar day of FromDate, and BarType 2. If none
                    ' exists, a new one is created. If one exists, its dates and caption are
                    ' updated.
                    If _ProductsGantRowsBar Is Nothing Then
                        _ProductsGantRowsBar = New ProductsGantRowsBar(_objectSpace.Session)
                        With _ProductsGantRowsBar
                            .ProductsGantRows = _ProductsGantRows
                            .FromDate = _ProductsGantCustomersReport.DateExecution

                            'A Kész . rendeltség miatt
                            If _ProductsGantRowsBar.ProductsGantRows.Products.CustomersOrderPriority.Count > 0 Then
                                ' Length rule for this bar: first priority's DeadlineWeek × 7 days
                                ' if any priorities exist, else CalculatedRotation, else
                                ' ManualRotation, else 1 day. Example: QTT 12 on day D with
                                ' DeadlineWeek 2 gives a bar from D to D+14 captioned "12".
                                .ProductsGantRows.Products.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                                .ToDate = .FromDate.AddDays(.ProductsGantRows.Products.CustomersOrderPriority(0).DeadlineWeek * 7)
                            Else
                                ' In this branch CalculatedRotation is checked before
                                ' ManualRotation, the opposite order to the BarType 0
                                ' recalculation in Refresh.
                                If _ProductsGantRowsBar.ProductsGantRows.CalculatedRotation > 0 Then
                                    .ToDate = .FromDate.AddDays(.ProductsGantRows.CalculatedRotation)
                                ElseIf _ProductsGantRowsBar.ProductsGantRows.ManualRotation > 0 Then
                                    .ToDate = .FromDate.AddDays(.ProductsGantRows.ManualRotation)
                                Else
                                    .ToDate = .FromDate.AddDays(1)
                                End If
                            End If

                            ' New bars are typed eReported, so SetItemsAndItemData draws them with
                            ' the "Reported" bar style.
                            .BarType = eBarType.eReported
                            .Caption = _ProductsGantCustomersReport2.QTT.ToString
                        End With
                    Else
                        ' An existing bar keeps its type and row. Only its span and caption follow
                        ' the new quantity.
                        With _ProductsGantRowsBar
                            .FromDate = _ProductsGantCustomersReport.DateExecution

                            'A Kész . rendeltség miatt
                            If _ProductsGantRowsBar.ProductsGantRows.Products.CustomersOrderPriority.Count > 0 Then
                                .ProductsGantRows.Products.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                                .ToDate = .FromDate.AddDays(.ProductsGantRows.Products.CustomersOrderPriority(0).DeadlineWeek * 7)
                            Else
                                If _ProductsGantRowsBar.ProductsGantRows.CalculatedRotation > 0 Then
                                    .ToDate = .FromDate.AddDays(.ProductsGantRows.CalculatedRotation)
                                ElseIf _ProductsGantRowsBar.ProductsGantRows.ManualRotation > 0 Then
                                    .ToDate = .FromDate.AddDays(.ProductsGantRows.ManualRotation)
                                Else
                                    .ToDate = .FromDate.AddDays(1)
                                End If
                            End If
                            .Caption = _ProductsGantCustomersReport2.QTT.ToString
                        End With
                    End If
                End If
            End If
        Next
        ' The first commit stores reports and bars. The zero-quantity cleanup below needs its own
        ' commit.
        _objectSpace.CommitChanges()

        'Hogy mindig magában az űrlapon csak azt azt . rendeltség legyen, amikor valami történt Munkakiosztással
        Dim _ProductsGantCustomersReport3 As XPCollection(Of ProductsGantCustomersReport) = New XPCollection(Of ProductsGantCustomersReport)(_objectSpace.Session, CriteriaOperator.Parse("QTT='0'"))
        ' Deletes every stored ProductsGantCustomersReport with QTT 0, whatever its customer or
        ' date.
        If _ProductsGantCustomersReport3.Count > 0 Then
            _objectSpace.Delete(_ProductsGantCustomersReport3)
            _objectSpace.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Opens the Products detail view for the product of the selected chart row, in a new object
    ''' space.
    ''' </summary>
    Private Sub aProductsGant_OpenProducts_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProductsGant_OpenProducts.Execute
        If _GanttControl Is Nothing Then Exit Sub
        Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim _ProductsGant As ProductsGant = TryCast(View.SelectedObjects(0), ProductsGant)

        ' Item handle 0 means nothing is selected, and then no view is shown.
        Dim _Item As Long = _GanttControl.Items.SelectedItem(0)
        If _Item > 0 Then
            Dim _OidFormGanttItem As String = _GanttControl.Items.CellValue(_GanttControl.Items.SelectedItem(0), 0)
            ' A group header has no Oid in column 0, so no row is found and no view opens.
            Dim _ProductsGantRows As ProductsGantRows = _objectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("Oid=?", _OidFormGanttItem))
            If _ProductsGantRows IsNot Nothing Then
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "Products_DetailView", True, _ProductsGantRows.Products)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a cell value change in the control. When write-back is enabled, it maps the control
    ''' column to a model column by caption and saves a numeric rotation on the row identified by
    ''' the item's hidden Oid.
    ''' </summary>
    Private Sub GanttControl_Change(ByVal sender As Object, ByVal Item As Integer, ByVal ColIndex As Integer, ByRef NewValue As Object)
        ' While Refresh is filling the control, _GantChange is False, so the cell values it sets
        ' are not written back.
        If _GantChange Then
            Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
            Dim _ProductsGantRows_ListView As IModelListView = CType(CType(Application.Model.Views, IModelNode).GetNode("ProductsGant_ProductsGantRows_ListView"), IModelListView)
            If _GanttControl IsNot Nothing And _ProductsGantRows_ListView IsNot Nothing Then
                Dim _ProductsGant As ProductsGant = TryCast(View.SelectedObjects(0), ProductsGant)

                ' The Oid is read from column 0 of the changed item. For a group header it is
                ' empty, no row is found, and nothing is saved.
                Dim _OidFormGanttItem As String = _GanttControl.Items.CellValue(Item, 0)
                Dim _ProductsGantRows As ProductsGantRows = _objectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("Oid=?", _OidFormGanttItem))
                Dim _ColumnName As String = ""

                If _ProductsGantRows IsNot Nothing Then
                    For Each _ProductsGantRows_ListViewColumn As IModelColumn In _ProductsGantRows_ListView.Columns
                        ' Columns are matched by caption to recover the model Id. If two model
                        ' columns share a caption, the first one wins.
                        If _ProductsGantRows_ListViewColumn.Caption = _GanttControl.Columns(ColIndex).Caption Then
                            _ColumnName = _ProductsGantRows_ListViewColumn.Id
                            Exit For
                        End If
                    Next

                    If Not String.IsNullOrEmpty(_ColumnName) Then
                        ' Numeric input is stored directly. For example, typing "7" in
                        ' ManualRotation sets ManualRotation to 7 and commits.
                        If IsNumeric(NewValue) Then
                            Select Case _ColumnName
                                Case "CalculatedRotation"
                                    _ProductsGantRows.CalculatedRotation = NewValue
                                Case "ManualRotation"
                                    _ProductsGantRows.ManualRotation = NewValue
                            End Select
                        ElseIf _ColumnName = "CalculatedRotation" Or _ColumnName = "ManualRotation" Then
                            ' A rotation that is no number is refused: the cell keeps its value.
                            NewValue = _GanttControl.Items.CellValue(Item, ColIndex)
                        End If
                        ' Commits for any mapped column, even when nothing was assigned, such as
                        ' non-rotation columns.
                        _objectSpace.CommitChanges()
                    End If
                End If
            End If
            ' The private object space is disposed on every path inside the _GantChange branch.
            _objectSpace.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Runs before the standard XAF refresh and moves the chart back to today's server date, so the
    ''' view opens at today again.
    ''' </summary>
    Private Sub RefreshAction_Executing(sender As Object, e As CancelEventArgs)
        If _GanttControl IsNot Nothing Then
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            With _GanttControl
                .BeginUpdate()
                With .Chart
                    ' The same yyyy.MM.dd string format that Refresh uses when the chart is built.
                    .FirstVisibleDate = GeneralFunction.GetSQLTime(_objectSpace.Session).ToString("yyyy.MM.dd")
                End With
                .EndUpdate()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Persists column widths after the user resizes columns. Muted by _GantChange while Refresh
    ''' rebuilds the control.
    ''' </summary>
    Private Sub GanttControl_LayoutChanged(ByVal sender As Object)
        If _GantChange Then
            Dim _DetailView As DetailView = TryCast(View, DetailView)
            Dim _ProductsGantRows_ListPropertyEditor As ListPropertyEditor = CType(_DetailView.FindItem("ProductsGantRows"), ListPropertyEditor)

            Dim _ProductsGantRows_ListView As IModelListView = CType(CType(Application.Model.Views, IModelNode).GetNode("ProductsGant_ProductsGantRows_ListView"), IModelListView)
            ' Widths are matched by model Id against the control column Key, which Refresh set
            ' from the model Id, so this match is exact unlike the caption matches elsewhere.
            For Each _ModelColumn As IModelColumn In _ProductsGantRows_ListView.Columns
                For Each _GanttControl_Columns As exontrol.EXG2ANTTLib.Column In _GanttControl.Columns
                    If _ModelColumn.Id = _GanttControl_Columns.Key Then
                        _ModelColumn.Width = _GanttControl_Columns.Width
                    End If
                Next
            Next

            ' Saves the model, so the next Refresh and later sessions use the resized widths.
            Application.SaveModelChanges()
        End If
    End Sub

    ''' <summary>
    ''' Fills one control item from a ProductsGantRows. Cells are set by control column key, so only
    ''' columns present in the current layout get values, and one bar is drawn per stored
    ''' ProductsGantRowsBar.
    ''' </summary>
    Private Sub SetItemsAndItemData(ByVal _Item As Long, ByVal _ProductsGantRows As ProductsGantRows)
        ' Keys not listed below, such as model columns with other Ids, leave their cells empty.
        For Each _GanttControl_Columns As exontrol.EXG2ANTTLib.Column In _GanttControl.Columns
            Dim _ColumnKey As String = _GanttControl_Columns.Key
            Select Case _ColumnKey
                ' This cell ties the control item to its database row. FindItem and all the Oid
                ' lookups in the handlers depend on it.
                Case "ProductGandRowsOid"
                    _GanttControl.Items.CellValue(_Item, _GanttControl_Columns.Index) = _ProductsGantRows.Oid.ToString
                Case "Customers"
                    _GanttControl.Items.CellValue(_Item, _GanttControl_Columns.Index) = _ProductsGantRows.Customers.FullName
                Case "Products"
                    _GanttControl.Items.CellValue(_Item, _GanttControl_Columns.Index) = _ProductsGantRows.Products.ShortName
                Case "CalculatedRotation"
                    _GanttControl.Items.CellValue(_Item, _GanttControl_Columns.Index) = _ProductsGantRows.CalculatedRotation
                Case "ManualRotation"
                    _GanttControl.Items.CellValue(_Item, _GanttControl_Columns.Index) = _ProductsGantRows.ManualRotation
            End Select
        Next

        ' Each stored bar becomes one chart bar, styled by the four bar types defined in Refresh.
        ' Bar types outside these four are not drawn.
        For Each _ProductsGantRowsBar As ProductsGantRowsBar In _ProductsGantRows.ProductsGantRowsBar
            ' A fresh GUID key per bar keeps several bars on the same item apart, and the ItemBar
            ' calls below address each bar by that key.
            Dim _BarKey As String = Guid.NewGuid.ToString
            Select Case _ProductsGantRowsBar.BarType
                Case eBarType.eAccounted
                    ' The bar spans FromDate to ToDate with the stored caption as its text.
                    _GanttControl.Items.AddBar(_Item, "Accounted", _ProductsGantRowsBar.FromDate, _ProductsGantRowsBar.ToDate, _BarKey, _ProductsGantRowsBar.Caption)

                    ' Every drawn bar is locked against resizing and moving and shows neither a
                    ' progress mark nor overlay, because dates come only from the database.
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarResizable) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarMovable) = False

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowProgressMark) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowOverlaid) = False

                Case eBarType.eOrdered
                    _GanttControl.Items.AddBar(_Item, "Ordered", _ProductsGantRowsBar.FromDate, _ProductsGantRowsBar.ToDate, _BarKey, _ProductsGantRowsBar.Caption)

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarResizable) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarMovable) = False

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowProgressMark) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowOverlaid) = False

                Case eBarType.eReported
                    _GanttControl.Items.AddBar(_Item, "Reported", _ProductsGantRowsBar.FromDate, _ProductsGantRowsBar.ToDate, _BarKey, _ProductsGantRowsBar.Caption)

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarResizable) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarMovable) = False

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowProgressMark) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowOverlaid) = False

                Case eBarType.eOrderArrive
                    ' An order-arrival marker uses ToDate as both start and end, so it sits at a
                    ' single point on the bar's end date.
                    _GanttControl.Items.AddBar(_Item, "OrderArrive", _ProductsGantRowsBar.ToDate, _ProductsGantRowsBar.ToDate, _BarKey, _ProductsGantRowsBar.Caption)

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarResizable) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarMovable) = False

                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowProgressMark) = False
                    _GanttControl.Items.ItemBar(_Item, _BarKey, ItemBarPropertyEnum.exBarShowOverlaid) = False
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Tracks focus so Refresh can reselect the same row after rebuilding.
    ''' </summary>
    Private Sub _GanttControl_SelectionChanged(ByVal sender As Object)
        ' Convert.ToString turns an empty cell into an empty string, so focusing a group header
        ' clears the remembered row and no reselection happens.
        _FocusedItem = Convert.ToString(_GanttControl.Items.CellValue(_GanttControl.Items.FocusItem, 0))
    End Sub
End Class
