' Limits the scheduler's visible hours to 7:00 through 19:00 in the day and work-week views of two
' named list views, after the AlroNix.Module base controller has done its own control setup. The
' container built in InitializeComponent is passed to RegisterActions and disposed with the
' controller.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Web.UI
Imports DevExpress.Web.ASPxScheduler
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Scheduler
Imports DevExpress.ExpressApp.Scheduler.Web
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.XtraScheduler

Public Class MySchedule_VC
    Inherits AlroNix.Module.MySchedule_VC
    Private components As System.ComponentModel.IContainer
    <DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub
    <DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Each matching view must use the scheduler list editor, because the CType calls below
        ' throw InvalidCastException on any other editor.
        If View.Id = "MySchedule_ListView" Or View.Id = "Contacts_CRM_Leads_Activity_ListView" Then
            Dim listView As ListView = CType(View, ListView)
            Dim listEditor As ASPxSchedulerListEditor = CType(listView.Editor, ASPxSchedulerListEditor)
            Dim schedulerControl As ASPxScheduler = listEditor.SchedulerControl
            ' Nothing changes when the editor has no scheduler control yet.
            If schedulerControl IsNot Nothing Then
                ' The interval spans the 7-hour to 19-hour offsets, a 12-hour window; the
                ' work-week view gets the same range.
                schedulerControl.Views.DayView.VisibleTime = New TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
                schedulerControl.Views.WorkWeekView.VisibleTime = New TimeOfDayInterval(New TimeSpan(7, 0, 0), New TimeSpan(19, 0, 0))
            End If
        End If
    End Sub
End Class
