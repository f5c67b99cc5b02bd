' Adds Windows-specific behaviour to the chat detail view. While SISChat_DetailView is shown, it
' polls a chat service every 3 seconds with the current message as JSON, stores the returned HTML
' in HTMLEvents and scrolls that HTML editor to the bottom. It also lets the Enter key in the
' HTMLBody memo trigger the submit action. OnActivated wires the events and starts the timer,
' OnViewControlsCreated adjusts the HTML editor's tabs and scroll position, and OnDeactivated
' stops and disposes the timer.
Imports AlroNix.Module
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports System.Timers
Imports System.Reflection
Imports System.Threading
Imports System.Net
Imports System.IO


Public Class SISChatVC
    Inherits AlroNix.Module.SISChatVC

    ''' <summary>
    ''' Base URL; the serialized JSON is appended directly as the id query value.
    ''' </summary>
    Private _SISChatURL As String = "http://203.0.113.10/SISChat/SISChat.ashx?id="


    ''' <summary>
    ''' Created in InitChatTimerCore on activation and disposed in OnDeactivated; a Windows Forms
    ''' timer raises Tick on the UI thread, so the handler can touch view objects directly.
    ''' </summary>
    Private ChatTimerCore As System.Windows.Forms.Timer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()
        RegisterActions(components)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "SISChat_DetailView" Then
            ' MyAutoscroll is declared in the base controller; raising it runs
            ' MyAutoscroll_Scroll, which scrolls HTMLEvents to the bottom.
            AddHandler MyAutoscroll, AddressOf MyAutoscroll_Scroll

            Dim control = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("HTMLBody"), MemoEditStringPropertyEditor)
            If control IsNot Nothing Then
                ' The memo control does not exist yet at activation, so the KeyUp hook is attached
                ' once ControlCreated fires.
                AddHandler control.ControlCreated, AddressOf HTMLBody_ControlCreated
            End If

            InitChatTimerCore()
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        If ChatTimerCore IsNot Nothing Then

            RemoveHandler ChatTimerCore.Tick, AddressOf Me.ChatTimerCore_Tick
            ChatTimerCore.Dispose()
        End If

    End Sub


    Protected Overrides Sub OnViewControlsCreated()

        MyBase.OnViewControlsCreated()
        If View.Id = "SISChat_DetailView" Then
            Dim control As DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditor
            control = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("HTMLEvents"), DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditor)

            If control IsNot Nothing Then
                If control.Editor IsNot Nothing Then
                    If control.Editor.TabControl IsNot Nothing Then
                        ' Hides the editor's second tab page, index 1, leaving the first page as
                        ' the visible one.
                        If control.Editor.TabControl.TabPages(1) IsNot Nothing Then
                            control.Editor.TabControl.TabPages(1).PageVisible = False
                        End If
                    End If

                    If control.Editor.BrowserControl IsNot Nothing Then
                        ' 32767 is a vertical offset past the end of normal content, so the
                        ' browser scrolls to the bottom, where the newest chat lines are.
                        Dim s As Integer = 32767
                        control.Editor.BrowserControl.Document.Window.ScrollTo(0, s)
                    End If
                End If

            End If
        End If

    End Sub

    Private Sub MyAutoscroll_Scroll(sender As Object, e As EventArgs)
        Dim detailView As DevExpress.ExpressApp.DetailView = TryCast(View, DevExpress.ExpressApp.DetailView)
        If detailView IsNot Nothing Then
            Dim control As DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("HTMLEvents"), DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlPropertyEditor)
            If control IsNot Nothing Then
                If control.Editor IsNot Nothing Then
                    Dim setValue As Integer = 32767
                    control.Editor.BrowserControl.Document.Window.ScrollTo(0, setValue)
                End If
            End If
        End If
    End Sub

#Region " Background Chat Check for new message "
    Protected Overridable Sub InitChatTimerCore()
        ChatTimerCore = New System.Windows.Forms.Timer()
        AddHandler ChatTimerCore.Tick, AddressOf Me.ChatTimerCore_Tick
        ChatTimerCore.Interval = 3000
        ChatTimerCore.Start()
    End Sub
    Private Sub ChatTimerCore_Tick(sender As System.Object, e As System.EventArgs)
        ' The timer is disabled while the blocking web request runs and re-enabled at the end, so
        ' the next poll starts 3 seconds after this one finishes instead of ticks piling up.
        ChatTimerCore.Enabled = False

        Dim OS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' Uses the first selected object, the chat shown in the detail view, and serializes its
        ' HTMLBody as an outgoing message.
        Dim Task As SISChat = TryCast(View.SelectedObjects(0), SISChat)
        Dim StrJSON As String = Task.CreateJSONSerialize(Task.HTMLBody, eChatDirection.eOut)

        Try
            Dim URL As String = _SISChatURL & StrJSON
            Dim request As HttpWebRequest = TryCast(WebRequest.Create(URL), HttpWebRequest)
            Dim dataTextReceived As String
            Using response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse), reader As New StreamReader(response.GetResponseStream())
                dataTextReceived = reader.ReadToEnd()
            End Using

            ' HTMLEvents is reassigned and scrolled only when the response differs, so an
            ' unchanged conversation does not reset the view on each poll.
            If Task.HTMLEvents <> dataTextReceived Then
                Task.HTMLEvents = dataTextReceived
                MyAutoscroll_Scroll(sender, e)
            End If
        Catch ex As Exception
            ' Any failure in the request or the read puts the exception message into HTMLEvents in
            ' place of the chat, and polling continues.
            Task.HTMLEvents = ex.Message
        End Try
        ChatTimerCore.Enabled = True

    End Sub

#End Region
    Private Sub HTMLBody_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The ENTER key was pressed in text editor 
        If (e.KeyCode = Keys.Enter) Then
            ' Enter runs the submit action as if its button were clicked; marking the event
            ' handled stops further handling of the key.
            Me.Frame.GetController(Of SISChatVC).aSISChatSubmit.DoExecute()
            e.Handled = True
        End If
    End Sub

    Private Sub HTMLBody_ControlCreated(sender As Object, e As EventArgs)
        Dim propertyEditor As MemoEditStringPropertyEditor = TryCast(sender, MemoEditStringPropertyEditor)

        ' Subscribe to the KeyUp event.   
        If propertyEditor IsNot Nothing Then

            ' The property editor's control is cast to a Windows Forms Control to reach its KeyUp
            ' event.
            AddHandler CType(CType(propertyEditor, DevExpress.ExpressApp.Win.Editors.StringPropertyEditor).Control, System.Windows.Forms.Control).KeyUp, AddressOf HTMLBody_KeyUp

        End If

    End Sub

End Class
