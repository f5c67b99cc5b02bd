' Shows an OfferInHeader's stored Excel workbook in a spreadsheet control on its detail view and
' writes edits back to the offer on save. When the view's controls are built, the code hooks the
' first ExcelPropertyEditor's ControlCreated event. That handler captures the spreadsheet, copies
' the saved FileData to a temp file and opens it there. On activation, one handler is attached to
' the Executing event of all three save actions. It exports the spreadsheet to a second temp file
' and loads it into a fresh FileData on the offer. The _FpSpread field links the two paths.
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports FarPoint.Win.Spread
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports DevExpress.Data.Filtering
Imports System.IO

Public Class OfferInHeaderVC
    Inherits ViewController
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Set only by the ControlCreated handler; while it is Nothing, SaveAction_Executing returns
    ''' without touching the offer.
    ''' </summary>
    Private _FpSpread As FpSpread = Nothing
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Register controller actions
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The controller is not typed to a view, so each hook is limited to the offer header
        ' detail view by its id.
        If (View.Id = "OfferInHeader_DetailView") Then
            ' Hooking Save, SaveAndClose and SaveAndNew alike means the workbook is persisted
            ' whichever save path the user takes.
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing

        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Removal mirrors activation with the same view id test; otherwise a later activation
        ' would add a second subscription and the save handler would run twice.
        If (View.Id = "OfferInHeader_DetailView") Then
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
        End If
    End Sub

    Private Sub ExcelControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim cbControl = CType(sender, ViewItem).Control
        _FpSpread = TryCast(cbControl, ExcelUserControl).FpSpreadControl
        ' A fixed name under the temp folder, truncated and rewritten on every open by
        ' FileMode.Create.
        Dim tmpFileName As String = System.IO.Path.GetTempPath() + "Out.xls"
        Using stream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Create)
            Dim _Offer As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
            Dim tmpobjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Only an already persisted offer is loaded; a new offer leaves the spreadsheet empty.
            If Not tmpobjectSpace.Session.IsNewObject(_Offer) Then
                If _Offer Is Nothing Then Exit Sub
                If _Offer.ExcelFile Is Nothing Then
                    Exit Sub
                End If
                _Offer.ExcelFile.SaveToStream(stream)
                ' The stream is closed before OpenExcel so the spreadsheet reads the fully written
                ' file.
                stream.Close()
                _FpSpread.OpenExcel(tmpFileName)
            End If
        End Using
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If (View.Id = "OfferInHeader_DetailView") Then
            Dim detailView = TryCast(Me.View, DetailView)
            ' Only the first ExcelPropertyEditor is wired; with none, nothing is hooked and saves
            ' do nothing.
            If detailView Is Nothing OrElse detailView.GetItems(Of ExcelPropertyEditor)().Count = 0 Then Exit Sub
            Dim excelControlViewItem = detailView.GetItems(Of ExcelPropertyEditor)()(0)
            If excelControlViewItem IsNot Nothing Then AddHandler excelControlViewItem.ControlCreated, AddressOf ExcelControlViewItem_ControlCreated
        End If

    End Sub

    ''' <summary>
    ''' Executing fires before the action runs, so the replaced FileData is committed by the same
    ''' save; the event is never cancelled.
    ''' </summary>
    Public Sub SaveAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim tmpFileName As String = System.IO.Path.GetTempPath() + "In.xls"
        Dim _Offer As OfferInHeader = TryCast(View.SelectedObjects(0), OfferInHeader)
        Dim ObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If _Offer Is Nothing Then Exit Sub
        If _FpSpread Is Nothing Then Exit Sub
        ' The spreadsheet writes only to a stream and FileData reads only from one, so the
        ' workbook passes through the temp file; closing the writer first makes the reader see
        ' every byte.
        Using stream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Create)
        _FpSpread.SaveExcel(stream)
        stream.Close()
        End Using
        Using ReadStream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Open)
        ' Each save creates a new FileData instead of overwriting the old one.
        _Offer.ExcelFile = New FileData(ObjectSpace.Session)
        _Offer.ExcelFile.LoadFromStream("Excel worksheet", ReadStream)
        _Offer.Save()
        ReadStream.Close()
        End Using

    End Sub

End Class
