Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A scheduled activity (appointment); base of the CRM lead activities.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class MySchedule
    Inherits DevExpress.Persistent.BaseImpl.Event

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
End Class
