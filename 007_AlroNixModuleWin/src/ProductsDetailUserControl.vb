''' <summary>
''' User control with a Products property read from the private _Products field, a private
''' UnitOfWork field, and an empty Resize handler.
''' </summary>
Public Class ProductsDetailUserControl
    Private _Products As Products
    Private _uow As DevExpress.Xpo.UnitOfWork

    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)

        End Set
    End Property

    Private Sub FolderUserControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub

End Class
