' Handles the inherited dashboard action for mobile dashboard list entries. It copies the
' connection settings stored on the selected entry's business directory into a dashboard and opens
' that dashboard in a viewer. A separate object space is created on each execution, so the new
' Dashboard and its view are independent of the list's object space.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo

Public Class MobileListDashboardsVC
    Inherits AlroNix.Module.MobileListDashboardsVC

    Private components As IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(Container As IContainer)
        ' Delegates to the parameterless constructor, so actions are registered before the
        ' controller joins the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Windows (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub

    Private Sub aViewDashboardBase_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewDashboardBase.Execute

        Dim _objectSpace As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        ' Only the first selected object is used. If it is not a MobileListDashboards, or it has
        ' no business directory, nothing is opened.
        Dim _MobileListDashboards As MobileListDashboards = TryCast(View.SelectedObjects(0), MobileListDashboards)

        If _MobileListDashboards IsNot Nothing AndAlso _MobileListDashboards.BusinessDirectory IsNot Nothing Then

            Dim _businessdirectory As BusinessDirectory = _MobileListDashboards.BusinessDirectory

            ' The Dashboard is created in the new session and is not committed here. FileData is
            ' loaded into that same object space with GetObject, because a reference must not
            ' point into another session.
            Dim _dashboard = New Dashboard(_objectSpace.Session) With _
                                    {.DashboardViewMode = DashboardViewMode.Viewer, _
                                     .UserName = _businessdirectory.DashBoard_UserName, _
                                    .Password = _businessdirectory.DashBoard_Password, _
                                    .SQLServer = _businessdirectory.DashBoard_Server, _
                                    .Database = _businessdirectory.DashBoard_Database, _
                                    .XMLFileData = _objectSpace.GetObject(_businessdirectory.FileData), _
                                    .SQLType = _businessdirectory.SQLType}


            ' Passing True makes the detail view the root of its object space, so closing the view
            ' disposes that space.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "Dashboard_DetailView_Viewer", _
                                                                           True, _dashboard)

        End If

    End Sub

End Class
