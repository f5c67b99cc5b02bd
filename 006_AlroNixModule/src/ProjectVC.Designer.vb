Partial Class ProjectVC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aProjectAddRow = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectEditRow = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectDeleteRow = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectRefreshG2antt = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aProjectRowsHRPerson_AddHRPerson = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectRowsSubcontractor_AddSubcontractor = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectRowsCustomers_AddRowsCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectHRPerson_AddHRPerson = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectSubcontractor_AddSubcontractor = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectCustomers_AddRowsCustomers = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectCustomers_AddRowsContacts = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aProjectRowsCustomers_AddRowsContacts = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aProjectAddRow
        '
        Me.aProjectAddRow.Caption = "aProject Add Row"
        Me.aProjectAddRow.Category = "aProjectAddRow"
        Me.aProjectAddRow.ConfirmationMessage = Nothing
        Me.aProjectAddRow.Id = "aProjectAddRow"
        Me.aProjectAddRow.ImageName = Nothing
        Me.aProjectAddRow.Shortcut = Nothing
        Me.aProjectAddRow.Tag = Nothing
        Me.aProjectAddRow.TargetObjectsCriteria = Nothing
        Me.aProjectAddRow.TargetObjectType = GetType(AlroNix.Module.ProjectHeader)
        Me.aProjectAddRow.TargetViewId = Nothing
        Me.aProjectAddRow.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProjectAddRow.ToolTip = Nothing
        Me.aProjectAddRow.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProjectEditRow
        '
        Me.aProjectEditRow.Caption = "aProject Edit Row"
        Me.aProjectEditRow.Category = "aProjectEditRow"
        Me.aProjectEditRow.ConfirmationMessage = Nothing
        Me.aProjectEditRow.Id = "aProjectEditRow"
        Me.aProjectEditRow.ImageName = Nothing
        Me.aProjectEditRow.Shortcut = Nothing
        Me.aProjectEditRow.Tag = Nothing
        Me.aProjectEditRow.TargetObjectsCriteria = Nothing
        Me.aProjectEditRow.TargetObjectType = GetType(AlroNix.Module.ProjectHeader)
        Me.aProjectEditRow.TargetViewId = Nothing
        Me.aProjectEditRow.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProjectEditRow.ToolTip = Nothing
        Me.aProjectEditRow.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProjectDeleteRow
        '
        Me.aProjectDeleteRow.Caption = "aProject Delete Row"
        Me.aProjectDeleteRow.Category = "aProjectDeleteRow"
        Me.aProjectDeleteRow.ConfirmationMessage = Nothing
        Me.aProjectDeleteRow.Id = "aProjectDeleteRow"
        Me.aProjectDeleteRow.ImageName = Nothing
        Me.aProjectDeleteRow.Shortcut = Nothing
        Me.aProjectDeleteRow.Tag = Nothing
        Me.aProjectDeleteRow.TargetObjectsCriteria = Nothing
        Me.aProjectDeleteRow.TargetObjectType = GetType(AlroNix.Module.ProjectHeader)
        Me.aProjectDeleteRow.TargetViewId = Nothing
        Me.aProjectDeleteRow.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProjectDeleteRow.ToolTip = Nothing
        Me.aProjectDeleteRow.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProjectRefreshG2antt
        '
        Me.aProjectRefreshG2antt.Caption = "aProject Refresh G2antt"
        Me.aProjectRefreshG2antt.Category = "aProjectRefreshG2antt"
        Me.aProjectRefreshG2antt.ConfirmationMessage = Nothing
        Me.aProjectRefreshG2antt.Id = "aProjectRefreshG2antt"
        Me.aProjectRefreshG2antt.ImageName = Nothing
        Me.aProjectRefreshG2antt.Shortcut = Nothing
        Me.aProjectRefreshG2antt.Tag = Nothing
        Me.aProjectRefreshG2antt.TargetObjectsCriteria = Nothing
        Me.aProjectRefreshG2antt.TargetObjectType = GetType(AlroNix.Module.ProjectHeader)
        Me.aProjectRefreshG2antt.TargetViewId = Nothing
        Me.aProjectRefreshG2antt.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProjectRefreshG2antt.ToolTip = Nothing
        Me.aProjectRefreshG2antt.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProjectRowsHRPerson_AddHRPerson
        '
        Me.aProjectRowsHRPerson_AddHRPerson.AcceptButtonCaption = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.CancelButtonCaption = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.Caption = "aProjectRowsHRPerson_AddHRPerson"
        Me.aProjectRowsHRPerson_AddHRPerson.Category = "ObjectsCreation"
        Me.aProjectRowsHRPerson_AddHRPerson.ConfirmationMessage = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.Id = "aProjectRowsHRPerson_AddHRPerson"
        Me.aProjectRowsHRPerson_AddHRPerson.ImageName = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.Shortcut = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.Tag = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.TargetObjectsCriteria = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.TargetObjectType = GetType(AlroNix.Module.ProjectRowsHRPerson)
        Me.aProjectRowsHRPerson_AddHRPerson.TargetViewId = ""
        Me.aProjectRowsHRPerson_AddHRPerson.ToolTip = Nothing
        Me.aProjectRowsHRPerson_AddHRPerson.TypeOfView = Nothing
        '
        'aProjectRowsSubcontractor_AddSubcontractor
        '
        Me.aProjectRowsSubcontractor_AddSubcontractor.AcceptButtonCaption = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.CancelButtonCaption = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.Caption = "aProjectRowsSubcontractor_AddSubcontractor"
        Me.aProjectRowsSubcontractor_AddSubcontractor.Category = "ObjectsCreation"
        Me.aProjectRowsSubcontractor_AddSubcontractor.ConfirmationMessage = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.Id = "aProjectRowsSubcontractor_AddSubcontractor"
        Me.aProjectRowsSubcontractor_AddSubcontractor.ImageName = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.Shortcut = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.Tag = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.TargetObjectsCriteria = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.TargetObjectType = GetType(AlroNix.Module.ProjectRowsSubcontractor)
        Me.aProjectRowsSubcontractor_AddSubcontractor.TargetViewId = ""
        Me.aProjectRowsSubcontractor_AddSubcontractor.ToolTip = Nothing
        Me.aProjectRowsSubcontractor_AddSubcontractor.TypeOfView = Nothing
        '
        'aProjectRowsCustomers_AddRowsCustomers
        '
        Me.aProjectRowsCustomers_AddRowsCustomers.AcceptButtonCaption = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.CancelButtonCaption = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.Caption = "aProjectRowsCustomers_AddRowsCustomers"
        Me.aProjectRowsCustomers_AddRowsCustomers.Category = "ObjectsCreation"
        Me.aProjectRowsCustomers_AddRowsCustomers.ConfirmationMessage = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.Id = "aProjectRowsCustomers_AddRowsCustomers"
        Me.aProjectRowsCustomers_AddRowsCustomers.ImageName = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.Shortcut = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.Tag = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.TargetObjectsCriteria = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.TargetObjectType = GetType(AlroNix.Module.ProjectRowsCustomers)
        Me.aProjectRowsCustomers_AddRowsCustomers.TargetViewId = ""
        Me.aProjectRowsCustomers_AddRowsCustomers.ToolTip = Nothing
        Me.aProjectRowsCustomers_AddRowsCustomers.TypeOfView = Nothing
        '
        'aProjectHRPerson_AddHRPerson
        '
        Me.aProjectHRPerson_AddHRPerson.AcceptButtonCaption = Nothing
        Me.aProjectHRPerson_AddHRPerson.CancelButtonCaption = Nothing
        Me.aProjectHRPerson_AddHRPerson.Caption = "aProjectHRPerson_AddHRPerson"
        Me.aProjectHRPerson_AddHRPerson.Category = "ObjectsCreation"
        Me.aProjectHRPerson_AddHRPerson.ConfirmationMessage = Nothing
        Me.aProjectHRPerson_AddHRPerson.Id = "aProjectHRPerson_AddHRPerson"
        Me.aProjectHRPerson_AddHRPerson.ImageName = Nothing
        Me.aProjectHRPerson_AddHRPerson.Shortcut = Nothing
        Me.aProjectHRPerson_AddHRPerson.Tag = Nothing
        Me.aProjectHRPerson_AddHRPerson.TargetObjectsCriteria = Nothing
        Me.aProjectHRPerson_AddHRPerson.TargetObjectType = GetType(AlroNix.Module.ProjectHRPerson)
        Me.aProjectHRPerson_AddHRPerson.TargetViewId = ""
        Me.aProjectHRPerson_AddHRPerson.ToolTip = Nothing
        Me.aProjectHRPerson_AddHRPerson.TypeOfView = Nothing
        '
        'aProjectSubcontractor_AddSubcontractor
        '
        Me.aProjectSubcontractor_AddSubcontractor.AcceptButtonCaption = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.CancelButtonCaption = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.Caption = "aProjectSubcontractor_AddSubcontractor"
        Me.aProjectSubcontractor_AddSubcontractor.Category = "ObjectsCreation"
        Me.aProjectSubcontractor_AddSubcontractor.ConfirmationMessage = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.Id = "aProjectSubcontractor_AddSubcontractor"
        Me.aProjectSubcontractor_AddSubcontractor.ImageName = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.Shortcut = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.Tag = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.TargetObjectsCriteria = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.TargetObjectType = GetType(AlroNix.Module.ProjectSubcontractor)
        Me.aProjectSubcontractor_AddSubcontractor.TargetViewId = ""
        Me.aProjectSubcontractor_AddSubcontractor.ToolTip = Nothing
        Me.aProjectSubcontractor_AddSubcontractor.TypeOfView = Nothing
        '
        'aProjectCustomers_AddRowsCustomers
        '
        Me.aProjectCustomers_AddRowsCustomers.AcceptButtonCaption = Nothing
        Me.aProjectCustomers_AddRowsCustomers.CancelButtonCaption = Nothing
        Me.aProjectCustomers_AddRowsCustomers.Caption = "aProjectCustomers_AddRowsCustomers"
        Me.aProjectCustomers_AddRowsCustomers.Category = "ObjectsCreation"
        Me.aProjectCustomers_AddRowsCustomers.ConfirmationMessage = Nothing
        Me.aProjectCustomers_AddRowsCustomers.Id = "aProjectCustomers_AddRowsCustomers"
        Me.aProjectCustomers_AddRowsCustomers.ImageName = Nothing
        Me.aProjectCustomers_AddRowsCustomers.Shortcut = Nothing
        Me.aProjectCustomers_AddRowsCustomers.Tag = Nothing
        Me.aProjectCustomers_AddRowsCustomers.TargetObjectsCriteria = Nothing
        Me.aProjectCustomers_AddRowsCustomers.TargetObjectType = GetType(AlroNix.Module.ProjectCustomers)
        Me.aProjectCustomers_AddRowsCustomers.TargetViewId = ""
        Me.aProjectCustomers_AddRowsCustomers.ToolTip = Nothing
        Me.aProjectCustomers_AddRowsCustomers.TypeOfView = Nothing
        '
        'aProjectCustomers_AddRowsContacts
        '
        Me.aProjectCustomers_AddRowsContacts.AcceptButtonCaption = Nothing
        Me.aProjectCustomers_AddRowsContacts.CancelButtonCaption = Nothing
        Me.aProjectCustomers_AddRowsContacts.Caption = "aProjectCustomers_AddRowsContacts"
        Me.aProjectCustomers_AddRowsContacts.Category = "ObjectsCreation"
        Me.aProjectCustomers_AddRowsContacts.ConfirmationMessage = Nothing
        Me.aProjectCustomers_AddRowsContacts.Id = "aProjectCustomers_AddRowsContacts"
        Me.aProjectCustomers_AddRowsContacts.ImageName = Nothing
        Me.aProjectCustomers_AddRowsContacts.Shortcut = Nothing
        Me.aProjectCustomers_AddRowsContacts.Tag = Nothing
        Me.aProjectCustomers_AddRowsContacts.TargetObjectsCriteria = Nothing
        Me.aProjectCustomers_AddRowsContacts.TargetObjectType = GetType(AlroNix.Module.ProjectContacts)
        Me.aProjectCustomers_AddRowsContacts.TargetViewId = ""
        Me.aProjectCustomers_AddRowsContacts.ToolTip = Nothing
        Me.aProjectCustomers_AddRowsContacts.TypeOfView = Nothing
        '
        'aProjectRowsCustomers_AddRowsContacts
        '
        Me.aProjectRowsCustomers_AddRowsContacts.AcceptButtonCaption = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.CancelButtonCaption = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.Caption = "aProjectRowsCustomers_AddRowsContacts"
        Me.aProjectRowsCustomers_AddRowsContacts.Category = "ObjectsCreation"
        Me.aProjectRowsCustomers_AddRowsContacts.ConfirmationMessage = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.Id = "aProjectRowsCustomers_AddRowsContacts"
        Me.aProjectRowsCustomers_AddRowsContacts.ImageName = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.Shortcut = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.Tag = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.TargetObjectsCriteria = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.TargetObjectType = GetType(AlroNix.Module.ProjectRowsContacts)
        Me.aProjectRowsCustomers_AddRowsContacts.TargetViewId = ""
        Me.aProjectRowsCustomers_AddRowsContacts.ToolTip = Nothing
        Me.aProjectRowsCustomers_AddRowsContacts.TypeOfView = Nothing

    End Sub
    Protected WithEvents aProjectAddRow As DevExpress.ExpressApp.Actions.SimpleAction
    Protected WithEvents aProjectEditRow As DevExpress.ExpressApp.Actions.SimpleAction
    Protected WithEvents aProjectDeleteRow As DevExpress.ExpressApp.Actions.SimpleAction
    Protected WithEvents aProjectRefreshG2antt As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aProjectRowsHRPerson_AddHRPerson As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectRowsSubcontractor_AddSubcontractor As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectRowsCustomers_AddRowsCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectHRPerson_AddHRPerson As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectSubcontractor_AddSubcontractor As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectCustomers_AddRowsCustomers As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectCustomers_AddRowsContacts As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aProjectRowsCustomers_AddRowsContacts As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
