' Builds the controller's designer components, registers their actions with the base
' ViewController, and then starts the selection list empty.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports System.IO.File
Imports AlroNix.[Module].DocumentsVC


Partial Public Class AssetsPCIVC
    Inherits ViewController

#Region " Component Designer generated code "

#End Region

    Public Sub New()
        ' This call is required by the Component Designer.
        InitializeComponent()
        ' This runs after InitializeComponent, so the components container is registered only once
        ' the designer setup has run.
        MyBase.RegisterActions(components)

        ' Add any initialization after the InitializeComponent() call.
        Me.selection = New ArrayList()
    End Sub


End Class
