' Adds a persisted ShortName string to the Country type and lists the result under the Customers
' navigation group.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions(), NavigationItem("Customers")> _
Public Class CountryExtend
    Inherits Country
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private fShortName As String
    Public Property ShortName() As String
        Get
            Return fShortName
        End Get
        Set(ByVal Value As String)
            ' SetPropertyValue writes the field and raises the change notice, so the session saves
            ' the new short name.
            SetPropertyValue("ShortName", fShortName, Value)
        End Set
    End Property
End Class
