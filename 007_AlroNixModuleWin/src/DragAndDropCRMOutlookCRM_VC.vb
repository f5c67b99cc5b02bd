' Lets users drag Outlook e-mails and e-mail attachments from two source list views onto CRM
' opportunity or lead documentation list views, and also accepts files dropped from Windows and
' mails dragged straight from the Outlook window. OnViewControlsCreated wires mouse handlers on
' the source grids and drag handlers on the target grids, picking them by View.Id. Source grids
' put the current selection, kept in _Selection, into the drag payload. Target DragOver handlers
' highlight the row under the cursor. DragDrop handlers then create CRM_Leads_Activity or
' CRM_LeadsDocumentation records in the view's object space and commit once per drop. After some
' drops into the opportunity list, _Selection holds the new documentation records, and the
' aDragDrop_CRM_Change popup edits their group and status fields in bulk.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Xpo
Imports System.IO
Imports DevExpress.Persistent.BaseImpl

'-----------------------------------------------------------
Public Class DragAndDropCRMOutlookCRM_VC
    Inherits ViewController
    ''' <summary>
    ''' The drag payload is the source view's selected objects, copied in by the SelectionChanged
    ''' handlers and passed to DoDragDrop. After attachment or Windows-file drops onto
    ''' opportunities, this list is refilled with the newly created documentation records so the
    ''' popup Execute handler can edit them.
    ''' </summary>
    Private _Selection As New ArrayList
    ''' <summary>
    ''' Holds the documentation row found under the cursor by the last DragOver on the documentation
    ''' grid. It is Nothing when the cursor was over a non-data row or the list was empty; DragDrop
    ''' reads it to pick the drop target.
    ''' </summary>
    Private _ActSelection As Object

    ''' <summary>
    ''' Holds the hit info of the left-button press that armed a drag. Nothing means no drag is
    ''' pending. Both source grids share this field, and each MouseDown resets it first.
    ''' </summary>
    Private downHitInfo As GridHitInfo = Nothing
    ''' <summary>
    ''' Progress display used by every import loop in the pattern Initwork, then DoWork once per
    ''' item, then FinalWork.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    Private _CRM_Opportunities As CRM_Opportunities = Nothing
    ''' <summary>
    ''' Set to True when a source grid starts a drag. While True, the target grids' MouseMove
    ''' handlers select the row under the cursor. This file only ever sets it to True.
    ''' </summary>
    Private _AllowSelect_CRM_Opportunities As Boolean = False
    '------QuicklyBookmark. Outlook export-----
    Private _DoDragGridViewOutlookEMailAttachments As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Source grid and view references are filled in only when the matching View.Id is shown;
    ''' otherwise they stay Nothing.
    ''' </summary>
    Private _DoDragGridControlOutlookEMailAttachments As DevExpress.XtraGrid.GridControl
    Private _DoDragGridViewOutlookEMailIn As DevExpress.XtraGrid.Views.Grid.GridView
    Private _DoDragGridControlOutlookEMailIn As DevExpress.XtraGrid.GridControl

    ''' <summary>
    ''' Target grid and view references; the drag handlers on these read them to select and expand
    ''' rows while hovering.
    ''' </summary>
    Private _ToDragGridControlCRM_Opportunities As DevExpress.XtraGrid.GridControl
    Private _ToDragGridViewCRM_Opportunities As DevExpress.XtraGrid.Views.Grid.GridView
    Private _ToDragGridControlCRM_LeadsDocumentation As DevExpress.XtraGrid.GridControl
    Private _ToDragGridViewCRM_LeadsDocumentation As DevExpress.XtraGrid.Views.Grid.GridView

    ''' <summary>
    ''' RegisterActions hands the designer-created components to the controller, including the
    ''' aDragDrop_CRM_Change popup action whose events are handled below.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target Required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    ''' <summary>
    ''' Grid controls exist only after the view's controls are created, so handlers are attached
    ''' here. Each branch matches one exact View.Id, and the casts assume the list editor is a
    ''' GridListEditor.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
        'Email áttetel
        If View.Id = "" Then
        End If
        'Emailek átvitele
        '--------------------OutlookEMailIn_OutlookEMailAttachments_ListView------------------------
        If View.Id = "OutlookEMailIn_ListView_CRM_Outlook" Then
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _DoDragGridViewOutlookEMailIn = TryCast(TryCast(_ListView.Editor, GridListEditor).GridView, DevExpress.XtraGrid.Views.Grid.GridView)
            ' With MouseUp, cell editors open on button release instead of press, so a press
            ' followed by a move can start a drag rather than entering edit mode.
            _DoDragGridViewOutlookEMailIn.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp
            _DoDragGridControlOutlookEMailIn = _DoDragGridViewOutlookEMailIn.GridControl

            ' MouseDown arms a drag and MouseMove starts it once the pointer leaves the system
            ' drag rectangle.
            AddHandler _DoDragGridViewOutlookEMailIn.MouseDown, AddressOf _DoDragGridViewOutlookEMailIn_MouseDown
            AddHandler _DoDragGridViewOutlookEMailIn.MouseMove, AddressOf _DoDragGridViewOutlookEMailIn_MouseMove

            ' Keeps _Selection in step with the view so the drag payload is current when a drag
            ' starts.
            AddHandler View.SelectionChanged, AddressOf OutlookEMailIn_ListView_SelectionChanged
        End If
        If View.Id = "OutlookEMailIn_OutlookEMailAttachments_ListView" Then
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _DoDragGridViewOutlookEMailAttachments = TryCast(TryCast(_ListView.Editor, GridListEditor).GridView, DevExpress.XtraGrid.Views.Grid.GridView)
            _DoDragGridViewOutlookEMailAttachments.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp
            _DoDragGridControlOutlookEMailAttachments = _DoDragGridViewOutlookEMailAttachments.GridControl

            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseDown, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown
            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseMove, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove

            ' Uses the same payload list as the mail grid; whichever source view belongs to this
            ' controller instance fills it.
            AddHandler View.SelectionChanged, AddressOf OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged
        End If
        '-----------------------CRM_Opportunities_ListView------------------------------------
        If View.Id = "CRM_Opportunities_ListView_CRM_Outlook" Then
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)

            _ToDragGridViewCRM_Opportunities = TryCast(TryCast(_ListView.Editor, GridListEditor).GridView, DevExpress.XtraGrid.Views.Grid.GridView)
            _ToDragGridControlCRM_Opportunities = _ToDragGridViewCRM_Opportunities.GridControl

            ' DragOver highlights the target opportunity and DragDrop does the import; MouseMove
            ' selects rows while _AllowSelect_CRM_Opportunities is set.
            AddHandler _ToDragGridControlCRM_Opportunities.DragOver, AddressOf _ToDragGridControlCRM_Opportunities_DragOver
            AddHandler _ToDragGridControlCRM_Opportunities.DragDrop, AddressOf _ToDragGridControlCRM_Opportunities_DragDrop
            AddHandler _ToDragGridViewCRM_Opportunities.MouseMove, AddressOf _ToDragGridControlCRM_Opportunities_MouseMove

            AddHandler View.SelectionChanged, AddressOf CRM_Opportunities_ListView_CRM_Outlook_SelectionChanged

        End If

        If View.Id = "CRM_Leads_CRM_LeadsDocumentation_ListView" Then
            ' Deactivates the New-object and file-attachment controllers for the nested
            ' documentation list, so its records are added only through drops.
            Frame.GetController(Of SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of FileAttachments.Win.FileAttachmentListViewController).Active.SetItemValue("", False)

            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)

            _ToDragGridViewCRM_LeadsDocumentation = TryCast(TryCast(_ListView.Editor, GridListEditor).GridView, DevExpress.XtraGrid.Views.Grid.GridView)
            _ToDragGridControlCRM_LeadsDocumentation = _ToDragGridViewCRM_LeadsDocumentation.GridControl

            ' The documentation grid uses its own DragOver and DragDrop handlers, which fill
            ' RowGroup1, RowGroup2 and Status on new records.
            AddHandler _ToDragGridControlCRM_LeadsDocumentation.DragOver, AddressOf ToDragGridControlControlCRM_LeadsDocumentation_DragOver
            AddHandler _ToDragGridControlCRM_LeadsDocumentation.DragDrop, AddressOf ToDragGridControlCRM_LeadsDocumentation_DragDrop
            AddHandler _ToDragGridViewCRM_LeadsDocumentation.MouseMove, AddressOf ToDragGridView_MouseMove
        End If
    End Sub
#Region "OutlookEMailIn_ListView"
    ''' <summary>
    ''' Arms a drag only for a plain left-button press on a data row. Any other press leaves
    ''' downHitInfo as Nothing, so the following MouseMove does nothing.
    ''' </summary>
    Private Sub _DoDragGridViewOutlookEMailIn_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        downHitInfo = Nothing
        ' CalcHitInfo takes grid-client coordinates, which MouseEventArgs already supplies.
        Dim hitInfo As GridHitInfo = view.CalcHitInfo(New System.Drawing.Point(e.X, e.Y))

        ' With Ctrl, Shift or Alt held, the press is left to the grid's own multi-select handling
        ' and never arms a drag.
        If Control.ModifierKeys <> Keys.None Then
            Return
        End If

        ' Presses on the row indicator column are excluded, as are presses outside a row.
        If e.Button = MouseButtons.Left AndAlso hitInfo.InRow AndAlso hitInfo.HitTest <> GridHitTest.RowIndicator Then
            downHitInfo = hitInfo
        End If
    End Sub
    ''' <summary>
    ''' Starts the drag only after the pointer has moved outside a rectangle of
    ''' SystemInformation.DragSize centred on the press point.
    ''' </summary>
    Private Sub _DoDragGridViewOutlookEMailIn_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If e.Button = MouseButtons.Left AndAlso downHitInfo IsNot Nothing Then
            Dim dragSize As System.Drawing.Size = SystemInformation.DragSize
            ' Example: with a 4x4 drag size and a press at (100,50), the rectangle covers x 98 to
            ' 101 and y 48 to 51, so a move to (102,50) is outside it and starts the drag.
            Dim dragRect As New System.Drawing.Rectangle(New System.Drawing.Point(CInt(downHitInfo.HitPoint.X - dragSize.Width / 2), _
                                CInt(downHitInfo.HitPoint.Y - dragSize.Height / 2)), dragSize)

            If Not dragRect.Contains(New System.Drawing.Point(e.X, e.Y)) Then
                _AllowSelect_CRM_Opportunities = True
                ' DoDragDrop blocks until the drop finishes, and WinForms wraps the ArrayList in a
                ' DataObject that targets read back with GetData(GetType(ArrayList)).
                view.GridControl.DoDragDrop(_Selection, DragDropEffects.All)
                ' Cleared after the drag returns so the next move needs a fresh press.
                downHitInfo = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the whole payload with the current selection rather than appending to it.
    ''' </summary>
    Private Sub OutlookEMailIn_ListView_SelectionChanged(sender As Object, e As EventArgs)
        _Selection.Clear()
        _Selection.AddRange(View.SelectedObjects)
    End Sub
