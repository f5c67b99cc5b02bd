' Lets users drag email attachments, files from the file system, or mail items selected in Outlook
' onto two grids, and turns each dropped item into a CustomersFileAttachment for a customer.
' OnViewControlsCreated checks the current view id and hooks mouse handlers on the
' email-attachment grid, which acts as the drag source, and drag handlers on the customer grid and
' the customer-attachment grid, which act as drop targets. The shared _Selection list first
' mirrors the attachment grid's selection and is handed to DoDragDrop. After a drop on the
' customer grid it holds the newly created attachments, which the aDragDrop_CRM_Customer_Change
' popup then edits and clears. Each drop handler tries three sources in a fixed order: an
' ArrayList payload, then a FileDrop path list, then the active Outlook explorer selection. Each
' drop is committed through the view's XPObjectSpace.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraEditors
Imports Microsoft.Office.Interop.Outlook
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Xpo
Imports System.Threading
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.FileAttachments.Win
Imports DevExpress.ExpressApp.CloneObject
Imports AlroNix.[Module]
Public Class DragAndDropCRMOutlookCustomers_VC


    ''' <summary>
    ''' Re-entry flag for the Outlook branch of both drop handlers. It is set to False while mail
    ''' items are being saved and imported, so a drop that arrives during that work skips the
    ''' Outlook branch. It is set back to True when the branch ends.
    ''' </summary>
    Private _CanEmailDrop As Boolean = True
    ''' <summary>
    ''' Shared list. While dragging it holds the selected email attachments, since the
    ''' SelectionChanged handler refills it. After a customer-grid drop it holds the
    ''' CustomersFileAttachment objects just created. The popup's Execute handler reads it and then
    ''' empties it.
    ''' </summary>
    Private _Selection As ArrayList = New ArrayList()
    ''' <summary>
    ''' Set by the attachment grid's DragOver to the data row under the pointer, or to Nothing when
    ''' the pointer is over no data row. The matching DragDrop uses it as the target before falling
    ''' back to its own hit test.
    ''' </summary>
    Private _ActSelection As Object
    Private _DoDragGridControl As GridControl
    Private _DoDragGridView As GridView
    Private _DoDragGridControlOutlookEMailAttachments As GridControl
    Private _DoDragGridViewOutlookEMailAttachments As GridView
    Private _ToDragGridControl As GridControl
    Private _ToDragGridView As GridView
    Private _ToDragGridControlCustomers As GridControl
    Private _ToDragGridViewCustomers As GridView
    Private _ToDragGridViewCustomersFileAttachment As GridView
    Private _ToDragGridControlCustomersFileAttachment As GridControl
    ''' <summary>
    ''' Hit info recorded on a left mouse-down inside a row. MouseMove starts a drag only while this
    ''' is set, and clears it once the drag has been started.
    ''' </summary>
    Private downHitInfo As GridHitInfo = Nothing
    ''' <summary>
    ''' Progress helper. The drop and popup handlers call Initwork with a total, DoWork once per
    ''' item, and FinalWork at the end.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Runs for every view this controller is attached to and configures only the three list views
    ''' it recognises by id. Drag and drop therefore works only while those views' grids exist.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "OutlookEMailIn_OutlookEMailAttachments_ListView" Then
            ' SetItemValue with an empty key and False deactivates the standard file-attachment
            ' list controller and OutlookEmailVC's attach action for this view.
            Frame.GetController(Of FileAttachmentListViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of OutlookEmailVC).aAttachFile.Active.SetItemValue("", False)
            Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _DoDragGridViewOutlookEMailAttachments = TryCast(_ActListView.Editor, GridListEditor).GridView
            ' With MouseUp, in-place editors open only when the button is released. A mouse-down
            ' on a cell can therefore arm a drag instead of starting an edit.
            _DoDragGridViewOutlookEMailAttachments.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp
            _DoDragGridControlOutlookEMailAttachments = _DoDragGridViewOutlookEMailAttachments.GridControl
            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseDown, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown
            AddHandler _DoDragGridViewOutlookEMailAttachments.MouseMove, AddressOf DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove
            ' Keeps _Selection equal to the view's selected objects, because that list is what
            ' MouseMove passes to DoDragDrop.
            AddHandler View.SelectionChanged, AddressOf OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged
        End If
        If View.Id = "Customers_ListView_CRM_Outlook" Then
            Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewCustomers = TryCast(_ActListView.Editor, GridListEditor).GridView
            _ToDragGridControlCustomers = _ToDragGridViewCustomers.GridControl
            ' Only DragOver and DragDrop are hooked. The grid's AllowDrop setting must already
            ' permit drops for these events to fire.
            AddHandler _ToDragGridControlCustomers.DragOver, AddressOf ToDragGridControlCustomers_DragOver
            AddHandler _ToDragGridControlCustomers.DragDrop, AddressOf ToDragGridControlCustomers_DragDrop
        End If
        If View.Id = "Customers_CustomersFileAttachment_ListView" Then
            ' Stops objects from being created, cloned, attached or linked through the usual
            ' actions in this nested view. Dragging items onto it remains available.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of FileAttachmentListViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            _ToDragGridViewCustomersFileAttachment = TryCast(_ActListView.Editor, GridListEditor).GridView
            _ToDragGridControlCustomersFileAttachment = _ToDragGridViewCustomersFileAttachment.GridControl
            AddHandler _ToDragGridControlCustomersFileAttachment.DragOver, AddressOf ToDragGridControlCustomersFileAttachment_DragOver

            AddHandler _ToDragGridControlCustomersFileAttachment.DragDrop, AddressOf ToDragGridControlCustomersFileAttachment_DragDrop

        End If

    End Sub

    ''' <summary>
    ''' Opens the file read-only and loads its whole content into the given FileData through
    ''' LoadFromStream. It then sets FileName to the bare name, so "C:\Temp\offer.pdf" becomes
    ''' "offer.pdf", and returns the same instance. A missing or locked file throws here, and the
    ''' error reaches the caller.
    ''' </summary>
    Private Function LoadOtherFile(_ActFile As String, _FileData As FileData) As FileData

        Dim inputStream As FileStream = New FileStream(_ActFile, FileMode.Open, FileAccess.Read)
        Dim streamReader As StreamReader = New StreamReader(inputStream)
        ' Rewinds the stream to its start so LoadFromStream reads the content from the first byte.
        inputStream.Seek(0, SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, inputStream)
        _FileData.FileName = Path.GetFileName(_ActFile)
        streamReader.Close()
        inputStream.Close()
        Return _FileData
    End Function
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim _ActView As GridView = TryCast(sender, GridView)
        ' Clearing first means a click outside a row, or with the wrong button, leaves no armed
        ' drag from an earlier click.
        downHitInfo = Nothing
        Dim hitInfo As GridHitInfo = _ActView.CalcHitInfo(New Point(e.X, e.Y))

        ' Any held modifier, such as Ctrl or Shift, leaves the drag unarmed, so modifier clicks
        ' keep working for multi-row selection.
        If Control.ModifierKeys <> Keys.None Then
            Return
        End If

        ' Arms a drag only for a left click inside a row that is not on the row edge.
        If e.Button = MouseButtons.Left AndAlso hitInfo.InRow AndAlso hitInfo.HitTest <> GridHitTest.RowEdge Then
            downHitInfo = hitInfo
        End If

    End Sub
    ''' <summary>
    ''' Starts the drag only after the pointer leaves a rectangle of SystemInformation.DragSize
    ''' centred on the mouse-down point. With a 4x4 drag size and a press at (100,50), the rectangle
    ''' spans 98..102 by 48..52, so a move to (103,50) starts the drag.
    ''' </summary>
    Private Sub DoDragGridViewOutlookEMailAttachments_MouseDown_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim _ActView As GridView = TryCast(sender, GridView)
        If e.Button = MouseButtons.Left AndAlso downHitInfo IsNot Nothing Then
            Dim dragSize As Size = SystemInformation.DragSize
            Dim dragRect As New System.Drawing.Rectangle(New Point(CInt(downHitInfo.HitPoint.X - dragSize.Width / 2), _
                CInt(downHitInfo.HitPoint.Y - dragSize.Height / 2)), dragSize)


            If Not dragRect.Contains(New Point(e.X, e.Y)) Then
                ' DoDragDrop passes the _Selection list object as the payload and does not return
                ' until the drop ends. Clearing downHitInfo afterwards stops a further move from
                ' starting a second drag.
                _ActView.GridControl.DoDragDrop(_Selection, DragDropEffects.All)
                downHitInfo = Nothing
            End If
        End If

    End Sub

    Private Sub OutlookEMailIn_OutlookEMailAttachments_ListView_SelectionChanged(sender As Object, e As EventArgs)

        _Selection.Clear()
        _Selection.AddRange(View.SelectedObjects)


    End Sub
    ''' <summary>
    ''' Offers Copy on every pass, even over empty space, because the drop handler checks the row
    ''' itself. Hovering expands group rows, so customers inside a group become reachable. Hovering
    ''' a data row makes it the only selected row, which marks the target.
    ''' </summary>
    Private Sub ToDragGridControlCustomers_DragOver(sender As Object, e As DragEventArgs)
        e.Effect = DragDropEffects.Copy
        Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If _ActListView Is Nothing Then Return
        Dim _Grid As GridControl = TryCast(sender, GridControl)
        Dim pt As Point = _Grid.PointToClient(New Point(e.X, e.Y))
        Dim info As GridHitInfo = CType(_Grid.MainView.CalcHitInfo(pt), GridHitInfo)
        If _ToDragGridViewCustomers.IsGroupRow(info.RowHandle) Then
            _ToDragGridViewCustomers.ExpandGroupRow(info.RowHandle)
        End If

        If _ToDragGridViewCustomers.IsDataRow(info.RowHandle) Then
            _ToDragGridViewCustomers.ClearSelection()
            _ToDragGridViewCustomers.SelectRow(info.RowHandle)
        End If


    End Sub

    ''' <summary>
    ''' Builds attachments for the customer row under the drop point. On success it commits the
    ''' changes and opens the aDragDrop_CRM_Customer_Change popup, which edits the new attachments
    ''' held in _Selection.
    ''' </summary>
    Private Sub ToDragGridControlCustomers_DragDrop(sender As Object, e As DragEventArgs)

        Try

            Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
            If _ActListView Is Nothing Then Return

            Dim _Grid As GridControl = TryCast(sender, GridControl)
            Dim pt As Point = _Grid.PointToClient(New Point(e.X, e.Y))
            Dim info As GridHitInfo = CType(_Grid.MainView.CalcHitInfo(pt), GridHitInfo)
            ' Drops outside a data row, such as on a group row, a header or empty space, do
            ' nothing.
            If info.InRow OrElse info.InRowCell Then

                If (CType(_Grid.MainView, GridView)).IsDataRow(info.RowHandle) Then


                    Dim _ActCustomers As Customers = _Grid.MainView.GetRow(info.RowHandle)
                    If _ActCustomers Is Nothing Then Return

                    Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
                    ' This payload is present only when the drag carried an ArrayList, as the
                    ' email-attachment grid's drag does.
                    Dim _ActSelection As ArrayList = e.Data.GetData(GetType(ArrayList))
                    If Not _ActSelection Is Nothing Then
                        ' Only the first element's type is tested. An ArrayList of other objects
                        ' throws InvalidCastException, which the first Catch turns into a fixed
                        ' error message.
                        Dim _ActOutlookEMailAttachments = TryCast(_ActSelection(0), OutlookEMailAttachments)
                        If _ActOutlookEMailAttachments Is Nothing Then
                            Throw New InvalidCastException()
                        End If
                        _WaitFormClass.Initwork(0, 1, _ActSelection.Count)
                        _Selection.Clear()
                        ' Each element is cast to the type of the variable declared above. Each
                        ' one yields a new attachment linked to the target customer.
                        For Each _ActOutlookEMailAttachments In _ActSelection
                            Dim _NewCustomersFileAttachment = New CustomersFileAttachment(_objectSpace.Session)
                            With _NewCustomersFileAttachment
                                .Customers = _objectSpace.GetObject(_ActCustomers)
                                ' GetObject fetches the email attachment's existing FileData into
                                ' this object space, so the new record points at that same stored
                                ' file rather than a copy. The file name is then set again from
                                ' the source.
                                .File = _objectSpace.GetObject(_ActOutlookEMailAttachments.DocumentFileData.File)
                                .File.FileName = _ActOutlookEMailAttachments.DocumentFileData.File.FileName

                            End With
                            ' Marks the source email as read and qualified once any of its
                            ' attachments has been assigned.
                            _ActOutlookEMailAttachments.OutlookEMailIn.IsReaded = True
                            _ActOutlookEMailAttachments.OutlookEMailIn.Qualified = True
                            _Selection.Add(_NewCustomersFileAttachment)
                            _WaitFormClass.DoWork()
                        Next _ActOutlookEMailAttachments
                        _objectSpace.CommitChanges()
                        _WaitFormClass.FinalWork()
                        Dim aPopUpWindowHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookCustomers_VC).aDragDrop_CRM_Customer_Change)
                        aPopUpWindowHelper.ShowPopupWindow()
                    Else
                        ' FileDrop data is a string array of paths, so its Length sets the
                        ' progress total.
                        Dim _ActFileList = e.Data.GetData(DataFormats.FileDrop)
                        If Not _ActFileList Is Nothing Then
                            _WaitFormClass.Initwork(0, 1, CType(_ActFileList, String()).Length)
                            _Selection.Clear()
                            For Each _ActOutLookAttachment In CType(_ActFileList, System.Collections.IEnumerable)
                                Dim _ActFile As String = _ActOutLookAttachment
                                ' Paths that are not existing files, such as dropped folders, are
                                ' skipped. They still advance the progress counter so it reaches
                                ' the total.
                                If File.Exists(_ActFile) Then
                                    Dim _NewCustomersAttachment = New CustomersFileAttachment(_objectSpace.Session)
                                    With _NewCustomersAttachment
                                        .Customers = _objectSpace.GetObject(_ActCustomers)
                                        .Status = eProductsDocumentationStatus.Removed
                                        .File = LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(_objectSpace.Session))
                                        .ShortName = .File.FileName
                                        .FileCreated = GetFileCreatedDate(_ActFile)
                                        .FileModified = GetFileModifiedDate(_ActFile)
                                    End With
                                    _Selection.Add(_NewCustomersAttachment)
                                End If
                                _WaitFormClass.DoWork()
                            Next
                            _objectSpace.CommitChanges()
                            _WaitFormClass.FinalWork()
                            Dim aPopUpWindowHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookCustomers_VC).aDragDrop_CRM_Customer_Change)
                            aPopUpWindowHelper.ShowPopupWindow()
                        Else


                            ' Reached when the drag carried neither an ArrayList nor file paths.
                            ' The code then ignores the dragged data and reads the active Outlook
                            ' explorer's current selection through COM.
                            If _CanEmailDrop Then
                                _CanEmailDrop = False
                                Dim m_olApp As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.Application
                                _WaitFormClass.Initwork(0, 1, m_olApp.ActiveExplorer.Selection.Count())
                                If m_olApp.ActiveExplorer.Selection.Count() > 0 Then
                                    ' The Outlook Selection collection is 1-based, so the loop
                                    ' runs from 1 to Count inclusive.
                                    For I As Long = 1 To m_olApp.ActiveExplorer.Selection.Count()
                                        _ActFileList = m_olApp.ActiveExplorer.Selection(I)
                                        Dim objFile As String
                                        Dim oMailItem As Microsoft.Office.Interop.Outlook.MailItem
                                        oMailItem = CType(_ActFileList, Microsoft.Office.Interop.Outlook.MailItem)
                                        If Not oMailItem Is Nothing Then
                                            'The object has been cast
                                            'successfully. It can be used now.
                                            Dim fileName As String = ""

                                            objFile = ""
                                            If Not oMailItem.Subject Is Nothing Then
                                                ' Builds a temp file name from the subject. Colons
                                                ' are removed, slashes become hyphens, and any other
                                                ' invalid character becomes an underscore. "Re:
                                                ' Q1/Q2 plan" becomes "Re Q1-Q2 plan.msg" in the
                                                ' temp folder. A missing subject gets a fixed
                                                ' fallback name.
                                                fileName = oMailItem.Subject.Replace(":", "")
                                                fileName = fileName.Replace("/", "-")
                                                fileName = ToValidFileName(fileName)
                                            Else
                                                fileName = "Nincs tárgy"
                                            End If
                                            objFile = Path.GetTempPath & fileName & ".msg"
                                            ' Collapses any doubled backslash in the assembled
                                            ' path into a single one.
                                            objFile = objFile.Replace("\\", "\")
                                            ' Saves the mail item as an .msg file, so it can be
                                            ' loaded like any other dropped file.
                                            oMailItem.SaveAs(objFile, OlSaveAsType.olMSG)

                                            If File.Exists(objFile) Then
                                                Dim _NewCustomersAttachment = New CustomersFileAttachment(_objectSpace.Session)
                                                With _NewCustomersAttachment
                                                    .Customers = _objectSpace.GetObject(_ActCustomers)
                                                    .Status = eProductsDocumentationStatus.Removed
                                                    .File = LoadOtherFile(objFile, New FileData(_objectSpace.Session))
                                                    ' Stores the sender's display name as ShortName and
                                                    ' the subject as Description. FileCreated comes from
                                                    ' the item's CreationTime, and FileModified is the
                                                    ' moment SaveAs wrote the temp file.
                                                    .ShortName = oMailItem.Sender.Name
                                                    .FileCreated = oMailItem.CreationTime
                                                    .FileModified = GetFileModifiedDate(objFile)
                                                    .Description = oMailItem.Subject
                                                End With
                                                _Selection.Add(_NewCustomersAttachment)
                                                ' The content already sits in FileData, so the temp
                                                ' copy is removed. A later item with the same
                                                ' subject would otherwise produce the same path.
                                                File.Delete(objFile)
                                            End If
                                        End If
                                        _WaitFormClass.DoWork()
                                    Next
                                    _objectSpace.CommitChanges()
                                    _WaitFormClass.FinalWork()
                                    ' SwitchOutlookPanes releases m_olApp, so the Outlook
                                    ' application object must not be used after this call.
                                    SwitchOutlookPanes(m_olApp)
                                    Dim aPopUpWindowHelper = New PopupWindowShowActionHelper(Frame.GetController(Of DragAndDropCRMOutlookCustomers_VC).aDragDrop_CRM_Customer_Change)
                                    aPopUpWindowHelper.ShowPopupWindow()
                                End If
                            End If
                            _CanEmailDrop = True

                        End If
                    End If
                End If
            End If
        Catch ex As InvalidCastException
            ' Shows a fixed message for a payload that could not be cast.
            MsgBox("Ügyfélhez nem lehet e-mailt rendeleni!", MsgBoxStyle.OkOnly, "Hiba!")

        Catch ex As Exception
            ' All other failures show the exception text under a localized caption. Changes made
            ' before the failure are not committed by this handler.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))


        End Try

    End Sub


    ''' <summary>
    ''' The drop target here is a specific attachment row whose groups and customer the new items
    ''' inherit. Drops are refused over anything that is not a data row.
    ''' </summary>
    Private Sub ToDragGridControlCustomersFileAttachment_DragOver(sender As Object, e As DragEventArgs)
        Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If _ActListView Is Nothing Then Return
        Dim _Grid As GridControl = TryCast(sender, GridControl)
        Dim pt As Point = _Grid.PointToClient(New Point(e.X, e.Y))
        Dim info As GridHitInfo = CType(_Grid.MainView.CalcHitInfo(pt), GridHitInfo)
        If _ToDragGridViewCustomersFileAttachment.IsGroupRow(info.RowHandle) Then
            _ToDragGridViewCustomersFileAttachment.ExpandGroupRow(info.RowHandle)
        End If


        ' Reset on every DragOver, so only the row under the pointer at the last DragOver can
        ' become the drop target.
        _ActSelection = Nothing
        If Not _ToDragGridViewCustomersFileAttachment.IsDataRow(info.RowHandle) Then
            e.Effect = DragDropEffects.None
            ' Records the refusal on the grid view's Tag, because DragDrop checks the Tag rather
            ' than repeating the test.
            _ToDragGridViewCustomersFileAttachment.Tag = "NODROP"
            Return
        Else
            If _ToDragGridViewCustomersFileAttachment.IsDataRow(info.RowHandle) Then
                e.Effect = DragDropEffects.Copy
                _ToDragGridViewCustomersFileAttachment.ClearSelection()
                _ToDragGridViewCustomersFileAttachment.SelectRow(info.RowHandle)
                ' Stores the row object now selected, the one under the pointer, as the target for
                ' the coming DragDrop.
                _ActSelection = _ToDragGridViewCustomersFileAttachment.GetRow(_ToDragGridViewCustomersFileAttachment.GetSelectedRows()(0))
                _ToDragGridViewCustomersFileAttachment.Tag = ""
            End If

        End If

    End Sub

    Private Sub ToDragGridControlCustomersFileAttachment_DragDrop(sender As Object, e As DragEventArgs)


        ' A refused position from the last DragOver ends the drop here. The Tag is reset so the
        ' next drag starts clean.
        If _ToDragGridViewCustomersFileAttachment.Tag = "NODROP" Then
            _ToDragGridViewCustomersFileAttachment.Tag = ""
            Exit Sub
        End If
        Dim _ActListView As DevExpress.ExpressApp.ListView = TryCast(View, DevExpress.ExpressApp.ListView)
        If _ActListView Is Nothing Then Return

        Dim _Grid As GridControl = TryCast(sender, GridControl)
        Dim pt As Point = _Grid.PointToClient(New Point(e.X, e.Y))
        Dim info As GridHitInfo = CType(_Grid.MainView.CalcHitInfo(pt), GridHitInfo)
        Dim _ActCustomersFileAttachment As CustomersFileAttachment = Nothing
        ' Prefers the row that DragOver stored. Hit testing at the drop point is used only when
        ' that row is missing.
        If _ActSelection IsNot Nothing Then
            _ActCustomersFileAttachment = _ActSelection
        Else

            If info.InRow OrElse info.InRowCell Then
                If (CType(_Grid.MainView, GridView)).IsDataRow(info.RowHandle) Then
                    _ActCustomersFileAttachment = _Grid.MainView.GetRow(info.RowHandle)
                End If
            Else
                Return
            End If
        End If

        If _ActCustomersFileAttachment Is Nothing Then Return

        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _DroppedSelection As ArrayList = e.Data.GetData(GetType(ArrayList))
        If Not _DroppedSelection Is Nothing Then
            _WaitFormClass.Initwork(0, 1, _DroppedSelection.Count)
            ' Each dragged email attachment becomes a new record in the target row's
            ' RowGroup1/RowGroup2 for the same customer. It reuses the email attachment's
            ' FileData, as in the customer-grid drop. Unlike that drop, no popup follows.
            For Each _ActOutlookEMailAttachments As OutlookEMailAttachments In _DroppedSelection
                Dim _NewCustomersFileAttachment = New CustomersFileAttachment(_objectSpace.Session)
                With _NewCustomersFileAttachment
                    .RowGroup1 = _ActCustomersFileAttachment.RowGroup1
                    .RowGroup2 = _ActCustomersFileAttachment.RowGroup2
                    .Status = eProductsDocumentationStatus.Removed
                    .Customers = _objectSpace.GetObject(_ActCustomersFileAttachment.Customers)
                    .File = _objectSpace.GetObject(_ActOutlookEMailAttachments.DocumentFileData.File)
                    .File.FileName = _ActOutlookEMailAttachments.DocumentFileData.File.FileName
                End With
                _ActOutlookEMailAttachments.OutlookEMailIn.IsReaded = True
                _ActOutlookEMailAttachments.OutlookEMailIn.Qualified = True
                _WaitFormClass.DoWork()
            Next _ActOutlookEMailAttachments
            _objectSpace.CommitChanges()
            _WaitFormClass.FinalWork()

        Else
            Dim _ActFileList = e.Data.GetData(DataFormats.FileDrop)
            If Not _ActFileList Is Nothing Then
                _WaitFormClass.Initwork(0, 1, CType(_ActFileList, String()).Length)
                For Each _ActOutLookAttachment In CType(_ActFileList, System.Collections.IEnumerable)
                    Dim _ActFile As String = _ActOutLookAttachment
                    ' Existing files only. Each one is loaded into a new FileData and named after
                    ' the file, and its dates come from the file system.
                    If File.Exists(_ActFile) Then
                        Dim _NewCustomersAttachment = New CustomersFileAttachment(_objectSpace.Session)
                        With _NewCustomersAttachment
                            .RowGroup1 = _ActCustomersFileAttachment.RowGroup1
                            .RowGroup2 = _ActCustomersFileAttachment.RowGroup2
                            .Status = eProductsDocumentationStatus.Removed
                            .Customers = _objectSpace.GetObject(_ActCustomersFileAttachment.Customers)
                            .File = LoadOtherFile(_ActFile, New DevExpress.Persistent.BaseImpl.FileData(_objectSpace.Session))
                            .ShortName = .File.FileName
                            .FileCreated = GetFileCreatedDate(_ActFile)
                            .FileModified = GetFileModifiedDate(_ActFile)
                        End With
                    End If
                    _WaitFormClass.DoWork()
                Next
                _objectSpace.CommitChanges()
                _WaitFormClass.FinalWork()
            Else
                ' Same Outlook fallback as the customer-grid drop, guarded by the same flag. Here
                ' the temp name keeps at most 16 characters.
                If _CanEmailDrop Then
                    _CanEmailDrop = False

                    Dim m_olApp As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.Application
                    If m_olApp.ActiveExplorer.Selection.Count() > 0 Then
                        _WaitFormClass.Initwork(0, 1, m_olApp.ActiveExplorer.Selection.Count())
                        Dim lNumItems As Integer = m_olApp.ActiveExplorer.Selection.Count()
                        For I As Integer = 1 To lNumItems
                            Dim objFile As String
                            Dim oMailItem As Microsoft.Office.Interop.Outlook.MailItem
                            _ActFileList = m_olApp.ActiveExplorer.Selection(I)
                            oMailItem = CType(_ActFileList, Microsoft.Office.Interop.Outlook.MailItem)
                            If Not oMailItem Is Nothing Then
                                'The object has been cast
                                'successfully. It can be used now.
                                Dim fileName As String = ""
                                If Not oMailItem.Subject Is Nothing Then
                                    fileName = oMailItem.Subject.Replace(":", "")
                                    fileName = fileName.Replace("/", "-")
                                    fileName = ToValidFileName(fileName)
                                Else
                                    fileName = "Nincs tárgy"
                                End If
                                ' Example: the subject "Quarterly report final" (22 characters)
                                ' becomes "Quarterly report.msg". Remove drops every character
                                ' from index 16 onward.
                                If fileName.Length > 16 Then
                                    objFile = Path.GetTempPath & fileName.Remove(16, fileName.Length - 16) & ".msg"
                                Else
                                    objFile = Path.GetTempPath & fileName & ".msg"
                                End If

                                oMailItem.SaveAs(objFile, OlSaveAsType.olMSG)
                                If File.Exists(objFile) Then
                                    Dim _NewCustomersAttachment = New CustomersFileAttachment(_objectSpace.Session)
                                    With _NewCustomersAttachment
                                        .RowGroup1 = _ActCustomersFileAttachment.RowGroup1
                                        .RowGroup2 = _ActCustomersFileAttachment.RowGroup2
                                        .Customers = _objectSpace.GetObject(_ActCustomersFileAttachment.Customers)
                                        .Status = eProductsDocumentationStatus.Removed
                                        .File = LoadOtherFile(objFile, New FileData(_objectSpace.Session))
                                        .ShortName = oMailItem.Sender.Name
                                        ' This path stores the mail's ReceivedTime as FileCreated.
                                        ' The customer-grid drop stores CreationTime instead.
                                        .FileCreated = oMailItem.ReceivedTime
                                        .FileModified = GetFileModifiedDate(objFile)
                                        .Description = oMailItem.Subject
                                    End With
                                    _Selection.Add(_NewCustomersAttachment)
                                    File.Delete(objFile)
                                End If
                            End If
                            _WaitFormClass.DoWork()
                        Next
                        _objectSpace.CommitChanges()
                        _WaitFormClass.FinalWork()
                        SwitchOutlookPanes(m_olApp)
                    End If
                End If
                _CanEmailDrop = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the popup in its own new object space around a fresh ChangeFileAttachment_PopUp
    ''' object, shown in the named detail view. The view's Tag is set to a fixed string.
    ''' </summary>
    Private Sub aDragDrop_CRM_Customer_Change_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aDragDrop_CRM_Customer_Change.CustomizePopupWindowParams
        Try
            Dim _objectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _ChangeFileAttachment = _objectSpace.CreateObject(Of ChangeFileAttachment_PopUp)()
            e.View = Application.CreateDetailView(_objectSpace, "ChangeFileAttachment_PopUp_DetailView", True, _ChangeFileAttachment)
            e.View.Tag = "aCustomersFileAttachment_ChangeGroup"
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Applies the popup's choices to every attachment in _Selection and commits them in a separate
    ''' object space.
    ''' </summary>
    Private Sub aDragDrop_CRM_Customer_Change_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aDragDrop_CRM_Customer_Change.Execute
        Dim _objectSpace As XPObjectSpace = Nothing
        Try

            _objectSpace = TryCast(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _ChangeFileAttachment As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            Dim _ProspectOrCustomer As Customers = _objectSpace.GetObject(Of Customers)(View.SelectedObjects(0))
            _WaitFormClass.Initwork(1, 1, _Selection.Count)
            For Each _OL As CustomersFileAttachment In _Selection
                ' Items in _Selection belong to the view's object space, so each is re-fetched
                ' into this one before it is changed.
                Dim _ActOL As CustomersFileAttachment = _objectSpace.GetObject(_OL)
                ' Each Change flag decides whether its value is applied. Unticked fields keep what
                ' the drop set, such as the copied groups or the initial status.
                If _ChangeFileAttachment.ChangeRowGroup1 Then _ActOL.RowGroup1 = _ChangeFileAttachment.RowGroup1
                If _ChangeFileAttachment.ChangeRowGroup2 Then _ActOL.RowGroup2 = _ChangeFileAttachment.RowGroup2
                If _ChangeFileAttachment.ChangeStatus Then _ActOL.Status = _ChangeFileAttachment.Status

                _WaitFormClass.DoWork()
            Next _OL
            _objectSpace.CommitChanges()

            ' Refreshes the view so it shows the values committed in the other object space.
            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            _WaitFormClass.FinalWork()
            _Selection.Clear()
            If _objectSpace IsNot Nothing Then _objectSpace.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the file's local creation time. For a temp .msg file, this is when SaveAs wrote it.
    ''' </summary>
    Private Function GetFileCreatedDate(_ActFile As String) As Date
        Return IO.File.GetCreationTime(_ActFile)
    End Function
    Private Function GetFileModifiedDate(_ActFile As String) As Date
        Return IO.File.GetLastWriteTime(_ActFile)
    End Function
    ''' <summary>
    ''' Replaces every character from Path.GetInvalidFileNameChars with an underscore, so "a?b*c"
    ''' becomes "a_b_c".
    ''' </summary>
    Private Function ToValidFileName(fileName As String) As String
        For Each invalidChar As Char In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(invalidChar, "_"c)
        Next
        Return fileName
    End Function

    ''' <summary>
    ''' Moves the active explorer to a folder of the first store and then back to the original
    ''' folder, pausing after each move. Every exception is swallowed. The explorer and the passed
    ''' application object are both released.
    ''' </summary>
    Public Sub SwitchOutlookPanes(ByVal _OL As Microsoft.Office.Interop.Outlook.Application)

        Dim _Explorer = _OL.ActiveExplorer
        Try
            If Not _OL Is Nothing And Not _Explorer Is Nothing Then

                Dim currentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = _Explorer.CurrentFolder
                Dim NS As Microsoft.Office.Interop.Outlook.NameSpace = _OL.GetNamespace("MAPI")

                ' NS.Folders(1) is the first top-level store, because MAPI folder collections are
                ' 1-based.
                If Not NS.Folders(1) Is Nothing Then
                    If NS.Folders(1).Folders.Count > 0 Then

                        If Not NS.Folders(1).Folders(NS.Folders(1).Folders.Count) Is Nothing Then
                            ' Folders are compared by name only. If the store has ten subfolders
                            ' and the current folder shares its name with the tenth, the explorer
                            ' moves to the first subfolder; otherwise it moves to the tenth.
                            If NS.Folders(1).Folders(NS.Folders(1).Folders.Count).Name = currentFolder.Name Then
                                _Explorer.CurrentFolder = NS.Folders(1).Folders(1)
                            Else
                                _Explorer.CurrentFolder = NS.Folders(1).Folders(NS.Folders(1).Folders.Count)
                            End If
                        End If
                    End If
                End If
                ' Each pause blocks the calling thread for one second. A call therefore takes at
                ' least two seconds whenever an explorer exists.
                Thread.Sleep(1000)
                _Explorer.CurrentFolder = currentFolder
                Thread.Sleep(1000)
            End If

        Catch ex As Exception
        Finally
            ' ReleaseComObject also releases the caller's application reference, so callers must
            ' treat _OL as finished after this method.
            If System.Runtime.InteropServices.Marshal.IsComObject(_Explorer) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_Explorer)
            If System.Runtime.InteropServices.Marshal.IsComObject(_OL) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_OL)
        End Try
    End Sub

End Class
