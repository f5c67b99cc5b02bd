' Defines a persistent, self-referencing tree of folders and file entries, where each node is
' either a folder or carries a FileData attachment and may also hold dashboard connection
' settings. The parent reference and the nested collection share one association, and the
' ITreeNode and ITreeNodeImageProvider members expose that same link so the UI can draw the
' hierarchy and choose an icon per node. OnSaving decides whether a node is a folder from whether
' a file is attached. The IsFolder setter keeps Completed in step, but only for edits made outside
' loading and saving.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base.ReportsV2

''' <summary>
''' The appearance rule hides the dashboard connection fields while IsDashBoard is False. The
''' required-field rules on those same fields apply only when IsDashBoard=True, so a plain folder or
''' file can be saved with them empty.
''' </summary>
<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultClassOptions()> _
<ConditionalAppearance.Appearance("Hide Dashboard UserName and Password, when IsDashBoard=False", AppearanceItemType.ViewItem, "IsDashBoard = False", TargetItems:="DashBoard_Database;DashBoard_Server;DashBoard_UserName;DashBoard_Password;SQLType", Visibility:=ViewItemVisibility.Hide)> _
Public Class BusinessDirectory
    Inherits BaseObject
    Implements ITreeNode
    Implements ITreeNodeImageProvider

#Region "Constructors"
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New nodes start as folders, and this assignment goes through the IsFolder setter, which
        ' also sets Completed.
        IsFolder = True
        IsDashBoard = False
    End Sub
#End Region

#Region "Persistent Properties"
    Private _BusinessDirectory_Parent As BusinessDirectory
    ''' <summary>
    ''' Pairs with NestedBusinessDirectory under the same association name to form a one-to-many
    ''' self reference: setting this property adds the node to the parent's nested collection.
    ''' </summary>
    <Association("BusinessDirectory-BusinessDirectory")> _
    Public Property BusinessDirectory_Parent() As BusinessDirectory
        Get
            Return _BusinessDirectory_Parent
        End Get
        Set(ByVal value As BusinessDirectory)
            SetPropertyValue(Of BusinessDirectory)("BusinessDirectory_Parent", _BusinessDirectory_Parent, value)
        End Set
    End Property

    Private _ShortName As String
    <RuleRequiredField("BusinessDirectory - ShortName", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _IsFolder As Boolean
    <VisibleInListView(False), VisibleInDetailView(False)> _
    Public Property IsFolder() As Boolean
        Get
            Return _IsFolder
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsFolder", _IsFolder, value)
            ' The guard stops the assignments in OnSaving and the values restored while loading
            ' from overwriting Completed. Only direct edits reach the rule below. For example,
            ' setting True on an unsaved node gives Completed=True, while setting True on an
            ' already stored node gives False.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If value And Session.IsNewObject(Me) Then
                    Completed = True
                Else
                    Completed = False
                End If
            End If
        End Set
    End Property

    Private _FileData As FileData
    Public Property FileData() As FileData
        Get
            Return _FileData
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("FileData", _FileData, value)
        End Set
    End Property

    Private _FileCreated As DateTime
    Public Property FileCreated() As DateTime
        Get
            Return _FileCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileCreated", _FileCreated, value)
        End Set
    End Property

    Private _FileModified As DateTime
    Public Property FileModified() As DateTime
        Get
            Return _FileModified
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FileModified", _FileModified, value)
        End Set
    End Property

    Private _Completed As Boolean
    Public Property Completed() As Boolean
        Get
            Return _Completed
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("Completed", _Completed, value)
        End Set
    End Property

    Private _TaskDescription As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property TaskDescription() As String
        Get
            Return _TaskDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("TaskDescription", _TaskDescription, value)
        End Set
    End Property

    Private _EMail_Sender As String
    <Size(255)> _
    Public Property EMail_Sender() As String
        Get
            Return _EMail_Sender
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("EMail_Sender", _EMail_Sender, value)
        End Set
    End Property

    Private _Email_Copy As String
    <Size(900)> _
    Public Property Email_Copy() As String
        Get
            Return _Email_Copy
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Email_Copy", _Email_Copy, value)
        End Set
    End Property

    Private _IsDashBoard As Boolean
    ''' <summary>
    ''' ImmediatePostData posts the checkbox change at once, so the appearance rule on the class
    ''' re-evaluates and shows or hides the dashboard fields without saving first.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property IsDashBoard() As Boolean
        Get
            Return _IsDashBoard
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsDashBoard", _IsDashBoard, value)
        End Set
    End Property

    Private _DashBoard_Server As String
    <RuleRequiredField("BusinessDirectory - DashBoard_Server", DefaultContexts.Save, TargetCriteria:="IsDashBoard=True")> _
    Public Property DashBoard_Server() As String
        Get
            Return _DashBoard_Server
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DashBoard_Server", _DashBoard_Server, value)
        End Set
    End Property

    Private _DashBoard_Database As String
    <RuleRequiredField("BusinessDirectory - DashBoard_Database", DefaultContexts.Save, TargetCriteria:="IsDashBoard=True")> _
    Public Property DashBoard_Database() As String
        Get
            Return _DashBoard_Database
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DashBoard_Database", _DashBoard_Database, value)
        End Set
    End Property

    Private _DashBoard_UserName As String
    <RuleRequiredField("BusinessDirectory - DashBoard_UserName", DefaultContexts.Save, TargetCriteria:="IsDashBoard=True")> _
    Public Property DashBoard_UserName() As String
        Get
            Return _DashBoard_UserName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DashBoard_UserName", _DashBoard_UserName, value)
        End Set
    End Property

    Private _DashBoard_Password As String
    ''' <summary>
    ''' PasswordPropertyText masks the value in editors. The Encryption converter sits between this
    ''' property and the stored column, so the raw field holds the unconverted value.
    ''' </summary>
    <RuleRequiredField("BusinessDirectory - DashBoard_Password", DefaultContexts.Save, TargetCriteria:="IsDashBoard=True"), _
     PasswordPropertyText(True), _
     ValueConverter(GetType(Encryption))> _
    Public Property DashBoard_Password() As String
        Get
            Return _DashBoard_Password
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DashBoard_Password", _DashBoard_Password, value)
        End Set
    End Property

    Private _SQLType As eSQLType
    <RuleRequiredField("BusinessDirectory - SQLType", DefaultContexts.Save, TargetCriteria:="IsDashBoard=True")> _
    Public Property SQLType() As eSQLType
        Get
            Return _SQLType
        End Get
        Set(ByVal value As eSQLType)
            SetPropertyValue(Of eSQLType)("SQLType", _SQLType, value)
        End Set
    End Property


    ''' <summary>
    ''' Aggregated ties the children's lifetime to this node, so deleting a node also deletes its
    ''' nested nodes, recursively down the tree.
    ''' </summary>
    <Association("BusinessDirectory-BusinessDirectory"), Aggregated> _
    Public ReadOnly Property NestedBusinessDirectory As XPCollection(Of BusinessDirectory)
        Get
            Return GetCollection(Of BusinessDirectory)("NestedBusinessDirectory")
        End Get
    End Property

