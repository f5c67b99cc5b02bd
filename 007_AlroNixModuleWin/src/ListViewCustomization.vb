' Non-persistent object that collects either an XML file name or SQL server, database, credential
' and provider settings, plus a User chosen from that database. Appearance rules keyed on
' eEditMode hide the SQL fields and User when it is 0, and the XML file name and the file-browser
' action when it is 1. The User lookup opens its own XPO session from the entered SQL settings, so
' those fields must be filled before its list can show anything.
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions(), NonPersistent(), CreatableItem(False), NavigationItem(False)>
<Appearance("ListViewCustomization - Hide SQLServer when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="SQLServer", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide SQLDatabase when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="SQLDatabase", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide SQLUser when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="SQLUser", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide SQLPassword when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="SQLPassword", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide SQLType when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="SQLType", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide User when eEditMode = 0", AppearanceItemType.ViewItem, "eEditMode = 0", TargetItems:="User", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide XMLFileName when eEditMode = 1", AppearanceItemType.ViewItem, "eEditMode = 1", TargetItems:="XMLFileName", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("ListViewCustomization - Hide aListViewModelManager_FileBrowser when  eEditMode = 1", AppearanceItemType.Action, " eEditMode = 1", TargetItems:="aListViewModelManager_FileBrowser", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class ListViewCustomization
    Inherits BaseObject
    ' Fields...
    Private _eEditMode As eEditMode
    Private _SQLServer As String
    Private _SQLDatabase As String
    Private _SQLUser As String
    Private _SQLPassword As String
    Private _SQLType As eSQLType
    Private _XMLFileName As String
    Private _User As User
    ''' <summary>
    ''' Session behind the last User lookup list; it is kept so the next lookup can dispose it
    ''' before opening a new one.
    ''' </summary>
    Private _LookupSession As Session
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' New instances start with an empty file name, the eCentralXML mode and the MSSQL provider, so
    ''' GetConnectionString has a provider to use before the user picks one.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.XMLFileName = ""
        eEditMode = eEditMode.eCentralXML
        SQLType = eSQLType.MSSQL
    End Sub
    ''' <summary>
    ''' ImmediatePostData posts each mode change at once, so the Appearance rules on the class
    ''' re-evaluate and show or hide fields without leaving the editor.
    ''' </summary>
    <ImmediatePostData()>
    Public Property eEditMode As eEditMode
        Get
            Return _eEditMode
        End Get
        Set(value As eEditMode)
            SetPropertyValue(Of eEditMode)(NameOf(eEditMode), _eEditMode, value)
        End Set
    End Property

    Public Property SQLServer As String
        Get
            Return _SQLServer
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(SQLServer), _SQLServer, value)
        End Set
    End Property

    Public Property SQLDatabase As String
        Get
            Return _SQLDatabase
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(SQLDatabase), _SQLDatabase, value)
        End Set
    End Property

    Public Property SQLUser As String
        Get
            Return _SQLUser
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(SQLUser), _SQLUser, value)
        End Set
    End Property
    Public Property SQLPassword As String
        Get
            Return _SQLPassword
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(SQLPassword), _SQLPassword, value)
        End Set
    End Property

    Public Property SQLType As eSQLType
        Get
            Return _SQLType
        End Get
        Set(value As eSQLType)
            SetPropertyValue(Of eSQLType)(NameOf(SQLType), _SQLType, value)
        End Set
    End Property

    Public Property XMLFileName As String
        Get
            Return _XMLFileName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(XMLFileName), _XMLFileName, value)
        End Set
    End Property

    ''' <summary>
    ''' The lookup list comes from XMLDatabaseUser; when that returns Nothing, SelectNothing leaves
    ''' the lookup empty instead of listing every User from the object's own session.
    ''' </summary>
    <DataSourceProperty("XMLDatabaseUser", DataSourcePropertyIsNullMode.SelectNothing)>
    Public Property User As User
        Get
            Return _User
        End Get
        Set(value As User)
            SetPropertyValue(Of User)(NameOf(User), _User, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read opens a fresh session from the current SQL fields, loads every User into memory
    ''' and disconnects again. Connection or load errors are swallowed, so bad settings yield
    ''' Nothing and an empty lookup.
    ''' </summary>
    Private ReadOnly Property XMLDatabaseUser() As XPCollection(Of User)
        Get
            Dim S As XPCollection(Of User) = Nothing
            If _LookupSession IsNot Nothing Then
                ' Disposing the previous lookup session here means only the session behind the
                ' latest list stays alive.
                _LookupSession.Dispose()
            End If
            Dim C As Session = New Session
            _LookupSession = C
            Try
                C.ConnectionString = GetConnectionString()
                C.Connect()
                If C.IsConnected Then
                    Dim L As New XPCollection(Of User)(C)
                    ' Load fetches the objects now, so the collection still holds them after the
                    ' Finally block disconnects the session.
                    L.Load()
                    S = L
                End If
            Catch ex As Exception

            Finally
                If C.IsConnected Then
                    C.Disconnect()
                End If
            End Try
            Return S

        End Get
    End Property
    ''' <summary>
    ''' Builds a provider-specific connection string from the four SQL fields through the XPO
    ''' provider helpers; an SQLType outside the three handled cases returns an empty string.
    ''' </summary>
    Private Function GetConnectionString()
        Dim ConnectionString As String = ""
        Select Case SQLType
            Case eSQLType.MSSQL
                ConnectionString = DevExpress.Xpo.DB.MSSqlConnectionProvider.GetConnectionString(SQLServer, SQLUser, SQLPassword, SQLDatabase)
            Case eSQLType.MySQL
                ConnectionString = DevExpress.Xpo.DB.MySqlConnectionProvider.GetConnectionString(SQLServer, SQLUser, SQLPassword, SQLDatabase)
            Case eSQLType.PostgreSQL
                ConnectionString = DevExpress.Xpo.DB.PostgreSqlConnectionProvider.GetConnectionString(SQLServer, SQLUser, SQLPassword, SQLDatabase)
        End Select
        Return ConnectionString
    End Function

End Class
