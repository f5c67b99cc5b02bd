' A DevExpress XAF view controller whose designer-built components are created and registered at
' construction, with both lifecycle overrides passing straight to the base class.
Imports System.ServiceModel
Imports System.ServiceModel.Description

Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Reports

Partial Public Class ContractPayablesVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent comes first so the components container exists before RegisterActions
    ''' reads it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Registers the designer's actions with the framework; this controller adds nothing beyond
        ' base activation and deactivation.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        ' Keeping this base call preserves the framework's own activation handling.
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Keeping this base call lets the framework finish its deactivation work.
        MyBase.OnDeactivated()
    End Sub

End Class
