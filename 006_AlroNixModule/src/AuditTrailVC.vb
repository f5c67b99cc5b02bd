Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Written for the build from its callers (the other controllers hide aGetAuditTrail in the views
''' where it has no use): in every view with one selected object, aGetAuditTrail shows the stored
''' changes of that object (AuditDataItemPersistent) in a separate list window.
''' </summary>
Partial Public Class AuditTrailVC
    Inherits ViewController

    Private components As System.ComponentModel.IContainer
    Friend WithEvents aGetAuditTrail As SimpleAction

    Public Sub New()
        components = New System.ComponentModel.Container()
        aGetAuditTrail = New SimpleAction(components)
        aGetAuditTrail.Caption = "Audit Trail"
        aGetAuditTrail.Category = "View"
        aGetAuditTrail.Id = "aGetAuditTrail"
        aGetAuditTrail.SelectionDependencyType = SelectionDependencyType.RequireSingleObject
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Views without objects (dashboards) and the audit records themselves have no audit trail.
        Dim typeInfo = View.ObjectTypeInfo
        aGetAuditTrail.Active.SetItemValue("AuditData", typeInfo IsNot Nothing AndAlso Not GetType(AuditDataItemPersistent).IsAssignableFrom(typeInfo.Type))
    End Sub

    Private Sub aGetAuditTrail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGetAuditTrail.Execute
        Dim selected As Object = e.CurrentObject
        If selected Is Nothing Then Return
        Dim objectSpace As IObjectSpace = Application.CreateObjectSpace()
        Dim key As String = Convert.ToString(View.ObjectSpace.GetKeyValue(selected))
        Dim source As New CollectionSource(objectSpace, GetType(AuditDataItemPersistent))
        source.Criteria("AuditedObject") = CriteriaOperator.Parse("AuditedObjectType = ? And AuditedObjectKey = ?", selected.GetType().FullName, key)
        e.ShowViewParameters.CreatedView = Application.CreateListView(Application.FindListViewId(GetType(AuditDataItemPersistent)), source, True)
        e.ShowViewParameters.TargetWindow = TargetWindow.NewWindow
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
