' Persists a named, versioned RTF document body, optionally tied to an HRPerson, with a creation
' stamp and an editable flag. It also defines a non-persistent shape for showing one audited state
' of a body. OnSaving writes ObjectCreated and UserCreated on the first save only, and appearance
' rules keep both read-only in views. AuditTrail reads the audit records of the document.
' RTFDocumentsAuditBody has no storage, so anything put in it lives only in memory.
Imports System.ComponentModel.DataAnnotations.Schema
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo


<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("RTFDocumentsHandler - Disable ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("RTFDocumentsHandler - Disable UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class RTFDocumentsHandler
    Inherits BaseObject
    Private _ShortName As String
    Private _Version As String
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    Private _HRPerson As HRPerson
    Private _DocumentBody As String
    ''' <summary>
    ''' New documents default to editable; a loaded document takes its stored value instead.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' This runs only before the first commit. The user is fetched by key into this session,
        ' because XPO refuses references from another session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    ''' <summary>
    ''' A save is rejected while ShortName is empty. The string id names this rule in validation
    ''' results.
    ''' </summary>
    <RuleRequiredField("RTFDocumentsHandler-ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Version As String
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Version", _Version, value)
        End Set
    End Property

    <NonCloneable()>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property

    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData pushes each editor change to the object at once, so view logic sees the
    ''' new body before saving. Size -1 leaves the text unbounded.
    ''' </summary>
    <Size(-1), ImmediatePostData()>
    Public Property DocumentBody As String
        Get
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentBody", _DocumentBody, value)
        End Set
    End Property

    Public Property IsEditable As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property

    <VisibleInLookupListView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property AuditTrail() As XPCollection(Of DevExpress.Persistent.BaseImpl.AuditDataItemPersistent)
        Get
            ' Queries the audit data items recorded for this object in its own session. The
            ' property is hidden in list and lookup views.
            Return AuditedObjectWeakReference.GetAuditTrail(Session, Me)
        End Get
    End Property

End Class

<DefaultClassOptions>
<NonPersistent>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class RTFDocumentsAuditBody
    Inherits BaseObject
    Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Public Property ModifiedOn As DateTime
    Public Property UserName As String
    <Size(-1)>
    Public Property DocumentBody As String
End Class
