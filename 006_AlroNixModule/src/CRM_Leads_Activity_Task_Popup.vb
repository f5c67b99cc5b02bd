' Non-persistent form object for entering a task: assignee, event type, subject, due date and
' description. Its auto-properties only hold values in memory for the code that shows and reads
' the popup.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports System.Windows.Forms

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<NonPersistent()>
Public Class CRM_Leads_Activity_Task_Popup
    Inherits BaseObject
    Public Property HRPerson() As HRPerson
    Public Property EventType() As eEventType
    Public Property [Subject]() As String
    ''' <summary>
    ''' This is a non-nullable Date, so it reads Date.MinValue until set.
    ''' </summary>
    Public Property DueDate() As Date
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
End Class
