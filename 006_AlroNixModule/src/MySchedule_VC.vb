Imports DevExpress.ExpressApp

''' <summary>
''' Base of the schedule controllers of the Windows and web modules, which set the visible
''' hours of the scheduler list views (MySchedule_ListView, Contacts_CRM_Leads_Activity_ListView).
''' </summary>
Partial Public Class MySchedule_VC
    Inherits ViewController

    Public Sub New()
        MyBase.New()
    End Sub
End Class
