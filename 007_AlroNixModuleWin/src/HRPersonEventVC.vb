' Sets up DevExpress scheduler list views of HRPersonEvent by limiting which HRPerson resources
' appear, fixing the visible hours and keeping each user's resource filter and active scheduler
' view. When the view's controls are created, the "CurrentUser" view shows only the HRPerson
' linked to the logged-in user. The "All" view instead restores the filter text and view type
' saved in an HRPersonEventCriteria row found by view id and user. The popup action lets the user
' pick HRPersons, writes an Oid filter and saves it into that same row, and deactivation writes
' the current view type back to it.
Imports DevExpress.ExpressApp.Scheduler.Win
Imports System.ComponentModel
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Outlook
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraScheduler.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering


Public Class HRPersonEventVC
    Inherits ViewController
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Offered only on ListViews of HRPersonEvent, as set in InitializeComponent.
    ''' </summary>
    Friend WithEvents aSelectHRPersonToScheduler As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    ''' <summary>
    ''' Holds the scheduler editor of the current view and is reassigned by each branch of
    ''' OnViewControlsCreated and by OnDeactivated.
    ''' </summary>
    Private _SchedulerListEditor As SchedulerListEditor

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSelectHRPersonToScheduler = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aSelectHRPersonToScheduler
        '
        Me.aSelectHRPersonToScheduler.AcceptButtonCaption = Nothing
        Me.aSelectHRPersonToScheduler.CancelButtonCaption = Nothing
        Me.aSelectHRPersonToScheduler.Caption = "aSelect HRPerson To Scheduler"
        Me.aSelectHRPersonToScheduler.ConfirmationMessage = Nothing
        Me.aSelectHRPersonToScheduler.Id = "aSelectHRPersonToScheduler"
        Me.aSelectHRPersonToScheduler.ImageName = Nothing
        Me.aSelectHRPersonToScheduler.Shortcut = Nothing
        Me.aSelectHRPersonToScheduler.Tag = Nothing
        Me.aSelectHRPersonToScheduler.TargetObjectsCriteria = Nothing
        Me.aSelectHRPersonToScheduler.TargetObjectType = GetType(HRPersonEvent)
        Me.aSelectHRPersonToScheduler.TargetViewId = Nothing
        Me.aSelectHRPersonToScheduler.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aSelectHRPersonToScheduler.ToolTip = Nothing
        Me.aSelectHRPersonToScheduler.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'HRPersonEventVC
        '

    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

#Region "Init"
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        If Me.View.Id = "HRPersonEvent_ListView_CurrentUser" Then
            Dim XPOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            _SchedulerListEditor = TryCast(TryCast(Me.View, ListView).Editor, SchedulerListEditor)
            If _SchedulerListEditor IsNot Nothing Then
                InitSchedulerControl(_SchedulerListEditor.SchedulerControl)
                Dim ResourcesDataSource As XPCollection = TryCast(_SchedulerListEditor.ResourcesDataSource, XPCollection)
                ' GetObject loads the current user into this view's object space, so the criteria
                ' compares against an object from the same session.
                Dim xHRPerson As HRPerson = XPOS.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", XPOS.GetObject(SecuritySystem.CurrentUser)))
                If xHRPerson Is Nothing Then
                    ' When the user has no linked HRPerson, "1=2" can never be true, so the
                    ' scheduler shows no resources.
                    ResourcesDataSource.Criteria = CriteriaOperator.Parse("1=2")
                Else
                    ResourcesDataSource.Criteria = New BinaryOperator("Oid", xHRPerson.Oid)
                End If
            End If

        End If


        ' The Like pattern matches every view id starting with "HRPersonEvent_ListView", including
        ' the CurrentUser and All views handled above and below.
        If Me.View.Id Like "HRPersonEvent_ListView*" Then

            _SchedulerListEditor = TryCast(TryCast(Me.View, ListView).Editor, SchedulerListEditor)
            If _SchedulerListEditor IsNot Nothing Then
                ' Subscribes the drawing hook each time this runs for a matching view with a
                ' scheduler editor.
                AddHandler _SchedulerListEditor.SchedulerControl.AppointmentViewInfoCustomizing, AddressOf SchedulerListEditor_SchedulerControl_AppointmentViewInfoCustomizing
            End If

        End If

        If Me.View.Id = "HRPersonEvent_ListView_All" Then
            Dim XPOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            _SchedulerListEditor = TryCast(TryCast(Me.View, ListView).Editor, SchedulerListEditor)
            If _SchedulerListEditor IsNot Nothing Then
                InitSchedulerControl(_SchedulerListEditor.SchedulerControl)
                Dim ResourcesDataSource As XPCollection = TryCast(_SchedulerListEditor.ResourcesDataSource, XPCollection)
                ' Finds the saved row for this view id and the current user's oid; a user who has
                ' never run the popup action has no row, so the default filter and view stay.
                Dim xCurrentUserCriteria As HRPersonEventCriteria = XPOS.FindObject(Of HRPersonEventCriteria)(CriteriaOperator.Parse("ViewID=? and User.Oid=?", View.Id, SecuritySystem.CurrentUser.oid))
                If xCurrentUserCriteria IsNot Nothing Then
                    ' Restores the filter text that the Execute handler stored from
                    ' CriteriaString.
                    ResourcesDataSource.CriteriaString = xCurrentUserCriteria.Criteria
                    ' The view type is stored as a Long, so it is cast back to the scheduler enum
                    ' here; OnDeactivated does the reverse conversion.
                    _SchedulerListEditor.SchedulerControl.ActiveViewType = CType(xCurrentUserCriteria.ActiveViewType, DevExpress.XtraScheduler.SchedulerViewType)
                End If
            End If

        End If


    End Sub
#End Region

    ''' <summary>
    ''' Only the All view saves state, and only when a criteria row already exists, because rows are
    ''' created only by the popup action's Execute handler.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        'Handle Criteria
        If Me.View.Id = "HRPersonEvent_ListView_All" Then
            Dim XPOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            _SchedulerListEditor = TryCast(TryCast(Me.View, ListView).Editor, SchedulerListEditor)
            If _SchedulerListEditor IsNot Nothing Then
                Dim CurrentUserCriteria As HRPersonEventCriteria = XPOS.FindObject(Of HRPersonEventCriteria)(CriteriaOperator.Parse("ViewID=? and User.Oid=?", View.Id, SecuritySystem.CurrentUser.oid))
                If CurrentUserCriteria IsNot Nothing Then
                    CurrentUserCriteria.ActiveViewType = CType(_SchedulerListEditor.SchedulerControl.ActiveViewType, Long)
                    ' Commits the view's own object space, so any other pending changes in it are
                    ' saved too.
                    XPOS.CommitChanges()
                End If
            End If
        End If
        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' Limits DayView and WorkWeekView to 07:00 through 19:00 and stops appointments from being
    ''' dragged between resources.
    ''' </summary>
    Private Sub InitSchedulerControl(_SchedulerControl As SchedulerControl)
        'We can set the VisibleTime for the DayView and WorkWeekView
        _SchedulerControl.Views.DayView.VisibleTime = New DevExpress.XtraScheduler.TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
        _SchedulerControl.Views.WorkWeekView.VisibleTime = New DevExpress.XtraScheduler.TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
        'We can set the OptionsCustomization.AllowAppointmentDragBetweenResources
        _SchedulerControl.OptionsCustomization.AllowAppointmentDragBetweenResources = DevExpress.XtraScheduler.UsedAppointmentType.None
    End Sub

    Private Sub aSelectHRPersonToScheduler_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aSelectHRPersonToScheduler.CustomizePopupWindowParams
        ' The popup list uses a new object space, separate from the view's own, to load HRPersons
        ' for selection.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Dim cs As CollectionSource = New CollectionSource(os, GetType(HRPerson))
        e.View = Application.CreateListView("HRPerson_ListView_Select", cs, False)
    End Sub


    Private Sub aSelectHRPersonToScheduler_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aSelectHRPersonToScheduler.Execute
        Dim XPOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' This local variable hides the class field, so the field is not changed here.
        Dim _SchedulerListEditor As SchedulerListEditor = TryCast(TryCast(Me.View, ListView).Editor, SchedulerListEditor)
        If _SchedulerListEditor IsNot Nothing Then
            'we can only configure the editor if its datasource is an XPCollection
            Dim ResourcesDataSource As XPCollection = TryCast(_SchedulerListEditor.ResourcesDataSource, XPCollection)
            If ResourcesDataSource IsNot Nothing Then
                Dim newOidCollection As Collection = New Collection
                newOidCollection.Clear()
                ' Collects the Oids of the chosen persons; picking two persons with Oids 5 and 9
                ' yields the filter Oid In (5, 9).
                For Each xHRPerson As HRPerson In e.PopupWindow.View.SelectedObjects
                    newOidCollection.Add(xHRPerson.Oid)
                Next
                If newOidCollection.Count > 0 Then
                    ResourcesDataSource.Criteria = New DevExpress.Data.Filtering.InOperator("Oid", newOidCollection)
                Else
                    ' An empty selection removes the filter, so the scheduler shows all resources
                    ' again.
                    ResourcesDataSource.Criteria = Nothing
                End If
                Dim xCurrentUserCriteria As HRPersonEventCriteria = XPOS.FindObject(Of HRPersonEventCriteria)(CriteriaOperator.Parse("ViewID=? and User.Oid=?", View.Id, SecuritySystem.CurrentUser.oid))
                If xCurrentUserCriteria Is Nothing Then
                    ' The first use by a user in a view creates that user's row, which later loads
                    ' of the All view read.
                    xCurrentUserCriteria = XPOS.CreateObject(Of HRPersonEventCriteria)()
                End If
                xCurrentUserCriteria.User = XPOS.FindObject(Of User)(CriteriaOperator.Parse("Oid=?", SecuritySystem.CurrentUser.oid))
                xCurrentUserCriteria.ViewID = View.Id
                ' Saves the filter as text, which is then read back when the All view loads.
                xCurrentUserCriteria.Criteria = ResourcesDataSource.CriteriaString
                XPOS.CommitChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached to every HRPersonEvent_ListView scheduler; it currently changes nothing about how
    ''' appointments are drawn.
    ''' </summary>
    Private Sub SchedulerListEditor_SchedulerControl_AppointmentViewInfoCustomizing(ByVal sender As Object, ByVal e As DevExpress.XtraScheduler.AppointmentViewInfoCustomizingEventArgs)
        ' will be fired before each appointment is drawn; 
    End Sub

End Class
