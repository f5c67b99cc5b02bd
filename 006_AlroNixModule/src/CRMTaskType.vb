' Persisted lookup that pairs an eCRMTaskType category with a short display name; CRMTask refers
' to it through its CRMTaskType property. Both setters go through SetPropertyValue, so the session
' tracks changes and saves them.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRMTaskType
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' If it is never set, the category holds the enum's zero value.
    ''' </summary>
    Private _CRMTaskType As eCRMTaskType
    Public Property CRMTaskType() As eCRMTaskType
        Get
            Return _CRMTaskType
        End Get
        Set(ByVal value As eCRMTaskType)
            SetPropertyValue(Of eCRMTaskType)(NameOf(CRMTaskType), _CRMTaskType, value)
        End Set
    End Property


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
