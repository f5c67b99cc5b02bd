''' <summary>
''' Date property editor that lets the base class configure its repository item, then turns on the
''' Vista display mode with time editing so the value's time of day is shown and edited too.
''' </summary>
Public Class DateTimeEditor
    Inherits DevExpress.ExpressApp.Win.Editors.DatePropertyEditor

    Public Sub New(ByVal objectType As Type, ByVal item As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(objectType, item)
    End Sub

    Protected Overrides Sub SetupRepositoryItem(ByVal item As DevExpress.XtraEditors.Repository.RepositoryItem)
        MyBase.SetupRepositoryItem(item)
        With CType(item, DevExpress.ExpressApp.Win.Editors.RepositoryItemDateTimeEdit)
            .VistaDisplayMode = DevExpress.Utils.DefaultBoolean.True
            .VistaEditTime = DevExpress.Utils.DefaultBoolean.True
        End With
    End Sub
End Class
