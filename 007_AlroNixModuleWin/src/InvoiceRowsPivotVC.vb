' Adds Windows behaviour to the shared InvoiceRowsPivotVC for two list views. In the table view it
' loads the signed-in user into the view's object space. When that user's Oid differs from
' SecuritySystem.CurrentUserId, it switches off the save-settings action of CentralListViewVC, and
' deactivation switches it back on. In the pivot view it waits for the controls, makes unbound
' data fields use summary values and attaches a CustomSummary handler.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.ExpressApp.PivotGrid.Win
Imports DevExpress.XtraCharts
Imports DevExpress.ExpressApp.ConditionalAppearance

Public Class InvoiceRowsPivotVC
    Inherits AlroNix.Module.InvoiceRowsPivotVC
    Private components As System.ComponentModel.IContainer
    Dim _FileNameGrid = Path.GetTempPath() & "ReportGrid.xml"
    Dim _FileNamePivotGrid = Path.GetTempPath() & "ReportPivotGrid.xml"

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

    End Sub

    ''' <summary>
    ''' InitializeComponent creates nothing here, so components stays Nothing, RegisterActions
    ''' receives Nothing and Dispose skips it.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' TryCast gives Nothing for an object space that is not XPO-based, and CurrentUser then
        ' stays Nothing.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim CurrentUser As User
        If os IsNot Nothing Then
            CurrentUser = os.GetObjectByKey(Of User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        End If

        ' Perform various tasks depending on the target View.
        If Me.View.Id = "InvoiceRowsPivot_InvoiceRows_Table_ListView" Then



            ' This comparison needs CurrentUser to have been loaded above.
            If CurrentUser.Oid <> CType(SecuritySystem.CurrentUserId, Guid) Then
                Dim lvc As CentralListViewVC
                lvc = Frame.GetController(Of CentralListViewVC)()


                ' Active combines keyed flags, and the action is off while any flag is False;
                ' OnDeactivated sets this same key back to True.
                lvc.aSaveCentralListViewSettings.Active.SetItemValue("", False)
            End If
        End If

        If Me.View.Id = "InvoiceRowsPivot_InvoiceRows_Pivot_ListView" Then
            ' The pivot control does not exist yet at activation, so its configuration waits for
            ' ControlsCreated.
            AddHandler View.ControlsCreated, AddressOf View_ControlCreated
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        If Me.View.Id = "InvoiceRowsPivot_InvoiceRows_Pivot_ListView" Then
            RemoveHandler View.ControlsCreated, AddressOf View_ControlCreated
        End If
        ' Sets the flag back to True whether or not activation turned it off.
        If Me.View.Id = "InvoiceRowsPivot_InvoiceRows_Table_ListView" Then
            Dim lvc As CentralListViewVC
            lvc = Frame.GetController(Of CentralListViewVC)()


            lvc.aSaveCentralListViewSettings.Active.SetItemValue("", True)

        End If

    End Sub

    Private Sub View_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.View.Id = "InvoiceRowsPivot_InvoiceRows_Pivot_ListView" Then
            Dim pivotEditor As PivotGridListEditor = TryCast(TryCast(Me.View, ListView).Editor, PivotGridListEditor)
            ' With UseSummaryValues, the unbound expressions of data fields are computed from
            ' summarized values rather than from source rows.
            pivotEditor.PivotGridControl.OptionsData.DataFieldUnboundExpressionMode = DevExpress.XtraPivotGrid.DataFieldUnboundExpressionMode.UseSummaryValues

            ' CustomSummary is raised for data fields whose summary type is Custom.
            AddHandler pivotEditor.PivotGridControl.CustomSummary, AddressOf PivotGridControl_CustomSummary
        End If

    End Sub
    Private Sub PivotGridControl_CustomSummary(ByVal sender As Object, ByVal e As DevExpress.XtraPivotGrid.PivotGridCustomSummaryEventArgs)

    End Sub

  

End Class
