Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Written for the build from its callers (ViewFilterContainerVC): a filter saved under a short
''' name for one list view (ViewID), optionally public, by its user (UserCreated).
''' </summary>
<DefaultProperty("ShortName")> _
Public Class ViewFilterContainerSaved
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ViewID As String
    Public Property ViewID() As String
        Get
            Return _ViewID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ViewID", _ViewID, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _IsPublic As Boolean
    Public Property IsPublic() As Boolean
        Get
            Return _IsPublic
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsPublic", _IsPublic, value)
        End Set
    End Property

    Private _Criteria As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property Criteria() As String
        Get
            Return _Criteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Criteria", _Criteria, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>The user who saved the filter: the Windows ViewFilterContainerVC lists the public filters and the user's own.</summary>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then UserCreated = Session.GetObjectByKey(Of User)(DevExpress.ExpressApp.SecuritySystem.CurrentUserId)
    End Sub
End Class
