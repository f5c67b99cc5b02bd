Partial Class ContractsLookupVC
    Inherits DevExpress.ExpressApp.ViewController

    'UserControl 1a(UserControl) reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por 1a(UserControl)
    Private components As System.ComponentModel.IContainer

    'NOTA: el 1a(UserControl) siguiente es necesario para 1a(UserControl).
    'Se puede modificar usando 1a(UserControl). 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Necesario para las pruebas de Windows.Forms Class Composition Designer
        Container.Add(Me)

    End Sub

End Class
