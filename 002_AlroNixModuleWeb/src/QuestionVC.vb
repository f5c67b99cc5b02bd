' Hides the list view's Edit action on six named Question and worksheet list views while this
' controller is active, and on the subcontractor list also the worksheet-creation action declared
' in the base AlroNix.Module.QuestionVC. OnDeactivated writes True to the same Active keys, so the
' two methods must keep matching view checks; a case added only to OnActivated would leave that
' Active entry False after the view closes.
Imports DevExpress.ExpressApp.Web.SystemModule
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Public Class QuestionVC
    Inherits AlroNix.Module.QuestionVC
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Like with a pattern holding no wildcard characters matches only this exact id, the same
        ' as the = tests below.
        If View.Id Like "Question_ListView" Then
            ' An Active list disables the action while any of its entries is False; reusing one
            ' fixed key lets OnDeactivated clear exactly this entry.
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If
        If View.Id = "Question_ListView_User" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If
        If View.Id = "Question_ListView_Customers" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If
        If View.Id = "Question_WorkItem_ListView" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If

        If View.Id = "Question_ListView_Subcontractor" Then
            ' GetController returns the frame's QuestionVC instance, whose worksheet action is
            ' turned off here only for the subcontractor view.
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If
        
        If View.Id = "OpenWorkSheet_SubcontractorPopUp_WorkSheet_Header_Collection_ListView" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors OnActivated case for case, writing True to the same key, with the base call run
    ''' first as there.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id Like "Question_ListView" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If
        If View.Id = "Question_ListView_User" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If
        If View.Id = "Question_ListView_Customers" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If
        If View.Id = "Question_WorkItem_ListView" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "Question_ListView_Subcontractor" Then
            Frame.GetController(Of QuestionVC).aCreateWorkSheetfromQuestion.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If

        If View.Id = "OpenWorkSheet_SubcontractorPopUp_WorkSheet_Header_Collection_ListView" Then
            Frame.GetController(Of ListViewController).EditAction.Active.SetItemValue("", True)
        End If
    End Sub
End Class
