' View controller that registers its designer-built actions when constructed. When activated and
' when deactivated, it checks whether the current view's Id is "User_ListView_Support".
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Public Class User_VC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overloads Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "User_ListView_Support" Then
        End If
    End Sub
    Protected Overloads Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "User_ListView_Support" Then
        End If
    End Sub
End Class
