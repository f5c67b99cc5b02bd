' Interface for an object that carries logon connection settings: connection string, SQL server,
' SQL type and company, all read-write.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base

Public Interface ILogonConnection
    Property DBConnection() As String
    Property SQLServer() As String
    Property SQLType() As eSQLType
    Property Company() As String
End Interface
