' Persists a customer meeting and, on its first save, stamps the creator, creation time and month
' and draws a document number, then emails the customer's contacts about the meeting. Appearance
' rules keep the stamped fields read-only and lock every field once IsEditable is False, which
' CustomersMeeting_VC sets when an older record is opened. Choosing a CustomersMeetingType fills
' an empty ShortName from the type, and that type's ReportData drives printing. Attached files
' live in CustomersMeetingDocuments through a two-sided association. Exceptions in the mail step
' are caught and written to ErrorLog, so the save goes on.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.BaseImpl.FileAttachment
Imports System.Net.Mail
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Security
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports System.Drawing

''' <summary>
''' The criterion 1=1 is always true, so the first four Appearance rules disable their items in
''' every state; the last uses TargetItems * to disable every view item while IsEditable is False.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<Appearance("Disable CustomersMeeting - ObjectCreated all times", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("Disable CustomersMeeting - UserCreated all times", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
<Appearance("Disable CustomersMeeting - Months all times", AppearanceItemType.ViewItem, "1=1", TargetItems:="Months", Enabled:=False)>
<Appearance("Disable CustomersMeeting - DocumentNumber all times", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)>
<Appearance("Disable CustomersMeeting - all properties, when IsEditable=False", AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="*", Enabled:=False)>
Public Class CustomersMeeting
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' OnSaving relies on EmailHasBeenSent starting False to send the first notification.
        DateExecution = Now()
        IsEditable = True
        EmailHasBeenSent = False
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Everything below runs only while the object is new, so the stamps, number and mail
        ' happen on the first save and are not repeated on later edits, even if the mail failed.
        If Session.IsNewObject(Me) Then
            ' The current user is reloaded by key through this object's Session, so the stored
            ' reference belongs to the same session as the meeting.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ObjectCreated = Now()

            ' A number is drawn only when none was entered and a generator exists, with the
            ' current year passed as a string. Because And evaluates both sides, the
            ' NumberGenerator lookup runs even when a number is already set.
            If String.IsNullOrEmpty(DocumentNumber) And NumberGenerator IsNot Nothing Then DocumentNumber = NumberGenerator.GetNewNumber(NumberGenerator, Year(Now()).ToString, "")

            ' Months takes the integer month of the creation stamp, so a record first saved in
            ' March gets the eMonths member whose value is 3.
            Months = ObjectCreated.Month

            If EmailHasBeenSent = False Then
                Try
                    ' Settings come from whichever WebParameters record is found first, since 1=1
                    ' matches any. Each missing setting throws a message that the Catch logs, and
                    ' the meeting still saves without mail.
                    Dim wp As WebParameters = Session.FindObject(Of WebParameters)(CriteriaOperator.Parse("1=1"))
                    If wp Is Nothing Then Throw New Exception("*Nincsnek e-mail paraméterek beállítva!")
                    If wp.SMTPHost Is Nothing Then Throw New Exception("*Nincs SMTP server beállítva!")
                    If wp.SMTPUserName = "" Then Throw New Exception("*Nincs felhasználói név beállítva!")
                    If wp.SMTPPort = Nothing Then Throw New Exception("*Nincs SMTP port beállítva!")

                    Using mailMsg As MailMessage = New MailMessage(), SMTPserver As SmtpClient = New SmtpClient(wp.SMTPHost)

                    mailMsg.From = New MailAddress(wp.Email_SupportAdmin)

                    ' Every contact of the customer that has an email becomes a recipient. The
                    ' customer's own Email is used only when there are no contacts at all, and
                    ' with neither the code throws to the Catch.
                    If Customers.Contacts.Count > 0 Then
                        For Each Item As Contacts In Customers.Contacts
                            If Not String.IsNullOrEmpty(Item.Email) Then mailMsg.To.Add(Item.Email)
                        Next
                    ElseIf Not String.IsNullOrEmpty(Customers.Email) Then
                        mailMsg.To.Add(Customers.Email)
                    Else
                        Throw New Exception("*Nincs email cím beállítva!")
                    End If

                    mailMsg.Subject = "Új egyeztetés"
                    mailMsg.IsBodyHtml = True
                    mailMsg.Body = String.Format("{0} számmal új egyeztetés készült az Ön részére", DocumentNumber)

                    SMTPserver.Port = wp.SMTPPort
                    SMTPserver.Credentials = New System.Net.NetworkCredential(wp.SMTPUserName, wp.SMTPPassword)
                    SMTPserver.EnableSsl = wp.EnableSsl

                    SMTPserver.Send(mailMsg)
                    ' The flag is set only after Send returns, and because this runs inside
                    ' OnSaving it is persisted with the meeting.
                    EmailHasBeenSent = True
                    End Using
                Catch ex As System.Exception
                    Dim stackFrame As System.Diagnostics.StackFrame = New System.Diagnostics.StackFrame()
                    ' The log entry goes through its own UnitOfWork on the same data layer and is
                    ' committed at once, so it is stored whether or not the meeting's transaction
                    ' commits; StackFrame() names the current method, OnSaving.
                    Dim _uok As UnitOfWork = New UnitOfWork(Session.DataLayer)
                    Dim _ErrorLog As ErrorLog = New ErrorLog(_uok)
                    _ErrorLog.Description = ex.Message
                    _ErrorLog.SubName = stackFrame.GetMethod().Name
                    _uok.CommitTransaction()
                End Try
            End If'Email küldése beállítás
        End If

    End Sub

    '- Egyeztetés módja - 
    Dim _MeetPlace As eMeetPlace
    Public Property MeetPlace As eMeetPlace
        Get
            Return _MeetPlace
        End Get
        Set(value As eMeetPlace)
            SetPropertyValue("MeetPlace", _MeetPlace, value)
        End Set
    End Property

    '- Egyeztetés töpusa -
    Private _CustomersMeetingType As CustomersMeetingType
    Public Property CustomersMeetingState As CustomersMeetingType
        Get
            Return _CustomersMeetingType
        End Get
        Set(value As CustomersMeetingType)
            SetPropertyValue("CustomersMeetingState", _CustomersMeetingType, value)
            ' An empty ShortName is filled from the chosen type, but not while objects are being
            ' loaded or saved, so reading a record never rewrites it. Picking a type whose
            ' ShortName is Phone sets an empty ShortName to Phone, and an existing ShortName is
            ' kept.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If String.IsNullOrEmpty(ShortName) AndAlso value IsNot Nothing Then
                    ShortName = value.ShortName
                End If
            End If
        End Set
    End Property

    Dim _Customers As Customers
    <RuleRequiredField("CustomersMeeting - Customers", DefaultContexts.Save)>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal Value As Customers)
            SetPropertyValue("Customers", _Customers, Value)
        End Set
    End Property

    Dim _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, Value)
        End Set
    End Property

    Dim _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("DateExecution", _DateExecution, Value)
        End Set
    End Property

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property

    Dim _Description As String
    <Size(SizeAttribute.Unlimited), RuleRequiredField("CustomersMeeting - Description", DefaultContexts.Save)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property

    '- Rögzítette -
    Dim _UserCreated As User
    ''' <summary>
    ''' NonCloneable leaves UserCreated, like ObjectCreated, out of cloned copies, so a clone is
    ''' stamped anew by OnSaving when it is first saved.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As User)
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property

    Dim _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property

    Dim _IsEditable As Boolean
    ''' <summary>
    ''' IsEditable is hidden in list views, but it drives the rule that disables all items when
    ''' False; CustomersMeeting_VC sets it to False and commits.
    ''' </summary>
    <VisibleInListView(False)>
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, Value)
        End Set
    End Property

    Dim _Months As eMonths
    Public Property Months() As eMonths
        Get
            Return _Months
        End Get
        Set(ByVal Value As eMonths)
            SetPropertyValue("Months", _Months, Value)
        End Set
    End Property

    Dim _EmailHasBeenSent As Boolean
    ''' <summary>
    ''' Hidden from every view, so only code changes this flag: AfterConstruction clears it and
    ''' OnSaving sets it after a successful send.
    ''' </summary>
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    Public Property EmailHasBeenSent() As Boolean
        Get
            Return _EmailHasBeenSent
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("EmailHasBeenSent", _EmailHasBeenSent, Value)
        End Set
    End Property

    '-Mellékletek-
    <VisibleInListView(False)>
    <Association("CustomersMeeting-CustomersMeetingDocuments", GetType(CustomersMeetingDocuments))>
    Public ReadOnly Property CustomersMeetingDocuments() As XPCollection(Of CustomersMeetingDocuments)
        Get
            ' GetCollection returns the XPO-managed side of the association: adding a document
            ' here sets its CustomersMeeting, and setting that property adds it here.
            Return GetCollection(Of CustomersMeetingDocuments)("CustomersMeetingDocuments")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberGenerator As NumberGenerator
        Get
            ' Each read looks up the SupportNG record with SupportType=2. The getter returns
            ' Nothing when that record does not exist.
            Dim sng As SupportNG = Session.FindObject(Of SupportNG)(CriteriaOperator.Parse("SupportType=2"))
            If sng Is Nothing Then Return Nothing
            Return sng.NumberGenerator
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CustomersMeetingSubContractorCustomers As XPCollection(Of Customers)
        Get
            ' Returns Nothing when the current user is not a User, or has no Contacts record, or
            ' that contact has no customer. Otherwise it returns a collection, which stays empty
            ' when no Subcontractor points at that customer.
            If Not TryCast(SecuritySystem.CurrentUser, User) Is Nothing Then
                ' The criterion 1=2 never matches, so no rows load from the database and the
                ' collection holds only the customers added below.
                Dim xpc_Customers As New XPCollection(Of Customers)(Session, CriteriaOperator.Parse("1=2"))
                Dim oUser As User = Session.GetObjectByKey(Of User)(TryCast(SecuritySystem.CurrentUser, User).Oid)
                Dim Contacts As Contacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", oUser))
                If Not Contacts Is Nothing AndAlso Not Contacts.Customers Is Nothing Then
                    Dim Subcontractor As Subcontractor = Session.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", Contacts.Customers))
                    If Not Subcontractor Is Nothing Then
                        For Each Item As SubcontractorCustomers In Subcontractor.SubcontractorCustomers
                            xpc_Customers.Add(Item.Customers)
                        Next
                    End If
                    Return xpc_Customers
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class CustomersMeetingDocuments
    Inherits FileAttachmentBase

    Sub New(Session As Session)
        MyBase.New(Session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _CustomersMeeting As CustomersMeeting
    ''' <summary>
    ''' This end carries the same association name as the collection on CustomersMeeting, so XPO
    ''' pairs the two sides; setting it puts the file into that meeting's CustomersMeetingDocuments.
    ''' </summary>
    <Association("CustomersMeeting-CustomersMeetingDocuments", GetType(CustomersMeeting))>
    Public Property CustomersMeeting As CustomersMeeting
        Get
            Return _CustomersMeeting
        End Get
        Set(value As CustomersMeeting)
            SetPropertyValue("CustomersMeeting", _CustomersMeeting, value)
        End Set
    End Property

End Class
