' Adds an action to FileData views that writes the selected attachment into the temporary folder
' under its own file name and passes that path to Process.Start. Any error along the way is shown
' to the user in a message box instead of propagating.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl

Public Class FileDataProcess_VC
    Inherits DevExpress.ExpressApp.ViewController

    Private components As System.ComponentModel.IContainer
    Friend WithEvents aShowFileData As DevExpress.ExpressApp.Actions.SimpleAction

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aShowFileData = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aShowFileData
        '
        Me.aShowFileData.Caption = "aShow File Data"
        Me.aShowFileData.ConfirmationMessage = Nothing
        Me.aShowFileData.Id = "aShowFileData"
        Me.aShowFileData.ImageName = Nothing
        Me.aShowFileData.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aShowFileData.Shortcut = Nothing
        Me.aShowFileData.Tag = Nothing
        Me.aShowFileData.TargetObjectsCriteria = Nothing
        Me.aShowFileData.TargetObjectType = GetType(DevExpress.Persistent.BaseImpl.FileData)
        Me.aShowFileData.TargetViewId = Nothing
        Me.aShowFileData.ToolTip = Nothing
        Me.aShowFileData.TypeOfView = Nothing
    End Sub

    Public Sub New()
        Me.InitializeComponent()
        ' RegisterActions must come after InitializeComponent, because the action and the
        ' components container it is registered from are created there.
        RegisterActions(components)
    End Sub

    Private Sub aShowFileData_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aShowFileData.Execute
        Try
            Dim xpOS As XPObjectSpace = View.ObjectSpace
            ' RequireSingleObject on the action means one object is selected; if it is not a
            ' FileData, TryCast yields Nothing and the next line throws into the Catch.
            Dim selectedFileData As FileData = TryCast(View.SelectedObjects(0), FileData)
            'Save to file user selected
            Dim destinationFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(selectedFileData.FileName))
            Dim stream As System.IO.Stream = New System.IO.FileStream(destinationFile, System.IO.FileMode.Create)
            selectedFileData.SaveToStream(stream)

            stream.Close()

            ' Process Document
            Process.Start(destinationFile)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
