' Adds Windows-specific behavior to the shared contract-row controller for ContractRows views. On
' activation it routes the base controller's DoWork, InitWork and FinalWork events to one
' WaitFormClass instance, and it detaches the same three handlers on deactivation. In a detail
' view it hooks the popup of the Controlling lookup. Each time that list opens, it is filtered by
' the partner type of the current row's contract template.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.SystemModule
Imports SisCore
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.[Module].Win
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors

Public Class ContractRowsVC
    Inherits AlroNix.[Module].ContractRowsVC

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(ByVal Container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub
    Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Register controller actions
        RegisterActions(components)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TargetObjectType = GetType(ContractRows)
        Me.TypeOfView = GetType(DevExpress.ExpressApp.View)
    End Sub

    ''' <summary>
    ''' A single instance handles all three work events, and RemoveHandler must name this same
    ''' instance for the handlers to match and be detached.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        Dim _LookupPropertyEditor1 As DevExpress.ExpressApp.Win.Editors.LookupPropertyEditor
        Dim _PropertyEditor1 As DevExpress.ExpressApp.Editors.PropertyEditor
        MyBase.OnViewControlsCreated()
        If TypeOf MyBase.View Is DevExpress.ExpressApp.DetailView Then
            ' FindItem returns the view item bound to the Controlling property. The casts assume
            ' the item uses the WinForms lookup editor, whose control is a PopupBaseEdit that
            ' exposes Popup.
            _PropertyEditor1 = DirectCast(TryCast(MyBase.View, DevExpress.ExpressApp.DetailView).FindItem("Controlling"), DevExpress.ExpressApp.Editors.PropertyEditor)
            _LookupPropertyEditor1 = TryCast(_PropertyEditor1, DevExpress.ExpressApp.Win.Editors.LookupPropertyEditor)
            AddHandler DirectCast(_LookupPropertyEditor1.Control, DevExpress.XtraEditors.PopupBaseEdit).Popup, AddressOf lookuppropertyeditor_popup

        End If
    End Sub

    Private Sub lookuppropertyeditor_popup(ByVal sender As Object, ByVal e As EventArgs)
        ' The named criterion is removed before a new one is added, so repeated popups replace the
        ' filter instead of stacking entries under the same key.
        TryCast(sender, DevExpress.ExpressApp.Win.Editors.LookupEdit).PopupForm.ListView.CollectionSource.Criteria.Remove("ControllingFilter")

        ' The first selected object is the contract row shown in the detail view. A payables
        ' template admits Controllingdirection 0 or -1, and any other partner type admits 1 or -1,
        ' so rows with -1 appear in both cases.
        If TryCast(Me.View.SelectedObjects(0), ContractRows).Contracts.ContractTemplate.PartnerType = SisCore.ePartnerType.ePayabels Then
            TryCast(sender, DevExpress.ExpressApp.Win.Editors.LookupEdit).PopupForm.ListView.CollectionSource.Criteria.Add("ControllingFilter", CriteriaOperator.Parse("Controllingdirection In (0, -1)"))
        Else
            TryCast(sender, DevExpress.ExpressApp.Win.Editors.LookupEdit).PopupForm.ListView.CollectionSource.Criteria.Add("ControllingFilter", CriteriaOperator.Parse("Controllingdirection In (1, -1)"))
        End If


    End Sub
End Class
