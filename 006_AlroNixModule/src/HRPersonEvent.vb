' A persistent XPO scheduler event that takes everything from the base Event class except its
' resources, which are a collection of HRPerson objects linked through a named association.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' An appointment of employees (the scheduler's event; its resources are HRPerson).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class HRPersonEvent
    Inherits DevExpress.Persistent.BaseImpl.Event

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("HRPersonEvent-HRPerson")>
    Public ReadOnly Property Resources() As XPCollection(Of HRPerson)
        Get
            ' The string given to GetCollection must match this property's name, or XPO cannot
            ' resolve the collection.
            Return GetCollection(Of HRPerson)("Resources")
        End Get
    End Property
End Class
