' Supplies audit-trail timestamps from the SQL Server clock. OnBeginSaveTransaction runs select
' getdate() on the session's connection, which must be a SqlConnection or the cast throws.
' GetTimestamp returns that cached value, so all items audited in one save share one time.
Imports System
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Helpers
Imports DevExpress.Persistent.AuditTrail

Public Class TimeStamp
    Implements DevExpress.Persistent.AuditTrail.IAuditTimestampStrategy

    Private cachedTimestamp As DateTime
    Public Function GetTimestamp(ByVal auditDataItem As AuditDataItem) As DateTime Implements IAuditTimestampStrategy.GetTimestamp
        Return cachedTimestamp
    End Function

    Public Sub OnBeginSaveTransaction(ByVal session As DevExpress.Xpo.Session) Implements IAuditTimestampStrategy.OnBeginSaveTransaction
        Using command As New SqlCommand("select getdate()", CType(session.Connection, SqlConnection))
            cachedTimestamp = CDate(command.ExecuteScalar())
        End Using
    End Sub
End Class
