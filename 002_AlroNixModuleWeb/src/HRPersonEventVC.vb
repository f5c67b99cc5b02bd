' On the subcontractor person-event list view, sets up the web scheduler to show a work week from
' 7:00 to 18:00 and switches off the series, occurrence and list edit actions. OnDeactivated
' switches those actions back on. It also filters the scheduler's resources to HRPerson records
' linked to users of the customer that the current user's contact belongs to. Appointments that
' have an HRPersonTasks record get a task image. OnViewControlsCreated must run first, because it
' fills the editor field and attaches the two handlers that do the filtering and the images.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Web.SystemModule
Imports DevExpress.ExpressApp.Scheduler
Imports DevExpress.ExpressApp.Scheduler.Web
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Web.ASPxScheduler
Imports DevExpress.XtraScheduler
Imports DevExpress.Web
Imports DevExpress.Web.ASPxScheduler.Drawing
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.Module.SIS

Public Class HRPersonEventVC
  Inherits DevExpress.ExpressApp.ViewController

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' Register controller actions
    Me.RegisterActions(Me.components)
  End Sub

  Private _SchedulerListEditor As ASPxSchedulerListEditor
  Protected Overrides Sub OnViewControlsCreated()

    MyBase.OnViewControlsCreated()
    ' All setup is limited to this one view id, so other scheduler views of the same type keep
    ' their defaults; OnDeactivated checks the same id so it only re-enables what was disabled
    ' here.
    If View.Id = "HRPersonEvent_ListView_Subcontractor" Then

      Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

      ' The double cast yields Nothing for any other view or editor kind, so the calls below need
      ' this view to be a list view that uses the scheduler list editor.
      _SchedulerListEditor = TryCast((TryCast(View, DevExpress.ExpressApp.ListView)).Editor, ASPxSchedulerListEditor)
      InitASPxSchedulerControl()

      ' The resource filter runs when the editor builds its resource data source, not now, so it
      ' sees the view's object space and the logged-in user at that moment.
      AddHandler _SchedulerListEditor.ResourceDataSourceCreated, AddressOf _SchedulerListEditor_ResourceDataSourceCreated

      AddHandler _SchedulerListEditor.SchedulerControl.InitAppointmentImages, AddressOf _SchedulerListEditor_SchedulerControl_InitAppointmentImages

    End If
  End Sub
  Private Sub InitASPxSchedulerControl()

    Me._SchedulerListEditor.SchedulerControl.ActiveViewType = SchedulerViewType.WorkWeek
    ' WorkWeekView is cast to DayView to reach VisibleTime; hours 7 to 18 show an 11-hour band of
    ' each day.
    CType(_SchedulerListEditor.SchedulerControl.Views.WorkWeekView, DevExpress.Web.ASPxScheduler.DayView).VisibleTime = New TimeOfDayInterval(TimeSpan.FromHours(7), TimeSpan.FromHours(18))

    Dim editSeriesAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().EditSeriesAction
    ' An action stays inactive while any entry in its Active list is False, so the "" entry set
    ' here must be set back to True under the same key.
    editSeriesAction.Active.SetItemValue("", False)

    Dim openSeriesAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().OpenSeriesAction
    openSeriesAction.Active.SetItemValue("", False)

    Dim restoreOccurrenceAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().RestoreOccurrenceAction
    restoreOccurrenceAction.Active.SetItemValue("", False)

    Dim EditAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of ListViewController)().EditAction
    EditAction.Active.SetItemValue("", False)

  End Sub
  ''' <summary>
  ''' The frame's controllers outlive this view, so the actions switched off above are switched
  ''' back on under the same "" key for the next view.
  ''' </summary>
  Protected Overrides Sub OnDeactivated()
    If View.Id = "HRPersonEvent_ListView_Subcontractor" Then
      Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().EditSeriesAction.Active.SetItemValue("", True)
      Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().OpenSeriesAction.Active.SetItemValue("", True)
      Me.Frame.GetController(Of DevExpress.ExpressApp.Scheduler.Web.SchedulerActionsController)().RestoreOccurrenceAction.Active.SetItemValue("", True)
      Me.Frame.GetController(Of ListViewController)().EditAction.Active.SetItemValue("", True)
    End If
    MyBase.OnDeactivated()
  End Sub
  Private Sub _SchedulerListEditor_ResourceDataSourceCreated(sender As Object, e As ResourceDataSourceCreatedEventArgs)

    Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
    'buscamos solo los Person del Subcontractor al que pertenece el usuario que logea 
    Dim col As DevExpress.Xpo.XPCollection = TryCast((TryCast(e.DataSource, DevExpress.ExpressApp.Web.Editors.WebDataSource)).Collection, DevExpress.Xpo.XPCollection)

    Dim ContactItem As Contacts
    Dim UserCurrent As DevExpress.Persistent.BaseImpl.User

    Dim FoundPerson As HRPerson

    ' The current user is loaded by key through this view's object space so it can serve as a
    ' criteria parameter for objects in the same space.
    UserCurrent = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))

    ContactItem = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", UserCurrent))
    If ContactItem Is Nothing Then
      ' A user without a contact record sees no people.
      If col IsNot Nothing Then
        col.CriteriaString = "1=2"
      End If
      Exit Sub
    End If

    ' The contact's customer defines the group whose people are shown, which includes the current
    ' user's own HRPerson if one exists.
    Dim ContactCustomers As Customers = ContactItem.Customers

    Dim Criteria As String = ""

    ' The loop variable reuses ContactItem; contacts without a user are skipped because they
    ' cannot link to an HRPerson.
    For Each ContactItem In ContactCustomers.Contacts
      If ContactItem.User Is Nothing Then Continue For

      FoundPerson = os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User.Oid=?", ContactItem.User.Oid.ToString))
      If FoundPerson IsNot Nothing Then
        If Criteria = "" Then
          Criteria = "Oid in ('" & FoundPerson.Oid.ToString & "'"
        Else
          Criteria = Criteria & ",'" & FoundPerson.Oid.ToString & "'"
        End If
      End If
    Next
    ' With no matching person the filter becomes "1=2", which no row satisfies, so the scheduler
    ' shows no resources instead of all of them.
    If Criteria = "" Then
      Criteria = "1=2"
    Else
      Criteria = Criteria & ")"
    End If

    ' If the data source is not a WebDataSource over an XPCollection, col is Nothing and the
    ' resources stay unfiltered.
    If col IsNot Nothing Then
      col.CriteriaString = Criteria
    End If

  End Sub

  Private Sub _SchedulerListEditor_SchedulerControl_InitAppointmentImages(ByVal sender As Object, ByVal e As AppointmentImagesEventArgs)

    Dim imageInfo As AppointmentImageInfo = New AppointmentImageInfo()

    Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

    ' The appointment Id is compared as a string with HRPersonEvent; if any task matches, the
    ' appointment gets the BO_Task image.
    Dim HRT As HRPersonTasks = os.FindObject(Of HRPersonTasks)(CriteriaOperator.Parse("HRPersonEvent=?", e.Appointment.Id.ToString))
    If HRT IsNot Nothing Then
      imageInfo.ImageProperties = New ImageProperties("~/Images/BO_Task.png")
      e.ImageInfoList.Add(imageInfo)
    End If

  End Sub

End Class
