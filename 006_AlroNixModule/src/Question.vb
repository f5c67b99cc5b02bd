' Defines a persistent support question record that the XAF user interface lists under the Support
' navigation group. The appearance rules hide the description and lock the header fields once
' DocumentNumber holds a value, and they bold active or reactivated questions in list views. On
' the first save, OnSaving stamps the creation time and the creating user, fills the owning user,
' draws a document number from the generator found through SupportNG, and copies the customer from
' the matching contact. Read-only properties supply the caption, the event HTML, a status icon,
' the linked worksheet headers and the list of users offered as responsible.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' DisplayName is the default property, so lookups and captions show the "number, subject" text
''' built further down.
''' </summary>
<DefaultClassOptions, NavigationItem("Support"), DefaultProperty("DisplayName"), ImageName("document_down")>
<Appearance("Hide description in question", AppearanceItemType:="ViewItem", TargetItems:="Description", Visibility:=ViewItemVisibility.Hide, Criteria:="DocumentNumber<>''", Context:="Any")>
<Appearance("Disable properties", AppearanceItemType:="ViewItem", TargetItems:="QuestionStatus;QuestionClosed;IssueType;DocumentNumber;Subject;Attachment;User;ObjectCreated;UserCreated", Enabled:=False, Criteria:="DocumentNumber<>''", Context:="Any")>
<Appearance("Font appearance Question", AppearanceItemType:="ViewItem", Criteria:="QuestionStatus in ('eActive','eReactivated')", Context:="ListView", TargetItems:="*", FontStyle:=Drawing.FontStyle.Bold)>
<Appearance("Question - Hide QuestionInProgressState, when QuestionStatus<>eInProgress (8)", AppearanceItemType:="ViewItem", TargetItems:="QuestionInProgressState", Visibility:=ViewItemVisibility.Hide, Criteria:="QuestionStatus<>8", Context:="Any")>
Public Class Question
    Inherits BaseObject

    Private _QuestionStatus As eQuestionStatus
    Private _QuestionClosed As eQuestionClosed
    Private _IssueType As eIssueType
    Private _DocumentNumber As String
    Private _Subject As String
    Private _Attachment As FileData
    Private _Description As String
    Private _User As User
    Private _UserResponsible As User
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    Private _Customers As Customers
    Private _AliasUser As User
    Private _QuestionInProgressState As QuestionInProgressState

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs only when a new object is created, not when one is loaded. DocumentNumber starts empty,
    ''' so the hide and disable rules do not apply while the question is still being written.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' OnSaving overwrites this with the local Now, so this value is only seen before the first
        ' save.
        ObjectCreated = GeneralFunction.GetSQLTime(Session)
        DocumentNumber = ""
    End Sub

    ''' <summary>
    ''' All of the defaulting below happens only on the first save of the record, so later edits
    ''' never change the creator, number or customer.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = Now
            ' The current security user is fetched again through this object's session, so the
            ' stored reference belongs to the same session as the question.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' User must be filled before the customer lookup below, which reads User.Oid when no
            ' AliasUser is set.
            If User Is Nothing Then
                User = UserCreated
            End If
            ' If no SupportNG record exists, NumberGenerator is Nothing and the number stays
            ' empty, so the fields stay editable after saving. Each read of NumberGenerator runs
            ' its query again.
            If String.IsNullOrEmpty(DocumentNumber) And NumberGenerator IsNot Nothing Then
                ' The generator gets the current year as text and an empty third argument.
                DocumentNumber = NumberGenerator.GetNewNumber(NumberGenerator, Year(Now).ToString, "")
            End If

            ' AliasUser takes precedence over User when choosing the customer. If no contact
            ' matches, Customers keeps any value already set on the question.
            Dim oContacts As Contacts
            If AliasUser IsNot Nothing Then
                oContacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", AliasUser.Oid))
                If oContacts IsNot Nothing Then
                    Customers = oContacts.Customers
                End If
            Else
                oContacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", User.Oid))
                If oContacts IsNot Nothing Then
                    Customers = oContacts.Customers
                End If
            End If

        End If
    End Sub

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property QuestionStatus As eQuestionStatus
        Get
            Return _QuestionStatus
        End Get
        Set(value As eQuestionStatus)
            SetPropertyValue("QuestionStatus", _QuestionStatus, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property QuestionClosed As eQuestionClosed
        Get
            Return _QuestionClosed
        End Get
        Set(value As eQuestionClosed)
            SetPropertyValue("QuestionClosed", _QuestionClosed, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property IssueType As eIssueType
        Get
            Return _IssueType
        End Get
        Set(value As eIssueType)
            SetPropertyValue("IssueType", _IssueType, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    <Size(255), RuleRequiredField("Question-Subject", DefaultContexts.Save)>
    Public Property Subject As String
        Get
            Return _Subject
        End Get
        Set(value As String)
            SetPropertyValue("Subject", _Subject, value)
        End Set
    End Property

    <VisibleInListView(False)>
    Public Property Attachment As FileData
        Get
            Return _Attachment
        End Get
        Set(value As FileData)
            SetPropertyValue("Attachment", _Attachment, value)
        End Set
    End Property

    <EditorAlias("HtmlPropertyEditor"), Size(SizeAttribute.Unlimited), RuleRequiredField("Question-Description", DefaultContexts.Save)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property User As User
        Get
            Return _User
        End Get
        Set(value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property

    ''' <summary>
    ''' The lookup editor takes its choices from the private UserResponsibles collection below, not
    ''' from all users.
    ''' </summary>
    <DataSourceProperty("UserResponsibles")>
    Public Property UserResponsible As User
        Get
            Return _UserResponsible
        End Get
        Set(value As User)
            SetPropertyValue("UserResponsible", _UserResponsible, value)
        End Set
    End Property

    ''' <summary>
    ''' NonCloneable on ObjectCreated and UserCreated leaves them out of a copy, and the copy is
    ''' new, so OnSaving fills them again when it is first saved.
    ''' </summary>
    <NonCloneable, EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor), NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' When set before the first save, this user's contact decides Customers instead of the owning
    ''' User's contact.
    ''' </summary>
    Public Property AliasUser As User
        Get
            Return _AliasUser
        End Get
        Set(value As User)
            SetPropertyValue("AliasUser", _AliasUser, value)
        End Set
    End Property

    Public Property QuestionInProgressState As QuestionInProgressState
        Get
            Return _QuestionInProgressState
        End Get
        Set(value As QuestionInProgressState)
            SetPropertyValue("QuestionInProgressState", _QuestionInProgressState, value)
        End Set
    End Property

    ''' <summary>
    ''' Example: DocumentNumber "Q1" with Subject "Login" gives "Q1, Login"; before a number is
    ''' assigned the text begins with ", ".
    ''' </summary>
    <VisibleInListView(False), VisibleInDetailView(False)>
    Public ReadOnly Property DisplayName As String
        Get
            Return DocumentNumber & ", " & Subject
        End Get
    End Property

    <VisibleInListView(False), Size(SizeAttribute.Unlimited)>
    <EditorAlias(EditorAliases.DefaultPropertyEditor)>
    Public ReadOnly Property HTMLEvents As String
        Get
            Return HTMLModule.CreateHTMLEvents(Me, Session)
        End Get
    End Property

    <VisibleInDetailView(False)>
    Public ReadOnly Property IMG As System.Drawing.Image
        Get
            ' Only eActive selects the "mail2" image; every other status, eReactivated included,
            ' gets "mail".
            If QuestionStatus = eQuestionStatus.eActive Then
                Return ImageLoader.Instance.GetImageInfo("mail2").Image
            Else
                Return ImageLoader.Instance.GetImageInfo("mail").Image
            End If
        End Get
    End Property

    ''' <summary>
    ''' Finds the SupportNG record whose SupportType is 0 and returns its generator, or Nothing when
    ''' there is no such record.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property NumberGenerator As NumberGenerator
        Get
            Dim oSupportNG As SupportNG = Session.FindObject(Of SupportNG)(CriteriaOperator.Parse("SupportType=0"))
            If oSupportNG Is Nothing Then
                Return Nothing
            End If
            Return oSupportNG.NumberGenerator
        End Get
    End Property

    ''' <summary>
    ''' A new collection is built on each read, holding the worksheet headers whose Question points
    ''' to this record.
    ''' </summary>
    <VisibleInListView(False)>
    Public ReadOnly Property WorkSheet_Header As XPCollection(Of WorkSheet_Header)
        Get
            Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("Question.Oid=?", Oid))
        End Get
    End Property

    ''' <summary>
    ''' Builds the candidate list for UserResponsible. A user qualifies by holding the "Supporter"
    ''' role, or by having a contact whose customer is linked to a Subcontractor.
    ''' </summary>
    <Browsable(False), VisibleInListView(False)>
    Private ReadOnly Property UserResponsibles As XPCollection(Of User)
        Get
            ' The first collection loads every user. The second starts with no rows under its
            ' "1=2" criterion and is filled by Add in the loop.
            Dim xPCollection As New XPCollection(Of User)(Session, CriteriaOperator.Parse("1=1"))
            Dim xPCollectionResult As New XPCollection(Of User)(Session, CriteriaOperator.Parse("1=2"))
            Dim flag As Boolean = False
            For Each oUser As User In xPCollection
                ' The flag is reset for each user, so a match from the previous user does not
                ' carry over.
                flag = False
                If SecuritySystemHelper.IsUserInRole("Supporter", oUser) Then
                    flag = True
                Else
                    ' Users outside the Supporter role cost one or two extra queries each time the
                    ' lookup is read.
                    Dim oContacts As Contacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid=?", oUser.Oid))
                    If oContacts IsNot Nothing Then
                        Dim oCustomers As Customers = oContacts.Customers
                        Dim oSubcontractor As Subcontractor = Session.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", oCustomers))
                        If Not oSubcontractor Is Nothing Then
                            flag = True
                        End If
                    End If
                End If
                ' Users without the role and without a subcontractor customer are left out, and so
                ' are users who have no contact at all.
                If flag Then
                    xPCollectionResult.Add(oUser)
                End If
            Next
            Return xPCollectionResult
        End Get
    End Property

End Class
