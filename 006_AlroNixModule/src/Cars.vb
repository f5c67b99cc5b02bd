' Defines XPO business classes and non-persistent pop-up parameter objects for an XAF application:
' cars with their marks and types, a monthly alert slot, contact bulk-change and email-send
' pop-ups, and an Outlook contact-folder picker. Cars and CarTypes stamp the creation time and
' creating user in OnSaving, but only while the object is new. A new Cars also creates and saves a
' UniqueObjects record named after its licence plate, and that record later filters GLReportRows.
' Contacts_SysncOutlook fills its folder lookup by logging on to Outlook through COM interop. It
' then walks the Contacts folder tree recursively into Contacts_OutlookFolderContact objects.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' Each Appearance rule uses the criterion 1=1, which is true for every object. So UniqueObjects,
''' ObjectCreated and UserCreated are always read-only in views and get their values only from
''' OnSaving. NavigationItem(False) and CreatableItem(False) keep the class out of the navigation
''' and out of the New menu.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), Appearance("Disable Cars - UniqueObjects", AppearanceItemType.ViewItem, "1=1", TargetItems:="UniqueObjects", Enabled:=False),
 Appearance("Disable Cars - ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False),
  Appearance("Disable Cars - UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class Cars
    Inherits BaseObject

    Private _VIN As String
    Private _MotorNumber As String
    Private _CarMarks As CarMarks
    Private _CarTypes As CarTypes
    Private _LicensePlateNumber As String
    Private _DateFirstOnRoad As DateTime
    Private _ObjectCreated As DateTime
    Private _UserCreated As User
    ''' <summary>
    ''' Set once, in OnSaving, for a new car; GLReportRows filters on its Oid, so it stays Nothing
    ''' until the first save.
    ''' </summary>
    Private _UniqueObjects As UniqueObjects
    Private _GLReport As GLReport

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs on every save, but the IsNewObject check limits the stamping and the UniqueObjects
    ''' creation to the first save. Later edits, including a changed LicensePlateNumber, leave
    ''' UniqueObjects.Name as it was. MyBase.OnSaving runs first so base-class logic precedes the
    ''' stamping.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If (Session.IsNewObject(Me)) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' Re-fetches the current security user by its key in this car's own Session, because
            ' XPO rejects references to objects that belong to another session.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            ' The new UniqueObjects is created in the same session, and both ends of the link are
            ' set: the car's UniqueObjects here and UniqueObjects.Cars two lines below.
            UniqueObjects = New UniqueObjects(Session)
            UniqueObjects.Name = LicensePlateNumber
            UniqueObjects.Cars = Me
            ' Save is called through the same session as the car, so the new record is stored
            ' together with it.
            UniqueObjects.Save()
        End If
    End Sub

    ''' <summary>
    ''' AfterConstruction runs only for newly created objects, not loaded ones. It sets no defaults,
    ''' so DateFirstOnRoad and the other values start at their type defaults.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Size(255) sets the storage length of the column to 255 characters; MotorNumber uses the same
    ''' limit.
    ''' </summary>
    <Size(255)>
    Public Property VIN As String
        Get
            Return _VIN
        End Get
        Set(value As String)
            ' SetPropertyValue stores the value and raises change notification only when it
            ' differs, which marks the object modified for XPO and refreshes bound editors; the
            ' other setters in this file work the same way.
            SetPropertyValue("VIN", _VIN, value)
        End Set
    End Property

    <Size(255)>
    Public Property MotorNumber As String
        Get
            Return _MotorNumber
        End Get
        Set(value As String)
            SetPropertyValue("MotorNumber", _MotorNumber, value)
        End Set
    End Property

    Public Property CarMarks As CarMarks
        Get
            Return _CarMarks
        End Get
        Set(value As CarMarks)
            SetPropertyValue("CarMarks", _CarMarks, value)
        End Set
    End Property

    ''' <summary>
    ''' The CarTypes lookup lists only types whose CarMarks equals this car's CarMarks. Changing
    ''' CarMarks later does not clear a CarTypes that was already chosen.
    ''' </summary>
    <DataSourceCriteria("CarMarks='@This.CarMarks'")>
    Public Property CarTypes As CarTypes
        Get
            Return _CarTypes
        End Get
        Set(value As CarTypes)
            SetPropertyValue("CarTypes", _CarTypes, value)
        End Set
    End Property

    ''' <summary>
    ''' Both rules run in the Save context: the plate must be non-empty and unique among Cars.
    ''' InTransaction also counts objects created or changed in the current session but not yet
    ''' committed, so two new cars with the same plate in one transaction are rejected. On first
    ''' save the plate becomes the name of the new UniqueObjects.
    ''' </summary>
    <RuleRequiredField("Car - LicensePlateNumber", DefaultContexts.Save),
    RuleUniqueValue("Car.LicensePlateNumber.RuleUniqueValue", DefaultContexts.Save, CriteriaEvaluationBehavior:=CriteriaEvaluationBehavior.InTransaction)>
    Public Property LicensePlateNumber As String
        Get
            Return _LicensePlateNumber
        End Get
        Set(value As String)
            SetPropertyValue("LicensePlateNumber", _LicensePlateNumber, value)
        End Set
    End Property

    Public Property DateFirstOnRoad As DateTime
        Get
            Return _DateFirstOnRoad
        End Get
        Set(value As DateTime)
            ' Only the date part is kept. For example, a value carrying 14:30 is stored as
            ' midnight of the same day.
            SetPropertyValue("DateFirstOnRoad", _DateFirstOnRoad, value.Date)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable leaves the creation stamp out of copies made by cloning, so a copy gets its own
    ''' stamp when OnSaving sees it as new.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    ''' <summary>
    ''' Excluded from cloning for the same reason as ObjectCreated.
    ''' </summary>
    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' For a new car, any value set here is replaced in OnSaving by a freshly created
    ''' UniqueObjects.
    ''' </summary>
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData writes the choice at once, so GLReportRows, which depends on this
    ''' reference, can be re-read without waiting for the editor to lose focus.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property GLReport As GLReport
        Get
            Return _GLReport
        End Get
        Set(value As GLReport)
            SetPropertyValue("GLReport", _GLReport, value)
        End Set
    End Property

    ''' <summary>
    ''' Every read builds a new collection, filtered by both the chosen report and this car's
    ''' UniqueObjects. It returns Nothing while no report is chosen or no UniqueObjects exists yet.
    ''' </summary>
    <VisibleInListView(False), VisibleInLookupListView(False)>
    Public ReadOnly Property GLReportRows As XPCollection(Of GLReportRows)
        Get
            If (Not GLReport Is Nothing) AndAlso (Not UniqueObjects Is Nothing) Then
                ' The two parameters fill the ? placeholders in order. With GLReport Oid A and
                ' UniqueObjects Oid B, the result is the rows whose GLReport is A and whose
                ' UniqueObjects is B. The XPCollection loads lazily when it is first enumerated.
                Dim reportRows As New XPCollection(Of GLReportRows)(Session, CriteriaOperator.Parse("GLReport.Oid=? and UniqueObjects.Oid=?", GLReport.Oid, UniqueObjects.Oid))
                Return reportRows
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class

