' Shows desktop pop-up alerts for the signed-in user's open tasks and sends a periodic activity
' ping to a push service. Activation in the main window builds one alert control and three Windows
' Forms timers. A 20-second timer polls HR tasks, alias tasks and CRM lead activity tasks, and
' each pass creates its own object space and unit of work. A 10 ms timer fires once to show tasks
' flagged for log-on, and a 15-minute timer posts the encrypted activity ID. Each alert carries
' its task object in its Tag, and clicking the alert opens that task's detail view, or a dashboard
' view, in a new modal window.
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports System.Reflection
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Public Class AlertWC
    Inherits WindowController

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Shared by every alert pass; it is created in InitAlertControlCore and used by all the alert
    ''' methods and by the click handler.
    ''' </summary>
    Private alertControlCore As AlertControl
    ''' <summary>
    ''' Polling timer for the repeating task alerts; it is switched off while a pass runs.
    ''' </summary>
    Private alertTimerCore As System.Windows.Forms.Timer
    ''' <summary>
    ''' One-shot timer: its first tick disables it, so log-on alerts appear once per activation.
    ''' </summary>
    Private alertTimerCoreLoggedOn As System.Windows.Forms.Timer
    ''' <summary>
    ''' Fires every 15 minutes to send the activity ping.
    ''' </summary>
    Private SISPushActivity As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Delegates to the parameterless constructor so components exist and actions are
        ' registered before the container takes ownership of this controller.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' With the target set to the main window, the controller activates and starts its timers
        ' only for the main window.
        TargetWindowType = WindowType.Main
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Timers tick through the message loop, so alertControlCore exists before any tick handler
        ' uses it, even though the polling timer starts first.
        InitAlertTimerCore()
        InitAlertControlCore()
        InitAlertControlCoreLoggedOn()
        InitSISPushActivity()
    End Sub

    Private Sub InitSISPushActivity()
        SISPushActivity = New System.Windows.Forms.Timer
        AddHandler SISPushActivity.Tick, AddressOf SISPushActivity_Tick
        ' 900000 ms is 15 minutes.
        SISPushActivity.Interval = 900000
        SISPushActivity.Start()
    End Sub
    Protected Overridable Sub InitAlertControlCore()
        alertControlCore = New AlertControl()
        alertControlCore.AllowHtmlText = True
        alertControlCore.AllowHotTrack = True
        AddHandler alertControlCore.AlertClick, AddressOf alertControlCore_AlertClick
    End Sub
    Protected Overridable Sub InitAlertTimerCore()
        alertTimerCore = New System.Windows.Forms.Timer()
        AddHandler alertTimerCore.Tick, AddressOf alertTimerCore_Tick
        ' 20000 ms is 20 seconds. A minute that passes the period test below is seen on about
        ' three ticks, so an alert can show more than once within that minute.
        alertTimerCore.Interval = 20000
        alertTimerCore.Start()
    End Sub
    Protected Overridable Sub InitAlertControlCoreLoggedOn()
        alertTimerCoreLoggedOn = New System.Windows.Forms.Timer
        AddHandler alertTimerCoreLoggedOn.Tick, AddressOf alertTimerCoreLoggedOn_Tick
        ' 10 ms lets the log-on alerts run almost at once, but only after OnActivated has
        ' returned.
        alertTimerCoreLoggedOn.Interval = 10
        alertTimerCoreLoggedOn.Start()
    End Sub
    Private Sub alertTimerCore_Tick(sender As Object, e As EventArgs)
        ' Disabling the timer and enabling it again restarts the interval, so the next tick comes
        ' 20 seconds after the pass ends. The Finally re-enables the timer even when a pass
        ' throws, so polling continues.
        alertTimerCore.Enabled = False
        Try
            ActivateAlert_HRPersonTask()
            ActivateAlert_HRPersonTask_Alias()
            ActivateAlert_CRM_Leads_Activity_Task()
        Finally
            alertTimerCore.Enabled = True
        End Try
    End Sub
    Private Sub alertTimerCoreLoggedOn_Tick(sender As Object, e As EventArgs)
        ' Never re-enabled, so this handler runs once per timer instance.
        alertTimerCoreLoggedOn.Enabled = False
        InitAlartControlLoggedOn()
    End Sub
    ''' <summary>
    ''' Runs two queries for the current user: tasks owned through HRPerson that have an alert
    ''' period, then overdue tasks where the user is HRPersonAlias. The user is found by loading the
    ''' User with the key of SecuritySystem.CurrentUser in this unit of work, then finding the
    ''' HRPerson linked to it.
    ''' </summary>
    Private Sub ActivateAlert_HRPersonTask()
        If Application Is Nothing Then Exit Sub
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _CurrentUserID As User = uow.GetObjectByKey(Of User)(uow.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _CurrentHRPerson As HRPerson = uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _CurrentUserID))
        Dim _HRPersonTasks As XPCollection(Of HRPersonTasks) = New XPCollection(Of HRPersonTasks)(uow, CriteriaOperator.Parse("HRPerson=? and Status in ('InProgress','NotStarted','WaitingForSomeoneElse') and isnull(AlertPeriod)=False", _CurrentHRPerson))
        Dim _ViewHRPersonTasks As HRPersonTasks
        Dim _CurretMinute As Int64 = 0
        If Application Is Nothing Then Exit Sub
        If Application.MainWindow Is Nothing Then Exit Sub
        If Application.MainWindow.Template Is Nothing Then Exit Sub
        Dim _win As System.Windows.Forms.Form = CType(Application.MainWindow.Template, System.Windows.Forms.Form)
        Dim _ViewHRPersonTasksCount As Int64 = 0
        For Each _ViewHRPersonTasks In _HRPersonTasks
            ' Alerts start DateDayBefore days ahead of the due date. With DateDayBefore = 2 and
            ' DueDate on the 10th at 12:00, the test passes from the 8th at 12:00 onward and keeps
            ' passing after the due date.
            If DateTime.Compare(DateAdd(DateInterval.Day, _ViewHRPersonTasks.AlertPeriod.DateDayBefore, GetSQLTime(uow)), _ViewHRPersonTasks.DueDate) >= 0 Then
                ' Repeat period in minutes; for example, PeriodHour 1 and PeriodMinute 30 give 90.
                _CurretMinute = (_ViewHRPersonTasks.AlertPeriod.PeriodHour * 60) + (_ViewHRPersonTasks.AlertPeriod.PeriodMinute)
                If not _CurretMinute > 0 Then Continue For
                ' Only the minute of the hour is tested, and it runs from 0 to 59. A 15-minute
                ' period fires at minutes 0, 15, 30 and 45, while any period of 60 or more fires
                ' only at minute 0.
                If (GetSQLTime(uow).Minute Mod _CurretMinute) = 0 Then
                    ' The task itself is passed as the tag so the click handler can open it.
                    Dim info1 As New AlertInfo("Figyelem !", _ViewHRPersonTasks.Subject, _ViewHRPersonTasks.Description, ImageLoader.Instance.GetImageInfo("BO_Task").Image, _ViewHRPersonTasks)
                    alertControlCore.Show(_win, info1)
                    _ViewHRPersonTasksCount += 1
                End If
            End If
            ' Only shown alerts are counted. The loop stops after the 51st, which caps one pass.
            If _ViewHRPersonTasksCount > 50 Then Exit For
        Next

        ' Overdue means DueDate is before the SQL time. No DateDayBefore window applies here, only
        ' the period test, and the warning image sets these alerts apart.
        _HRPersonTasks = New XPCollection(Of HRPersonTasks)(uow, CriteriaOperator.Parse("HRPersonAlias=? and Status in ('InProgress','NotStarted','WaitingForSomeoneElse') and isnull(AlertPeriod)=False and DueDate<?", _CurrentHRPerson, GetSQLTime(uow)))
        ' Reset so the second list gets its own cap.
        _ViewHRPersonTasksCount = 0
        For Each _ViewHRPersonTasks In _HRPersonTasks
            _CurretMinute = (_ViewHRPersonTasks.AlertPeriod.PeriodHour * 60) + (_ViewHRPersonTasks.AlertPeriod.PeriodMinute)
            If not _CurretMinute > 0 Then Continue For
            If (GetSQLTime(uow).Minute Mod _CurretMinute) = 0 Then
                Dim info1 As New AlertInfo("Figyelem ! Lejárt kiadott feladat !", _ViewHRPersonTasks.Subject, _ViewHRPersonTasks.Description, ImageLoader.Instance.GetImageInfo("warning").Image, _ViewHRPersonTasks)
                alertControlCore.Show(_win, info1)
                _ViewHRPersonTasksCount += 1
            End If
            If _ViewHRPersonTasksCount > 50 Then Exit For
        Next

    End Sub
    ''' <summary>
    ''' Applies the same date-window, period and cap rules as the first HRPersonTask pass, here to
    ''' CRM lead activity tasks owned through HRPerson.
    ''' </summary>
    Private Sub ActivateAlert_CRM_Leads_Activity_Task()
        If Application Is Nothing Then Exit Sub
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _CurrentUserID As User = uow.GetObjectByKey(Of User)(uow.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _CurrentHRPerson As HRPerson = uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _CurrentUserID))
        Dim _HRPersonTasks As XPCollection(Of CRM_Leads_Activity_Task) = New XPCollection(Of CRM_Leads_Activity_Task)(uow, CriteriaOperator.Parse("HRPerson=? and Status in ('InProgress','NotStarted','WaitingForSomeoneElse') and isnull(AlertPeriod)=False", _CurrentHRPerson))
        Dim _ViewHRPersonTasks As CRM_Leads_Activity_Task
        Dim _win As System.Windows.Forms.Form = CType(Application.MainWindow.Template, System.Windows.Forms.Form)
        Dim _ViewHRPersonTasksCount As Int64 = 0
        For Each _ViewHRPersonTasks In _HRPersonTasks
            If DateTime.Compare(DateAdd(DateInterval.Day, _ViewHRPersonTasks.AlertPeriod.DateDayBefore, GetSQLTime(uow)), _ViewHRPersonTasks.DueDate) >= 0 Then
                If _ViewHRPersonTasks.AlertPeriod Is Nothing Then Continue For
                ' The repeat period in minutes is PeriodHour * 60 plus PeriodMinute, as in the HR
                ' pass. A zero period is skipped.
                Dim _CurretMinute As Int64 = (_ViewHRPersonTasks.AlertPeriod.PeriodHour * 60) + (_ViewHRPersonTasks.AlertPeriod.PeriodMinute)
                If Not _CurretMinute > 0 Then Continue For
                If (GetSQLTime(uow).Minute Mod _CurretMinute) = 0 Then
                    Dim info1 As New AlertInfo("Figyelem !", _ViewHRPersonTasks.Subject, _ViewHRPersonTasks.Description, ImageLoader.Instance.GetImageInfo("BO_Task").Image, _ViewHRPersonTasks)
                    alertControlCore.Show(_win, info1)
                    _ViewHRPersonTasksCount += 1
                End If
            End If
            If _ViewHRPersonTasksCount > 50 Then Exit For
        Next
    End Sub
    ''' <summary>
    ''' The Tag holds the task instance from the unit of work that showed the alert. GetObject loads
    ''' that record into the new object space, so the opened view works on it there.
    ''' </summary>
    Private Sub alertControlCore_AlertClick(sender As Object, e As AlertClickEventArgs)
        If Application Is Nothing Then Exit Sub
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _ShowViewParameters As New ShowViewParameters
        Dim _ShowViewSource As New ShowViewSource(Frame, Nothing)
        Dim _object As HRPersonTasks
        _object = TryCast(e.Info.Tag, HRPersonTasks)
        If _object IsNot Nothing Then
            ' Tasks marked IsView open the dashboard named by ViewID instead of the task itself;
            ' an empty ViewID opens nothing.
            If _object.IsView = True Then
                If _object.ViewID <> "" Then
                    _ShowViewParameters.CreatedView = Application.CreateDashboardView(_ObjectSpace, _object.ViewID, True)
                    _ShowViewParameters.NewWindowTarget = NewWindowTarget.Separate
                    _ShowViewParameters.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewModalWindow
                    Application.ShowViewStrategy.ShowView(_ShowViewParameters, _ShowViewSource)
                End If
            Else
                _ShowViewParameters.CreatedView = Application.CreateDetailView(_ObjectSpace, "HRPersonTasks_DetailView", True, _ObjectSpace.GetObject(_object))
                _ShowViewParameters.NewWindowTarget = NewWindowTarget.Separate
                _ShowViewParameters.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewModalWindow
                Application.ShowViewStrategy.ShowView(_ShowViewParameters, _ShowViewSource)
            End If
        End If

        ' CRM lead activity tasks always open their detail view, with no dashboard option.
        Dim _CRM_Leads_Activity_Task As CRM_Leads_Activity_Task
        _CRM_Leads_Activity_Task = TryCast(e.Info.Tag, CRM_Leads_Activity_Task)
        If _CRM_Leads_Activity_Task IsNot Nothing Then
            _ShowViewParameters.CreatedView = Application.CreateDetailView(_ObjectSpace, "CRM_Leads_Activity_Task_DetailView", True, _ObjectSpace.GetObject(_CRM_Leads_Activity_Task))
            _ShowViewParameters.NewWindowTarget = NewWindowTarget.Separate
            _ShowViewParameters.TargetWindow = DevExpress.ExpressApp.TargetWindow.NewModalWindow
            Application.ShowViewStrategy.ShowView(_ShowViewParameters, _ShowViewSource)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other passes, this one has no period test. Every tick shows each alias task that
    ''' is due now or earlier and has AlertPeriodAlias set, up to 51 per pass, so these alerts
    ''' repeat every 20 seconds.
    ''' </summary>
    Private Sub ActivateAlert_HRPersonTask_Alias()
        If Application Is Nothing Then Exit Sub
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _CurrentUserID As User = uow.GetObjectByKey(Of User)(uow.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _CurrentHRPerson As HRPerson = uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _CurrentUserID))
        ' The due-date comparison uses the time from GetSQLTime, as the other passes do.
        Dim _HRPersonTasks As XPCollection(Of HRPersonTasks) = New XPCollection(Of HRPersonTasks)(uow, CriteriaOperator.Parse("DueDate <= ? and HRPersonAlias=? and Status in ('InProgress','NotStarted','WaitingForSomeoneElse') and isnull(AlertPeriodAlias)=False", GetSQLTime(uow), _CurrentHRPerson))
        If Application Is Nothing Then Exit Sub
        If Application.MainWindow Is Nothing Then Exit Sub
        Dim _ViewHRPersonTasks As HRPersonTasks
        Dim _win As System.Windows.Forms.Form = CType(Application.MainWindow.Template, System.Windows.Forms.Form)
        Dim _ViewHRPersonTasksCount As Int64 = 0
        For Each _ViewHRPersonTasks In _HRPersonTasks
            Dim info1 As New AlertInfo("Figyelem !", _ViewHRPersonTasks.Subject, _ViewHRPersonTasks.Description, ImageLoader.Instance.GetImageInfo("BO_Task").Image, _ViewHRPersonTasks)
            alertControlCore.Show(_win, info1)
            _ViewHRPersonTasksCount += 1
            If _ViewHRPersonTasksCount > 50 Then Exit For
        Next


    End Sub
    ''' <summary>
    ''' Shows every task of the current user whose alert type is eOnLoggedOn and whose status is not
    ''' 4, with no count cap. It runs only from the one-shot timer.
    ''' </summary>
    Private Sub InitAlartControlLoggedOn()
        Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _CurrentUserID As User = uow.GetObjectByKey(Of User)(uow.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _CurrentHRPerson As HRPerson = uow.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _CurrentUserID))
        Dim _HRPersonTasks As XPCollection(Of HRPersonTasks) = New XPCollection(Of HRPersonTasks)(uow, CriteriaOperator.Parse("HRPerson=? AND AlertPeriod.AlertType='eOnLoggedOn' AND Status<>4", _CurrentHRPerson))

        If Application Is Nothing Then Exit Sub
        If Application.MainWindow Is Nothing Then Exit Sub
        If Application.MainWindow.Template Is Nothing Then Exit Sub
        Dim _win As System.Windows.Forms.Form = CType(Application.MainWindow.Template, System.Windows.Forms.Form)
        Dim _ViewHRPersonTasks As HRPersonTasks
        For Each _ViewHRPersonTasks In _HRPersonTasks
            Dim info1 As New AlertInfo("Figyelem !", _ViewHRPersonTasks.Subject, _ViewHRPersonTasks.Description, ImageLoader.Instance.GetImageInfo("lock_time").Image, _ViewHRPersonTasks)
            alertControlCore.Show(_win, info1)
        Next


    End Sub
    Private Sub SISPushActivity_Tick(sender As Object, e As EventArgs)
        ' The activity ID is AES-encrypted with the constant key and salt arguments. The result is
        ' then Base64-encoded over its UTF-8 bytes so it can travel as the id query value of a GET
        ' request.
        Dim PostCode As String = GeneralFunction.GLOBAL_ActivityID



        ' Any failure, in encryption or on the network, is caught and ignored, so that ping is
        ' skipped and the next 15-minute tick tries again.
        Try
            PostCode = EncryptDecrypt.AESEncrypt(PostCode, "<AES-KEY>", "<AES-SALT>")
            PostCode = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(PostCode))

            Dim requestUriString As String = "http://push.example/SISChat/SISPushActivitySSL.ashx?id=" & PostCode

            Dim request As HttpWebRequest = TryCast(HttpWebRequest.Create(requestUriString), HttpWebRequest)
            ' The Using blocks close the response and its stream even if reading fails.
            Using resp As HttpWebResponse = TryCast(request.GetResponse, HttpWebResponse)
                Using rd As StreamReader = New StreamReader(resp.GetResponseStream())
                    PostCode = rd.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
        End Try


    End Sub
End Class
