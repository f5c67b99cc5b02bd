' Links one Subcontractor, one SubcontractorRoles entry and one User in a single row, so each row
' states a role a user holds for a subcontractor. None of the three references has a required
' rule, so any of them may be Nothing when saved. None has an association attribute, so the
' referenced classes get no back-collection from this class. Nothing here stops the same
' combination from being stored twice.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.AuditTrail

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class SubcontractorUserRoles
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Insert your initialization code here
    End Sub

    Public Property Subcontractor As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(value As Subcontractor)
            SetPropertyValue("Subcontractor", _Subcontractor, value)
        End Set
    End Property
    Private _Subcontractor As Subcontractor


    Public Property SubcontractorRoles As SubcontractorRoles
        Get
            Return _SubcontractorRoles
        End Get
        Set(value As SubcontractorRoles)
            SetPropertyValue("SubcontractorRoles", _SubcontractorRoles, value)
        End Set
    End Property
    Private _SubcontractorRoles As SubcontractorRoles


    ''' <summary>
    ''' To find the roles of a user, query this class by User, because User has no collection for
    ''' these rows.
    ''' </summary>
    Public Property User As User
        Get
            Return _User
        End Get
        Set(value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property
    Private _User As User

End Class
