' Lets users drag e-mail attachments from one list view, or files from the desktop, onto four
' other grids, where they become product documentation or customer file attachment records.
' OnViewControlsCreated checks the current view's Id and attaches handlers to match. On the source
' grid it wires mouse handlers; on a target grid it wires DragOver and DragDrop handlers. The
' source side keeps _Selection in step with the selected attachments and passes that list to
' DoDragDrop. Each target's DragDrop reads the list back as an ArrayList, or else falls back to
' the FileDrop path list, then creates the records and commits them. The product and
' order-priority targets refill _Selection with the new records and open a popup whose Execute
' handler bulk-edits groups and status, while the documentation and file-attachment targets copy
' grouping from the row under the cursor, which their DragOver keeps in _ActSelection and a Tag
' marker.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Win.Core
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.Win.Templates
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo
Imports DevExpress.Utils.Frames
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraEditors
Imports System.IO

''' <summary>
''' The same class acts as the drag source in the attachment list and as the drop target in the
''' product and customer lists. Which role applies is decided by View.Id once the view's controls
''' exist.
''' </summary>
Public Class DragAndDropCRMOutlookProducts_VC
    Inherits ViewController

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Shared list with two roles. In the attachment view it mirrors the selected attachments and
    ''' is handed over as the drag payload. In the drop views it is cleared and refilled with the
    ''' records just created, which the popup Execute handlers then edit and finally clear.
    ''' </summary>
    Dim _Selection As New ArrayList
    ''' <summary>
    ''' Row object under the cursor, recorded by the documentation and file-attachment DragOver
    ''' handlers and reused by their DragDrop in place of a second hit test. It is reset to Nothing
    ''' on each DragOver, so hovering over a non-data row leaves it empty.
    ''' </summary>
    Dim _ActSelection As Object
    ''' <summary>
    ''' Hit info of a plain left click on a data row in the attachment grid. MouseMove starts a drag
    ''' only while this is set, and it is cleared after each drag and on every new mouse down.
    ''' </summary>
    Dim downHitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = Nothing
    ''' <summary>
    ''' Progress form used by the longer loops: Initwork receives the item count, DoWork is called
    ''' once per item and FinalWork runs in the Finally blocks.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass()
    Dim _CRM_Opportunities As CRM_Opportunities = Nothing
    Dim _AllowSelect_CRM_Opportunities As Boolean = False
    ''' <summary>
    ''' Attachment grid acting as the drag source, assigned only in the attachment list view handled
    ''' in OnViewControlsCreated.
    ''' </summary>
    Dim _DoDragGridViewOutlookEMailAttachments As DevExpress.XtraGrid.Views.Grid.GridView
    Dim _DoDragGridControlOutlookEMailAttachments As DevExpress.XtraGrid.GridControl

    '********************************************************************************************************************
    '****  Termék állományok
    '********************************************************************************************************************
    Dim _ToDragGridControlProducts As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' Each of these grid pairs is set only when the current view has the matching Id and otherwise
    ''' stays Nothing. Their handlers are attached only alongside them, so the handlers never run
    ''' without the grid being set.
    ''' </summary>
    Dim _ToDragGridViewProducts As DevExpress.XtraGrid.Views.Grid.GridView

    '********************************************************************************************************************
    '****  Termek leírások
    '********************************************************************************************************************
    Dim _ToDragGridControlProductsDocumentations As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' Documentation grid used as a drop target; its Tag carries the NODROPDOC marker from DragOver
    ''' to DragDrop.
    ''' </summary>
    Dim _ToDragGridViewProductsDocumentations As DevExpress.XtraGrid.Views.Grid.GridView

    '********************************************************************************************************************
    '****  Vevő OrderPriority
    '********************************************************************************************************************
    Dim _ToDragGridControlCustomersOrderPriority As DevExpress.XtraGrid.GridControl
    Dim _ToDragGridViewCustomersOrderPriority As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Customer file attachment grid, whose Tag carries the NODROPATTACH marker in the same way.
    ''' </summary>
    Dim _ToDragGridControlCustomersFileAttachment As DevExpress.XtraGrid.GridControl
    Dim _ToDragGridViewCustomersFileAttachment As DevExpress.XtraGrid.Views.Grid.GridView

    ''' <summary>
    ''' Designer constructor: it chains to the parameterless one, so the actions are built and
    ''' registered before the controller joins the container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aDragDrop_Products_Change = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aDragDrop_CustomersDoc_Change = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aDragDrop_Products_Change
        '
        Me.aDragDrop_Products_Change.AcceptButtonCaption = Nothing
        Me.aDragDrop_Products_Change.CancelButtonCaption = Nothing
        Me.aDragDrop_Products_Change.Caption = "aDragDrop_Products_Change"
        Me.aDragDrop_Products_Change.Category = "aDragDrop_Products_Change"
        Me.aDragDrop_Products_Change.ConfirmationMessage = Nothing
        Me.aDragDrop_Products_Change.Id = "aDragDrop_Products_Change"
        Me.aDragDrop_Products_Change.ImageName = Nothing
        Me.aDragDrop_Products_Change.Shortcut = Nothing
        Me.aDragDrop_Products_Change.Tag = Nothing
        Me.aDragDrop_Products_Change.TargetObjectsCriteria = Nothing
        Me.aDragDrop_Products_Change.TargetViewId = Nothing
        Me.aDragDrop_Products_Change.ToolTip = Nothing
        Me.aDragDrop_Products_Change.TypeOfView = Nothing
        '
        'aDragDrop_CustomersDoc_Change
        '
        Me.aDragDrop_CustomersDoc_Change.AcceptButtonCaption = Nothing
        Me.aDragDrop_CustomersDoc_Change.CancelButtonCaption = Nothing
        Me.aDragDrop_CustomersDoc_Change.Caption = "aDragDrop_CustomersDoc_Change"
        Me.aDragDrop_CustomersDoc_Change.Category = "aDragDrop_CustomersDoc_Change"
        Me.aDragDrop_CustomersDoc_Change.ConfirmationMessage = Nothing
        Me.aDragDrop_CustomersDoc_Change.Id = "aDragDrop_CustomersDoc_Change"
        Me.aDragDrop_CustomersDoc_Change.ImageName = Nothing
        Me.aDragDrop_CustomersDoc_Change.Shortcut = Nothing
        Me.aDragDrop_CustomersDoc_Change.Tag = Nothing
        Me.aDragDrop_CustomersDoc_Change.TargetObjectsCriteria = Nothing
        Me.aDragDrop_CustomersDoc_Change.TargetViewId = Nothing
        Me.aDragDrop_CustomersDoc_Change.ToolTip = Nothing
        Me.aDragDrop_CustomersDoc_Change.TypeOfView = Nothing

    End Sub
    ''' <summary>
    ''' Both popup actions show the same ChangeFileAttachment_PopUp detail view, and WithEvents lets
    ''' the Handles clauses below bind their CustomizePopupWindowParams and Execute events. The drop
    ''' handlers open them directly through PopupWindowShowActionHelper after committing the new
    ''' records.
    ''' </summary>
    Friend WithEvents aDragDrop_Products_Change As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDragDrop_CustomersDoc_Change As DevExpress.ExpressApp.Actions.PopupWindowShowAction

#Region "ViewController Template généráltak"
    ''' <summary>
    ''' InitializeComponent must run first because it creates the two actions that RegisterActions
    ''' then adds to the controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Runs once the view's controls exist, which is when the grid behind a list view's
    ''' GridListEditor can be reached. Each Id branch expects the list view to use a GridListEditor.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.

        If View.Id = "OutlookEMailIn_OutlookEMailAttachments_ListView" Then
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _DoDragGridViewOutlookEMailAttachments = TryCast(TryCast(lv.Editor, GridListEditor).GridView, GridView)
            ' With the in-place editor opening on mouse up, pressing on a cell and moving can
            ' start a drag instead of entering edit mode.
            _DoDragGridViewOutlookEMailAttachments.OptionsBehavior.EditorShowMode = EditorShowMode.MouseUp
            _DoDragGridControlOutlookEMailAttachments = _DoDragGridViewOutlookEMailAttachments.GridControl
            ' Mouse down records where a drag may start and mouse move starts it. SelectionChanged
            ' keeps _Selection equal to what will be dragged.
            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseDown, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown
            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseMove, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove
            AddHandler View.SelectionChanged, AddressOf OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged
        End If

        If View.Id = "Products_ListView_CRM_Outlook" Then
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewProducts = TryCast(TryCast(lv.Editor, GridListEditor).GridView, GridView)
            ' Drag events are raised by the GridControl rather than the GridView, so the control
            ' is kept in order to attach them.
            _ToDragGridControlProducts = _ToDragGridViewProducts.GridControl
            AddHandler _ToDragGridControlProducts.DragOver, AddressOf ToDragGridControlProducts_DragOver
            AddHandler _ToDragGridControlProducts.DragDrop, AddressOf ToDragGridControlProducts_DragDrop
        End If

        If View.Id = "Products_ProductsDocumentations_ListView" Then

            ' Turns off the new-object, clone and file-attachment controllers in this frame under
            ' an empty reason key, so their actions are not offered in this view.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentListViewController)().Active.SetItemValue("", False)
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewProductsDocumentations = TryCast(TryCast(lv.Editor, GridListEditor).GridView, GridView)
            _ToDragGridControlProductsDocumentations = _ToDragGridViewProductsDocumentations.GridControl
            AddHandler _ToDragGridControlProductsDocumentations.DragOver, AddressOf ToDragGridControlProductsDocumentations_DragOver
            AddHandler _ToDragGridControlProductsDocumentations.DragDrop, AddressOf ToDragGridControlProductsDocumentations_DragDrop
        End If

        ' Order-priority rows are the drop target here; the created attachments belong to the
        ' row's CustomersOrder customer, and the link/unlink controller is switched off as well.
        If View.Id = "Products_CustomersOrderPriority_ListView_CRM_Outlook" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewCustomersOrderPriority = TryCast(TryCast(lv.Editor, GridListEditor).GridView, GridView)
            _ToDragGridControlCustomersOrderPriority = _ToDragGridViewCustomersOrderPriority.GridControl
            AddHandler _ToDragGridControlCustomersOrderPriority.DragOver, AddressOf ToDragGridControlCustomersOrderPriority_DragOver
            AddHandler _ToDragGridControlCustomersOrderPriority.DragDrop, AddressOf ToDragGridControlCustomersOrderPrioritys_DragDrop
        End If

        ' Existing customer file attachments are the drop target here; dropped items are grouped
        ' like the row they land on.
        If View.Id = "CustomersFileAttachment_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.FileAttachments.Win.FileAttachmentListViewController)().Active.SetItemValue("", False)
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewCustomersFileAttachment = TryCast(TryCast(lv.Editor, GridListEditor).GridView, GridView)
            _ToDragGridControlCustomersFileAttachment = _ToDragGridViewCustomersFileAttachment.GridControl
            AddHandler _ToDragGridControlCustomersFileAttachment.DragOver, AddressOf ToDragGridControlCustomersFileAttachment_DragOver
            AddHandler _ToDragGridControlCustomersFileAttachment.DragDrop, AddressOf ToDragGridControlCustomersFileAttachment_DragDrop
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Clears any pending drag first. It then records the hit only for a left click inside a row,
    ''' not on its indicator, and only when no modifier key is held, so Ctrl or Shift clicks just
    ''' change the selection without arming a drag.
    ''' </summary>
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim View As GridView = TryCast(sender, GridView)
        downHitInfo = Nothing

        Dim hitInfo As GridHitInfo = View.CalcHitInfo(New Point(e.X, e.Y))
        If System.Windows.Forms.Control.ModifierKeys <> Keys.None Then
            Return
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso hitInfo.InRow AndAlso hitInfo.HitTest <> GridHitTest.RowIndicator Then
            downHitInfo = hitInfo
        End If
    End Sub

    ''' <summary>
    ''' Starts the drag once the pointer leaves a box of the system drag size centred on the
    ''' mouse-down point. If DragSize were 4 by 4 and the press at (100, 50), the box would span x
    ''' 98 to 101 and y 48 to 51, so moving to (102, 50) starts the drag while (101, 50) does not.
    ''' </summary>
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim View As GridView = TryCast(sender, GridView)
        If e.Button = MouseButtons.Left AndAlso downHitInfo IsNot Nothing Then
            Dim dragSize As Size = SystemInformation.DragSize
            ' The halves are computed with floating-point division and converted back to whole
            ' pixels for the Point.
            Dim dragRect As New Rectangle(New Point(downHitInfo.HitPoint.X - dragSize.Width / 2, downHitInfo.HitPoint.Y - dragSize.Height / 2), dragSize)
            If (Not dragRect.Contains(New Point(e.X, e.Y))) Then
                _AllowSelect_CRM_Opportunities = True
                ' DoDragDrop blocks until the drop ends, so downHitInfo is reset only after the
                ' target's DragDrop has run. The payload is the _Selection list itself.
                View.GridControl.DoDragDrop(_Selection, DragDropEffects.All)
                downHitInfo = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the view's current selection into _Selection. This handler is attached only in the
    ''' attachment view, so there the list tracks the selected attachment objects.
    ''' </summary>
    Private Sub OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged(sender As Object, e As EventArgs)
        _Selection.Clear()
        _Selection.AddRange(View.SelectedObjects)
    End Sub

#Region "Termék Állományok"
    '********************************************************************************************************************
    '****  ToDragGridControlProducts_DragOver
    '********************************************************************************************************************
    Private Sub ToDragGridControlProducts_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Copy is offered at any position over the grid, even empty space; the drop handler itself
        ' rejects anything that is not a data cell.
        e.Effect = DragDropEffects.Copy
        Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If lv Is Nothing Then Return
        Dim _GridControl As GridControl = TryCast(sender, GridControl)
        ' DragEventArgs carries screen coordinates, so they are converted to the grid's client
        ' coordinates before hit testing.
        Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
        ' Hovering over a group row expands it, so the data rows beneath become reachable during
        ' the same drag. Hovering over a data row makes it the only selected row, showing where
        ' the drop will land.
        If _ToDragGridViewProducts.IsGroupRow(hi.RowHandle) Then _ToDragGridViewProducts.ExpandGroupRow(hi.RowHandle)
        If _ToDragGridViewProducts.IsDataRow(hi.RowHandle) Then
            _ToDragGridViewProducts.ClearSelection()
            _ToDragGridViewProducts.SelectRow(hi.RowHandle)
        End If
    End Sub

    '********************************************************************************************************************
    '****  ToDragGridControlProducts_DragDrop
    '********************************************************************************************************************

    Private Sub ToDragGridControlProducts_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Creates one draft ProductsDocumentations per dropped attachment or existing file,
        ' attached to the product under the cursor. The work happens in a fresh object space that
        ' is committed before the bulk-edit popup opens, because the popup's Execute handler loads
        ' the new records by key from another object space. The Finally refresh runs on every
        ' exit, including the early Returns.
        Try
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If lv Is Nothing Then Return
            Dim _GridControl As GridControl = TryCast(sender, GridControl)
            Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
            ' Only a drop on a cell of a data row counts; group rows, headers and empty space end
            ' here, with the refresh still executing.
            If hi.InRow = False Then Return
            If hi.InRowCell = False Then Return
            If DirectCast(_GridControl.MainView, GridView).IsDataRow(hi.RowHandle) = False Then Return
            ' TryCast leaves Nothing if the row is not a Products object, and that also ends the
            ' drop.
            Dim _RowObject As Products = TryCast(_GridControl.MainView.GetRow(hi.RowHandle), Products)
            If _RowObject Is Nothing Then Return
            ' A separate object space keeps these inserts apart from the list view's own pending
            ' changes; GetObject brings the product and the file into it.
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            ' The attachment grid's drag payload arrives as an ArrayList. External file drags
            ' carry no ArrayList and fall through to the FileDrop branch.
            Dim _alist As ArrayList = e.Data.GetData(GetType(ArrayList))
            Dim _FromOutlookAttach As OutlookEMailAttachments
            Dim _NewDocument As ProductsDocumentations
            If _alist IsNot Nothing Then
                _Selection.Clear()
                ' The typed loop variable casts each payload item. An item that is not an
                ' attachment throws InvalidCastException, which is answered by the dedicated
                ' message box below.
                For Each _FromOutlookAttach In _alist
                    _NewDocument = New ProductsDocumentations(_ObjectSpace.Session)
                    With _NewDocument
                        .Products = _ObjectSpace.GetObject(Of Products)(_RowObject)
                        .Status = eProductsDocumentationStatus.Draft
                        ' The document refers to the attachment's FileData record fetched into
                        ' this object space rather than to a newly loaded file.
                        .File = _ObjectSpace.GetObject(Of FileData)(_FromOutlookAttach.DocumentFileData.File)
                        ' ShortName starts as the stored file name; the popup can later change
                        ' groups and status but not this name.
                        .ShortName = .File.FileName
                    End With
                    _Selection.Add(_NewDocument)
                    ' The source e-mail is flagged as read and qualified for each attachment
                    ' dropped.
                    _FromOutlookAttach.OutlookEMailIn.IsReaded = True
                    _FromOutlookAttach.OutlookEMailIn.Qualified = True

                Next
                _ObjectSpace.CommitChanges()
                ' The action is taken from this frame's controller of this class. Its Execute
                ' handler later works on the records gathered in _Selection.
                Dim _PopupWindowShowActionHelper As PopupWindowShowActionHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookProducts_VC)().aDragDrop_Products_Change)
                _PopupWindowShowActionHelper.ShowPopupWindow()

            Else

                '******************************************** Állományok behúzása a ToDragGrid-be
                Dim _FromFile = e.Data.GetData(DataFormats.FileDrop)
                If _FromFile IsNot Nothing Then
                    _Selection.Clear()
                    ' FileDrop data is an array of paths. Paths that are not existing files, such
                    ' as folders, are skipped, and the popup still opens even if none were loaded.
                    For Each _ActFile As String In _FromFile
                        If System.IO.File.Exists(_ActFile) Then
                            Dim _NewDocument2 = New ProductsDocumentations(_ObjectSpace.Session)
                            With _NewDocument2
                                .Products = _ObjectSpace.GetObject(Of Products)(_RowObject)
                                .Status = eProductsDocumentationStatus.Draft
                                ' LoadOtherFile reads the file's bytes into a new FileData and
                                ' stores only the name part of the path.
                                .File = LoadOtherFile(_ActFile, New FileData(_ObjectSpace.Session))
                                .ShortName = .File.FileName
                                ' Creation and modification times are read directly from the
                                ' dropped file's path.
                                .FileCreated = GetFileCreatedDate(_ActFile)
                                .FileModified = GetFileModifiedDate(_ActFile)
                            End With
                            _Selection.Add(_NewDocument2)
                        End If
                    Next
                    ' A single commit saves every document of this drop together.
                    _ObjectSpace.CommitChanges()
                    Dim _PopupWindowShowActionHelper As PopupWindowShowActionHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookProducts_VC)().aDragDrop_Products_Change)
                    _PopupWindowShowActionHelper.ShowPopupWindow()
                End If

            End If

        Catch ex As InvalidCastException
            MsgBox("Termékhez nem lehet e-mailt rendeleni!", MsgBoxStyle.OkOnly, "Hiba!")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.DoExecute()
        End Try
    End Sub

#End Region

#Region "Termék leírás Állományok"

    '********************************************************************************************************************
    '****  ToDragGridControlProductsDocumentations_DragOver
    '********************************************************************************************************************
    Private Sub ToDragGridControlProductsDocumentations_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Unlike the product target, this grid refuses drops anywhere but a data row. Elsewhere it
        ' shows no drop effect and leaves a NODROPDOC marker in the view's Tag; over a data row it
        ' selects the row and keeps its object in _ActSelection for the drop.
        Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If lv Is Nothing Then Return
        Dim _GridControl As GridControl = TryCast(sender, GridControl)
        Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
        If _ToDragGridViewProductsDocumentations.IsGroupRow(hi.RowHandle) Then _ToDragGridViewProductsDocumentations.ExpandGroupRow(hi.RowHandle)
        _ActSelection = Nothing

        If _ToDragGridViewProductsDocumentations.IsDataRow(hi.RowHandle) = False Then
            e.Effect = DragDropEffects.None
            _ToDragGridViewProductsDocumentations.Tag = "NODROPDOC"
        ElseIf _ToDragGridViewProductsDocumentations.IsDataRow(hi.RowHandle) Then
            e.Effect = DragDropEffects.Copy
            _ToDragGridViewProductsDocumentations.ClearSelection()
            _ToDragGridViewProductsDocumentations.SelectRow(hi.RowHandle)
            ' Right after SelectRow the target row is the first selected handle, so this reads the
            ' object of the row under the cursor.
            _ActSelection = _ToDragGridViewProductsDocumentations.GetRow(_ToDragGridViewProductsDocumentations.GetSelectedRows(0))
            _ToDragGridViewProductsDocumentations.Tag = ""
        End If
    End Sub

    '********************************************************************************************************************
    '****  ToDragGridControlProductsDocumentations_DragDrop
    '********************************************************************************************************************

    Private Sub ToDragGridControlProductsDocumentations_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Adds draft ProductsDocumentations next to the documentation row they are dropped on,
        ' copying its RowGroup1, RowGroup2 and product so the new entries fall into the same
        ' group. It writes through the list view's own object space and commits it; no popup is
        ' opened here.
        Try
            '********************************************* Ha nem megfelelő helyre raktam be akkor ne csináljon semmit
            If _ToDragGridViewProductsDocumentations.Tag = "NODROPDOC" Then
                _ToDragGridViewProductsDocumentations.Tag = ""
                Return
            End If

            '********************************************* Ha a szerelmiben nincs kiválasztott rekord akkor visszaveszem
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If lv Is Nothing Then Return
            Dim _GridControl As GridControl = TryCast(sender, GridControl)
            Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
            Dim _RowObject As ProductsDocumentations = Nothing
            ' The row remembered by DragOver is preferred. Only without it is the drop point
            ' hit-tested again, using the same data-cell checks as the product target.
            If _ActSelection IsNot Nothing Then
                _RowObject = TryCast(_ActSelection, ProductsDocumentations)
            Else
                If hi.InRow = False Then Return
                If hi.InRowCell = False Then Return
                If DirectCast(_GridControl.MainView, GridView).IsDataRow(hi.RowHandle) = False Then Return
                _RowObject = TryCast(_GridControl.MainView.GetRow(hi.RowHandle), ProductsDocumentations)
            End If
            ' TryCast gives Nothing when the remembered or hit row is not a
            ' ProductsDocumentations, and the drop is then ignored.
            If _RowObject Is Nothing Then Return

            '******************************************** Állományok behúzása a ToDragGrid-be
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _alist As ArrayList = e.Data.GetData(GetType(ArrayList))
            Dim _FromOutlookAttach As OutlookEMailAttachments
            Dim _NewDocument As ProductsDocumentations
            If _alist IsNot Nothing Then
                _Selection.Clear()
                ' The progress form counts one step per attachment.
                _WaitFormClass.Initwork(1, 1, _alist.Count)
                For Each _FromOutlookAttach In _alist
                    _NewDocument = New ProductsDocumentations(_ObjectSpace.Session)
                    With _NewDocument
                        .RowGroup1 = _RowObject.RowGroup1
                        .RowGroup2 = _RowObject.RowGroup2
                        .Products = _ObjectSpace.GetObject(Of Products)(_RowObject.Products)
                        .Status = eProductsDocumentationStatus.Draft
                        .File = _ObjectSpace.GetObject(Of FileData)(_FromOutlookAttach.DocumentFileData.File)
                        .ShortName = .File.FileName
                    End With
                    _Selection.Add(_NewDocument)
                    _FromOutlookAttach.OutlookEMailIn.IsReaded = True
                    _FromOutlookAttach.OutlookEMailIn.Qualified = True
                    _WaitFormClass.DoWork()
                Next
                _ObjectSpace.CommitChanges()
            Else

                ' Without an ArrayList payload, the drop is treated as a list of file paths.
                Dim _FromFile = e.Data.GetData(DataFormats.FileDrop)
                If _FromFile IsNot Nothing Then
                    ' Progress counts every dropped path, and DoWork runs for skipped paths too,
                    ' so the number of DoWork calls matches the count given to Initwork.
                    _WaitFormClass.Initwork(0, 1, TryCast(_FromFile, String()).Length)
                    For Each _ActFile As String In _FromFile
                        If System.IO.File.Exists(_ActFile) Then
                            Dim _NewDocument2 = New ProductsDocumentations(_ObjectSpace.Session)
                            With _NewDocument2
                                .RowGroup1 = _RowObject.RowGroup1
                                .RowGroup2 = _RowObject.RowGroup2
                                .Products = _ObjectSpace.GetObject(Of Products)(_RowObject.Products)
                                .Status = eProductsDocumentationStatus.Draft
                                .File = LoadOtherFile(_ActFile, New FileData(_ObjectSpace.Session))
                                .ShortName = .File.FileName
                                .FileCreated = GetFileCreatedDate(_ActFile)
                                .FileModified = GetFileModifiedDate(_ActFile)
                            End With
                        End If
                        _WaitFormClass.DoWork()
                    Next
                    _ObjectSpace.CommitChanges()
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a bad cast in the attachment loop, ends in this general
            ' message box. FinalWork runs on every exit, even on the early Returns before Initwork
            ' was called.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            _WaitFormClass.FinalWork()
        End Try

    End Sub

#End Region


#Region "Vevő Történések állományok"

    '********************************************************************************************************************
    '****  ToDragGridControlCustomersOrderPriority_DragOver
    '********************************************************************************************************************
    Private Sub ToDragGridControlCustomersOrderPriority_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Same behaviour as the product target: copy is always offered, group rows open on hover
        ' and the data row under the cursor becomes the selection.
        e.Effect = DragDropEffects.Copy
        Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If lv Is Nothing Then Return
        Dim _GridControl As GridControl = TryCast(sender, GridControl)
        Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
        If _ToDragGridViewCustomersOrderPriority.IsGroupRow(hi.RowHandle) Then _ToDragGridViewCustomersOrderPriority.ExpandGroupRow(hi.RowHandle)
        If _ToDragGridViewCustomersOrderPriority.IsDataRow(hi.RowHandle) Then
            _ToDragGridViewCustomersOrderPriority.ClearSelection()
            _ToDragGridViewCustomersOrderPriority.SelectRow(hi.RowHandle)
        End If
    End Sub

    '********************************************************************************************************************
    '****  ToDragGridControlCustomersOrderPriority_DragDrop
    '********************************************************************************************************************

    Private Sub ToDragGridControlCustomersOrderPrioritys_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Turns dropped attachments or files into CustomersFileAttachment records owned by the
        ' CustomersOrder customer of the order-priority row under the cursor. It commits them in a
        ' fresh object space and opens the customer bulk-edit popup on them. Unlike the product
        ' target, no refresh runs afterwards and no progress form is used.
        Try
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If lv Is Nothing Then Return
            Dim _GridControl As GridControl = TryCast(sender, GridControl)
            Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
            If hi.InRow = False Then Return
            If hi.InRowCell = False Then Return
            If DirectCast(_GridControl.MainView, GridView).IsDataRow(hi.RowHandle) = False Then Return
            ' GetRow returns the order-priority object, and its CustomersOrder becomes the
            ' customer of each new attachment.
            Dim _RowObject As CustomersOrderPriority = TryCast(_GridControl.MainView.GetRow(hi.RowHandle), CustomersOrderPriority)
            If _RowObject Is Nothing Then Return
            ' Fresh object space, committed before the popup so that the Execute handler can
            ' reload the records.
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            Dim _alist As ArrayList = e.Data.GetData(GetType(ArrayList))
            Dim _FromOutlookAttach As OutlookEMailAttachments
            Dim _NewDocument As CustomersFileAttachment

            If _alist IsNot Nothing Then
                _Selection.Clear()
                For Each _FromOutlookAttach In _alist
                    _NewDocument = New CustomersFileAttachment(_ObjectSpace.Session)
                    With _NewDocument
                        .Customers = _ObjectSpace.GetObject(Of Customers)(_RowObject.CustomersOrder)
                        .File = _ObjectSpace.GetObject(Of FileData)(_FromOutlookAttach.DocumentFileData.File)
                        ' The name is copied from the source attachment's FileData onto the record
                        ' fetched into this object space.
                        .File.FileName = _FromOutlookAttach.DocumentFileData.File.FileName
                        .ShortName = .File.FileName
                    End With
                    _Selection.Add(_NewDocument)
                    _FromOutlookAttach.OutlookEMailIn.IsReaded = True
                    _FromOutlookAttach.OutlookEMailIn.Qualified = True

                Next
                _ObjectSpace.CommitChanges()
                Dim _PopupWindowShowActionHelper As PopupWindowShowActionHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookProducts_VC)().aDragDrop_CustomersDoc_Change)
                _PopupWindowShowActionHelper.ShowPopupWindow()

            Else

                '******************************************** Állományok behúzása a ToDragGrid-be
                Dim _FromFile = e.Data.GetData(DataFormats.FileDrop)
                If _FromFile IsNot Nothing Then
                    _Selection.Clear()
                    ' Nonexistent paths are skipped, and each created record is collected in
                    ' _Selection for the popup.
                    For Each _ActFile As String In _FromFile
                        If System.IO.File.Exists(_ActFile) Then
                            Dim _NewDocument2 = New CustomersFileAttachment(_ObjectSpace.Session)
                            With _NewDocument2
                                .Customers = _ObjectSpace.GetObject(Of Customers)(_RowObject.CustomersOrder)
                                .File = LoadOtherFile(_ActFile, New FileData(_ObjectSpace.Session))
                                .ShortName = .File.FileName
                                .FileCreated = GetFileCreatedDate(_ActFile)
                                .FileModified = GetFileModifiedDate(_ActFile)
                            End With
                            _Selection.Add(_NewDocument2)
                        End If
                    Next
                    _ObjectSpace.CommitChanges()
                    Dim _PopupWindowShowActionHelper As PopupWindowShowActionHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookProducts_VC)().aDragDrop_CustomersDoc_Change)
                    _PopupWindowShowActionHelper.ShowPopupWindow()
                End If

            End If

        Catch ex As InvalidCastException
            MsgBox("Beszállítóhoz nem lehet e-mailt rendeleni!", MsgBoxStyle.OkOnly, "Hiba!")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
        End Try
    End Sub

    '********************************************************************************************************************
    '****  ToDragGridControlCustomersFileAttachment_DragOver
    '********************************************************************************************************************
    Private Sub ToDragGridControlCustomersFileAttachment_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Mirrors the documentation target with its own NODROPATTACH marker: only data rows accept
        ' the drop, and the hovered row's object is kept in _ActSelection.
        Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If lv Is Nothing Then Return
        Dim _GridControl As GridControl = TryCast(sender, GridControl)
        Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
        If _ToDragGridViewCustomersFileAttachment.IsGroupRow(hi.RowHandle) Then _ToDragGridViewCustomersFileAttachment.ExpandGroupRow(hi.RowHandle)
        _ActSelection = Nothing

        If _ToDragGridViewCustomersFileAttachment.IsDataRow(hi.RowHandle) = False Then
            e.Effect = DragDropEffects.None
            _ToDragGridViewCustomersFileAttachment.Tag = "NODROPATTACH"
        ElseIf _ToDragGridViewCustomersFileAttachment.IsDataRow(hi.RowHandle) Then
            e.Effect = DragDropEffects.Copy
            _ToDragGridViewCustomersFileAttachment.ClearSelection()
            _ToDragGridViewCustomersFileAttachment.SelectRow(hi.RowHandle)
            ' As in the documentation grid, the row just selected is the first selected handle.
            _ActSelection = _ToDragGridViewCustomersFileAttachment.GetRow(_ToDragGridViewCustomersFileAttachment.GetSelectedRows(0))
            _ToDragGridViewCustomersFileAttachment.Tag = ""
        End If
    End Sub

    '********************************************************************************************************************
    '****  ToDragGridControlCustomersFileAttachment_DragDrop
    '********************************************************************************************************************

    Private Sub ToDragGridControlCustomersFileAttachment_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Adds CustomersFileAttachment records with the same customer and the same two groups as
        ' the attachment row they are dropped on, writing through the list view's own object
        ' space. The new records are not added to _Selection, and no popup follows.
        Try
            '********************************************* Ha nem megfelelő helyre raktam be akkor ne csináljon semmit
            If _ToDragGridViewCustomersFileAttachment.Tag = "NODROPATTACH" Then
                _ToDragGridViewCustomersFileAttachment.Tag = ""
                Return
            End If

            '********************************************* Ha a szerelmiben nincs kiválasztott rekord akkor visszaveszem
            Dim lv As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If lv Is Nothing Then Return
            Dim _GridControl As GridControl = TryCast(sender, GridControl)
            Dim hi As GridHitInfo = _GridControl.MainView.CalcHitInfo(_GridControl.PointToClient(New Point(e.X, e.Y)))
            Dim _RowObject As CustomersFileAttachment = Nothing
            If _ActSelection IsNot Nothing Then
                _RowObject = TryCast(_ActSelection, CustomersFileAttachment)
            Else
                If hi.InRow = False Then Return
                If hi.InRowCell = False Then Return
                If DirectCast(_GridControl.MainView, GridView).IsDataRow(hi.RowHandle) = False Then Return
                _RowObject = TryCast(_GridControl.MainView.GetRow(hi.RowHandle), CustomersFileAttachment)
            End If
            If _RowObject Is Nothing Then Return

            '******************************************** Állományok behúzása a ToDragGrid-be
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _alist As ArrayList = e.Data.GetData(GetType(ArrayList))
            Dim _FromOutlookAttach As OutlookEMailAttachments
            Dim _NewDocument As CustomersFileAttachment
            If _alist IsNot Nothing Then
                ' The progress form counts one step per attachment.
                _WaitFormClass.Initwork(0, 1, _alist.Count)
                For Each _FromOutlookAttach In _alist
                    _NewDocument = New CustomersFileAttachment(_ObjectSpace.Session)
                    With _NewDocument
                        .RowGroup1 = _RowObject.RowGroup1
                        .RowGroup2 = _RowObject.RowGroup2
                        .Customers = _ObjectSpace.GetObject(Of Customers)(_RowObject.Customers)
                        .File = _ObjectSpace.GetObject(Of FileData)(_FromOutlookAttach.DocumentFileData.File)
                        .ShortName = .File.FileName
                        ' For attachments, the times come from the FileData helpers. These write
                        ' the content to a temporary file and read that file's times back, so the
                        ' values reflect when the temporary copy was written.
                        .FileCreated = GetFileCreatedDate(.File)
                        .FileModified = GetFileModifiedDate(.File)
                    End With
                    _FromOutlookAttach.OutlookEMailIn.IsReaded = True
                    _FromOutlookAttach.OutlookEMailIn.Qualified = True
                    _WaitFormClass.DoWork()
                Next
                _ObjectSpace.CommitChanges()
            Else


                Dim _FromFile = e.Data.GetData(DataFormats.FileDrop)
                If _FromFile IsNot Nothing Then
                    ' Every path counts toward progress, including the skipped ones.
                    _WaitFormClass.Initwork(0, 1, TryCast(_FromFile, String()).Length)
                    For Each _ActFile As String In _FromFile
                        If System.IO.File.Exists(_ActFile) Then
                            Dim _NewDocument2 = New CustomersFileAttachment(_ObjectSpace.Session)
                            With _NewDocument2
                                .RowGroup1 = _RowObject.RowGroup1
                                .RowGroup2 = _RowObject.RowGroup2
                                .Customers = _ObjectSpace.GetObject(Of Customers)(_RowObject.Customers)
                                .File = LoadOtherFile(_ActFile, New FileData(_ObjectSpace.Session))
                                .ShortName = .File.FileName
                                .FileCreated = GetFileCreatedDate(_ActFile)
                                .FileModified = GetFileModifiedDate(_ActFile)
                            End With
                        End If
                        _WaitFormClass.DoWork()
                    Next
                    _ObjectSpace.CommitChanges()
                End If

            End If

        Catch ex As Exception
            ' FinalWork runs on every exit, including the Return taken on the marker.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            _WaitFormClass.FinalWork()
        End Try

    End Sub

#End Region

#Region "aDragDrop_Products_Change ActionClass"
    ''' <summary>
    ''' Builds the popup for the products bulk edit: a new ChangeFileAttachment_PopUp object in its
    ''' own object space, shown through the ChangeFileAttachment_PopUp_DetailView detail view and
    ''' marked with a Tag string.
    ''' </summary>
    Private Sub aDragDrop_Products_Change_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDragDrop_Products_Change.CustomizePopupWindowParams
        Try
            Dim _objectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = _objectSpace.CreateObject(Of ChangeFileAttachment_PopUp)()
            Dim _View As DevExpress.ExpressApp.View = Application.CreateDetailView(_objectSpace, "ChangeFileAttachment_PopUp_DetailView", True, _ChangeFileAttachment_PopUp)
            e.View = _View
            e.View.Tag = "aProductsDocumentations_ChangeGroup"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub
    ''' <summary>
    ''' Applies the popup choices to the documents gathered in _Selection. Each is reloaded into a
    ''' fresh object space, and RowGroup1, RowGroup2 and Status are overwritten only where the
    ''' matching Change flag is set; with two records and only ChangeStatus ticked, both get the
    ''' popup's Status and keep their groups. The selection must start with a ProductsDocumentations
    ''' or nothing is edited, yet the commit runs regardless and the Finally block empties
    ''' _Selection for the next drop.
    ''' </summary>
    Private Sub aDragDrop_Products_Change_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDragDrop_Products_Change.Execute
        Try
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            ' The popup's detail view holds the single parameter object, so that object is its
            ' first selected object.
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            If _Selection.Count > 0 AndAlso TypeOf _Selection(0) Is ProductsDocumentations Then
                _WaitFormClass.Initwork(1, 1, _Selection.Count)
                For Each obj In _Selection
                    Dim _SelectedObject As ProductsDocumentations = obj
                    ' The records were created and committed in another object space, so they are
                    ' fetched here by key before editing.
                    Dim _EditedObject As ProductsDocumentations = _ObjectSpace.GetObject(_SelectedObject)
                    If _ChangeFileAttachment_PopUp.ChangeRowGroup1 Then
                        _EditedObject.RowGroup1 = _ChangeFileAttachment_PopUp.RowGroup1
                    End If
                    If _ChangeFileAttachment_PopUp.ChangeRowGroup2 Then
                        _EditedObject.RowGroup2 = _ChangeFileAttachment_PopUp.RowGroup2
                    End If
                    If _ChangeFileAttachment_PopUp.ChangeStatus Then
                        _EditedObject.Status = _ChangeFileAttachment_PopUp.Status
                    End If
                    _WaitFormClass.DoWork()
                Next
            End If
            _ObjectSpace.CommitChanges()
            ' Reloads this controller's view after the commit.
            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            '------------------- Waitform kikapcsolása
            _WaitFormClass.FinalWork()
            '------------------- Keresések feltöltése ( Kiválasztott objektum törlése )
            _Selection.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Same popup as the product action, with a different Tag string.
    ''' </summary>
    Private Sub aDragDrop_CustomersDoc_Change_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDragDrop_CustomersDoc_Change.CustomizePopupWindowParams
        Try
            Dim _objectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = _objectSpace.CreateObject(Of ChangeFileAttachment_PopUp)()
            Dim _View As DevExpress.ExpressApp.View = Application.CreateDetailView(_objectSpace, "ChangeFileAttachment_PopUp_DetailView", True, _ChangeFileAttachment_PopUp)
            e.View = _View
            e.View.Tag = "aCustomersDocFileAttachment_ChangeGroup"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Customer counterpart of the products Execute handler. It applies the same Change-flag rules
    ''' and the same reload into a fresh object space to CustomersFileAttachment records, but does
    ''' not refresh the view.
    ''' </summary>
    Private Sub aDragDrop_CustomersDoc_Change_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDragDrop_CustomersDoc_Change.Execute
        Try
            Dim _ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
            Dim _ChangeFileAttachment_PopUp As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            If _Selection.Count > 0 AndAlso TypeOf _Selection(0) Is CustomersFileAttachment Then
                _WaitFormClass.Initwork(1, 1, _Selection.Count)
                For Each obj In _Selection
                    Dim _SelectedObject As CustomersFileAttachment = obj
                    Dim _EditedObject As CustomersFileAttachment = _ObjectSpace.GetObject(_SelectedObject)
                    If _ChangeFileAttachment_PopUp.ChangeRowGroup1 Then
                        _EditedObject.RowGroup1 = _ChangeFileAttachment_PopUp.RowGroup1
                    End If
                    If _ChangeFileAttachment_PopUp.ChangeRowGroup2 Then
                        _EditedObject.RowGroup2 = _ChangeFileAttachment_PopUp.RowGroup2
                    End If
                    If _ChangeFileAttachment_PopUp.ChangeStatus Then
                        _EditedObject.Status = _ChangeFileAttachment_PopUp.Status
                    End If
                    _WaitFormClass.DoWork()
                Next
            End If
            ' Commits even when nothing matched, as the products handler does.
            _ObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            '------------------- Waitform kikapcsolása
            _WaitFormClass.FinalWork()
            '------------------- Keresések feltöltése ( Kiválasztott objektum törlése )
            _Selection.Clear()
        End Try
    End Sub
