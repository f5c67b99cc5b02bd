' Restricts the Controlling lookup in a detail view, on every popup, to items whose
' Controllingdirection is 1 or -1.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports AlroNix.Module

Partial Public Class RegistryRowsFinancialControllingVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' Assumes the view is a DetailView with a Controlling item shown by a Win lookup editor
        ' whose control is already created; the casts fail otherwise.
        Dim pe As PropertyEditor = CType(Me.View, DetailView).FindItem("Controlling")
        Dim lup As DevExpress.ExpressApp.Win.Editors.LookupPropertyEditor = pe
        Dim dd As DevExpress.XtraEditors.PopupBaseEdit = lup.Control
        AddHandler dd.Popup, AddressOf Me.lookuppropertyeditor_popup


    End Sub
    Private Sub lookuppropertyeditor_popup(ByVal sender As Object, ByVal e As EventArgs)
        ' The named criterion is removed before it is added again, so repeated popups keep a
        ' single ControllingFilter entry, always rebuilt fresh.
        CType(sender, DevExpress.ExpressApp.Win.Editors.LookupEdit).PopupForm.ListView.CollectionSource.Criteria.Remove("ControllingFilter")
        CType(sender, DevExpress.ExpressApp.Win.Editors.LookupEdit).PopupForm.ListView.CollectionSource.Criteria.Add("ControllingFilter", CriteriaOperator.Parse("Controllingdirection In (1, -1)"))
    End Sub
End Class
