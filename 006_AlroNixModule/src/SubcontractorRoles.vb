' Defines a named role that SubcontractorUserRoles pairs with a subcontractor and a user. Its only
' data is ShortName, which has no validation rule, so empty and repeated names are accepted.
' NavigationItem(False) and CreatableItem(False) keep it out of the navigation menu and out of the
' New action's type list.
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
Public Class SubcontractorRoles
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Insert your initialization code here
    End Sub

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

End Class