''' <summary>
''' Car type tied to one CarMarks; Cars.CarTypes uses this reference to filter its lookup. The two
''' stamp fields are locked in views by the always-true 1=1 criteria and are filled only in
''' OnSaving.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), Appearance("Disable CarTypes - ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False),
  Appearance("Disable CarTypes - UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class CarTypes
    Inherits BaseObject

    Private _CarMarks As CarMarks
    Private _ShortName As String
    Private _ObjectCreated As DateTime
    Private _UserCreated As User

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Same first-save stamping as in Cars, but no UniqueObjects record is created here.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If (Session.IsNewObject(Me)) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Public Property CarMarks As CarMarks
        Get
            Return _CarMarks
        End Get
        Set(value As CarMarks)
            SetPropertyValue("CarMarks", _CarMarks, value)
        End Set
    End Property
    <Size(255)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    <NonCloneable>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    <NonCloneable>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
End Class
''' <summary>
''' One monthly alert slot. No defaults are set, so DayOfMonth starts at the enum's zero value and
''' the hour and minute start at 0.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class AlertPeriodMonthly
    Inherits BaseObject

    Private _AlertPeriod As AlertPeriod
    Private _DayOfMonth As eDayOfMonth
    Private _AlertTime As DateTime
    Private _AlertHoure As Long
    Private _AlertMinute As Long

    Public Sub New(session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Reference end of the AlertPeriod-AlertPeriodMonthly association, so each monthly slot
    ''' belongs to at most one AlertPeriod.
    ''' </summary>
    <Association("AlertPeriod-AlertPeriodMonthly", GetType(AlertPeriod))>
    Public Property AlertPeriod As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(value As AlertPeriod)
            SetPropertyValue("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    Public Property DayOfMonth As eDayOfMonth
        Get
            Return _DayOfMonth
        End Get
        Set(value As eDayOfMonth)
            SetPropertyValue("DayOfMonth", _DayOfMonth, value)
        End Set
    End Property

    ''' <summary>
    ''' Kept separately from AlertHoure and AlertMinute; DisplayName reads only those two.
    ''' </summary>
    Public Property AlertTime As DateTime
        Get
            Return _AlertTime
        End Get
        Set(value As DateTime)
            SetPropertyValue("AlertTime", _AlertTime, value)
        End Set
    End Property

    ''' <summary>
    ''' RuleRange checks 0 to 23 inclusive, and only on save. A value such as 24 can sit in the
    ''' object until a save is attempted, and then it blocks the save.
    ''' </summary>
    <RuleRange("AlertPeriodMonthly.AlertHoure", DefaultContexts.Save, 0, 23)>
    Public Property AlertHoure As Long
        Get
            Return _AlertHoure
        End Get
        Set(value As Long)
            SetPropertyValue("AlertHoure", _AlertHoure, value)
        End Set
    End Property

    ''' <summary>
    ''' Same save-time check, here for 0 to 59 inclusive.
    ''' </summary>
    <RuleRange("AlertPeriodMonthly.AlertMinute", DefaultContexts.Save, 0, 59)>
    Public Property AlertMinute As Long
        Get
            Return _AlertMinute
        End Get
        Set(value As Long)
            SetPropertyValue("AlertMinute", _AlertMinute, value)
        End Set
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            ' Assigning to the property name inside its getter sets the return value. DayOfMonth
            ' goes through the enum's ToString, so it shows the member name rather than a number.
            ' Hour 8 and minute 5 print as 8 and 5, with no zero padding.
            DisplayName = String.Format("Minden hónap {0} napján, {1} óra {2} perckor", DayOfMonth, AlertHoure, AlertMinute)
        End Get
    End Property
End Class

''' <summary>
''' NonPersistent, so these values exist only in memory for the pop-up view and are never written to
''' the database. AfterConstruction sets nothing, so every flag starts False, FullNameOrder starts
''' at its zero value and Title starts as Nothing.
''' </summary>
<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)>
Public Class Contacts_ChangeGroup_PopUp
    Inherits BaseObject

    Private _Change_IsOutlookSync As Boolean
    Private _IsOutlookSync As Boolean
    Private _Change_IsExchangeSync As Boolean
    Private _IsExchangeSync As Boolean
    Private _ReOrderFirstNameLastName As Boolean
    Private _Change_FullNameOrder As Boolean
    Private _FullNameOrder As eFullNameOrder
    Private _Change_Title As Boolean
    Private _Title As String

    Public Sub New(session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' The name passed to SetPropertyValue is the property name, not the field name
    ''' _Change_IsOutlookSync. Change notification relies on the property name, so keep the two in
    ''' step when renaming.
    ''' </summary>
    Public Property ChangeIsOutlookSync As Boolean
        Get
            Return _Change_IsOutlookSync
        End Get
        Set(value As Boolean)
            SetPropertyValue("ChangeIsOutlookSync", _Change_IsOutlookSync, value)
        End Set
    End Property

    Public Property IsOutlookSync As Boolean
        Get
            Return _IsOutlookSync
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsOutlookSync", _IsOutlookSync, value)
        End Set
    End Property

    Public Property ChangeIsExchangeSync As Boolean
        Get
            Return _Change_IsExchangeSync
        End Get
        Set(value As Boolean)
            SetPropertyValue("ChangeIsExchangeSync", _Change_IsExchangeSync, value)
        End Set
    End Property

    Public Property IsExchangeSync As Boolean
        Get
            Return _IsExchangeSync
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsExchangeSync", _IsExchangeSync, value)
        End Set
    End Property

    Public Property ReOrderFirstNameLastName As Boolean
        Get
            Return _ReOrderFirstNameLastName
        End Get
        Set(value As Boolean)
            SetPropertyValue("ReOrderFirstNameLastName", _ReOrderFirstNameLastName, value)
        End Set
    End Property

    Public Property Change_FullNameOrder As Boolean
        Get
            Return _Change_FullNameOrder
        End Get
        Set(value As Boolean)
            SetPropertyValue("Change_FullNameOrder", _Change_FullNameOrder, value)
        End Set
    End Property

    Public Property FullNameOrder As eFullNameOrder
        Get
            Return _FullNameOrder
        End Get
        Set(value As eFullNameOrder)
            SetPropertyValue("FullNameOrder", _FullNameOrder, value)
        End Set
    End Property

    Public Property Change_Title As Boolean
        Get
            Return _Change_Title
        End Get
        Set(value As Boolean)
            SetPropertyValue("Change_Title", _Change_Title, value)
        End Set
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            SetPropertyValue("Title", _Title, value)
        End Set
    End Property

End Class

''' <summary>
''' One entry in the Outlook folder lookup, holding a folder's EntryID and display name.
''' DeferredDeletion(False) makes deleted rows go away physically instead of being flagged as
''' deleted. This matters because Contacts_SysncOutlook deletes and rebuilds these objects whenever
''' its lookup is read.
''' </summary>
<DefaultClassOptions, CreatableItem(False), NavigationItem(False), DeferredDeletion(False)>
Public Class Contacts_OutlookFolderContact
    Inherits BaseObject

    Private _EntryID As String
    Private _FolderName As String

    Public Sub New(session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    <ImmediatePostData>
    Public Property EntryID As String
        Get
            Return _EntryID
        End Get
        Set(value As String)
            SetPropertyValue("EntryID", _EntryID, value)
        End Set
    End Property

    <ImmediatePostData>
    Public Property FolderName As String
        Get
            Return _FolderName
        End Get
        Set(value As String)
            SetPropertyValue("FolderName", _FolderName, value)
        End Set
    End Property

End Class

''' <summary>
''' The numbers 1 and 2 in the criteria are compared with eSyscType's underlying values, so
''' renumbering that enum changes which items are hidden. IsFromOutlook is never shown, so it can
''' only be set by code. SyscType carries ImmediatePostData so these rules are re-evaluated as soon
''' as it changes.
''' </summary>
<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)>
<Appearance("Contacts_SysncOutlook - Hide OverWriteDataType, when SyscType=2 AND IsFromOutlook=False",
            TargetItems:="OverWriteDataType",
            AppearanceItemType:="ViewItem",
            Visibility:=ViewItemVisibility.Hide,
            Criteria:="SyscType=2 AND IsFromOutlook=False")>
<Appearance("Contacts_SysncOutlook - Hide Contacts_OutlookFolderContact, when SyscType=1",
            TargetItems:="Contacts_OutlookFolderContact",
            AppearanceItemType:="ViewItem",
            Visibility:=ViewItemVisibility.Hide,
            Criteria:="SyscType=1")>
<Appearance("Contacts_SysncOutlook - Hide IsFromOutlook all time",
            TargetItems:="IsFromOutlook",
            AppearanceItemType:="ViewItem",
            Visibility:=ViewItemVisibility.Hide,
            Criteria:="1=1")>
<Appearance("Contacts_SysncOutlook - Hide SyscType, when IsFromOutlook=True",
            TargetItems:="SyscType",
            AppearanceItemType:="ViewItem",
            Visibility:=ViewItemVisibility.Hide,
            Criteria:="IsFromOutlook=True")>
Public Class Contacts_SysncOutlook
    Inherits BaseObject

    Private _OverWriteDataType As eOverWriteDataType
    Private _SyscType As eSyscType
    Private _Contacts_OutlookFolderContact As Contacts_OutlookFolderContact
    Private _IsFromOutlook As Boolean

    Public Sub New(session As Session)
        MyBase.New(session)

    End Sub

    ''' <summary>
    ''' Sets the starting choices for each new pop-up object. Because IsFromOutlook starts False,
    ''' the SyscType editor stays visible until something sets IsFromOutlook to True.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        OverWriteDataType = eOverWriteDataType.OverWriteOutlookData
        SyscType = eSyscType.eNormalSysnc
        IsFromOutlook = False
    End Sub

    Public Property OverWriteDataType As eOverWriteDataType
        Get
            Return _OverWriteDataType
        End Get
        Set(value As eOverWriteDataType)
            SetPropertyValue("OverWriteDataType", _OverWriteDataType, value)
        End Set
    End Property

    <ImmediatePostData>
    Public Property SyscType As eSyscType
        Get
            Return _SyscType
        End Get
        Set(value As eSyscType)
            SetPropertyValue("SyscType", _SyscType, value)
        End Set
    End Property

    ''' <summary>
    ''' The lookup draws its items from the private Contacts_OutlookFolderContactCollection
    ''' property. Every read of that property deletes the stored list and reads the Outlook folder
    ''' tree again.
    ''' </summary>
    <DataSourceProperty("Contacts_OutlookFolderContactCollection")>
    Public Property Contacts_OutlookFolderContact As Contacts_OutlookFolderContact
        Get
            Return _Contacts_OutlookFolderContact
        End Get
        Set(value As Contacts_OutlookFolderContact)
            SetPropertyValue("Contacts_OutlookFolderContact", _Contacts_OutlookFolderContact, value)
        End Set
    End Property

    Public Property IsFromOutlook As Boolean
        Get
            Return _IsFromOutlook
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsFromOutlook", _IsFromOutlook, value)
        End Set
    End Property

    ''' <summary>
    ''' Builds the folder list in this order. First it deletes the stored
    ''' Contacts_OutlookFolderContact rows. Then it starts Outlook through COM and logs on to the
    ''' MAPI namespace. Last it adds the default Contacts folder followed by all its subfolders,
    ''' depth-first. The returned collection holds objects that are new in this Session.
    ''' </summary>
    Private ReadOnly Property Contacts_OutlookFolderContactCollection As XPCollection(Of Contacts_OutlookFolderContact)
        Get
            Dim xpCollection_Contacts_OutlookFolderContact_Del = New XPCollection(Of Contacts_OutlookFolderContact)(Session)
            ' A collection with no criteria covers every stored Contacts_OutlookFolderContact, so
            ' this call removes the previous list before the new one is built.
            Session.Delete(xpCollection_Contacts_OutlookFolderContact_Del)

            Dim xpCollection_Contacts_OutlookFolderContact = New XPCollection(Of Contacts_OutlookFolderContact)(Session)

            Dim OutlookApp As New Microsoft.Office.Interop.Outlook.Application
            Dim ns As Microsoft.Office.Interop.Outlook.NameSpace = OutlookApp.GetNamespace("MAPI")
            ' Missing.Value is passed for profile and password, with no logon dialog and a new
            ' session, so Outlook logs on with its default profile.
            ns.Logon(Missing.Value, Missing.Value, False, True)

            ' The Contacts folder is taken through ActiveExplorer.Session, not through ns.
            ' ActiveExplorer returns Nothing when no Outlook explorer window is open, and reading
            ' Session from it then throws.
            Dim selectedFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = OutlookApp.ActiveExplorer.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)
            If Not selectedFolder Is Nothing Then
                ' The root Contacts folder is added before any subfolder, so it is the first item
                ' in the list.
                Dim Contacts_OutlookFolderContact = New Contacts_OutlookFolderContact(Session)
                Contacts_OutlookFolderContact.EntryID = selectedFolder.EntryID
                Contacts_OutlookFolderContact.FolderName = selectedFolder.Name
                xpCollection_Contacts_OutlookFolderContact.Add(Contacts_OutlookFolderContact)
                ' Iterate through all Folder
                For Each FoldersName As Microsoft.Office.Interop.Outlook.MAPIFolder In selectedFolder.Folders
                    ' Each direct subfolder goes to OutlookFolderNames, which adds it and recurses
                    ' into its own subfolders.
                    OutlookFolderNames(FoldersName, xpCollection_Contacts_OutlookFolderContact)
                Next
            End If
            Return xpCollection_Contacts_OutlookFolderContact
        End Get
    End Property

    ''' <summary>
    ''' Adds the given folder, then recurses into each subfolder when there are any, which gives a
    ''' depth-first pre-order list. For example, Contacts holding A (with A1 and A2) and then B
    ''' yields Contacts, A, A1, A2, B. Both branches add the folder the same way; the Count check
    ''' only decides whether to recurse. The parameter named Contacts_OutlookFolderContact is the
    ''' shared output collection, not a single contact.
    ''' </summary>
    Private Sub OutlookFolderNames(_FoldersName As Microsoft.Office.Interop.Outlook.MAPIFolder, Contacts_OutlookFolderContact As XPCollection(Of Contacts_OutlookFolderContact))
        If (_FoldersName.Folders.Count > 0) Then
            Dim Contacts_OutlookFolderContact_MainFolder = New Contacts_OutlookFolderContact(Session)
            Contacts_OutlookFolderContact_MainFolder.EntryID = _FoldersName.EntryID
            Contacts_OutlookFolderContact_MainFolder.FolderName = _FoldersName.Name
            Contacts_OutlookFolderContact.Add(Contacts_OutlookFolderContact_MainFolder)
            For Each FoldersNameHasSubFolders As Microsoft.Office.Interop.Outlook.MAPIFolder In _FoldersName.Folders
                OutlookFolderNames(FoldersNameHasSubFolders, Contacts_OutlookFolderContact)
            Next
        Else
            Dim Contacts_OutlookFolderContact_Folder = New Contacts_OutlookFolderContact(Session)
            Contacts_OutlookFolderContact_Folder.EntryID = _FoldersName.EntryID
            Contacts_OutlookFolderContact_Folder.FolderName = _FoldersName.Name
            Contacts_OutlookFolderContact.Add(Contacts_OutlookFolderContact_Folder)
        End If
    End Sub

    ''' <summary>
    ''' Same traversal as OutlookFolderNames, but it calls itself. It fills the given collection
    ''' with the folder and all its descendants in the same pre-order.
    ''' </summary>
    Private Sub OutlookFolderSuggestedNames(_FolderSuggested As Microsoft.Office.Interop.Outlook.MAPIFolder, Contacts_OutlookFolderContact As XPCollection(Of Contacts_OutlookFolderContact))
        If (_FolderSuggested.Folders.Count > 0) Then
            Dim Contacts_OutlookFolderContact_MainFolder = New Contacts_OutlookFolderContact(Session)
            Contacts_OutlookFolderContact_MainFolder.EntryID = _FolderSuggested.EntryID
            Contacts_OutlookFolderContact_MainFolder.FolderName = _FolderSuggested.Name
            Contacts_OutlookFolderContact.Add(Contacts_OutlookFolderContact_MainFolder)
            For Each FoldersNameHasSubFolders As Microsoft.Office.Interop.Outlook.MAPIFolder In _FolderSuggested.Folders
                OutlookFolderSuggestedNames(FoldersNameHasSubFolders, Contacts_OutlookFolderContact)
            Next
        Else
            Dim Contacts_OutlookFolderContact_Folder = New Contacts_OutlookFolderContact(Session)
            Contacts_OutlookFolderContact_Folder.EntryID = _FolderSuggested.EntryID
            Contacts_OutlookFolderContact_Folder.FolderName = _FolderSuggested.Name
            Contacts_OutlookFolderContact.Add(Contacts_OutlookFolderContact_Folder)
        End If
    End Sub
End Class


''' <summary>
''' NonPersistent pop-up holding the send parameters and up to three attachments. Each attachment is
''' a separate FileData reference and may be left as Nothing.
''' </summary>
<DefaultClassOptions, NonPersistent, CreatableItem(False), NavigationItem(False)>
Public Class Contact_EmailSendQueue_PopUp
    Inherits BaseObject

    Private _EMailSendQueueParameters As EMailSendQueueParameters
    Private _FileAttachments1 As FileData
    Private _FileAttachments2 As FileData
    Private _FileAttachments3 As FileData

    Public Sub New(session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Public Property EMailSendQueueParameters As EMailSendQueueParameters
        Get
            Return _EMailSendQueueParameters
        End Get
        Set(value As EMailSendQueueParameters)
            SetPropertyValue("EMailSendQueueParameters", _EMailSendQueueParameters, value)
        End Set
    End Property

    Public Property FileAttachments1 As FileData
        Get
            Return _FileAttachments1
        End Get
        Set(value As FileData)
            SetPropertyValue("FileAttachments1", _FileAttachments1, value)
        End Set
    End Property
    Public Property FileAttachments2 As FileData
        Get
            Return _FileAttachments2
        End Get
        Set(value As FileData)
            SetPropertyValue("FileAttachments2", _FileAttachments2, value)
        End Set
    End Property
    Public Property FileAttachments3 As FileData
        Get
            Return _FileAttachments3
        End Get
        Set(value As FileData)
            SetPropertyValue("FileAttachments3", _FileAttachments3, value)
        End Set
    End Property

    Public ReadOnly Property HTMLMailTemplate As XPCollection(Of HTMLMailTemplate)
        Get
            ' Lists only templates whose HTMLMailTemplateState is 1. The number is compared with
            ' the stored state value, so it must match HTMLMailTemplate's state type. A new
            ' collection is built in this object's Session on every read.
            Dim mailTemplates As New XPCollection(Of HTMLMailTemplate)(Session, CriteriaOperator.Parse("HTMLMailTemplateState=1"))
            Return mailTemplates
        End Get
    End Property

End Class
