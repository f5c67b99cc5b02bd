' Adds a copy action to HTMLMailTemplate detail views. The action reads ContactsProperties from
' the current template, wraps it in braces and places it on the Windows clipboard as text, ready
' to paste into the HTML body. For example, Name becomes {Name}. Any exception is reported in a
' critical message box with a localized caption.
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo

Public Class HTMLMailTemplateVC
    Inherits ViewController

    Private components As System.ComponentModel.IContainer
    Friend WithEvents aCopyProperty As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCopyProperty = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCopyProperty
        '
        Me.aCopyProperty.Caption = "aCopy Property"
        Me.aCopyProperty.ConfirmationMessage = Nothing
        Me.aCopyProperty.Id = "aCopyProperty"
        Me.aCopyProperty.ImageName = "copy"
        Me.aCopyProperty.Shortcut = Nothing
        Me.aCopyProperty.Tag = Nothing
        Me.aCopyProperty.TargetObjectsCriteria = Nothing
        Me.aCopyProperty.TargetObjectType = GetType(HTMLMailTemplate)
        Me.aCopyProperty.TargetViewId = Nothing
        Me.aCopyProperty.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aCopyProperty.ToolTip = "A kapcsolat tulajdonságati másolja. A Ctrl+V vagy a beillesztés gombra kattintva helyezhető el a HTML testben."
        Me.aCopyProperty.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' InitializeComponent must run first so that aCopyProperty exists when the container's
        ' actions are registered.
        Me.RegisterActions(components)
    End Sub

    Private Sub aCopyProperty_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCopyProperty.Execute
        Try
            Using objspc As XPObjectSpace = Application.CreateObjectSpace()
            Dim mDetailView As DetailView = TryCast(View, DetailView)
            Dim mTemplate As HTMLMailTemplate = TryCast(mDetailView.CurrentObject, HTMLMailTemplate)
            ' When ContactsProperties is Nothing, the clipboard is left as it was.
            If mTemplate.ContactsProperties IsNot Nothing Then
                Dim mText As String = String.Empty
                mText = "{" + mTemplate.ContactsProperties.ToString() + "}"
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetData(System.Windows.Forms.DataFormats.Text, mText)
            End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
