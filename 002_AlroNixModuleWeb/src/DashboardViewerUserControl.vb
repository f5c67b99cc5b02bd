' A Windows Forms user control that wraps a designer-created dashboard viewer and supplies its
' database connection at run time. Callers set the server, database, user name, password and SQL
' type properties. When the viewer raises ConfigureDataConnection, the handler builds connection
' parameters for the matching provider from those values and puts them on the event. The values
' are read only at that moment, so changes made before the next connection request take effect
' then.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.DashboardCommon
Imports DevExpress.XtraEditors
Imports DevExpress.DashboardWin
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql

Public Partial Class DashboardViewerUserControl
    Inherits XtraUserControl
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Exposes the designer-created viewer so callers can load a dashboard into it or subscribe to
    ''' its events.
    ''' </summary>
    Public ReadOnly Property DashboardViewer() As DashboardViewer
        Get
            Return DashboardViewer1
        End Get
    End Property

    Private _DashboardViewerInfo As String
    Public Property DashboardViewerInfo() As String
        Get
            Return _DashboardViewerInfo
        End Get
        Set(ByVal value As String)
            _DashboardViewerInfo = value
        End Set
    End Property

    Private _UserName As String

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _Password As String

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Private _Database As String

    Public Property Database() As String
        Get
            Return _Database
        End Get
        Set(ByVal value As String)
            _Database = value
        End Set
    End Property

    Private _SQLServer As String

    Public Property SQLServer() As String
        Get
            Return _SQLServer
        End Get
        Set(ByVal value As String)
            _SQLServer = value
        End Set
    End Property

    ''' <summary>
    ''' Selects which provider the connection handler builds. Only members whose names match a case
    ''' label below produce parameters.
    ''' </summary>
    Private _SQLType As eSQLType
    Public Property SQLType() As eSQLType
        Get
            Return _SQLType
        End Get
        Set(ByVal value As eSQLType)
            _SQLType = value
        End Set
    End Property

    Private Sub DashboardViewer1_ConfigureDataConnection(sender As Object, e As DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs) Handles DashboardViewer1.ConfigureDataConnection

        ' Matches on the enum member's name as text. Any other SQL type falls through with no
        ' case, and the event's connection parameters stay as the viewer supplied them.
        Select Case SQLType.ToString
            Case "MySQL"
                Dim _SQLConnectionParameters As MySqlConnectionParameters = New MySqlConnectionParameters()
                _SQLConnectionParameters.DatabaseName = Database
                _SQLConnectionParameters.UserName = UserName
                _SQLConnectionParameters.Password = Password
                _SQLConnectionParameters.ServerName = SQLServer
                ' Assigning e.ConnectionParameters replaces the connection the dashboard declared,
                ' for every data source that raises the event, because the data source name is not
                ' checked.
                e.ConnectionParameters = _SQLConnectionParameters
            Case "PostgreSQL"
                Dim _SQLConnectionParameters As PostgreSqlConnectionParameters = New PostgreSqlConnectionParameters()
                _SQLConnectionParameters.DatabaseName = Database
                _SQLConnectionParameters.UserName = UserName
                _SQLConnectionParameters.Password = Password
                _SQLConnectionParameters.ServerName = SQLServer
                e.ConnectionParameters = _SQLConnectionParameters
            Case "MSSQL"
                Dim _SQLConnectionParameters As MsSqlConnectionParameters = New MsSqlConnectionParameters()
                _SQLConnectionParameters.DatabaseName = Database
                _SQLConnectionParameters.UserName = UserName
                _SQLConnectionParameters.Password = Password
                _SQLConnectionParameters.ServerName = SQLServer
                e.ConnectionParameters = _SQLConnectionParameters

        End Select

    End Sub
End Class