#End Region

#Region "Nonpersistent Properties"

    ''' <summary>
    ''' Hands the tree editor the same association collection, so nodes added through
    ''' BusinessDirectory_Parent appear as children without extra bookkeeping.
    ''' </summary>
    Public ReadOnly Property Children() As IBindingList Implements ITreeNode.Children
        Get
            Return NestedBusinessDirectory
        End Get
    End Property

    Private ReadOnly Property ITreeNode_Name() As String Implements ITreeNode.Name
        Get
            Return ShortName
        End Get
    End Property

    ''' <summary>
    ''' Null for root nodes, which is how the tree identifies its top level.
    ''' </summary>
    Public ReadOnly Property Parent() As ITreeNode Implements ITreeNode.Parent
        Get
            Return BusinessDirectory_Parent
        End Get
    End Property

    ''' <summary>
    ''' The image name is returned through the ByRef argument as well as being used to load the
    ''' image. Folders choose between two icons by whether they have any nested nodes. Non-folders
    ''' choose by the lower-cased extension of the attached file, so "Report.XLSX" matches ".xlsx"
    ''' and gets excel_icon.
    ''' </summary>
    Public Function GetImage(ByRef imageName As String) As Drawing.Image Implements ITreeNodeImageProvider.GetImage
        If IsFolder Then
            If (Not NestedBusinessDirectory Is Nothing AndAlso NestedBusinessDirectory.Count > 0) Then
                imageName = "Folder_document"
            Else
                imageName = "Folder"
            End If
        Else
            ' FileData can be missing for non-folders until OnSaving sets IsFolder again, so a
            ' missing file falls back to the generic attachment icon.
            Select Case LCase(IO.Path.GetExtension(If(FileData Is Nothing, "", FileData.FileName)))
                Case ".msg"
                    imageName = "mail2"
                Case ".pdf"
                    ' PDF files pass an empty image name to the image loader instead of a named
                    ' icon.
                    imageName = ""
                Case ".rtf", ".docx", ".doc"
                    imageName = "word_icon"
                Case ".xlsx", ".xls"
                    imageName = "excel_icon"
                Case ".xml"
                    imageName = "Navigation_Item_Dashboard"
                ' Any unlisted extension, including a file name with no extension, falls back to
                ' the attachment icon.
                Case Else
                    imageName = "BO_FileAttachment"
            End Select
        End If
        Return ImageLoader.Instance.GetImageInfo(imageName).Image
    End Function

#End Region

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Attaching a file turns the node into a file entry, and removing it turns it back into a
        ' folder. Because this runs while the session is saving, the IsFolder setter leaves
        ' Completed unchanged. When ShortName is empty, the attached file's name is used in its
        ' place.
        If Not FileData Is Nothing Then
            IsFolder = False
            If String.IsNullOrEmpty(ShortName) Then
                ShortName = FileData.FileName
            End If
        Else
            IsFolder = True
        End If
    End Sub
End Class