#End Region
#Region "OutlookEMailIn_OutlookEMailAttachments_ListView"
    ''' <summary>
    ''' Same arming logic as the mail grid's MouseDown, applied to the attachment grid.
    ''' </summary>
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        downHitInfo = Nothing
        Dim hitInfo As GridHitInfo = view.CalcHitInfo(New System.Drawing.Point(e.X, e.Y))

        If Control.ModifierKeys <> Keys.None Then
            Return
        End If

        If e.Button = MouseButtons.Left AndAlso hitInfo.InRow AndAlso hitInfo.HitTest <> GridHitTest.RowIndicator Then
            downHitInfo = hitInfo
        End If
    End Sub
    ''' <summary>
    ''' Same drag threshold as the mail grid. Here the payload holds OutlookEMailAttachments
    ''' objects, which the drop handlers tell apart by the type of the first element.
    ''' </summary>
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If e.Button = MouseButtons.Left AndAlso downHitInfo IsNot Nothing Then
            Dim dragSize As System.Drawing.Size = SystemInformation.DragSize
            Dim dragRect As New System.Drawing.Rectangle(New System.Drawing.Point(CInt(downHitInfo.HitPoint.X - dragSize.Width / 2), _
                                CInt(downHitInfo.HitPoint.Y - dragSize.Height / 2)), dragSize)

            If Not dragRect.Contains(New System.Drawing.Point(e.X, e.Y)) Then
                _AllowSelect_CRM_Opportunities = True
                view.GridControl.DoDragDrop(_Selection, DragDropEffects.All)
                downHitInfo = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the drag payload from the attachment view's selection.
    ''' </summary>
    Private Sub OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged(sender As Object, e As EventArgs)
        _Selection.Clear()
        _Selection.AddRange(View.SelectedObjects)
    End Sub
