' For the selected registry tasks, completes other open tasks of the same registry header that are
' not at the header's current workflow step, then commits once and refreshes the view. Progress is
' reported through three events in order: InitWork once, DoWork per selected task and FinalWork
' after the commit.
Imports DevExpress.ExpressApp

Partial Public Class RepairRegistryVC
    Inherits ViewController

    Public Sub New()
        MyClass.InitializeComponent()
        MyClass.RegisterActions(components)
    End Sub

    Private Sub aRepairRegistryTask_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRepairRegistryTask.Execute
        Dim ObjectSpace_RepairRegistryTask_Execute As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim rTask As RegistryTasks
        Dim rHead As RegistryHeader
        Dim rTask2 As RegistryTasks
        Dim taskArrayList As New ArrayList
        'Do Event to view progress
        taskArrayList.Clear()
        ' Progress runs from 1 in steps of 1 up to the number of selected objects.
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each rTask In View.SelectedObjects
            RaiseEvent DoWork()
            rHead = rTask.RegistryHeader
            ' Selected tasks that are already completed contribute nothing, and their siblings
            ' stay as they are.
            If rTask.Status <> DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                ' Tasks are only collected here, not changed, so every check in this loop sees
                ' statuses as they were before the action ran.
                For Each rTask2 In rHead.RegistryTasks
                    If Not rTask2 Is rTask Then
                        If Not rTask2.CurrentWorkflowSystemSteps Is rHead.CurrentWorkflowSystemSteps Then
                            If Not rTask2.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed Then
                                ' A task can be added twice when several selected tasks share a
                                ' header; completing it twice gives the same result.
                                taskArrayList.Add(rTask2)
                            End If
                        End If
                    End If
                Next
            End If
        Next
        'Completed other form
        For Each rTask2 In taskArrayList
            rTask2.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
            rTask2.Save()
        Next

        ' All collected changes are committed in one call after the loop.
        ObjectSpace_RepairRegistryTask_Execute.CommitChanges()

        RaiseEvent FinalWork()
        View.Refresh()
    End Sub

    ' --- Event: Begin / Process / End ---

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

End Class
