''' <summary>
''' Windows version of the shared question controller. It adds no behaviour of its own beyond
''' designer support.
''' </summary>
Public Class QuestionVC
    Inherits AlroNix.Module.QuestionVC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The designer constructor first runs the parameterless one, so InitializeComponent and
        ' RegisterActions are done before the controller joins the container.
        MyClass.New()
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
        components = New System.ComponentModel.Container()
    End Sub
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        RegisterActions(Me.components)
    End Sub

End Class
