Imports DevExpress.ExpressApp
Imports DevExpress.Utils

''' <summary>
''' Window-level controller with no designer-created actions, so RegisterActions has nothing of
''' its own to register here.
''' </summary>
Public Class GLReportRowsWC
    Inherits WindowController


    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region


    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
    Protected Overrides Sub OnFrameAssigned()
        MyBase.OnFrameAssigned()

        ' GetController returns Nothing when the frame holds no ChangeVariantController, so
        ' any use of this variable needs a null check.
        Dim VariantsController = Frame.GetController(Of DevExpress.ExpressApp.ViewVariantsModule.ChangeVariantController)()

    End Sub
    Private Sub VariantsController_ChangeVariantActionItemsCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Like matches any view id starting with "GLReport_GLRep". Under the default Option
        ' Compare Binary, the match is case-sensitive.
        If Frame.View.Id Like "GLReport_GLRep*" Then
        End If
    End Sub
End Class
