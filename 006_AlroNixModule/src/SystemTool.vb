' Stores two sets of SQL connection settings, one for a source and one for a destination, each
' with database type, server, user, password and database name. It also records who created the
' record and when. New objects default both database types to MSSQL in AfterConstruction, and
' OnSaving fills the creation stamp once, on the first save. Every setter goes through
' SetPropertyValue so changes are tracked and shown.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports System.Windows.Forms
Imports DevExpress.Persistent.BaseImpl
Imports System.Drawing
Imports DevExpress.ExpressApp.Editors
Imports System.Data.SqlClient
Imports AlroNix.Logic

<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
Public Class SystemTool
    Inherits BaseObject

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs for newly created objects, not when existing ones are loaded, so
    ''' stored database types are never overwritten by these defaults.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place your initialization code here.
        SQLType_From = eSQLType.MSSQL
        SQLType_To = eSQLType.MSSQL
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject limits the stamp to the first save, so later saves keep the original creator
        ' and time. The time comes from GeneralFunction.GetSQLTime using this session. The user is
        ' reloaded by key through this session so the reference belongs to the same session as
        ' this record.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#Region " Source "
    ''' <summary>
    ''' Source settings: eSQLType picks the kind of database, and the strings hold the connection
    ''' details. None of them are validated here.
    ''' </summary>
    Private _SQLType_From As eSQLType
    Public Property SQLType_From() As eSQLType
        Get
            Return _SQLType_From
        End Get
        Set(ByVal value As eSQLType)
            SetPropertyValue(Of eSQLType)("SQLType_From", _SQLType_From, value)
        End Set
    End Property

    Private _SQLServer_From As String
    Public Property SQLServer_From() As String
        Get
            Return _SQLServer_From
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLServer_From", _SQLServer_From, value)
        End Set
    End Property

    Private _SQLUser_From As String
    Public Property SQLUser_From() As String
        Get
            Return _SQLUser_From
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLUser_From", _SQLUser_From, value)
        End Set
    End Property

    Private _SQLPassword_From As String
    Public Property SQLPassword_From() As String
        Get
            Return _SQLPassword_From
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLPassword_From", _SQLPassword_From, value)
        End Set
    End Property

    Private _SQLDatabase_From As String
    Public Property SQLDatabase_From() As String
        Get
            Return _SQLDatabase_From
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLDatabase_From", _SQLDatabase_From, value)
        End Set
    End Property
#End Region

#Region " Destination "
    ''' <summary>
    ''' The destination settings mirror the source ones field for field, and the type also defaults
    ''' to MSSQL.
    ''' </summary>
    Private _SQLType_To As eSQLType
    Public Property SQLType_To() As eSQLType
        Get
            Return _SQLType_To
        End Get
        Set(ByVal value As eSQLType)
            SetPropertyValue(Of eSQLType)("SQLType_To", _SQLType_To, value)
        End Set
    End Property

    Private _SQLServer_To As String
    Public Property SQLServer_To() As String
        Get
            Return _SQLServer_To
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLServer_To", _SQLServer_To, value)
        End Set
    End Property

    Private _SQLUser_To As String
    Public Property SQLUser_To() As String
        Get
            Return _SQLUser_To
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLUser_To", _SQLUser_To, value)
        End Set
    End Property

    Private _SQLPassword_To As String
    Public Property SQLPassword_To() As String
        Get
            Return _SQLPassword_To
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLPassword_To", _SQLPassword_To, value)
        End Set
    End Property

    Private _SQLDatabase_To As String
    Public Property SQLDatabase_To() As String
        Get
            Return _SQLDatabase_To
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("SQLDatabase_To", _SQLDatabase_To, value)
        End Set
    End Property
#End Region

    Private _UserCreated As User
    ''' <summary>
    ''' NonCloneable keeps the creator and creation time out of copies made by the clone feature, so
    ''' a clone gets its own stamp when it is first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    <NonCloneable()> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

End Class
