' Gives every HTML property editor in a detail view the same fixed style header: Arial text, grey
' paragraphs and muted headings with tight margins. OnActivated subscribes one handler to each
' editor's CustomizeHtmlHeader event, and OnDeactivated removes it from the editors the view then
' holds, so the styling applies only while the view is active.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.HtmlPropertyEditor.Win
Imports Microsoft.VisualBasic
Imports System


Public Class HTMLEditorVC
    Inherits ViewController(Of DetailView)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The designer's container constructor runs the normal constructor first and then adds the
        ' controller to the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the designer container is disposed here; the base class releases everything else.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Registers any actions the designer placed in the container. With none, this does
        ' nothing.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only editors of type HtmlPropertyEditor are hooked; other property editors in the view
        ' are left as they are.
        For Each htmlEditor As HtmlPropertyEditor In View.GetItems(Of HtmlPropertyEditor)()
            AddHandler htmlEditor.CustomizeHtmlHeader, AddressOf HTMLEditor_CustomizeHtmlHeader
        Next htmlEditor
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        For Each htmlEditor As HtmlPropertyEditor In View.GetItems(Of HtmlPropertyEditor)()
            ' The same method reference must be removed as was added, or the editor keeps a
            ' handler pointing to this controller.
            RemoveHandler htmlEditor.CustomizeHtmlHeader, AddressOf HTMLEditor_CustomizeHtmlHeader
        Next htmlEditor
    End Sub
    Private Sub HTMLEditor_CustomizeHtmlHeader(ByVal sender As Object, ByVal e As CustomizeHtmlHeaderEventArgs)
        ' Assigning here, not appending, discards any header text set before this handler ran. The
        ' lines that follow then build a single style block.
        e.HeaderInnerHtml = "<style>"
        e.HeaderInnerHtml &= " * { font-family: Arial; }"
        e.HeaderInnerHtml &= " h1 { color: #8080a0; font-weight: normal; padding: 0px; margin: 5px 0px; }"
        e.HeaderInnerHtml &= " p { padding: 0px; margin: 3px 0px; color: #808080; }"
        e.HeaderInnerHtml &= " </style>"
    End Sub
End Class
