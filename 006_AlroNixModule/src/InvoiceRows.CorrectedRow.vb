Imports DevExpress.Xpo

''' <summary>
''' Written for the build from its callers: the corrected (original) row of a correction row is
''' kept in aaw, which reports its changes as "InvoiceRows"; InvoiceVC and the criteria
''' ("InvoiceRows.Oid=?") read it under that name.
''' </summary>
Partial Public Class InvoiceRows
    <NonPersistent()> _
    Public Property InvoiceRows() As InvoiceRows
        Get
            Return aaw
        End Get
        Set(ByVal value As InvoiceRows)
            aaw = value
        End Set
    End Property
End Class
