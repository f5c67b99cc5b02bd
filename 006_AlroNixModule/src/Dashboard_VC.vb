Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Registers the designer's components. The designer adds none, so the controller has no actions
''' and no handlers.
''' </summary>
Public Class Dashboard_VC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        '
        ' Required for Windows.Forms Class Composition Designer support
        '
        InitializeComponent()
        RegisterActions(components)
        '
        ' Add any initialization after the InitializeComponent() call
        '
    End Sub

    
End Class
