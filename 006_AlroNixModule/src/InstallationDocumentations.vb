' File attachment linked to an installation, carrying a status, two free grouping texts and, when
' flagged as a dashboard, SQL connection details. IsDashboard controls both the UI and validation.
' An appearance rule hides the XML_ fields while IsDashboard is False, and each of those fields is
' required on save only when it is True. Because IsDashboard is posted immediately, the view shows
' or hides the fields as soon as the box is toggled.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraScheduler
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.LookAndFeel
Imports DevExpress.ExpressApp.DemoData
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), _
Appearance("SubcontractorDocuments - Hide XML properties, when IsDashboard = False", AppearanceItemType.ViewItem, "IsDashboard = False", TargetItems:="XML_ServerName;XML_UserName;XML_DatabaseName;XML_Password;XML_SqlType", Visibility:=ViewItemVisibility.Hide)>
    Public Class InstallationDocumentations
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' New attachments start with eCustomers status. Loaded ones keep their stored status, since
    ''' AfterConstruction runs only for newly created objects.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.Status = eInstallationDocumentationStatus.eCustomers
    End Sub
     
    ''' <summary>
    ''' Persistent, with an association name matching Installation.InstallationDocumentations. That
    ''' side is aggregated, so these rows are deleted along with their installation.
    ''' </summary>
    Private _Installation As Installation
    <Persistent, Association("Installation-InstallationDocumentations")>
    Public Property Installation() As Installation
        Get
            Return _Installation
        End Get
        Set(ByVal value As Installation)
            SetPropertyValue("Installation", _Installation, value)
        End Set
    End Property
     
    Private _Status As eInstallationDocumentationStatus
    Public Property Status() As eInstallationDocumentationStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As eInstallationDocumentationStatus)
            SetPropertyValue("Status", _Status, value)
        End Set
    End Property
     
    ''' <summary>
    ''' RowGroup1 and RowGroup2 are plain strings; nothing in this class fills or reads them.
    ''' </summary>
    Private _RowGroup1 As String
    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup1", _RowGroup1, value)
        End Set
    End Property
     
    Private _RowGroup2 As String
    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RowGroup2", _RowGroup2, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData sends each change to the object at once, so the hide rule and the
    ''' conditional required-field checks see the new value before focus leaves the editor.
    ''' </summary>
    Private _IsDashboard As Boolean
    <ImmediatePostData()>
    Public Property IsDashboard() As Boolean
        Get
            Return _IsDashboard
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsDashboard", _IsDashboard, value)
        End Set
    End Property

    ''' <summary>
    ''' TargetCriteria limits the rule to dashboard rows, so ordinary attachments save with these
    ''' fields empty.
    ''' </summary>
    Private _XML_ServerName As String
    <RuleRequiredField("InstallationDocumentations - XML_ServerName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_ServerName() As String
        Get
            Return _XML_ServerName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML_ServerName", _XML_ServerName, value)
        End Set
    End Property

    Private _XML_UserName As String
    <RuleRequiredField("InstallationDocumentations - XML_UserName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_UserName() As String
        Get
            Return _XML_UserName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML_UserName", _XML_UserName, value)
        End Set
    End Property

    Private _XML_DatabaseName As String
    <RuleRequiredField("InstallationDocumentations - XML_DatabaseName", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_DatabaseName() As String
        Get
            Return _XML_DatabaseName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML_DatabaseName", _XML_DatabaseName, value)
        End Set
    End Property

    ''' <summary>
    ''' Masked in editors. The stored form passes through the Encryption value converter when it is
    ''' written to and read from the database, while the property itself holds the unconverted text.
    ''' </summary>
    Private _XML_Password As String
    <PasswordPropertyText(True), ValueConverter(GetType(Encryption)), RuleRequiredField("InstallationDocumentations - XML_Password", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_Password() As String
        Get
            Return _XML_Password
        End Get
        Set(ByVal value As String)
            SetPropertyValue("XML_Password", _XML_Password, value)
        End Set
    End Property

    ''' <summary>
    ''' Required under the same IsDashboard condition as the other connection fields.
    ''' </summary>
    Private _XML_SqlType As eSQLType
    <RuleRequiredField("InstallationDocumentations - XML_SqlType", DefaultContexts.Save, TargetCriteria:="IsDashboard=True")>
    Public Property XML_SqlType() As eSQLType
        Get
            Return _XML_SqlType
        End Get
        Set(ByVal value As eSQLType)
            SetPropertyValue("XML_SqlType", _XML_SqlType, value)
        End Set
    End Property

End Class
