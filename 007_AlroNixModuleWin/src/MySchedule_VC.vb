Imports System.ComponentModel

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraScheduler
Imports DevExpress.Utils
Imports DevExpress.XtraScheduler.iCalendar
Public Class MySchedule_VC 
    Inherits AlroNix.Module.MySchedule_VC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        RegisterActions(Me.components)
    End Sub

    ''' <summary>
    ''' The contact lead activity list is also handled by SchedulerVC. Both cast its editor to
    ''' SchedulerListEditor.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "MySchedule_ListView" Or View.Id = "Contacts_CRM_Leads_Activity_ListView" Then

            Dim listView As ListView = CType(View, ListView)
            Dim schedulerListEditor As SchedulerListEditor = CType(listView.Editor, SchedulerListEditor)
            Dim scheduler As SchedulerControl = schedulerListEditor.SchedulerControl
            If scheduler IsNot Nothing Then
                ' The day view shows 07:00 to 19:00. Other scheduler views keep their own
                ' defaults.
                scheduler.Views.DayView.VisibleTime = New TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
                ' The work week view gets the same hours, so switching between day and work week
                ' keeps the same visible range.
                CType(scheduler.Views.WorkWeekView, DayView).VisibleTime = New TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
            End If
        End If
    End Sub


End Class
