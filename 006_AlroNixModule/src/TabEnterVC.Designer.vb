Public Class TabEnterVC
    Inherits DevExpress.ExpressApp.ViewController(Of DevExpress.ExpressApp.DetailView)
	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

#Region "Component Designer generated code"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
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

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyClass.InitializeComponent()
        MyClass.RegisterActions(components)
    End Sub

    
#End Region

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        For Each propertyEditor As DevExpress.ExpressApp.Editors.PropertyEditor In View.GetItems(Of DevExpress.ExpressApp.Editors.PropertyEditor)()
            RemoveHandler propertyEditor.ControlCreated, AddressOf propertyEditor_ControlCreated
            AddHandler propertyEditor.ControlCreated, AddressOf propertyEditor_ControlCreated
        Next
    End Sub
    Private Sub propertyEditor_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        If TypeOf sender Is DevExpress.ExpressApp.Editors.PropertyEditor Then
            If (CType(sender, DevExpress.ExpressApp.Editors.PropertyEditor).Control IsNot Nothing) Then
                If (TypeOf CType(sender, DevExpress.ExpressApp.Editors.PropertyEditor).Control Is DevExpress.ExpressApp.Templates.IFrameTemplate = False) Then
                    Dim cusControl As Type = CType(sender, DevExpress.ExpressApp.Editors.PropertyEditor).Control.GetType
                    If cusControl.GetProperty("EnterMoveNextControl") IsNot Nothing Then
                        CType(sender, DevExpress.ExpressApp.Editors.PropertyEditor).Control.EnterMoveNextControl = True
                    End If
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        For Each propertyEditor As DevExpress.ExpressApp.Editors.PropertyEditor In View.GetItems(Of DevExpress.ExpressApp.Editors.PropertyEditor)()
            RemoveHandler propertyEditor.ControlCreated, AddressOf propertyEditor_ControlCreated
        Next
		MyBase.OnDeactivated()
	End Sub
End Class
