' Holds the property editor a lookup list view was opened from; CustomersBankAccountsLookupVC
' reads Lookup to prefill new objects.
Imports DevExpress.ExpressApp

Public Class LinkToLookupViewController
    Inherits ViewController(Of ListView)

    Private _LookupEditor As DevExpress.ExpressApp.Editors.PropertyEditor
    Public Property Lookup() As DevExpress.ExpressApp.Editors.PropertyEditor
        Get
            Return _LookupEditor
        End Get
        Set(value As DevExpress.ExpressApp.Editors.PropertyEditor)
            _LookupEditor = value
        End Set
    End Property

End Class
