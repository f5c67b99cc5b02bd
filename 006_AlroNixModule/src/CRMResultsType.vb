' Persisted lookup record under the CRM navigation group that carries only a short name; the
' setter goes through SetPropertyValue, so XPO marks the object changed and the session saves the
' new name on commit.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRMResultsType
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property
End Class
