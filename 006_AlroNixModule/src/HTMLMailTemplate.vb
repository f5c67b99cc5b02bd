' Stored HTML mail template with a state, a short name of up to 255 characters and an unlimited
' body, all three required when saving. OnSaving stamps the creation time and the creating user
' the first time the object is saved, and later saves leave them alone. ContactsProperties is a
' non-persistent scratch value. HTMLMailTemplateVC wraps it in braces and copies it to the
' clipboard for pasting into HTMLBody.
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class HTMLMailTemplate
    Inherits BaseObject

    Private _HTMLMailTemplateState As eHTMLMailTemplateState
    Private _ShortName As String
    Private _HTMLBody As String
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    Private _ContactsProperties As String

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Only a new object gets the stamps, so editing an existing template keeps its original
        ' creator and time.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GetSQLTime(Session)
            ' CurrentUser belongs to the security system's own session, so its key is used to load
            ' the same User into this Session. XPO does not allow a reference to an object from
            ' another session.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    <RuleRequiredField("HTMLMailTemplate-HTMLMailTemplateState", DefaultContexts.Save)>
    Public Property HTMLMailTemplateState() As eHTMLMailTemplateState
        Get
            Return _HTMLMailTemplateState
        End Get
        Set(ByVal value As eHTMLMailTemplateState)
            SetPropertyValue("HTMLMailTemplateState", _HTMLMailTemplateState, value)
        End Set
    End Property
    <SizeAttribute(255), RuleRequiredField("HTMLMailTemplate-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    <SizeAttribute(SizeAttribute.Unlimited), RuleRequiredField("HTMLMailTemplate-HTMLBody", DefaultContexts.Save)>
    Public Property HTMLBody() As String
        Get
            Return _HTMLBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HTMLBody", _HTMLBody, value)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable keeps a copied template from inheriting the original's stamps, so the copy is
    ''' stamped as new on its first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Not saved and hidden from lists. It only carries the text that the copy action picks up.
    ''' </summary>
    <NonPersistent(), VisibleInListView(False), VisibleInLookupListView(False)>
    Public Property ContactsProperties() As String
        Get
            Return _ContactsProperties
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ContactsProperties", _ContactsProperties, value)
        End Set
    End Property
End Class
