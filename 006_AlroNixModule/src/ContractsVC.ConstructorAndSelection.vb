Imports AlroNix.Module.Modules.Common
Imports AlroNix.Module.Modules.Business
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Utils.Drawing
Imports DevExpress.Persistent.BaseImpl
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Utils
Imports System.Math
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering

Partial Public Class ContractsVC
    Inherits DevExpress.ExpressApp.ViewController

    'Required by the Visual Studio Component Designer

    ''' <summary>
    ''' InitializeComponent must run first because it creates the actions inside components.
    ''' RegisterActions then adds them to this controller; called earlier, it would find no actions
    ''' to register.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Component Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        RegisterActions(components)
    End Sub


    ''' <summary>
    ''' Field initializers run before the constructor body, so these lists are never Nothing.
    ''' ArrayList is untyped, so items need a cast when read.
    ''' </summary>
    Protected _selection As New Collections.ArrayList
    Dim _InvoiceRowsSelection As New Collections.ArrayList
    Protected _noselect As Boolean = False


End Class
