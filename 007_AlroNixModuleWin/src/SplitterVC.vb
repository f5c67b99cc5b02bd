' Adjusts the splitter of list views shown in ListViewAndDetailView master-detail mode. On
' activation it subscribes to the view's ControlsCreated event only in that mode, and once the
' controls exist it releases the fixed panel and applies the splitter position stored in the
' view's model.
Imports DevExpress.ExpressApp.Utils
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Layout
Imports DevExpress.XtraEditors

Public Class SplitterVC
    Inherits ViewController(Of ListView)
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only this mode gets the handler, since the handler casts the view's control to a split
        ' container.
        If View.Model.MasterDetailMode = DevExpress.ExpressApp.MasterDetailMode.ListViewAndDetailView Then
            AddHandler View.ControlsCreated, AddressOf View_ControlCreated
        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    Private Sub View_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)

        ' CType throws if the control is not a SplitContainer; FixedPanel None lets both panels
        ' share size changes before the stored position is applied.
        Dim Splitter As SplitContainer = CType(View.Control, SplitContainer)
        Splitter.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.None
        Splitter.SplitterPosition = View.Model.SplitLayout.SplitterPosition

    End Sub

End Class
