' Non-persistent logon parameters that add four connection settings to the standard user name and
' password logon: a connection string, a server name, a server type and a company. Each property
' only stores and returns its backing field, so no checks on these values are done here.
Imports System
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
''' <summary>
''' NonPersistent keeps XPO from mapping this class to a database table, so these values exist only
''' in memory during logon.
''' </summary>
<NonPersistent()>
Public Class ChangeLogon
    Inherits AuthenticationStandardLogonParameters
    Implements ILogonConnection

    Private _DBConnection As String
    Public Property DBConnection() As String Implements ILogonConnection.DBConnection
        Get
            Return _DBConnection
        End Get
        Set(ByVal value As String)
            _DBConnection = value
        End Set
    End Property

    Private _SQLServer As String
    Public Property SQLServer() As String Implements ILogonConnection.SQLServer
        Get
            Return _SQLServer
        End Get
        Set(ByVal value As String)
            _SQLServer = value
        End Set
    End Property

    Private _SQLType As eSQLType
    Public Property SQLType() As eSQLType Implements ILogonConnection.SQLType
        Get
            Return _SQLType
        End Get
        Set(ByVal value As eSQLType)
            _SQLType = value
        End Set
    End Property

    Private _Company As String
    Public Property Company() As String Implements ILogonConnection.Company
        Get
            Return _Company
        End Get
        Set(ByVal value As String)
            _Company = value
        End Set
    End Property

End Class
