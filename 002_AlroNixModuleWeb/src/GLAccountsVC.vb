Imports DevExpress.ExpressApp.Editors

Partial Public Class GLAccountsVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Every detail view this controller targets is switched to Edit mode, whatever mode it was
    ''' opened in.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Access and customize the target View control.
        Dim _DetailView As DevExpress.ExpressApp.DetailView = TryCast(View, DevExpress.ExpressApp.DetailView)
        If _DetailView IsNot Nothing Then
            If _DetailView.ViewEditMode <> ViewEditMode.Edit Then
                _DetailView.ViewEditMode = ViewEditMode.Edit
            End If
        End If
    End Sub
End Class
