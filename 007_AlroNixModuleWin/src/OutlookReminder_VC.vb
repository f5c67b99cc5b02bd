Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Outlook
Imports DevExpress.ExpressApp.Xpo
Imports System


''' <summary>
''' Writes the reminder shown in the OutlookReminder_DetailView to an Outlook task whenever one of
''' the three save actions runs, and stores the task's EntryID on the record so later saves update
''' that task.
''' </summary>
Public Class OutlookReminder_VC
    Inherits ViewController
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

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
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "OutlookReminder_DetailView" Then
            ' The same handler runs before Save, Save and Close, and Save and New. OnDeactivated
            ' removes each one with the same delegate, so a reopened view does not write the task
            ' twice.
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf OutlookReminder_DetailView_Save
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf OutlookReminder_DetailView_Save
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Executing, AddressOf OutlookReminder_DetailView_Save
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        If View.Id = "OutlookReminder_DetailView" Then
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf OutlookReminder_DetailView_Save
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf OutlookReminder_DetailView_Save
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Executing, AddressOf OutlookReminder_DetailView_Save
        End If
    End Sub
    Private Sub OutlookReminder_DetailView_Save(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim XPOS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim newApp As New Microsoft.Office.Interop.Outlook.Application()

        Dim omapiNamespace As Microsoft.Office.Interop.Outlook.[NameSpace]
        omapiNamespace = newApp.GetNamespace("MAPI")

        ' Only the first selected object is used. A detail view is expected to have its current
        ' record here.
        Dim CurrentRecord As OutlookReminder = TryCast(Me.View.SelectedObjects(0), OutlookReminder)
        Dim newReminder As TaskItem = Nothing
        ' A stored EntryID reopens the existing task. If the lookup throws, the error is dropped
        ' and a new task is created below.
        If Not String.IsNullOrEmpty(CurrentRecord.TaskEntryID) Then
            Try
                newReminder = CType(omapiNamespace.GetItemFromID(CurrentRecord.TaskEntryID), TaskItem)
            Catch ex As System.Exception
            End Try
        End If
        If newReminder Is Nothing Then
            newReminder = CType(newApp.CreateItem(OlItemType.olTaskItem), TaskItem)
        End If
        omapiNamespace.Logon(System.Reflection.Missing.Value, System.Reflection.Missing.Value, True, True)
        newReminder.ReminderSet = True
        newReminder.Body = CurrentRecord.Body
        ' Only the date part of DueDate is kept, and the time comes from Hours and Minutes. Hours
        ' 14 and Minutes 30 give 14:30:00 on that day. Hours 24 or Minutes 60 roll over into the
        ' next day or hour.
        newReminder.DueDate = CurrentRecord.DueDate.Date.AddHours(CurrentRecord.Hours).AddMinutes(CurrentRecord.Minutes)
        newReminder.ReminderTime = CurrentRecord.ReminderTimeDay
        newReminder.Subject = CurrentRecord.Subject
        newReminder.UnRead = True
        newReminder.Save()
        ' The EntryID is read after Save and is written only when the record had none.
        If String.IsNullOrEmpty(CurrentRecord.TaskEntryID) Then
            CurrentRecord.TaskEntryID = newReminder.EntryID
        End If
        ' This commits during the action's Executing event, before the save action itself runs.
        XPOS.CommitChanges()
    End Sub
End Class
