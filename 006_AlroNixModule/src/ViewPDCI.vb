' Three helpers that answer a SimpleAction by opening a modal list view filtered to one partner.
' The first shows PCIDetail rows for an owner, partner type, customer and connection string. The
' second shows GLDetails rows for the same key. The third shows all PCIDetail rows of an owner and
' customer. Each one builds a CollectionSource on the supplied object space, replaces its criteria
' under the key First, and creates the list view from a named model id. It then puts that view and
' a new modal window on the event's ShowViewParameters, so XAF displays the view once the action
' handler returns.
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
Imports DevExpress.ExpressApp.Validation

Public Module ViewPDCI
    Public Sub ViewPDCIDetail(ByVal _onew As XPObjectSpace, ByVal _Application As XafApplication, _
                              ByVal _e As SimpleActionExecuteEventArgs, _
                              ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers, _
                              ByVal _PartnerType As ePartnerType, ByVal _ConnectInfo As String)
        Dim collection As CollectionSource = New CollectionSource(_onew, GetType(AlroNix.Module.PCIDetail))
        ' BeginUpdateCriteria and EndUpdateCriteria batch the Clear and the new criterion, so the
        ' collection reloads once instead of after each change.
        collection.BeginUpdateCriteria()
        collection.Criteria.Clear()
        ' The criteria read Oid from CustomersFrom and Customers, so passing Nothing for either
        ' throws before any view is built.
        collection.Criteria("First") = CriteriaOperator.Parse("CustomersFrom.Oid=? and PartnerType=? and Customers.Oid=? and ConnectInfo=?", _CustomersFrom.Oid, _PartnerType, _Customers.Oid, _ConnectInfo)
        collection.EndUpdateCriteria()
        ' Passing False as the root flag means the view does not take ownership of the object
        ' space supplied by the caller.
        _e.ShowViewParameters.CreatedView = _Application.CreateListView("PCIDetail_ListView_View", collection, False)
        _e.ShowViewParameters.TargetWindow = TargetWindow.NewModalWindow
    End Sub
    Public Sub ViewGLDetails(ByVal _onew As XPObjectSpace, ByVal _Application As XafApplication, _
                              ByVal _e As SimpleActionExecuteEventArgs, _
                              ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers, _
                              ByVal _PartnerType As ePartnerType, ByVal _ConnectInfo As String)
        Dim collection As CollectionSource = New CollectionSource(_onew, GetType(AlroNix.Module.GLDetails))
        collection.BeginUpdateCriteria()
        collection.Criteria.Clear()
        ' The IsNull checks on GCRecord leave out GL rows and headers that are marked as deleted.
        ' IsEditable=False restricts the list to headers whose flag is False.
        collection.Criteria("First") = CriteriaOperator.Parse("IsNull(GLRows.GCRecord)=True and IsNull(GLRows.GLHeader.GCRecord)=True and GLRows.GLHeader.IsEditable=False and GLRows.GLHeader.CustomersFrom.Oid=? and GLRows.PartnerType=? and GLRows.Customer.Oid=? and GLRows.ConnectInfo=?", _CustomersFrom.Oid, _PartnerType, _Customers.Oid, _ConnectInfo)
        collection.EndUpdateCriteria()
        _e.ShowViewParameters.CreatedView = _Application.CreateListView("GLDetails_ListView_PCIDetail", collection, False)
        _e.ShowViewParameters.TargetWindow = TargetWindow.NewModalWindow
    End Sub

    Public Sub ViewPDCIDetail_Customers(ByVal _onew As XPObjectSpace, ByVal _Application As XafApplication, _
                              ByVal _e As SimpleActionExecuteEventArgs, _
                              ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers)
        Dim collection As CollectionSource = New CollectionSource(_onew, GetType(AlroNix.Module.PCIDetail))
        collection.BeginUpdateCriteria()
        collection.Criteria.Clear()
        collection.Criteria("First") = CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? ", _CustomersFrom.Oid, _Customers.Oid)
        collection.EndUpdateCriteria()
        _e.ShowViewParameters.CreatedView = _Application.CreateListView("PCIDetail_ListView", collection, False)
        _e.ShowViewParameters.TargetWindow = TargetWindow.NewModalWindow
    End Sub
End Module
