' Replaces the standard navigation behaviour for three navigation items so that each opens a
' detail view on an object prepared in code, while every other item falls through to
' ShowNavigationItemController. Each special branch creates its own XPObjectSpace and finds or
' fills the object there. It then puts a root detail view bound to that space into the action's
' ShowViewParameters, so the framework shows that view instead of the default navigation target.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo


Public Class SISShowNavigationItemController
    Inherits ShowNavigationItemController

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


    ''' <summary>
    ''' Runs when a navigation item is chosen. A null or disabled selection is ignored completely,
    ''' base handling included, so nothing is shown.
    ''' </summary>
    Protected Overrides Sub ShowNavigationItem(ByVal args As SingleChoiceActionExecuteEventArgs)
        If args.SelectedChoiceActionItem IsNot Nothing AndAlso args.SelectedChoiceActionItem.Enabled = True Then
            If args.SelectedChoiceActionItem.Id = "@OrderInToDispose" Then

                Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = DirectCast(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
                ' The logged-in user is reloaded into this new object space so that it can serve
                ' as a criteria parameter against objects from the same space.
                Dim user As DevExpress.Persistent.BaseImpl.User = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))

                ' Keeps one OrderInToDispose per creating user. On the first visit none is found,
                ' so one is created and committed at once, and later visits reopen that stored
                ' record.
                Dim obj As OrderInToDispose = os.FindObject(Of OrderInToDispose)(CriteriaOperator.Parse("UserCreated=?", user))
                If obj Is Nothing Then
                    obj = os.CreateObject(Of OrderInToDispose)()
                    os.CommitChanges()
                End If
                args.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "OrderInToDispose_DetailView", True, obj)
            ElseIf args.SelectedChoiceActionItem.Id = "@ProductFinder" Then
                ' Unlike the branch above, a fresh ProductFinder with a new MasterKey Guid is
                ' created on every visit. No CommitChanges is called here, so the object exists
                ' only in this object space unless the view saves it.
                Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = DirectCast(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
                Dim NewPF As ProductFinder = os.CreateObject(Of ProductFinder)()
                NewPF.MasterKey = Guid.NewGuid
                args.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "ProductFinder_DetailView", True, NewPF)
            ElseIf args.SelectedChoiceActionItem.Id = "@ServiceFinder" Then
                ' Same pattern as the ProductFinder branch, applied to ServiceFinder.
                Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = DirectCast(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
                Dim NewSF As ServiceFinder = os.CreateObject(Of ServiceFinder)()
                NewSF.MasterKey = Guid.NewGuid
                args.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "ServiceFinder_DetailView", True, NewSF)

            Else
                ' Any other enabled item keeps the default navigation behaviour.
                MyBase.ShowNavigationItem(args)
            End If
        End If
    End Sub
End Class
