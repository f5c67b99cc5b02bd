' Stores a file attached to a Subcontractor, optionally with the connection settings of a
' dashboard database. The IsDashboard flag drives that option in two ways: appearance rules hide
' the five XML fields while it is False, and the required-field rules on those fields apply on
' save only when it is True. OnSaving writes the creation time and the creating user once, on the
' first save, and two appearance rules keep both fields read-only.
Imports System.ComponentModel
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


''' <summary>
''' The criterion "1=1" holds for every object, so ObjectCreated and UserCreated are disabled in
''' every state; only OnSaving writes them.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<Appearance("SubcontractorDocuments - Hide XML properties, when IsDashboard = False", AppearanceItemType.ViewItem, "IsDashboard = False", TargetItems:="XML_ServerName;XML_UserName;XML_DatabaseName;XML_Password;XML_SqlType", Visibility:=ViewItemVisibility.Hide)>
<Appearance("SubcontractorDocuments - ObjectCreated Disable all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("SubcontractorDocuments - UserCreated Disable all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class SubcontractorDocuments
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO runs this only for a newly created object, not for one loaded from the database, so a
    ''' stored IsDashboard value is never reset here, and a new document starts with the XML fields
    ''' hidden.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        IsDashboard = False ' setting default value for property IsDashboard
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so later saves keep the original stamp.
        ' The current user is loaded again by key into this object's own Session, because XPO will
        ' not assign an object that belongs to another session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub


    'MASTER ENTITY
    <Association("Subcontractor-SubcontractorDocuments", GetType(Subcontractor))>
    Public Property Subcontractor As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(value As Subcontractor)
            SetPropertyValue("Subcontractor", _Subcontractor, value)
        End Set
    End Property
    ''' <summary>
    ''' XPO pairs this reference with the collection on Subcontractor through the association name,
    ''' so the name must stay the same on both sides.
    ''' </summary>
    Dim _Subcontractor As Subcontractor

    ''' <summary>
    ''' NonCloneable leaves this value out of a cloned copy, so the copy gets its own stamp at its
    ''' first save.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' Follows the same cloning rule as ObjectCreated and is filled once by OnSaving.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User

    Public Property Group1 As String
        Get
            Return _Group1
        End Get
        Set(value As String)
            SetPropertyValue("Group1", _Group1, value)
        End Set
    End Property
    Private _Group1 As String
    Public Property Group2 As String
        Get
            Return _Group2
        End Get
        Set(value As String)
            SetPropertyValue("Group2", _Group2, value)
        End Set
    End Property
    Private _Group2 As String

    ''' <summary>
    ''' ImmediatePostData sends each change of the flag back at once, so the XML fields appear or
    ''' disappear as soon as the box changes instead of after a save.
    ''' </summary>
    <ImmediatePostData()>
    Public Property IsDashboard As Boolean
        Get
            Return _IsDashboard
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsDashboard", _IsDashboard, value)
        End Set
    End Property
    Private _IsDashboard As Boolean

    ''' <summary>
    ''' This rule applies only in the Save context and only when IsDashboard is True, so with the
    ''' flag False an empty value saves. The other four XML fields follow the same rule.
    ''' </summary>
    <RuleRequiredField("SubcontractorDocuments - XML_ServerName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_ServerName As String
        Get
            Return _XML_ServerName
        End Get
        Set(value As String)
            SetPropertyValue("XML_ServerName", _XML_ServerName, value)
        End Set
    End Property
    Dim _XML_ServerName As String

    <RuleRequiredField("SubcontractorDocuments - XML_UserName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_UserName As String
        Get
            Return _XML_UserName
        End Get
        Set(value As String)
            SetPropertyValue("XML_UserName", _XML_UserName, value)
        End Set
    End Property
    Dim _XML_UserName As String

    <RuleRequiredField("SubcontractorDocuments - XML_DatabaseName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_DatabaseName As String
        Get
            Return _XML_DatabaseName
        End Get
        Set(value As String)
            SetPropertyValue("XML_DatabaseName", _XML_DatabaseName, value)
        End Set
    End Property
    Dim _XML_DatabaseName As String


    ''' <summary>
    ''' PasswordPropertyText masks the value in editors, and ValueConverter passes it through the
    ''' Encryption converter between this property and its column, so the property holds the
    ''' converted-back form.
    ''' </summary>
    <PasswordPropertyText(True)>
    <ValueConverter(GetType(Encryption)), RuleRequiredField("SubcontractorDocuments - XML_Password", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_Password As String
        Get
            Return _XML_Password
        End Get
        Set(value As String)
            SetPropertyValue("XML_Password", _XML_Password, value)
        End Set
    End Property
    Dim _XML_Password As String

    <RuleRequiredField("SubcontractorDocuments - XML_SqlType", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_SqlType As eSQLType
        Get
            Return _XML_SqlType
        End Get
        Set(value As eSQLType)
            SetPropertyValue("XML_SqlType", _XML_SqlType, value)
        End Set
    End Property
    Dim _XML_SqlType As eSQLType


End Class
