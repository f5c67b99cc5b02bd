Partial Class CRMEstateVC
    Inherits AlroNix.Module.CRMEstateVC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aViewEMail_CRMEstate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSendEMail_CRMEstate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aReplyEmail_CRMEstate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aViewEMail_CRMEstate
        '
        Me.aViewEMail_CRMEstate.Caption = "aViewEMail_CRMEstate"
        Me.aViewEMail_CRMEstate.ConfirmationMessage = Nothing
        Me.aViewEMail_CRMEstate.Id = "aViewEMail_CRMEstate"
        Me.aViewEMail_CRMEstate.ImageName = "mail_view"
        Me.aViewEMail_CRMEstate.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewEMail_CRMEstate.Shortcut = Nothing
        Me.aViewEMail_CRMEstate.Tag = Nothing
        Me.aViewEMail_CRMEstate.TargetObjectsCriteria = "EventType=2 OR EventType=3"
        Me.aViewEMail_CRMEstate.TargetObjectType = GetType(SISConnector.CRMEstate_Leads_Activity)
        Me.aViewEMail_CRMEstate.TargetViewId = Nothing
        Me.aViewEMail_CRMEstate.ToolTip = Nothing
        Me.aViewEMail_CRMEstate.TypeOfView = Nothing
        '
        'aSendEMail_CRMEstate
        '
        Me.aSendEMail_CRMEstate.Caption = "aSendEMail_CRMEstate"
        Me.aSendEMail_CRMEstate.ConfirmationMessage = Nothing
        Me.aSendEMail_CRMEstate.Id = "aSendEMail_CRMEstate"
        Me.aSendEMail_CRMEstate.ImageName = "mail_new"
        Me.aSendEMail_CRMEstate.Shortcut = Nothing
        Me.aSendEMail_CRMEstate.Tag = Nothing
        Me.aSendEMail_CRMEstate.TargetObjectsCriteria = Nothing
        Me.aSendEMail_CRMEstate.TargetObjectType = GetType(SISConnector.CRMEstate_Leads_Activity)
        Me.aSendEMail_CRMEstate.TargetViewId = Nothing
        Me.aSendEMail_CRMEstate.ToolTip = Nothing
        Me.aSendEMail_CRMEstate.TypeOfView = Nothing
        '
        'aReplyEmail_CRMEstate
        '
        Me.aReplyEmail_CRMEstate.Caption = "aReplyEmail_CRMEstate"
        Me.aReplyEmail_CRMEstate.ConfirmationMessage = Nothing
        Me.aReplyEmail_CRMEstate.Id = "aReplyEmail_CRMEstate"
        Me.aReplyEmail_CRMEstate.ImageName = "mail_write"
        Me.aReplyEmail_CRMEstate.Shortcut = Nothing
        Me.aReplyEmail_CRMEstate.Tag = Nothing
        Me.aReplyEmail_CRMEstate.TargetObjectsCriteria = Nothing
        Me.aReplyEmail_CRMEstate.TargetObjectType = GetType(OutlookEMail)
        Me.aReplyEmail_CRMEstate.TargetViewId = "OutlookEMail_DetailView_View"
        Me.aReplyEmail_CRMEstate.ToolTip = Nothing
        Me.aReplyEmail_CRMEstate.TypeOfView = Nothing

    End Sub
    Friend WithEvents aViewEMail_CRMEstate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSendEMail_CRMEstate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aReplyEmail_CRMEstate As DevExpress.ExpressApp.Actions.SimpleAction
End Class
