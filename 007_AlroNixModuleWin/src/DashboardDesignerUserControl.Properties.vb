Imports DevExpress.DataAccess.ConnectionParameters

''' <summary>
''' The members of the dashboard designer control that its callers use, over the fields
''' DashboardDesignerUserControl.vb declares: the value its property editor binds, and the database
''' the designed dashboard reads. Dashboard_VC sets the connection values from the Dashboard record
''' before loading the layout; each SQL data source then gets a connection to that database, as
''' DashboardViewerUserControl does for the viewer.
''' </summary>
Partial Public Class DashboardDesignerUserControl

    ''' <summary>
    ''' The value DashboardDesignerPropertyEditor binds (its ControlBindingProperty); it is only
    ''' stored, in the field DashboardDesignerUserControl.vb declares for it.
    ''' </summary>
    Public Property DashboardDesignerInfo() As String
        Get
            Return _DashboardViewerInfo
        End Get
        Set(ByVal value As String)
            _DashboardViewerInfo = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property Database() As String
        Get
            Return _Database
        End Get
        Set(ByVal value As String)
            _Database = value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            Return _SQLServer
        End Get
        Set(ByVal value As String)
            _SQLServer = value
        End Set
    End Property

    Public Property SQLType() As eSQLType
        Get
            Return _SQLType
        End Get
        Set(ByVal value As eSQLType)
            _SQLType = value
        End Set
    End Property

    Private Sub DashboardDesigner1_ConfigureDataConnection(sender As Object, e As DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs) Handles DashboardDesigner1.ConfigureDataConnection
        Select Case SQLType.ToString
            Case "MySQL"
                Dim _SQLConnectionParameters As MySqlConnectionParameters = New MySqlConnectionParameters()
                _SQLConnectionParameters.DatabaseName = Database
                _SQLConnectionParameters.UserName = UserName
                _SQLConnectionParameters.Password = Password
                _SQLConnectionParameters.ServerName = SQLServer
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
