' Links scheduler appointments added in the contact's lead-activity list to CRM records. Once that
' list's controls exist, the controller subscribes to the scheduler storage's AppointmentInserting
' event. Each inserted appointment then produces a CRM_Leads_Activity for the master Contacts
' object, creating a CRM_Leads for the contact first when it has none. Finally the view's object
' space is committed.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraScheduler
Imports System.ComponentModel
Imports DevExpress.Utils

Public Class SchedulerVC 
    Inherits ViewController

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
	''' <summary>
	''' Holds the scheduler control of the current list view, set in OnViewControlsCreated; it stays
	''' Nothing for other views.
	''' </summary>
	Private scheduler As SchedulerControl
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

	Protected Overrides Sub OnViewControlsCreated()
		MyBase.OnViewControlsCreated()
        ' Only this list view gets the handler; for any other view the scheduler field is left
        ' untouched.
        If View.Id = "Contacts_CRM_Leads_Activity_ListView" Then

			Dim listView As ListView = CType(View, ListView)
			Dim schedulerListEditor As SchedulerListEditor = CType(listView.Editor, SchedulerListEditor)
			scheduler = schedulerListEditor.SchedulerControl
			If scheduler IsNot Nothing Then
				' The storage is cast to SchedulerStorageBase to reach AppointmentInserting, whose
				' arguments carry the persistent object behind the new appointment.
				AddHandler CType(scheduler.Storage, SchedulerStorageBase).AppointmentInserting, AddressOf AppointmentInserting
			End If

        End If
    End Sub

    Public Sub AppointmentInserting(sender As Object, e As PersistentObjectCancelEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim lv As ListView = TryCast(View, ListView)
        ' The list is a nested collection, so its PropertyCollectionSource supplies the master
        ' object. The handler relies on View still being this list view when the event fires.
        Dim datasource As DevExpress.ExpressApp.PropertyCollectionSource = TryCast(lv.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource)
        ' When the master is not a Contacts object, MasterContacts is Nothing and no CRM objects
        ' are created below.
        Dim MasterContacts As Contacts = TryCast(datasource.MasterObject, Contacts)


        Dim user As DevExpress.Persistent.BaseImpl.User = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        If MasterContacts IsNot Nothing Then
            Dim item As Appointment = TryCast(e.Object, Appointment)

            ' A contact without a lead gets one built from its first and last names, the HRPerson
            ' linked to the current user and the CRM_FirstMeet flagged as default for business,
            ' with status newlead.
            If MasterContacts.CRM_Leads Is Nothing Then
                Dim obj As CRM_Leads = Os.CreateObject(Of CRM_Leads)()
                obj.Contacts = MasterContacts
                obj.FirstName = MasterContacts.FirstName
                obj.LastName = MasterContacts.LastName
                obj.HRPerson = Os.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", user))
                obj.CRM_FirstMeet = Os.FindObject(Of CRM_FirstMeet)(CriteriaOperator.Parse("DefaultforBusiness=True"))
                obj.LeadStatus = eLeadStatus.newlead
            End If
            ' The activity is typed Schedule and copies subject, start and end from the inserted
            ' appointment.
            Dim MyE As CRM_Leads_Activity = Os.CreateObject(Of CRM_Leads_Activity)()
            MyE.CRM_Leads = MasterContacts.CRM_Leads
            MyE.EventType = eEventType.Schedule
            MyE.Subject = item.Subject
            MyE.StartOn = item.Start
            MyE.EndOn = item.End

        End If

        ' Commits the view's object space whether or not a master contact was found, so any other
        ' pending changes in that space are saved too.
        Os.CommitChanges()
    End Sub

End Class
