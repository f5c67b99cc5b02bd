' Defines a person record that also acts as a scheduler resource through IResource, with user and
' contact links, a UniqueObjects record, mail server settings and several related collections. A
' default Outlook folder is chosen through a non-persistent lookup. Reading
' HRPerson_OutlookFolderCollection starts Outlook, walks its folder tree and creates one
' HRPerson_OutlookFolder row per leaf folder, and picking a row copies its path and entry ID into
' DefaultOutlookFolder and DefaultOutlookFolderEntryID. OnSaving and OnSaved both delete every
' HRPerson_OutlookFolder their 1=1 query returns, so the folder rows serve only the lookup and the
' two copied strings are what the person keeps. The first save of a new person also creates and
' links its UniqueObjects record.
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC

''' <summary>
''' The appearance criterion 1=1 holds for every object, so the UniqueObjects editor is always
''' disabled; the link is filled only in OnSaving.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem("HRStocks")> _
<Appearance("Disable HRPerson - UniqueObjects", AppearanceItemType.ViewItem, "1=1", TargetItems:="UniqueObjects", Enabled:=False)> _
Public Class HRPerson
    Inherits Person
    Implements DevExpress.Persistent.Base.General.IResource
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs before the person is written. The folder cleanup uses 1=1, so it marks every
    ''' HRPerson_OutlookFolder returned by the query deleted, not only this person's rows.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        Dim _HRPerson_OutlookFolder As XPCollection(Of HRPerson_OutlookFolder) = New XPCollection(Of HRPerson_OutlookFolder)(Session, CriteriaOperator.Parse("1=1"))
        Session.Delete(_HRPerson_OutlookFolder)
        ' IsNewObject is true only until the first commit, so one UniqueObjects record is made per
        ' person, named after FullName at that moment; later name changes are not copied to it.
        If Session.IsNewObject(Me) Then
            UniqueObjects = New UniqueObjects(Session)
            UniqueObjects.Name = FullName
            UniqueObjects.HRPerson = Me
            UniqueObjects.Save()
        End If
    End Sub
    Protected Overrides Sub OnSaved()
        MyBase.OnSaved()
        ' Clearing the non-persistent selection leaves DefaultOutlookFolder and its entry ID as
        ' they are, because the setter copies only from a non-null folder.
        HRPerson_OutlookFolder = Nothing
        Dim _HRPerson_OutlookFolder As XPCollection(Of HRPerson_OutlookFolder) = New XPCollection(Of HRPerson_OutlookFolder)(Session, CriteriaOperator.Parse("1=1"))
        Session.Delete(_HRPerson_OutlookFolder)
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, so loaded people keep their
    ''' stored colour. White.ToArgb() is -1, with all four bytes at 0xFF, and that is the value
    ''' color_Renamed starts with.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        color_Renamed = System.Drawing.Color.White.ToArgb()
    End Sub

    ReadOnly Property Id() As Object Implements DevExpress.Persistent.Base.General.IResource.Id
        Get
            Return Oid
        End Get
    End Property

    ''' <summary>
    ''' Caption is derived from FullName. The setter discards the assigned value and only raises a
    ''' change notification, so a resource is renamed through the name properties.
    ''' </summary>
    Property Caption() As String Implements DevExpress.Persistent.Base.General.IResource.Caption
        Get
            Return FullName
        End Get
        Set(ByVal value As String)
            OnChanged("Caption")
        End Set
    End Property

    ''' <summary>
    ''' ColorTranslator.ToOle returns the colour as 0x00BBGGRR, with blue in the high byte and alpha
    ''' dropped. Red (255,0,0) gives 255, blue (0,0,255) gives 16711680, and the default white gives
    ''' 16777215.
    ''' </summary>
    ReadOnly Property OleColor() As Integer Implements DevExpress.Persistent.Base.General.IResource.OleColor
        Get
            Return ColorTranslator.ToOle(Color)
        End Get
    End Property

    <Association("HRPersonEvent-HRPerson", GetType(HRPersonEvent))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property Events() As XPCollection(Of HRPersonEvent)
        Get
            Return GetCollection(Of HRPersonEvent)("Events")
        End Get
    End Property

    ''' <summary>
    ''' The colour is persisted as this ARGB integer in the column named Color. The Color property
    ''' is non-persistent and converts to and from it.
    ''' </summary>
    <Persistent("Color")> _
    Private color_Renamed As Integer
    <NonPersistent()> _
    Public Property Color() As Color Implements DevExpress.Persistent.Base.General.IResource.Color
        Get
            Return Color.FromArgb(color_Renamed)
        End Get
        Set(ByVal value As Color)
            color_Renamed = value.ToArgb()
            OnChanged(NameOf(Color))
        End Set
    End Property
#Region "Declarations"

    Private _Contact As Contacts
    Private _User As User
    Private _ShortName As String
    Private _Barcode As String
    Private _Job As String
    Private _Post As String
    Private _UniqueObjects As UniqueObjects
    Private _EMailMode As eEMailMode
    Private _DefaultOutlookFolder As String
    Private _DefaultOutlookFolderEntryID As String
    Private _HRPerson_OutlookFolder As HRPerson_OutlookFolder
    Private _ExchangeHost As String
    Private _SMTPHost As String
    ''' <summary>
    ''' 25 and 110 are the standard SMTP and POP3 ports. They are the defaults for new people; a
    ''' loaded person gets its stored values instead.
    ''' </summary>
    Private _SMTPPort As Long = 25
    Private _SMTPUserName As String
    Private _SMTPPassword As String
    Private _POP3Host As String
    Private _POP3Port As Long = 110
    Private _POP3UserName As String
    Private _POP3Password As String

#End Region
    Public Property Contact() As Contacts
        Get
            Return _Contact
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue("Contact", _Contact, value)
        End Set
    End Property

    ''' <summary>
    ''' Assigning a user copies its address, birthday, e-mail and name parts onto this person,
    ''' overwriting the current values. Assigning Nothing copies nothing and keeps them.
    ''' </summary>
    Public Property User() As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue("User", _User, value)

            ' XPO also runs this setter while loading or saving. Returning here keeps the person's
            ' stored fields from being overwritten with the user's current values at those times.
            If (Session.IsObjectsLoading) Or (Session.IsObjectsSaving) Then Return
            If Not _User Is Nothing Then
                Address1 = _User.Address1
                Address2 = _User.Address2
                Birthday = _User.Birthday
                Email = _User.Email
                FirstName = _User.FirstName
                LastName = _User.LastName
                MiddleName = _User.MiddleName
            End If
        End Set
    End Property

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Barcode() As String
        Get
            Return _Barcode
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Barcode", _Barcode, value)
        End Set
    End Property

    Public Property Job() As String
        Get
            Return _Job
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Job", _Job, value)
        End Set
    End Property

    Public Property Post() As String
        Get
            Return _Post
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Post", _Post, value)
        End Set
    End Property

    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Public Property EMailMode() As eEMailMode
        Get
            Return _EMailMode
        End Get
        Set(ByVal value As eEMailMode)
            SetPropertyValue("EMailMode", _EMailMode, value)
        End Set
    End Property


    Public Property DefaultOutlookFolder() As String
        Get
            Return _DefaultOutlookFolder
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DefaultOutlookFolder", _DefaultOutlookFolder, value)
        End Set
    End Property
    ''' <summary>
    ''' Size(255) sets the stored column length for the Outlook entry ID; the other string
    ''' properties keep XPO's default size.
    ''' </summary>
    <Size(255)> _
    Public Property DefaultOutlookFolderEntryID() As String
        Get
            Return _DefaultOutlookFolderEntryID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DefaultOutlookFolderEntryID", _DefaultOutlookFolderEntryID, value)
        End Set
    End Property

    ''' <summary>
    ''' Non-persistent selection used only to pick a folder. DataSourceProperty fills the lookup
    ''' with the rows built by HRPerson_OutlookFolderCollection. The setter copies the chosen row's
    ''' FolderPath and EntryID into the two persistent fields, and skips that copy while the session
    ''' is loading or saving.
    ''' </summary>
    <DataSourceProperty("HRPerson_OutlookFolderCollection"), _
    NonPersistent()> _
    Public Property HRPerson_OutlookFolder() As HRPerson_OutlookFolder
        Get
            Return _HRPerson_OutlookFolder
        End Get
        Set(ByVal value As HRPerson_OutlookFolder)
            SetPropertyValue(Of HRPerson_OutlookFolder)("HRPerson_OutlookFolder", _HRPerson_OutlookFolder, value)

            If (Session.IsObjectsSaving) Or (Session.IsObjectsLoading) Then Return
            If Not (Me.HRPerson_OutlookFolder Is Nothing) Then
                Me.DefaultOutlookFolder = Me.HRPerson_OutlookFolder.FolderPath
                Me.DefaultOutlookFolderEntryID = Me.HRPerson_OutlookFolder.EntryID
            End If
        End Set
    End Property
    Public Property SMTPHost() As String
        Get
            Return _SMTPHost
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMTPHost", _SMTPHost, value)
        End Set
    End Property

    Public Property SMTPPort() As Long
        Get
            Return _SMTPPort
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("SMTPPort", _SMTPPort, value)
        End Set
    End Property

    Public Property SMTPUserName() As String
        Get
            Return _SMTPUserName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMTPUserName", _SMTPUserName, value)
        End Set
    End Property

    ''' <summary>
    ''' The Encryption value converter sits between this property and its database column.
    ''' PasswordPropertyText masks the value in editors; POP3Password below is handled the same way.
    ''' </summary>
    <ValueConverter(GetType(Encryption)), PasswordPropertyText()> _
    Public Property SMTPPassword() As String
        Get
            Return _SMTPPassword
        End Get
        Set(value As String)
            SetPropertyValue("SMTPPassword", _SMTPPassword, value)
        End Set
    End Property

    Public Property POP3Host() As String
        Get
            Return _POP3Host
        End Get
        Set(ByVal value As String)
            SetPropertyValue("POP3Host", _POP3Host, value)
        End Set
    End Property

    Public Property POP3Port() As Long
        Get
            Return _POP3Port
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("POP3Port", _POP3Port, value)
        End Set
    End Property

    Public Property POP3UserName() As String
        Get
            Return _POP3UserName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("POP3UserName", _POP3UserName, value)
        End Set
    End Property

    <ValueConverter(GetType(Encryption)), PasswordPropertyText()> _
    Public Property POP3Password() As String
        Get
            Return _POP3Password
        End Get
        Set(value As String)
            SetPropertyValue("POP3Password", _POP3Password, value)
        End Set
    End Property

    <VisibleInListView(False)> _
   <Association("HRPerson-HRGroups", GetType(HRGroups))> _
    Public ReadOnly Property HRGroups() As XPCollection(Of HRGroups)
        Get
            Return GetCollection(Of HRGroups)("HRGroups")
        End Get
    End Property

    ''' <summary>
    ''' Not an association. Every read builds a new XPCollection of FixedAssets whose HRPerson_Using
    ''' is this person, and adding to it does not set that reference.
    ''' </summary>
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property FixedAssets_Collection() As XPCollection(Of FixedAssets)
        Get
            Return New XPCollection(Of FixedAssets)(Session, CriteriaOperator.Parse("HRPerson_Using=?", Me))

        End Get
    End Property

#Region "CostHolder"
    <Association("HRPerson-HRPersonCostHolder", GetType(HRPersonCostHolder))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property HRPersonCostHolder() As XPCollection(Of HRPersonCostHolder)
        Get
            Return GetCollection(Of HRPersonCostHolder)("HRPersonCostHolder")
        End Get
    End Property
#End Region

#Region "HRPerson Customers"
    <Association("HRPerson-HRPersonCustomers", GetType(HRPersonCustomers))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property HRPersonCustomers() As XPCollection(Of HRPersonCustomers)
        Get
            Return GetCollection(Of HRPersonCustomers)("HRPersonCustomers")
        End Get
    End Property
#End Region

#Region "Tasks"
''' <summary>
''' Like FixedAssets_Collection, this and CustomersThemesHRPerson query by their HRPerson reference
''' on each read instead of using an association.
''' </summary>
<VisibleInListView(False)> _
<VisibleInLookupListView(False)> _
    Public ReadOnly Property HRPersonTask() As XPCollection(Of HRPersonTasks)
        Get
            Return New XPCollection(Of HRPersonTasks)(Session, CriteriaOperator.Parse("HRPerson=?", Me))
        End Get
    End Property

#End Region

#Region "CustomerThemes"
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property CustomersThemesHRPerson() As XPCollection(Of CustomersThemesHRPerson)
        Get
            Return New XPCollection(Of CustomersThemesHRPerson)(Session, CriteriaOperator.Parse("HRPerson=?", Me))
        End Get
    End Property

#End Region


#Region "Outlook Folders"
    ''' <summary>
    ''' Each read rebuilds the lookup list. It marks this person's current folder rows deleted, logs
    ''' on to Outlook's MAPI namespace, and adds one new row per leaf folder found under each
    ''' top-level folder. Every read therefore creates new objects in the session, and it needs
    ''' Outlook available on the machine running this code.
    ''' </summary>
    Private ReadOnly Property HRPerson_OutlookFolderCollection() As XPCollection(Of HRPerson_OutlookFolder)
        Get
            Dim FolderCollection As XPCollection(Of HRPerson_OutlookFolder) = New XPCollection(Of HRPerson_OutlookFolder)(Session, CriteriaOperator.Parse("HRPerson=?", Me))
            Session.Delete(FolderCollection)
            Dim _OutlookApplication As New Microsoft.Office.Interop.Outlook.Application
            Dim _OutlookNamespace As Microsoft.Office.Interop.Outlook.NameSpace
            _OutlookNamespace = _OutlookApplication.GetNamespace("MAPI")
            ' Logon leaves profile and password empty, shows no logon dialog (False) and requests
            ' a new session (True).
            _OutlookNamespace.Logon(, , False, True)
            For Each _OutlookFolder As Microsoft.Office.Interop.Outlook.Folder In _OutlookNamespace.Folders
                OutlookFolderList(_OutlookFolder, FolderCollection)
            Next
            Return FolderCollection
        End Get
    End Property

    ''' <summary>
    ''' Depth-first walk of the folder tree: a folder with subfolders gets no row of its own, only
    ''' its descendants do. For an Inbox with subfolders A and B, where A has a child C, rows are
    ''' made for C and B but not for Inbox or A.
    ''' </summary>
    Private Sub OutlookFolderList(ByVal _OutlookFolder As Microsoft.Office.Interop.Outlook.Folder, ByVal HRPerson_OutlookFolderCollection As XPCollection(Of HRPerson_OutlookFolder))
        If _OutlookFolder.Folders.Count > 0 Then ''Subcarpetas
            ' Outlook's Folders collection is indexed from 1, so the loop runs from 1 to Count.
            For i As Integer = 1 To _OutlookFolder.Folders.Count
                Me.OutlookFolderList(_OutlookFolder.Folders(i), HRPerson_OutlookFolderCollection)
            Next
        Else '' carpetas
            Dim _HRPerson_OutlookFolder As New HRPerson_OutlookFolder(Session)
            _HRPerson_OutlookFolder.EntryID = _OutlookFolder.EntryID.ToString
            _HRPerson_OutlookFolder.FolderPath = _OutlookFolder.FolderPath
            _HRPerson_OutlookFolder.HRPerson = Me
            HRPerson_OutlookFolderCollection.Add(_HRPerson_OutlookFolder)
        End If
    End Sub
#End Region

End Class
