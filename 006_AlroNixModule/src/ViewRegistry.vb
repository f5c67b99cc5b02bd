' When an action runs, opens the detail view of the RegistryHeader that matches an owner, customer
' and document number. The record is looked up in the caller's object space but shown through a
' freshly created object space.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation

Imports DevExpress
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo.DB

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl

Public Module ViewRegistry
    Public Sub ViewRegistry(ByVal _ObjectSpace As XPObjectSpace, ByVal Application As XafApplication, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs, ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers, ByVal _DocumentNumber As String)
        Dim _onew As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _RegistryHeader As RegistryHeader = _ObjectSpace.FindObject(Of RegistryHeader) _
            ((CriteriaOperator.Parse("CustomersFrom=? and Customers=? and DocumentNumber=?", _CustomersFrom, _Customers, _DocumentNumber)))
        If _RegistryHeader IsNot Nothing Then
            ' GetObject brings the header found in the caller's space into the new one, because a
            ' detail view must show objects from the object space it was created with.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_onew, "RegistryHeader_DetailView", False, _onew.GetObject(Of RegistryHeader)(_RegistryHeader))
        Else
            ' With no match, no view is created, so the unused new object space is disposed here.
            _onew.Dispose()
        End If
    End Sub

End Module
