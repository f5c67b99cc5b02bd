' Records one link between a Technologies record and a Customers entry, and is read by the
' Customers property of Technologies. That property queries these rows by their Technologies
' reference and returns each row's Customers. Because the list is rebuilt from these rows on each
' read, adding or deleting a row here is the way to change which customers a technology shows.
' Both references must be set for a validated save.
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
Public Class TechnologiesCustomers
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Insert your initialization code here
    End Sub


    <RuleRequiredField("TechnologiesCustomers - Technologies", DefaultContexts.Save)>
    Public Property Technologies As Technologies
        Get
            Return _Technologies
        End Get
        Set(value As Technologies)
            SetPropertyValue("Technologies", _Technologies, value)
        End Set
    End Property
    Private _Technologies As Technologies

    <RuleRequiredField("TechnologiesCustomers - Customers", DefaultContexts.Save)>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers

End Class