#End Region

#Region "Sys Methode"
    ''' <summary>
    ''' Copies a disk file into the given FileData. The file is opened read-only, positioned at its
    ''' start and handed to LoadFromStream, then FileName is set to the bare name, so a path ending
    ''' in \docs\spec.pdf is stored as spec.pdf. Exceptions from opening or loading go to the
    ''' calling drop handler.
    ''' </summary>
    Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As FileData) As FileData
        Dim fs As System.IO.FileStream = New System.IO.FileStream(_ActFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fs)
        fs.Seek(0, System.IO.SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, fs)
        _FileData.FileName = IO.Path.GetFileName(_ActFile)
        sr.Close()
        fs.Close()
        Return _FileData
    End Function
    ''' <summary>
    ''' Returns a path inside the current user's temporary folder with the same bare file name.
    ''' Directory parts are removed, so a stored name of report.docx with any path maps to the temp
    ''' folder plus report.docx, and a Nothing name is treated as empty, giving the temp folder path
    ''' itself.
    ''' </summary>
    Private Function GetTempFilePath(ByVal _FileName As String) As String
        Return System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(If(_FileName, String.Empty)))
    End Function
    ''' <summary>
    ''' Writes the FileData content to a temporary file of the same name, overwriting any existing
    ''' one, and returns that file's creation time; the Finally block deletes the file again. An
    ''' exception is swallowed, and the function then ends without a Return and yields the default
    ''' Date value.
    ''' </summary>
    Public Function GetFileCreatedDate(ByVal _FileData As FileData) As Date
        Try
            ' The temporary path depends only on the stored file name, so two FileData objects
            ' with the same name share one temporary file.
            Dim tempfilename As String = GetTempFilePath(_FileData.FileName)
            Dim _stream As FileStream = New FileStream(tempfilename, FileMode.Create)
            _FileData.SaveToStream(_stream)
            _stream.Close()
            Return System.IO.File.GetCreationTime(tempfilename)
        Catch ex As Exception

        Finally
            ' The path is recomputed here because the Try block's local variable is out of scope
            ' in Finally.
            Dim tempfilename As String = GetTempFilePath(_FileData.FileName)
            If System.IO.File.Exists(tempfilename) = True Then
                System.IO.File.Delete(tempfilename)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Overload for a path on disk: returns that file's own creation time as reported by the file
    ''' system.
    ''' </summary>
    Public Function GetFileCreatedDate(ByVal _FileName As String) As Date
        Return System.IO.File.GetCreationTime(_FileName)
    End Function

    ''' <summary>
    ''' Same temporary-file round trip as GetFileCreatedDate, but returns the last write time, which
    ''' is the moment the copy was just written.
    ''' </summary>
    Public Function GetFileModifiedDate(ByVal _FileData As FileData) As Date
        Try
            Dim tempfilename As String = GetTempFilePath(_FileData.FileName)
            Dim _stream As FileStream = New FileStream(tempfilename, FileMode.Create)
            _FileData.SaveToStream(_stream)
            _stream.Close()
            Return System.IO.File.GetLastWriteTime(tempfilename)
        Catch ex As Exception

        Finally
            Dim tempfilename As String = GetTempFilePath(_FileData.FileName)
            If System.IO.File.Exists(tempfilename) = True Then
                System.IO.File.Delete(tempfilename)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Path overload: returns the file's last write time on disk.
    ''' </summary>
    Public Function GetFileModifiedDate(ByVal _FileName As String) As Date
        Return System.IO.File.GetLastWriteTime(_FileName)
    End Function

#End Region

End Class
