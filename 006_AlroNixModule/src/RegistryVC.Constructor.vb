Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Data
Imports AlroNix.[Module].Constantes
Imports DevExpress.ExpressApp.Model


Partial Public Class RegistryVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the designer creates the
    ''' actions inside components and XAF registers only what that container holds at that point.
    ''' </summary>
    Public Sub New()
        If noselect_RegistryVC = True Then
        Else
            selection_RegistryVC = New ArrayList
        End If

        ' This call is required by the Visual Studio Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RegisterActions(components)

    End Sub

    Protected noselect_RegistryVC As Boolean = False


End Class