#End Region
#Region "_ToDragGridControlCRM_Opportunities"
    ''' <summary>
    ''' Always offers Copy, even when the cursor is over no row; the DragDrop handler rejects drops
    ''' that miss a data row.
    ''' </summary>
    Private Sub _ToDragGridControlCRM_Opportunities_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        e.Effect = DragDropEffects.Copy
        Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If _ListView Is Nothing Then
            Return
        End If
        Dim targetGrid As GridControl = TryCast(sender, GridControl)
        ' DragEventArgs gives screen coordinates, so they are converted to grid-client coordinates
        ' before hit testing.
        Dim ghi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(targetGrid.MainView.CalcHitInfo(targetGrid.PointToClient(New System.Drawing.Point(e.X, e.Y))), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo)
        ' Verify whether the hovered row is the group row. 
        If _ToDragGridViewCRM_Opportunities.IsGroupRow(ghi.RowHandle) Then
            ' Expand a group row if it is collapsed. 
            _ToDragGridViewCRM_Opportunities.ExpandGroupRow(ghi.RowHandle)
        End If

        ' Selects only the hovered data row so the user sees which opportunity will receive the
        ' drop.
        If _ToDragGridViewCRM_Opportunities.IsDataRow(ghi.RowHandle) Then
            _ToDragGridViewCRM_Opportunities.ClearSelection()
            _ToDragGridViewCRM_Opportunities.SelectRow(ghi.RowHandle)
        End If
    End Sub
    ''' <summary>
    ''' Imports whatever was dropped onto one CRM opportunity. The payload is either an ArrayList
    ''' from this controller's source grids, a Windows file list, or mails dragged from the Outlook
    ''' window. Any exception is shown in a message box, and the view is refreshed in every case.
    ''' </summary>
    Private Sub _ToDragGridControlCRM_Opportunities_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Try
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If _ListView Is Nothing Then
                Return
            End If
            Dim targetGrid As GridControl = TryCast(sender, GridControl)
            Dim ghi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(targetGrid.MainView.CalcHitInfo(targetGrid.PointToClient(New System.Drawing.Point(e.X, e.Y))), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo)

            ' A drop outside a row cell, or onto a group row, does nothing.
            If Not ghi.InRow OrElse Not ghi.InRowCell Then
                Return
            End If        ' Get the target GridView.
            Dim tgv As GridView = CType(targetGrid.MainView, GridView)
            If Not tgv.IsDataRow(ghi.RowHandle) Then
                Return
            End If

            ' Get the row object under the mouse pointer. 
            Dim rowObject As CRM_Opportunities = TryCast(targetGrid.MainView.GetRow(ghi.RowHandle), CRM_Opportunities)

            If rowObject Is Nothing Then
                Return
            End If


            ' New records are created in this view's object space; objects from the source view
            ' are brought in with GetObject before being changed.
            Dim _Os As XPObjectSpace = View.ObjectSpace
            ' GetData returns Nothing for drops that did not come from DoDragDrop with an
            ' ArrayList, so external drops fall through to the Else branch.
            Dim collection As ArrayList = CType(e.Data.GetData(GetType(ArrayList)), ArrayList)
            If collection IsNot Nothing Then
                ' The type of the first element decides the branch, so an empty list throws on
                ' collection(0) and ends in the catch block.
                _WaitFormClass.Initwork(0, 1, collection.Count)
                'Másolás CRM-be
                If TypeOf collection(0) Is OutlookEMailIn Then

                    ' Each dropped mail gets one e-mail activity linked to the target opportunity
                    ' and its lead. The activity stores the mail's Oid as text, and the mail is
                    ' flagged Qualified and IsReaded in the same commit.
                    For Each Act As OutlookEMailIn In collection
                        Dim _Activity As New CRM_Leads_Activity(_Os.Session)
                        Act = _Os.GetObject(Of OutlookEMailIn)(Act)
                        _Activity.CRM_Opportunities = rowObject
                        _Activity.CRM_Leads = rowObject.CRM_Leads
                        _Activity.EventType = eEventType.Email
                        _Activity.Email_Oid = Act.Oid.ToString
                        Act.Qualified = True
                        Act.IsReaded = True
                        _WaitFormClass.DoWork()
                    Next
                    ' One commit per drop, so either all activities and mail flags are saved or,
                    ' on failure, none are.
                    _Os.CommitChanges()
                    _WaitFormClass.FinalWork()

                ElseIf TypeOf collection(0) Is OutlookEMailAttachments Then
                    'Fájl importálása
                    If rowObject.CRM_Leads Is Nothing Then
                        ' Documentation records need the opportunity's lead, so a missing lead
                        ' stops the import before anything is created; the message surfaces
                        ' through the catch block.
                        Throw New Exception("*Nem tartozik Potenciáli ügyfél a CRM ügyhöz!")
                    End If

                    ' The payload is replaced by the records about to be created, so the popup
                    ' below edits them.
                    _Selection.Clear()


                    For Each _Li As OutlookEMailAttachments In collection

                        Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                        With _CRM_LeadsDocumentation
                            .CRM_Leads = _Os.GetObject(Of CRM_Leads)(rowObject.CRM_Leads)
                            ' The new record points to the attachment's existing FileData record,
                            ' brought into this object space, rather than a copy of the file.
                            .File = _Os.GetObject(Of DevExpress.Persistent.BaseImpl.FileData)(_Li.DocumentFileData.File)
                        End With
                        _Selection.Add(_CRM_LeadsDocumentation)
                        _WaitFormClass.DoWork()
                    Next
                    _Os.CommitChanges()
                    _WaitFormClass.FinalWork()

                    ' Opens the group and status popup for the records just committed and left in
                    ' _Selection.
                    Dim popupActionHelper As New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookCRM_VC).aDragDrop_CRM_Change)
                    popupActionHelper.ShowPopupWindow()

                Else
                    ' Any other first-element type ends the drop with an error message and creates
                    ' nothing.
                    Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
                End If
            Else
                ' A Windows file drop supplies full paths as a String array.
                If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                    Dim myFiles As Object = e.Data.GetData(DataFormats.FileDrop)

                    If (Not (myFiles) Is Nothing) Then
                        'Fájlok másolása windows fileoskból
                        _Selection.Clear()
                        ' The progress count includes every path, but only paths that exist as
                        ' files produce records, so folders are counted and skipped.
                        _WaitFormClass.Initwork(0, 1, TryCast(myFiles, String()).Length)
                        For Each FullFileName As String In myFiles
                            If File.Exists(FullFileName) Then
                                Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                                With _CRM_LeadsDocumentation
                                    .CRM_Leads = _Os.GetObject(Of CRM_Leads)(rowObject.CRM_Leads)
                                    .FileCreated = GetFileCreatedDate(FullFileName)
                                    .FileModified = GetFileModifiedDate(FullFileName)
                                    ' LoadOtherFile fills a new FileData with the file's bytes and
                                    ' its bare file name, which is then reused as the record's
                                    ' ShortName.
                                    .File = LoadOtherFile(FullFileName, New FileData(_Os.Session))
                                    .ShortName = .File.FileName
                                End With
                                _Selection.Add(_CRM_LeadsDocumentation)
                            End If
                            _WaitFormClass.DoWork()
                        Next
                        _Os.CommitChanges()
                        _WaitFormClass.FinalWork()

                        Dim popupActionHelper As New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookCRM_VC).aDragDrop_CRM_Change)
                        popupActionHelper.ShowPopupWindow()
                    End If
                ElseIf e.Data.GetDataPresent("FileGroupDescriptor") Then
                    ' Mails dragged from Outlook arrive with a FileGroupDescriptor but no
                    ' ArrayList, so the mails are read from Outlook's current explorer selection
                    ' instead of from the drop data.
                    Dim _OutlookApp As New Outlook.Application
                    _WaitFormClass.Initwork(0, 1, _OutlookApp.ActiveExplorer.Selection.Count)

                    If _OutlookApp.ActiveExplorer.Selection.Count > 0 Then
                        ' The Outlook selection is a COM collection indexed from 1, and items that
                        ' are not MailItems are skipped but still counted for progress.
                        For i As Long = 1 To _OutlookApp.ActiveExplorer.Selection.Count
                            Dim item As Object = _OutlookApp.ActiveExplorer.Selection.Item(i)
                            Dim Mail As Outlook.MailItem = TryCast(item, Outlook.MailItem)
                            If Mail IsNot Nothing Then
                                Dim saveFile As String = ""
                                Dim subject As String = ""

                                'Email file
                                If Mail.Subject IsNot Nothing Then
                                    ' Colons are removed and slashes become dashes; ToFileNamePart
                                    ' then replaces any remaining invalid characters with
                                    ' underscores. Example: subject "Re: offer 3/4" becomes "Re
                                    ' offer 3-4.msg" in the temp folder.
                                    subject = Mail.Subject.Replace(":", "")
                                    subject = subject.Replace("/", "-")
                                Else
                                    subject = "Nincs tárgy"
                                End If

                                saveFile = System.IO.Path.GetTempPath & ToFileNamePart(subject) & ".msg"
                                ' Collapses doubled backslashes in the built path into single
                                ' ones.
                                saveFile = saveFile.Replace("\\", "\")
                                ' The mail is saved as a .msg file so it can be loaded like any
                                ' other file and then deleted from the temp folder.
                                Mail.SaveAs(saveFile, Outlook.OlSaveAsType.olMSG)
                                If File.Exists(saveFile) Then
                                    Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                                    With _CRM_LeadsDocumentation
                                        .CRM_Leads = _Os.GetObject(Of CRM_Leads)(rowObject.CRM_Leads)
                                        .FileCreated = GetFileCreatedDate(saveFile)
                                        .FileModified = GetFileModifiedDate(saveFile)
                                        .File = LoadOtherFile(saveFile, New FileData(_Os.Session))
                                        .ShortName = .File.FileName
                                    End With
                                    File.Delete(saveFile)
                                End If
                            End If
                            _WaitFormClass.DoWork()
                        Next
                        _Os.CommitChanges()
                        _WaitFormClass.FinalWork()
                        ' Moves the Outlook explorer to another folder and back after the import;
                        ' this branch neither fills _Selection nor opens the popup.
                        SwitchOutlookPanes(_OutlookApp)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Closes the progress display when a failure stops a loop before its own FinalWork.
            _WaitFormClass.FinalWork()
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Runs after success, after failure and after the early Returns, so the opportunity
            ' list always reloads.
            Frame.GetController(Of SystemModule.RefreshController).RefreshAction.DoExecute()
        End Try
    End Sub
    ''' <summary>
    ''' After a drag has started, moving over the opportunity grid selects only the row under the
    ''' cursor.
    ''' </summary>
    Private Sub _ToDragGridControlCRM_Opportunities_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If _AllowSelect_CRM_Opportunities Then
            Dim view As XafGridView = TryCast(sender, XafGridView)
            view.ClearSelection()
            Dim hitInfo As GridHitInfo = view.CalcHitInfo(New System.Drawing.Point(e.X, e.Y))
            view.SelectRow(hitInfo.RowHandle)
        End If
    End Sub
    Private Sub CRM_Opportunities_ListView_CRM_Outlook_SelectionChanged(sender As Object, e As EventArgs)
    End Sub
#End Region
#Region "_ToDragGridControlCRM_LeadsDocumentation"
    ''' <summary>
    ''' Decides whether the documentation grid accepts a drop. On a non-empty list only data rows
    ''' accept it and the hovered row is remembered; on an empty list the drop is always accepted
    ''' and aimed at the master object.
    ''' </summary>
    Private Sub ToDragGridControlControlCRM_LeadsDocumentation_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If _ListView Is Nothing Then
            Return
        End If
        Dim targetGrid As GridControl = TryCast(sender, GridControl)
        Dim ghi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(targetGrid.MainView.CalcHitInfo(targetGrid.PointToClient(New System.Drawing.Point(e.X, e.Y))), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo)

        ' Counts rows in the view's collection; zero rows means there is no row to aim at, and the
        ' drop will use the master opportunity.
        If TryCast(_ListView.CollectionSource.Collection, DevExpress.ExpressApp.ProxyCollection).Count > 0 Then
            ' Verify whether the hovered row is the group row. 
            If _ToDragGridViewCRM_LeadsDocumentation.IsGroupRow(ghi.RowHandle) Then
                ' Expand a group row if it is collapsed. 
                _ToDragGridViewCRM_LeadsDocumentation.ExpandGroupRow(ghi.RowHandle)
            End If

            _ActSelection = Nothing
            ' Group rows and empty space refuse the drop. The grid's Tag marks the refusal for
            ' DragDrop, since the last DragOver state decides the outcome.
            If Not _ToDragGridViewCRM_LeadsDocumentation.IsDataRow(ghi.RowHandle) Then
                e.Effect = DragDropEffects.None
                _ToDragGridViewCRM_LeadsDocumentation.Tag = "NODROPCRM"
            ElseIf _ToDragGridViewCRM_LeadsDocumentation.IsDataRow(ghi.RowHandle) Then
                e.Effect = DragDropEffects.Copy
                _ToDragGridViewCRM_LeadsDocumentation.ClearSelection()
                _ToDragGridViewCRM_LeadsDocumentation.SelectRow(ghi.RowHandle)
                ' Reads back the row just selected so DragDrop can use it without hit testing
                ' again.
                _ActSelection = _ToDragGridViewCRM_LeadsDocumentation.GetRow(_ToDragGridViewCRM_LeadsDocumentation.GetSelectedRows(0))
                _ToDragGridViewCRM_LeadsDocumentation.Tag = ""
            End If
        Else
            ' Copy with no target row: DragDrop will set empty groups and take the lead from the
            ' master opportunity.
            _ActSelection = Nothing
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    ''' <summary>
    ''' Imports the dropped items as documentation records. They are placed beside the hovered
    ''' record, copying its RowGroup1, RowGroup2 and lead, or, on an empty list, under the master
    ''' opportunity's lead with empty groups. The progress display is closed in the Finally block.
    ''' </summary>
    Private Sub ToDragGridControlCRM_LeadsDocumentation_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Try
            ' A refusal recorded by DragOver cancels the drop and resets the marker for the next
            ' drag.
            If _ToDragGridViewCRM_LeadsDocumentation.Tag = "NODROPCRM" Then
                _ToDragGridViewCRM_LeadsDocumentation.Tag = ""
                Return
            End If
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If _ListView Is Nothing Then
                Return
            End If
            Dim targetGrid As GridControl = TryCast(sender, GridControl)
            Dim ghi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(targetGrid.MainView.CalcHitInfo(targetGrid.PointToClient(New System.Drawing.Point(e.X, e.Y))), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo)


            Dim rowObject As CRM_LeadsDocumentation = Nothing
            Dim rowOpportunities As CRM_Opportunities = Nothing
            Dim bDocum As Boolean = False

            ' The row remembered by DragOver wins; hit testing here is only a fallback when none
            ' was remembered on a non-empty list.
            If Not _ActSelection Is Nothing Then
                rowObject = TryCast(_ActSelection, CRM_LeadsDocumentation)
            Else
                If TryCast(_ListView.CollectionSource.Collection, DevExpress.ExpressApp.ProxyCollection).Count > 0 Then
                    If Not ghi.InRow OrElse Not ghi.InRowCell Then
                        Return
                    End If        ' Get the target GridView.

                    Dim tgv As GridView = CType(targetGrid.MainView, GridView)
                    If Not tgv.IsDataRow(ghi.RowHandle) Then
                        Return
                    End If
                    rowObject = TryCast(targetGrid.MainView.GetRow(ghi.RowHandle), CRM_LeadsDocumentation)
                Else
                    ' bDocum marks the empty-list case, where the master object of the nested list
                    ' is used instead of a row.
                    bDocum = True
                End If
            End If
            If rowObject Is Nothing And Not bDocum Then
                Return
            End If
            If rowObject Is Nothing Then
                ' The master object is used only if it is a CRM_Opportunities; otherwise it is
                ' Nothing and the next check ends the drop.
                rowOpportunities = TryCast(TryCast(_ListView.CollectionSource, PropertyCollectionSource).MasterObject, CRM_Opportunities)
            End If

            If rowObject Is Nothing And rowOpportunities Is Nothing Then Return
            ' New records are created in this view's object space and committed once after each
            ' loop.
            Dim _Os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim collection As ArrayList = CType(e.Data.GetData(GetType(ArrayList)), ArrayList)
            If collection IsNot Nothing Then
                _WaitFormClass.Initwork(0, 1, collection.Count)

                ' Only attachment and mail payloads are handled; an ArrayList of any other type
                ' creates nothing.
                If TypeOf collection(0) Is OutlookEMailAttachments Then
                    'Fájlok másolása windows fileoskból
                    For Each Li As OutlookEMailAttachments In collection
                        Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                        With _CRM_LeadsDocumentation
                            If Not rowObject Is Nothing Then
                                ' Groups and lead come from the hovered record, and the lead is
                                ' reloaded by Oid into this object space.
                                .RowGroup1 = rowObject.RowGroup1
                                .RowGroup2 = rowObject.RowGroup2
                                .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowObject.CRM_Leads.Oid)
                            Else
                                .RowGroup1 = ""
                                .RowGroup2 = ""
                                .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowOpportunities.CRM_Leads.Oid)
                            End If
                            .Status = eProductsDocumentationStatus.Folyamatban
                            ' The new record shares the attachment's FileData by key and sets its
                            ' FileName to the attachment's file name, so that name is saved on the
                            ' shared file record.
                            .File = _Os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.FileData)(Li.DocumentFileData.File.Oid)
                            .File.FileName = Li.DocumentFileData.File.FileName
                        End With
                        _WaitFormClass.DoWork()
                    Next
                    _Os.CommitChanges()

                ElseIf TypeOf collection(0) Is OutlookEMailIn Then
                    ' Each OutlookEMailIn is looked up in the MAPI namespace by its EntryID; Logon
                    ' uses the existing profile without showing a dialog.
                    Dim _MSOutlook As New Outlook.Application
                    Dim _MSOutlookMAPI As Outlook.NameSpace = _MSOutlook.GetNamespace("MAPI")
                    _MSOutlookMAPI.Logon(, , False, True)
                    For Each Act As OutlookEMailIn In collection
                        ' Entries that no longer resolve to a MailItem are skipped, but progress
                        ' still advances.
                        Dim mail As Outlook.MailItem = TryCast(_MSOutlookMAPI.GetItemFromID(Act.EntryID), Outlook.MailItem)
                        If mail Is Nothing Then
                            _WaitFormClass.DoWork()
                            Continue For
                        End If
                        Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                        With _CRM_LeadsDocumentation
                            If Not rowObject Is Nothing Then
                                .RowGroup1 = rowObject.RowGroup1
                                .RowGroup2 = rowObject.RowGroup2
                                .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowObject.CRM_Leads.Oid)
                            Else
                                .RowGroup1 = ""
                                .RowGroup2 = ""
                                .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowOpportunities.CRM_Leads.Oid)
                            End If

                            ' Every mail goes through the same fixed temp file name. It is read
                            ' into a new FileData, closed and deleted before the next mail, so the
                            ' fixed name is reused safely within the loop.
                            mail.SaveAs(IO.Path.GetTempPath & "EmailMessage.msg")
                            Dim fileStream As New FileStream(IO.Path.GetTempPath & "EmailMessage.msg", FileMode.Open)

                            .File = New DevExpress.Persistent.BaseImpl.FileData(_Os.Session)
                            .File.LoadFromStream("EmailMessage.msg", fileStream)
                            ' The stored file gets a fixed display name in place of the temp
                            ' file's name.
                            .File.FileName = "E-mail üzenet"

                            fileStream.Close()
                            If File.Exists(IO.Path.GetTempPath & "EmailMessage.msg") Then
                                File.Delete(IO.Path.GetTempPath & "EmailMessage.msg")
                            End If
                        End With
                        _WaitFormClass.DoWork()
                    Next
                    _Os.CommitChanges()
                End If
            Else
                ' Windows file drops follow the same pattern as on the opportunity grid, plus the
                ' documentation Status and the target's groups.
                If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                    Dim myFiles As Object = e.Data.GetData(DataFormats.FileDrop)

                    If (Not (myFiles) Is Nothing) Then
                        'Fájlok másolása windows fileoskból
                        _WaitFormClass.Initwork(0, 1, TryCast(myFiles, String()).Length)
                        For Each FullFileName As String In myFiles
                            ' Only paths that exist as files become records; other paths still
                            ' advance progress.
                            If File.Exists(FullFileName) Then
                                Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                                With _CRM_LeadsDocumentation
                                    If Not rowObject Is Nothing Then
                                        .RowGroup1 = rowObject.RowGroup1
                                        .RowGroup2 = rowObject.RowGroup2
                                        .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowObject.CRM_Leads.Oid)
                                    Else
                                        .RowGroup1 = ""
                                        .RowGroup2 = ""
                                        .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowOpportunities.CRM_Leads.Oid)
                                    End If
                                    .Status = eProductsDocumentationStatus.Folyamatban
                                    .FileCreated = GetFileCreatedDate(FullFileName)
                                    .FileModified = GetFileModifiedDate(FullFileName)
                                    ' Unlike the opportunity drop, ShortName is not filled here.
                                    .File = LoadOtherFile(FullFileName, New FileData(_Os.Session))
                                End With
                            End If
                            _WaitFormClass.DoWork()
                        Next
                        _Os.CommitChanges()
                    End If
                ElseIf e.Data.GetDataPresent("FileGroupDescriptor") Then
                    ' Outlook window drags are read from the active explorer's selection, with
                    ' each mail saved to a temp .msg and imported like a file.
                    Dim _OutlookApp As New Outlook.Application
                    _WaitFormClass.Initwork(0, 1, _OutlookApp.ActiveExplorer.Selection.Count)

                    If _OutlookApp.ActiveExplorer.Selection.Count > 0 Then
                        For i As Long = 1 To _OutlookApp.ActiveExplorer.Selection.Count
                            Dim item As Object = _OutlookApp.ActiveExplorer.Selection.Item(i)
                            Dim Mail As Outlook.MailItem = TryCast(item, Outlook.MailItem)
                            If Mail IsNot Nothing Then
                                Dim saveFile As String = ""
                                Dim subject As String = ""

                                'Email file
                                If Mail.Subject IsNot Nothing Then
                                    subject = Mail.Subject.Replace(":", "")
                                    subject = subject.Replace("/", "-")
                                Else
                                    subject = "Nincs tárgy"
                                End If

                                ' Same subject-to-file-name cleanup as in the opportunity drop, so
                                ' the example there applies.
                                saveFile = System.IO.Path.GetTempPath & ToFileNamePart(subject) & ".msg"
                                saveFile = saveFile.Replace("\\", "\")
                                Mail.SaveAs(saveFile, Outlook.OlSaveAsType.olMSG)
                                If File.Exists(saveFile) Then
                                    Dim _CRM_LeadsDocumentation As New CRM_LeadsDocumentation(_Os.Session)
                                    With _CRM_LeadsDocumentation
                                        If Not rowObject Is Nothing Then
                                            .RowGroup1 = rowObject.RowGroup1
                                            .RowGroup2 = rowObject.RowGroup2
                                            .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowObject.CRM_Leads.Oid)
                                        Else
                                            .RowGroup1 = ""
                                            .RowGroup2 = ""
                                            .CRM_Leads = _Os.GetObjectByKey(Of CRM_Leads)(rowOpportunities.CRM_Leads.Oid)
                                        End If
                                        .Status = eProductsDocumentationStatus.Folyamatban
                                        .FileCreated = GetFileCreatedDate(saveFile)
                                        .FileModified = GetFileModifiedDate(saveFile)
                                        .File = LoadOtherFile(saveFile, New FileData(_Os.Session))
                                    End With
                                    File.Delete(saveFile)
                                End If
                            End If
                            _WaitFormClass.DoWork()
                        Next
                        _Os.CommitChanges()
                        _WaitFormClass.FinalWork()
                        ' Same Outlook folder round trip as after the opportunity drop.
                        SwitchOutlookPanes(_OutlookApp)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Closes the progress display on every exit, including the early Returns and failures.
            _WaitFormClass.FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Same row-follow selection as on the opportunity grid, for the documentation grid while a
    ''' drag is under way.
    ''' </summary>
    Private Sub ToDragGridView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If _AllowSelect_CRM_Opportunities Then
            Dim view As XafGridView = TryCast(sender, XafGridView)
            view.ClearSelection()
            Dim hitInfo As GridHitInfo = view.CalcHitInfo(New System.Drawing.Point(e.X, e.Y))
            view.SelectRow(hitInfo.RowHandle)
        End If
    End Sub

    ''' <summary>
    ''' Builds the popup shown after opportunity drops: a new ChangeFileAttachment_PopUp object in
    ''' its own object space, shown in its detail view.
    ''' </summary>
    Private Sub aDragDrop_CRM_Change_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDragDrop_CRM_Change.CustomizePopupWindowParams
        Try

            Dim os As XPObjectSpace = Application.CreateObjectSpace
            Dim _ShareData As ChangeFileAttachment_PopUp = os.CreateObject(Of ChangeFileAttachment_PopUp)
            e.View = Application.CreateDetailView(os, "ChangeFileAttachment_PopUp_DetailView", True, _ShareData)
            ' The Tag labels the popup view.
            e.View.Tag = "aCRM_LeadsDocumentation_ChangeGroup"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Applies the popup's choices to each documentation record listed in _Selection. Each field
    ''' changes only when its Change flag is ticked, and all changes are saved in one commit in a
    ''' fresh object space.
    ''' </summary>
    Private Sub aDragDrop_CRM_Change_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aDragDrop_CRM_Change.Execute

        Try
            Dim _Os As XPObjectSpace = Application.CreateObjectSpace
            ' The popup view shows the single parameter object created in
            ' CustomizePopupWindowParams, so item 0 is that object.
            Dim _Poup As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            Dim rowObject As CRM_Opportunities = _Os.GetObject(Of CRM_Opportunities)(TryCast(View.SelectedObjects(0), CRM_Opportunities))

            _WaitFormClass.Initwork(1, 1, _Selection.Count)
            For Each act As CRM_LeadsDocumentation In _Selection
                ' The records in _Selection were committed through the view's object space, so
                ' each one is reloaded into this object space before editing.
                Dim _act As CRM_LeadsDocumentation = _Os.GetObject(Of CRM_LeadsDocumentation)(act)
                If _Poup.ChangeRowGroup1 = True Then _act.RowGroup1 = _Poup.RowGroup1
                If _Poup.ChangeRowGroup2 = True Then _act.RowGroup2 = _Poup.RowGroup2
                If _Poup.ChangeStatus = True Then _act.Status = _Poup.Status

                _WaitFormClass.DoWork()
            Next
            _Os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            _WaitFormClass.FinalWork()
            ' Empties the list after every run, successful or not, so a later popup cannot re-edit
            ' old records.
            _Selection.Clear()
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Reads the file at the given path into the supplied FileData and returns that same object.
    ''' The stored name is the bare file name, for example C:\Docs\offer.pdf is stored as offer.pdf.
    ''' </summary>
    Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData
        Dim fileStream As New FileStream(_ActFile, IO.FileMode.Open, IO.FileAccess.Read)
        Dim Sr As New StreamReader(fileStream)

        ' Starts from the beginning of the stream before LoadFromStream reads it.
        fileStream.Seek(0, SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, fileStream)
        ' LoadFromStream was given the full path, so FileName is overwritten with the name part
        ' only.
        _FileData.FileName = IO.Path.GetFileName(_ActFile)

        Sr.Close()
        fileStream.Close()
        Return _FileData
    End Function
    ''' <summary>
    ''' Replaces every character that is invalid in file names with an underscore, for example a
    ''' subject containing ? or * gets underscores there.
    ''' </summary>
    Private Function ToFileNamePart(ByVal _Name As String) As String
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            _Name = _Name.Replace(c, "_"c)
        Next
        Return _Name
    End Function
    ''' <summary>
    ''' Returns the file's creation time in local time.
    ''' </summary>
    Private Function GetFileCreatedDate(ByVal _ActFile As String) As DateTime
        Return IO.File.GetCreationTime(_ActFile)
    End Function
    ''' <summary>
    ''' Returns the file's last write time in local time.
    ''' </summary>
    Private Function GetFileModifiedDate(ByVal _ActFile As String) As DateTime
        Return IO.File.GetLastWriteTime(_ActFile)
    End Function
    ''' <summary>
    ''' Moves the active Outlook explorer to another folder and back again, waiting one second after
    ''' each change. Errors are ignored, and the explorer and application COM references are
    ''' released at the end.
    ''' </summary>
    Public Sub SwitchOutlookPanes(_OL As Outlook.Application)
        Dim XPBar As Outlook.Explorer = _OL.ActiveExplorer
        Try
            If _OL IsNot Nothing And XPBar IsNot Nothing Then
                Dim XPBarFolder As Outlook.MAPIFolder = XPBar.CurrentFolder
                Dim XPBarNameSpace As Outlook.NameSpace = _OL.GetNamespace("MAPI")
                ' Folder collections are indexed from 1. The target is the last subfolder of the
                ' first top-level folder, or its first subfolder when the current folder already
                ' has the last one's name. Example: with 5 subfolders, Folders(5) is chosen unless
                ' the current folder has that name, in which case Folders(1) is chosen.
                If XPBarNameSpace.Folders(1) IsNot Nothing Then
                    If XPBarNameSpace.Folders(1).Folders.Count > 0 Then
                        If XPBarNameSpace.Folders(1).Folders(XPBarNameSpace.Folders(1).Folders.Count) IsNot Nothing Then
                            If XPBarNameSpace.Folders(1).Folders(XPBarNameSpace.Folders(1).Folders.Count).Name <> XPBarFolder.Name Then
                                XPBar.CurrentFolder = XPBarNameSpace.Folders(1).Folders(XPBarNameSpace.Folders(1).Folders.Count)
                            Else
                                XPBar.CurrentFolder = XPBarNameSpace.Folders(1).Folders(1)
                            End If
                        End If
                    End If
                End If
                System.Threading.Thread.Sleep(1000)
                ' Returns the explorer to the folder it showed before the switch.
                XPBar.CurrentFolder = XPBarFolder ' Cast back to original
                System.Threading.Thread.Sleep(1000)
            End If
        Catch ex As Exception
        Finally
            ' Releases the runtime's COM references so the Outlook objects created for this drop
            ' are not held by the process.
            If System.Runtime.InteropServices.Marshal.IsComObject(XPBar) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(XPBar)
            If System.Runtime.InteropServices.Marshal.IsComObject(_OL) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_OL)
        End Try
    End Sub
End Class
'-------------------------------------------------------
