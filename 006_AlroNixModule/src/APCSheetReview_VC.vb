' Adds a print action to APCSheetReviewHeader detail views. The action opens a preview of the
' report template stored on the header, with the report's data filtered to that header. The
' parameterless constructor builds the action and then registers it. The Execute handler reloads
' the template in the view's object space and asks ReportServiceController for the preview. Any
' exception, including a missing template, ends in a critical message box.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl

Public Class APCSheetReview_VC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aAPCSheetReviewHeader_Print = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aAPCSheetReviewHeader_Print
        '
        Me.aAPCSheetReviewHeader_Print.Caption = "aAPCSheetReviewHeader_Print"
        Me.aAPCSheetReviewHeader_Print.ConfirmationMessage = Nothing
        Me.aAPCSheetReviewHeader_Print.Id = "aAPCSheetReviewHeader_Print"
        Me.aAPCSheetReviewHeader_Print.ImageName = Nothing
        Me.aAPCSheetReviewHeader_Print.Shortcut = Nothing
        Me.aAPCSheetReviewHeader_Print.Tag = Nothing
        Me.aAPCSheetReviewHeader_Print.TargetObjectsCriteria = Nothing
        Me.aAPCSheetReviewHeader_Print.TargetObjectType = GetType(APCSheetReviewHeader)
        Me.aAPCSheetReviewHeader_Print.TargetViewId = Nothing
        Me.aAPCSheetReviewHeader_Print.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aAPCSheetReviewHeader_Print.ToolTip = Nothing
        Me.aAPCSheetReviewHeader_Print.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

    Friend WithEvents aAPCSheetReviewHeader_Print As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        InitializeComponent()
        ' RegisterActions needs the components container that InitializeComponent fills, so this
        ' order must stay.
        RegisterActions(components)
    End Sub

    Private Sub aAPCSheetReviewHeader_Print_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAPCSheetReviewHeader_Print.Execute
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' In a detail view, the first selected object is the header being displayed.
        Dim reviewHeader As APCSheetReviewHeader = TryCast(View.SelectedObjects(0), APCSheetReviewHeader)
        Try
            If reviewHeader.ReportData Is Nothing Then
                ' Throwing here lands in the local Catch, so a missing template reaches the user
                ' as this message in the message box.
                Throw New Exception("*Nincs beállítva nyomtatvány!")
            End If
            ' The template is fetched again by Oid through the view's XPObjectSpace. With
            ' inTransaction True, the search also covers objects in that space that are not yet
            ' committed.
            Dim report As ReportData = xpObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", reviewHeader.ReportData.Oid), True)
            If reviewHeader IsNot Nothing Then
                If reviewHeader.ReportData IsNot Nothing Then
                    ' This criteria limits the report's data to records whose
                    ' APCSheetReviewHeader.Oid equals this header's Oid.
                    Frame.GetController(Of ReportServiceController).ShowPreview(report, CriteriaOperator.Parse("APCSheetReviewHeader.Oid =?", reviewHeader.Oid), True)
                End If
            End If
        Catch ex As Exception
            ' The exception text is the message body. The caption is the localized
            ' MsgBoxCheckItAgain entry under Exceptions\AlroNixExceptions.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
