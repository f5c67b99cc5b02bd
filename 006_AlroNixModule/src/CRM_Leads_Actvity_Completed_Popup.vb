' Non-persistent popup object that holds only a free-text description in memory while the popup is
' open; its constructor and AfterConstruction just defer to BaseObject.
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
Public Class CRM_Leads_Actvity_Completed_Popup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Unlimited size marks this text as having no length cap.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
End Class
