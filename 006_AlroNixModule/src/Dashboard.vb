' In-memory dashboard holder whose view mode decides which of two large text properties,
' DashboardViewer or DashboardDesigner, is shown in its detail view. Two Appearance rules hide
' DashboardDesigner while DashboardViewMode equals 0 and DashboardViewer while it equals 1.
' ImmediatePostData on the mode makes the view re-evaluate those rules as soon as the mode
' changes. Besides the two texts, the class holds data-source settings, a FileData named
' XMLFileData, an object identifier and type, and an IsNewDashboard flag. Because it is
' non-persistent, XPO stores none of this.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Reflection
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' For any DashboardViewMode value other than 0 or 1, neither rule matches, so both items stay
''' visible.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()> _
<Appearance("Hide DashboardDesigner, when DashboardViewMode = 0", AppearanceItemType.ViewItem, "DashboardViewMode = 0", TargetItems:="DashboardDesigner", Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide DashboardViewer, when DashboardViewMode = 1", AppearanceItemType.ViewItem, "DashboardViewMode = 1", TargetItems:="DashboardViewer", Visibility:=ViewItemVisibility.Hide)>
Public Class Dashboard
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New instances start with IsNewDashboard False, set through the property so the change is
        ' raised like any other edit.
        IsNewDashboard=false
    End Sub

#Region "PROPERTIES"
    Private _DashboardViewMode As DashboardViewMode
    ''' <summary>
    ''' Without ImmediatePostData, the new mode would reach the object only when the editor loses
    ''' focus or the view is saved, so the Appearance rules would lag behind the user's choice.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property DashboardViewMode As DashboardViewMode
        Get
            Return _DashboardViewMode
        End Get
        Set(value As DashboardViewMode)
            SetPropertyValue(Of DashboardViewMode)("DashboardViewMode", _DashboardViewMode, value)
        End Set
    End Property

    Private _DashboardViewer As String
    ''' <summary>
    ''' Size(-1) removes the string length limit so that a full dashboard definition fits;
    ''' DashboardDesigner carries the same attribute.
    ''' </summary>
    <Size(-1)>
    Public Property DashboardViewer As String
        Get
            Return _DashboardViewer
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("DashboardViewer", _DashboardViewer, value)
        End Set
    End Property

    Private _DashboardDesigner As String
    <Size(-1)>
    Public Property DashboardDesigner As String
        Get
            Return _DashboardDesigner
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("DashboardDesigner", _DashboardDesigner, value)
        End Set
    End Property

    ''' <summary>
    ''' SQLServer, SQLType, Database, UserName and Password are plain fields with no defaults or
    ''' validation, and they live only in memory with this object.
    ''' </summary>
    Private _SQLServer As String
    Public Property SQLServer As String
        Get
            Return _SQLServer
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("SQLServer", _SQLServer, value)
        End Set
    End Property

    Private _SQLType As eSQLType
    Public Property SQLType As eSQLType
        Get
            Return _SQLType
        End Get
        Set(value As eSQLType)
            SetPropertyValue(Of eSQLType)("SQLType", _SQLType, value)
        End Set
    End Property

    Private _Database As String
    Public Property Database As String
        Get
            Return _Database
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Database", _Database, value)
        End Set
    End Property

    Private _UserName As String
    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("UserName", _UserName, value)
        End Set
    End Property

    Private _Password As String
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Password", _Password, value)
        End Set
    End Property

    Private _XMLFileData As FileData
    Public Property XMLFileData As FileData
        Get
            Return _XMLFileData
        End Get
        Set(value As FileData)
            SetPropertyValue(Of FileData)("XMLFileData", _XMLFileData, value)
        End Set
    End Property

    ''' <summary>
    ''' Object_Oid is kept as a String rather than as a key type; Object_Type sits beside it as a
    ''' System.Type.
    ''' </summary>
    Private _Object_Oid As String
    Public Property Object_Oid As String
        Get
            Return _Object_Oid
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Object_Oid", _Object_Oid, value)
        End Set
    End Property

    Private _Object_Type As System.Type
    Public Property Object_Type As System.Type
        Get
            Return _Object_Type
        End Get
        Set(value As System.Type)
            SetPropertyValue(Of System.Type)("Object_Type", _Object_Type, value)
        End Set
    End Property

    Private _IsNewDashboard As Boolean
    Public Property IsNewDashboard As Boolean
        Get
            Return _IsNewDashboard
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsNewDashboard", _IsNewDashboard, value)
        End Set
    End Property
#End Region
    
End Class
