' Answers the designer's ConfigureDataConnection event by building provider-specific connection
' parameters from the control's own UserName, Password, Database, SQLServer and SQLType. As a
' result, every SQL data source in the designed dashboard connects with the values set on the
' control, not with those saved inside the dashboard. The name of the SQLType member picks the
' provider, and the properties must be set before the designer asks for a connection.
Imports DevExpress.DataAccess.ConnectionParameters

''' <summary>
''' Gives each SQL data source of the designed dashboard a connection to the database whose
''' details Dashboard_VC set (UserName, Password, Database, SQLServer, SQLType), as
''' DashboardViewerUserControl does for the viewer.
''' </summary>
Partial Public Class DashboardDesignerUserControl

    ''' <summary>
    ''' Runs each time the designer opens a data connection. If the SQLType name is none of MySQL,
    ''' PostgreSQL or MSSQL, no case matches and e.ConnectionParameters keeps the value the event
    ''' arrived with.
    ''' </summary>
    Private Sub DashboardDesigner1_ConfigureDataConnection(sender As Object, e As DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs) Handles DashboardDesigner1.ConfigureDataConnection
        ' Matches on the enum member's name as text, so renaming an eSQLType member drops it from
        ' this switch without any compile error.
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
