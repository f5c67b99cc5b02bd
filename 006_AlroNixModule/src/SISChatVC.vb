' Provides two chat actions over a web handler. On list views, one action creates a chat object
' for the current user in a new object space, fetches its content, and opens it in an MDI child
' detail view. On the chat detail view, the other action serializes the typed body, clears it,
' sends it, and stores the reply in HTMLEvents. Both requests append their payload to the same
' base address and write any exception message into HTMLEvents instead of rethrowing. Only a
' successful submit raises MyAutoscroll.
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base

Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors

Imports DevExpress.XtraRichEdit

Imports DevExpress.Persistent.Validation

Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports rtf = System.Windows.Forms
Imports System.Net
Imports System.IO
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo

Public Class SISChatVC
    Inherits ViewController

    Public Event MyAutoscroll As MyAutoscrollEventHandler


    ''' <summary>
    ''' Each request appends its text directly after the trailing "id=", so the payload is the whole
    ''' query value.
    ''' </summary>
    Private _SISChatURL As String = "http://chatserver.example/SISChat/SISChat.ashx?id="

    Public Sub New()
        MyBase.new()
        InitializeComponent() 'do not forget to call this method
        ' components is only assigned inside InitializeComponent, so the actions can be registered
        ' only after that call.
        RegisterActions(components)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the actions exist and are registered before
        ' the controller joins the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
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
    'It can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSISChatSubmit = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSISChat = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSISChatSubmit
        '
        Me.aSISChatSubmit.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.aSISChatSubmit.Caption = "aSISChat Submit"
        Me.aSISChatSubmit.Category = "aSISChatSubmit"
        Me.aSISChatSubmit.ConfirmationMessage = Nothing
        Me.aSISChatSubmit.Id = "aSISChatSubmit"
        Me.aSISChatSubmit.ImageName = Nothing
        Me.aSISChatSubmit.Shortcut = Nothing
        Me.aSISChatSubmit.Tag = Nothing
        Me.aSISChatSubmit.TargetObjectsCriteria = Nothing
        Me.aSISChatSubmit.TargetObjectType = GetType(AlroNix.Module.SISChat)
        Me.aSISChatSubmit.TargetViewId = Nothing
        Me.aSISChatSubmit.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSISChatSubmit.ToolTip = Nothing
        Me.aSISChatSubmit.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSISChat
        '
        Me.aSISChat.Caption = "aSISChat"
        Me.aSISChat.Category = "Menu"
        Me.aSISChat.ConfirmationMessage = Nothing
        Me.aSISChat.Id = "aSISChat"
        Me.aSISChat.ImageName = Nothing
        Me.aSISChat.Shortcut = Nothing
        Me.aSISChat.Tag = Nothing
        Me.aSISChat.TargetObjectsCriteria = Nothing
        Me.aSISChat.TargetViewId = Nothing
        Me.aSISChat.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aSISChat.ToolTip = Nothing
        Me.aSISChat.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Protected WithEvents aSISChatSubmit As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSISChat As DevExpress.ExpressApp.Actions.SimpleAction

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If (View.Id = "SISChat_DetailView") Then
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (View.Id = "SISChat_DetailView") Then

        End If
    End Sub

    Private Sub aSISChatSubmit_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSISChatSubmit.Execute

        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' Requires at least one selected object of type SISChat: an empty selection throws here,
        ' and a different type leaves _SISChat Nothing for the next line.
        Dim _SISChat As SISChat = TryCast(Me.View.SelectedObjects(0), SISChat)
        ' The body must be serialized before it is cleared below, because the request sends only
        ' this serialized text.
        Dim _newText As String = _SISChat.CreateJSONSerialize(_SISChat.HTMLBody, eChatDirection.eIn)

        _SISChat.HTMLBody = ""


        ' Refreshing before the request makes the cleared editor visible while the synchronous
        ' call blocks.
        View.Refresh()


        Try
            Dim _URL As String = _SISChatURL + _newText
            Dim _Request As HttpWebRequest = TryCast(HttpWebRequest.Create(_URL), HttpWebRequest)
            ' The Using disposes both the response and the reader, and the whole reply is read as
            ' one string.
            Using _Response As HttpWebResponse = TryCast(_Request.GetResponse(), HttpWebResponse), _Reader As StreamReader = New StreamReader(_Response.GetResponseStream())
                Dim _text As String = _Reader.ReadToEnd()

                _SISChat.HTMLEvents = _text
            End Using

            ' Reached only when the request and read succeed; on failure control jumps to the
            ' Catch and no autoscroll is raised.
            RaiseEvent MyAutoscroll(sender, e)

        Catch exp As Exception
            ' The error text replaces the chat events shown to the user, and the exception is not
            ' propagated.
            _SISChat.HTMLEvents = exp.Message

        End Try

    End Sub

    Private Sub aSISChat_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSISChat.Execute
        Dim _ObjectSpace As XPObjectSpace
        ' A new object space per click keeps the new chat separate from the list view's objects;
        ' the detail view created below works in this same space.
        _ObjectSpace = Application.CreateObjectSpace
        Dim _SISChat As SISChat = _ObjectSpace.CreateObject(Of SISChat)()
        ' The current user is fetched through this object space by Oid so that the reference
        ' belongs to the same space as the new chat.
        _SISChat.User = _ObjectSpace.FindObject(Of User)(CriteriaOperator.Parse("Oid=?", DevExpress.ExpressApp.SecuritySystem.CurrentUser.oid))
        Dim _newText As String = _SISChat.GetLastChat()
        Try
            Dim _URL As String = _SISChatURL + _newText
            Dim _Request As HttpWebRequest = TryCast(HttpWebRequest.Create(_URL), HttpWebRequest)
            Using _Response As HttpWebResponse = TryCast(_Request.GetResponse(), HttpWebResponse), _Reader As StreamReader = New StreamReader(_Response.GetResponseStream())
                Dim _text As String = _Reader.ReadToEnd()

                _SISChat.HTMLEvents = _text
            End Using

        Catch exp As Exception
            _SISChat.HTMLEvents = exp.Message

        End Try

        Dim Parameters As ShowViewParameters = New ShowViewParameters()
        Dim ViewSource As ShowViewSource = New ShowViewSource(Frame, Nothing)
        ' The view is built on the chat object even when the request failed, so the user then sees
        ' the error message in its events.
        Parameters.CreatedView = Application.CreateDetailView(_ObjectSpace, "SISChat_DetailView", False, _SISChat)
        ' Together with TargetWindow.NewWindow, this opens the chat as an MDI child window with
        ' the current frame as the source.
        Parameters.NewWindowTarget = NewWindowTarget.MdiChild
        Parameters.TargetWindow = TargetWindow.NewWindow
        Application.ShowViewStrategy.ShowView(Parameters, ViewSource)
    End Sub

    Public Delegate Sub MyAutoscrollEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

End Class
