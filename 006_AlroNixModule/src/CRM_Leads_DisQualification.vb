' Non-persistent popup object that carries one choice, an eDisQualificationLeadStatus value.
' CreatableItem(False) and NavigationItem(False) keep it out of the New menu and navigation, so it
' appears only where code opens it.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, CreatableItem(False), NavigationItem(False)> _
<NonPersistent()>
Public Class CRM_Leads_DisQualification
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _DisQualificationLeadStatus As eDisQualificationLeadStatus
    Public Property DisQualificationLeadStatus() As eDisQualificationLeadStatus
        Get
            Return _DisQualificationLeadStatus
        End Get
        Set(ByVal value As eDisQualificationLeadStatus)
            ' SetPropertyValue still raises change notification here even though nothing is
            ' stored, so bound editors see the new status.
            SetPropertyValue(Of eDisQualificationLeadStatus)(NameOf(DisQualificationLeadStatus), _DisQualificationLeadStatus, value)
        End Set
    End Property


End Class
