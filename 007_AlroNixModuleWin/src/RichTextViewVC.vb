' Lets a user edit a ContractTemplate's document body as rich text in a separate detail view and
' write it back. Activation first hides all three actions, then shows the open action only on
' ContractTemplate_DetailView and the two save actions only on RichTextView_DetailView. Opening
' copies the body into a new RichTextView and stores the template's Oid in ObjectGUID. Saving
' looks the template up by that Oid, copies the text back and commits. The lastSaveSucceeded flag
' passes the result of a save to the save-and-close action.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports AlroNix.[Module]

Public Class RichTextViewVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aViewRichText = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRichText_Save = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRichText_SaveAndClose = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aViewRichText
        '
        Me.aViewRichText.Caption = "aView Rich Text"
        Me.aViewRichText.ConfirmationMessage = Nothing
        Me.aViewRichText.Id = "aViewRichText"
        Me.aViewRichText.ImageName = Nothing
        Me.aViewRichText.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRichText.Shortcut = Nothing
        Me.aViewRichText.Tag = Nothing
        Me.aViewRichText.TargetObjectsCriteria = Nothing
        Me.aViewRichText.TargetViewId = Nothing
        Me.aViewRichText.ToolTip = Nothing
        Me.aViewRichText.TypeOfView = Nothing
        '
        'aViewRichText_Save
        '
        Me.aViewRichText_Save.Caption = "aViewRichText_Save"
        Me.aViewRichText_Save.ConfirmationMessage = Nothing
        Me.aViewRichText_Save.Id = "aViewRichText_Save"
        Me.aViewRichText_Save.ImageName = Nothing
        Me.aViewRichText_Save.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRichText_Save.Shortcut = Nothing
        Me.aViewRichText_Save.Tag = Nothing
        Me.aViewRichText_Save.TargetObjectsCriteria = Nothing
        Me.aViewRichText_Save.TargetViewId = Nothing
        Me.aViewRichText_Save.ToolTip = Nothing
        Me.aViewRichText_Save.TypeOfView = Nothing
        '
        'aViewRichText_SaveAndClose
        '
        Me.aViewRichText_SaveAndClose.Caption = "aViewRichText_SaveAndClose"
        Me.aViewRichText_SaveAndClose.ConfirmationMessage = Nothing
        Me.aViewRichText_SaveAndClose.Id = "aViewRichText_SaveAndClose"
        Me.aViewRichText_SaveAndClose.ImageName = Nothing
        Me.aViewRichText_SaveAndClose.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRichText_SaveAndClose.Shortcut = Nothing
        Me.aViewRichText_SaveAndClose.Tag = Nothing
        Me.aViewRichText_SaveAndClose.TargetObjectsCriteria = Nothing
        Me.aViewRichText_SaveAndClose.TargetViewId = Nothing
        Me.aViewRichText_SaveAndClose.ToolTip = Nothing
        Me.aViewRichText_SaveAndClose.TypeOfView = Nothing

    End Sub

    Friend WithEvents aViewRichText As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRichText_Save As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRichText_SaveAndClose As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Reset to False at the start of every save and set True only when the target template was
    ''' found; the save-and-close handler reads it right after running the save.
    ''' </summary>
    Private lastSaveSucceeded As Boolean

    Public Sub New()
        InitializeComponent()

        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' All three actions are switched off under the same empty key before the view ID checks, so on
    ''' any other view none of them is shown; a later SetItemValue with that key replaces the
    ''' earlier False.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        '------------- Kezdeti állapotba állítás
        Frame.GetController(Of RichTextViewVC).aViewRichText.Active.SetItemValue("", False)

        Frame.GetController(Of RichTextViewVC).aViewRichText_Save.Active.SetItemValue("", False)
        Frame.GetController(Of RichTextViewVC).aViewRichText_SaveAndClose.Active.SetItemValue("", False)



        If View.Id = "ContractTemplate_DetailView" Then
            Frame.GetController(Of RichTextViewVC).aViewRichText.Active.SetItemValue("", True)

        End If
        If View.Id = "RichTextView_DetailView" Then


            Frame.GetController(Of RichTextViewVC).aViewRichText_Save.Active.SetItemValue("", True)
            Frame.GetController(Of RichTextViewVC).aViewRichText_SaveAndClose.Active.SetItemValue("", True)
        End If
    End Sub


    Private Sub aViewRichText_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRichText.Execute
        Try

            If View.Id = "ContractTemplate_DetailView" Then
                Dim datSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
                ' RequireSingleObject on this action means one object is selected when it runs, so
                ' index 0 is the current object; a non-template still yields Nothing and is
                ' rejected below.
                Dim ctemplate As ContractTemplate = TryCast(View.SelectedObjects(0), ContractTemplate)

                If ctemplate Is Nothing Then
                    Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                End If
                ' The RichTextView is created in the template view's object space, and the new
                ' detail view is opened on that same space, so the editor and the template share
                ' one unit of work.
                Dim cToEdit As RichTextView = datSpace.CreateObject(Of RichTextView)()
                cToEdit.RichText = ctemplate.DocumentBody
                cToEdit.ObjectGUID = ctemplate.Oid
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(datSpace, "RichTextView_DetailView", False, cToEdit)
            End If


        Catch ex As Exception
            ' Any exception, including the one for a wrong selection, ends in this message box
            ' instead of propagating, and then no view is opened.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aViewRichText_Save_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRichText_Save.Execute
        lastSaveSucceeded = False
        Try
            Dim datSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim CtoSave As RichTextView = TryCast(View.SelectedObjects(0), RichTextView)

            If CtoSave Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt")
            End If
            ' Matches the Oid stored in ObjectGUID when the editor was opened; if no template is
            ' found, nothing changes, no message is shown and lastSaveSucceeded stays False.
            Dim CT As ContractTemplate = datSpace.FindObject(Of ContractTemplate)(CriteriaOperator.Parse("Oid=?", CtoSave.ObjectGUID))
            If CT IsNot Nothing Then
                CT.DocumentBody = CtoSave.RichText
                ' For a template that has never been saved, the change is left uncommitted, yet
                ' the save still counts as successful below.
                If datSpace.IsNewObject(CT) = False Then
                    datSpace.CommitChanges()
                End If
                lastSaveSucceeded = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aViewRichText_SaveAndClose_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRichText_SaveAndClose.Execute


        ' DoExecute runs the save handler, which catches its own exceptions, so the view closes
        ' only when saving succeeded.
        Frame.GetController(Of RichTextViewVC).aViewRichText_Save.DoExecute()
        If Frame.GetController(Of RichTextViewVC).lastSaveSucceeded Then View.Close()

    End Sub

End Class
