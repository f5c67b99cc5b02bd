' String property editor that returns a RepositoryItemLargeStringEdit from CreateRepositoryItem,
' so the value is edited in the large-string memo editor while the base class keeps the binding.
Imports Microsoft.VisualBasic
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp

Public Class MemoEditStringPropertyEditor
    Inherits StringPropertyEditor
    Public Sub New(ByVal objectType As Type, ByVal model As IModelMemberViewItem)

        MyBase.New(objectType, model)
    End Sub
    Protected Overrides Function CreateRepositoryItem() As RepositoryItem
        Return New RepositoryItemLargeStringEdit()
    End Function
End Class
