''' <summary>
''' View controller whose designer-built actions are registered at construction.
''' </summary>
Public Class GLClosingVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

End Class
