' Holds one eORIStornoInvoiceType choice made in a dialog. The object is non-persistent, hidden
' from navigation and not user-creatable, so the value is kept only in memory.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, CreatableItem(False), NavigationItem(False), NonPersistent>
Public Class ORI_Storno_Invoice_PopUp
    Inherits BaseObject
    ' Inherits BaseObject' in v15.1.4+
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Fields...
    Private _ORIStornoInvoiceType As eORIStornoInvoiceType
    Public Property ORIStornoInvoiceType As eORIStornoInvoiceType
        Get
            Return _ORIStornoInvoiceType
        End Get
        Set(value As eORIStornoInvoiceType)
            ' AfterConstruction assigns nothing here, so a fresh instance reports the enum's
            ' default member until this setter runs.
            SetPropertyValue(Of eORIStornoInvoiceType)("ORIStornoInvoiceType", _ORIStornoInvoiceType, value)
        End Set
    End Property
End Class
