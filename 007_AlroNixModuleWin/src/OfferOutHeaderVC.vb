' Mirrors the inbound header controller for OfferOutHeader, binding the offer's stored Excel
' workbook to a spreadsheet control on its detail view. Once controls exist, the first
' ExcelPropertyEditor's ControlCreated event supplies the spreadsheet. The handler fills the
' spreadsheet from the offer's FileData through a temp file. On activation, a shared handler on
' the Executing event of the three save actions does the reverse: it exports the spreadsheet,
' loads the bytes into a new FileData and saves the offer. The _FpSpread field carries the control
' between these steps.
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports FarPoint.Win.Spread
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module
Imports System.IO

Public Class OfferOutHeaderVC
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
    End Sub

    ''' <summary>
    ''' Stays Nothing until the spreadsheet control is created, which makes the save handler a
    ''' no-op.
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
        ' Filtering on the view id keeps the save hooks off other views this untyped controller
        ' may activate for.
        If (View.Id = "OfferOutHeader_DetailView") Then
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing

        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Mirrors OnActivated so a reactivated view does not collect duplicate save handlers.
        If (View.Id = "OfferOutHeader_DetailView") Then
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
        End If
    End Sub

    ''' <summary>
    ''' Raised once the editor's control exists; the control is cast to ExcelUserControl to reach
    ''' its spreadsheet.
    ''' </summary>
    Private Sub ExcelControlViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim cbControl = CType(sender, ViewItem).Control
        _FpSpread = TryCast(cbControl, ExcelUserControl).FpSpreadControl
        Dim tmpFileName As String = System.IO.Path.GetTempPath() + "Out.xls"
        Using stream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Create)
            Dim _Offer As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
            Dim tmpobjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' A new, unsaved offer has no workbook to show, so only persisted offers are loaded.
            If Not tmpobjectSpace.Session.IsNewObject(_Offer) Then
                If _Offer Is Nothing Then Exit Sub
                If _Offer.ExcelFile Is Nothing Then
                    Exit Sub
                End If
                _Offer.ExcelFile.SaveToStream(stream)
                ' Closing first flushes the temp file before OpenExcel reads it.
                stream.Close()
                _FpSpread.OpenExcel(tmpFileName)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' The hook is attached here because the editor's control is not yet created, and only the
    ''' first ExcelPropertyEditor is used.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If (View.Id = "OfferOutHeader_DetailView") Then
            Dim detailView = TryCast(Me.View, DetailView)
            If detailView Is Nothing OrElse detailView.GetItems(Of ExcelPropertyEditor)().Count = 0 Then Exit Sub
            Dim excelControlViewItem = detailView.GetItems(Of ExcelPropertyEditor)()(0)
            If excelControlViewItem IsNot Nothing Then AddHandler excelControlViewItem.ControlCreated, AddressOf ExcelControlViewItem_ControlCreated
        End If
    End Sub
    ''' <summary>
    ''' Runs before the save executes, so the new FileData is committed with the rest of the offer;
    ''' e is never cancelled.
    ''' </summary>
    Public Sub SaveAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim tmpFileName As String = System.IO.Path.GetTempPath() + "In.xls"
        Dim _Offer = TryCast(View.SelectedObjects(0), OfferOutHeader)
        Dim ObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If _Offer Is Nothing Then Exit Sub
        If _FpSpread Is Nothing Then Exit Sub
        ' The export is written and closed before the file is reopened for reading, so
        ' LoadFromStream gets the whole workbook.
        Using stream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Create)
        _FpSpread.SaveExcel(stream)
        stream.Close()
        End Using
        Using ReadStream As New System.IO.FileStream(tmpFileName, System.IO.FileMode.Open)
        ' The offer gets a new FileData in its own session on each save rather than edits to the
        ' previous one.
        _Offer.ExcelFile = New FileData(ObjectSpace.Session)
        _Offer.ExcelFile.LoadFromStream("Excel worksheet", ReadStream)
        _Offer.Save()
        ReadStream.Close()
        End Using

    End Sub

End Class
