Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Controls
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraEditors
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraTreeList
Imports AlroNix.[Module]


Partial Public Class BusinessDirectory_VC
    Inherits AlroNix.[Module].BusinessDirectory_VC

    ''' <summary>
    ''' Editor of the rich-text popup, set by RichEditContolViewItem_ControlCreated. The insert and
    ''' save actions read it, so they depend on that handler having run for the popup currently
    ''' open.
    ''' </summary>
    Private _RichEditControl As RichEditControl
    ''' <summary>
    ''' Spreadsheet editor of the spreadsheet popup, set when the SpreadXML view item creates its
    ''' control.
    ''' </summary>
    Private _SpreadsheetControl As DevExpress.XtraSpreadsheet.SpreadsheetControl
    ''' <summary>
    ''' The command factory the spreadsheet control had before it was replaced. It is kept so
    ''' CustomCommandFactoryServise can be built around it.
    ''' </summary>
    Private _ISpreadsheetCommandFactoryService As DevExpress.XtraSpreadsheet.Services.ISpreadsheetCommandFactoryService

    Public Sub New()
        InitializeComponent()

        ' Registers the actions held in the designer's components container, which
        ' InitializeComponent fills, so these two calls must stay in this order.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.

        If View.Id = "OpenRTFDocument_PopUp_DetailView" Then
            ' Switches off Save, Save and Close, and Save and New for the RTF popup, leaving
            ' aOpenRTFDocument_SaveBusinessDiretory as the way to write the edited text back. The
            ' empty-key items are switched on again in OnDeactivated.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("",
                                                                                                                              False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue(
                "", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue(
                "", False)

            ' The handler is attached before the editor control exists. When XAF creates that
            ' control, RichEditContolViewItem_ControlCreated captures the RichEditControl into the
            ' field. If the view has no RTFText item, the field keeps its previous value.
            Dim _DetailView As DetailView = TryCast(View, DetailView)
            Dim _ViewItem As ViewItem = _DetailView.FindItem("RTFText")

            If _ViewItem IsNot Nothing Then
                AddHandler _ViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If

        ' The spreadsheet popup also loses the save actions, and the clone and new-object
        ' controllers are deactivated as well.
        If View.Id = "OpenSpreadDocument_Popup_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("",
                                                                                                                              False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue(
                "", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue(
                "", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)

            ' The spreadsheet file is loaded only when the SpreadXML item's control is created,
            ' because the SpreadsheetControl does not exist before then.
            Dim _DetailView As DetailView = TryCast(View, DetailView)
            Dim _ViewItem As ViewItem = _DetailView.FindItem("SpreadXML")

            If _ViewItem IsNot Nothing Then
                AddHandler _ViewItem.ControlCreated, AddressOf _SpreadXML_ViewItem_ControlCreated
            End If
        End If

        ' In the directory list the tree list can only be reached once the view's controls exist,
        ' so the FilterNode hook is set up from ControlsCreated.
        If View.Id = "BusinessDirectory_ListView" Then
            AddHandler View.ControlsCreated, AddressOf BusinessDirectory_ListView_ControlsCreated
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        If View.Id = "OpenRTFDocument_PopUp_DetailView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Active.SetItemValue("",
                                                                                                                              True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue(
                "", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndNewAction.Active.SetItemValue(
                "", True)
        End If

        If View.Id = "BusinessDirectory_ListView" Then
            ' Detaches the ControlsCreated handler added in OnActivated, so reactivating the view
            ' does not subscribe it twice.
            RemoveHandler View.ControlsCreated, AddressOf BusinessDirectory_ListView_ControlsCreated
        End If
    End Sub

    ''' <summary>
    ''' Opens the first selected entry as editable RTF. The file extension decides the case. A
    ''' temporary RichEditControl then loads the stored file from the temp folder, and its RtfText
    ''' is copied into a new popup object. Extensions other than the six listed show no view.
    ''' </summary>
    Private Sub aBusinessDirectory_OpenRTFDocument_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBusinessDirectory_OpenRTFDocument.Execute
        ' A separate object space owns the popup object and its view, so popup edits are kept
        ' apart from the list's object space.
        Dim _Session As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _DocumentFile As BusinessDirectory = TryCast(View.SelectedObjects(0), BusinessDirectory)

        Dim _FileTypeString As String = ""

        _FileTypeString = GetFileType(_DocumentFile.FileData)

        If _FileTypeString = ".rtf" Or _FileTypeString = ".RTF" Or _FileTypeString = ".doc" Or _FileTypeString = ".DOC" Or _FileTypeString = ".docx" Or _FileTypeString = ".DOCX" Then

            Dim _DocText As OpenRTFDocument_PopUp = New OpenRTFDocument_PopUp(_Session.Session)

            ' This is a local control, distinct from the _RichEditControl field. It is used only
            ' to convert the stored file to RTF text and is disposed right after.
            Dim _RichEditControl As RichEditControl = New RichEditControl

            _DocumentFile.Reload()
            ' GetFile writes the content to the temp folder under its stored name and returns that
            ' path. LoadDocument reads the file from there.
            _RichEditControl.LoadDocument(GetFile(_DocumentFile.FileData))
            _DocText.RTFText = _RichEditControl.RtfText
            _RichEditControl.Dispose()
            ' The entry is re-fetched in the new object space because the popup object belongs to
            ' that space.
            _DocText.BusinessDirectory = _Session.GetObject(Of BusinessDirectory)(_DocumentFile)
            ' True makes the detail view the root view of the window that is shown.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_Session, "OpenRTFDocument_PopUp_DetailView", True, _DocText)
        End If
    End Sub

    Private Sub aBusinessDirectory_OpenSpreadDocument_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aBusinessDirectory_OpenSpreadDocument.Execute
        Dim _Session As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _DocumentFile As BusinessDirectory = TryCast(View.SelectedObjects(0), BusinessDirectory)

        Dim _FileTypeString As String = ""

        _FileTypeString = GetFileType(_DocumentFile.FileData)

        ' UCase makes the test case-insensitive, so .Xlsx also matches. The workbook itself is
        ' loaded later, in _SpreadXML_ViewItem_ControlCreated.
        If UCase(_FileTypeString) = ".XLS" Or UCase(_FileTypeString) = ".XLSX" Then

            Dim _DocText As OpenSpreadDocument_Popup = New OpenSpreadDocument_Popup(_Session.Session)

            _DocText.BusinessDirectory = _Session.GetObject(Of BusinessDirectory)(_DocumentFile)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_Session, "OpenSpreadDocument_Popup_DetailView", True, _DocText)
        End If
    End Sub

    ''' <summary>
    ''' Inserts the current user's stored RTFCopy content as HTML at the caret of the popup editor.
    ''' A missing record is raised as an exception, so the catch shows its message in a message box.
    ''' </summary>
    Private Sub aOpenRTFDocument_InsertTable_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOpenRTFDocument_InsertTable.Execute
        Try
            Dim _Session As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _CurrObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

            ' Resolves the logged-on user to a User in this object space by key, so the criteria
            ' compares against an object of the same session.
            Dim _SysUser As User = _Session.GetObjectByKey(Of User)(_Session.GetKeyValue(SecuritySystem.CurrentUser))
            Dim _RTFCopy As RTFCopy = _Session.FindObject(Of RTFCopy)(CriteriaOperator.Parse("UserCreated=?", _SysUser))

            If _RTFCopy Is Nothing Then
                Throw New System.Exception("*Nincs táblázat elhelyezve a vágólapon!")
            End If

            Dim _ContractTemplate As ContractTemplate = TryCast(View.SelectedObjects(0), ContractTemplate)
            Dim _DocumentPosition As DocumentPosition = _RichEditControl.Document.CaretPosition

            ' The text goes in at the caret of the captured popup editor, so this relies on
            ' _RichEditControl being set for the open popup.
            _RichEditControl.Document.InsertHtmlText(_DocumentPosition, _RTFCopy.RTFString)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions",
                                                                                              "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Writes the edited text back to the directory entry as an .rtf file that replaces its
    ''' FileData, then commits the change and closes the popup.
    ''' </summary>
    Private Sub aOpenRTFDocument_SaveBusinessDiretory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOpenRTFDocument_SaveBusinessDiretory.Execute
        Dim _CurrObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _CurrObject As OpenRTFDocument_PopUp = TryCast(View.SelectedObjects(0), OpenRTFDocument_PopUp)
        Dim _BusinessDir As BusinessDirectory = _CurrObjectSpace.GetObject(Of BusinessDirectory)(_CurrObject.BusinessDirectory)

        ' Cuts the last four characters of the stored name and appends .rtf, so Contract.doc
        ' becomes Contract.rtf in the temp folder.
        Dim _TempFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(),
                                                         System.IO.Path.GetFileName(_BusinessDir.FileData.FileName.Remove(_BusinessDir.FileData.FileName.Length - 4, 4) & ".rtf"))

        _RichEditControl.SaveDocument(_TempFile,
                                      DevExpress.XtraRichEdit.DocumentFormat.Rtf)
        ' A new FileData in the popup's session receives the saved file's bytes and its bare file
        ' name.
        _BusinessDir.FileData = LoadOtherFile(_TempFile,
                                                  New DevExpress.Persistent.BaseImpl.FileData(_CurrObjectSpace.Session))
        ' Both dates are read from the temp file, so they reflect the moment of this save.
        _BusinessDir.FileCreated = GetFileCreatedDate(_TempFile)
        _BusinessDir.FileModified = GetFileModifiedDate(_TempFile)

        ' The temp file is removed only after its content and dates have been copied.
        If IO.File.Exists(_TempFile) Then
            IO.File.Delete(_TempFile)
        End If

        _CurrObjectSpace.CommitChanges()
        _BusinessDir.Reload()

        View.Close()
    End Sub

    ''' <summary>
    ''' Builds the popup for filling in merge values. The current RTF text is loaded into a
    ''' throwaway RichEditControl, and one RTFDocumentsCreatorRows row is created per field, in
    ''' document order, holding that field's code text.
    ''' </summary>
    Private Sub aOpenRTFDocument_SaveToCRM_Lead_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOpenRTFDocument_SaveToCRM_Lead.CustomizePopupWindowParams
        Try
            Dim _ObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _CurrObject As OpenRTFDocument_PopUp = TryCast(View.SelectedObjects(0), OpenRTFDocument_PopUp)

            If _CurrObject Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            Dim _RichEditControl As New RichEditControl

            _RichEditControl.RtfText = _CurrObject.RTFText

            Dim rtfDocumentsCreatorHeader As RTFDocumentsCreatorHeader = New RTFDocumentsCreatorHeader(_ObjSpace.Session)
            Dim _Fields As FieldCollection = _RichEditControl.Document.Fields
            Dim document As Document = _RichEditControl.Document

            For Each field As Field In _Fields
                Dim _RTFDocumentsCreatorRows As RTFDocumentsCreatorRows = New RTFDocumentsCreatorRows(_ObjSpace.Session)
                ' CodeRange is the field code. For a field added by
                ' aOpenRTFDocument_InsertDocVariable_Execute with name Customer, InfoString
                ' becomes DOCVARIABLE Customer.
                Dim nested As String = document.GetText(field.CodeRange)
                With _RTFDocumentsCreatorRows
                    .RTFDocumentsCreatorHeader = rtfDocumentsCreatorHeader
                    .InfoString = nested
                End With
                rtfDocumentsCreatorHeader.RTFDocumentsCreatorRows.Add(_RTFDocumentsCreatorRows)
            Next
            _RichEditControl.Dispose()

            ' The entry's file name is carried over so Execute can name the exported file.
            rtfDocumentsCreatorHeader.FileName = _CurrObject.BusinessDirectory.FileData.FileName

            e.View = Application.CreateDetailView(_ObjSpace, "RTFDocumentsCreatorHeader_DetailView", False, rtfDocumentsCreatorHeader)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every field in a copy of the RTF text with the value the user entered for it. The
    ''' result is exported in the chosen format to the temp folder and attached as a
    ''' CRM_LeadsDocumentation record to the lead of the popup's opportunity.
    ''' </summary>
    Private Sub aOpenRTFDocument_SaveToCRM_Lead_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOpenRTFDocument_SaveToCRM_Lead.Execute
        Try
            Dim _ObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _CurrObject As OpenRTFDocument_PopUp = TryCast(View.SelectedObjects(0), OpenRTFDocument_PopUp)

            If _CurrObject Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            Dim _RichEditControl As New RichEditControl

            _RichEditControl.RtfText = _CurrObject.RTFText

            Dim _CurrObjSelected As RTFDocumentsCreatorHeader = TryCast(e.PopupWindow.View.SelectedObjects(0), RTFDocumentsCreatorHeader)
            ' intCtr stays 0. Each pass deletes the first remaining field, so the next field moves
            ' to index 0. Rows are therefore paired with fields in document order, the same order
            ' CustomizePopupWindowParams used when it built the rows.
            Dim intCtr As Short = 0
            Dim _Fields As FieldCollection = _RichEditControl.Document.Fields

            ' Batches the edits on both the control and the document, so the layout is not
            ' refreshed for every replaced field.
            _RichEditControl.BeginUpdate()

            Dim document As Document = _RichEditControl.Document
            document.BeginUpdate()
            For Each _Header As RTFDocumentsCreatorRows In _CurrObjSelected.RTFDocumentsCreatorRows
                Dim _nested As Field = _Fields(intCtr)

                _nested.ShowCodes = True

                Dim original As String = document.GetText(_nested.CodeRange)
                Dim str As String = _Header.ValueString
                ' Start is taken before the delete, and the value is inserted where the field was.
                ' The result is plain text, no longer a field.
                Dim position As DocumentPosition = _nested.Range.[Start]
                document.Delete(_nested.Range)
                document.InsertText(position, str)
            Next
            document.EndUpdate()
            _RichEditControl.EndUpdate()

            Dim _Path As String = System.IO.Path.GetTempPath()
            Dim _ExportToFile As String = ""
            ' FileName keeps its extension, so Offer.docx exported as PDF becomes Offer.docx.pdf.
            ' GetTempPath ends with a separator, which lets plain concatenation form the path.
            Dim _ExportName As String = System.IO.Path.GetFileName(_CurrObjSelected.FileName)

            ' If RTFExportFileType matches none of the four cases, _ExportToFile stays empty. The
            ' Exists test then checks the temp folder itself, finds no file, and no record is
            ' added.
            Select Case _CurrObjSelected.RTFExportFileType
                Case eRTFExportFileType.ePDF
                    _ExportToFile = _ExportName & ".pdf"
                    _RichEditControl.ExportToPdf(_Path & _ExportToFile)
                Case eRTFExportFileType.eRTF
                    _ExportToFile = _ExportName & ".rtf"
                    _RichEditControl.SaveDocument(_Path & _ExportToFile, DevExpress.XtraRichEdit.DocumentFormat.Rtf)
                Case eRTFExportFileType.eWord
                    _ExportToFile = _ExportName & ".doc"
                    _RichEditControl.SaveDocument(_Path & _ExportToFile, DevExpress.XtraRichEdit.DocumentFormat.Doc)
                Case eRTFExportFileType.eWordXDoc
                    _ExportToFile = _ExportName & ".docx"
                    _RichEditControl.SaveDocument(_Path & _ExportToFile, DevExpress.XtraRichEdit.DocumentFormat.WordML)
            End Select
            _RichEditControl.Dispose()

            If System.IO.File.Exists(_Path & _ExportToFile) Then
                Dim _CRM_LeadsDocImages As New CRM_LeadsDocumentation(_ObjSpace.Session)
                With _CRM_LeadsDocImages
                    ' The lead is reached through the popup object's CRM_Opportunities and fetched
                    ' into the view's object space, where the new record is created and committed.
                    .CRM_Leads = _ObjSpace.GetObject(Of CRM_Leads)(_CurrObject.CRM_Opportunities.CRM_Leads)
                    .File = LoadOtherFile(_Path & _ExportToFile, New DevExpress.Persistent.BaseImpl.FileData(_ObjSpace.Session))
                    .FileCreated = GetFileCreatedDate(_Path & _ExportToFile)
                    .FileModified = GetFileModifiedDate(_Path & _ExportToFile)
                    ' ShortName takes the bare exported name that LoadOtherFile set on the
                    ' FileData.
                    .ShortName = .File.FileName
                    .Status = eProductsDocumentationStatus.Ok
                End With

                System.IO.File.Delete(_Path & _ExportToFile)
            End If

            _ObjSpace.CommitChanges()

            View.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Supplies a fresh RTFDocumanetsHandler_DocVariable_PopUp in its own object space, where the
    ''' user types the variable name.
    ''' </summary>
    Private Sub aOpenRTFDocument_InsertDocVariable_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aOpenRTFDocument_InsertDocVariable.CustomizePopupWindowParams
        Try
            Dim _ObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _NewObj As RTFDocumanetsHandler_DocVariable_PopUp = New RTFDocumanetsHandler_DocVariable_PopUp(_ObjSpace.Session)

            e.View = Application.CreateDetailView(_ObjSpace, "RTFDocumanetsHandler_DocVariable_PopUp_DetailView", False, _NewObj)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub aOpenRTFDocument_InsertDocVariable_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aOpenRTFDocument_InsertDocVariable.Execute
        Try
            Dim _CurrObject As RTFDocumanetsHandler_DocVariable_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RTFDocumanetsHandler_DocVariable_PopUp)

            ' Adds a DOCVARIABLE field at the caret. With the name Customer, the field code is
            ' DOCVARIABLE Customer, which later appears as a row in the SaveToCRM_Lead popup.
            _RichEditControl.Document.Fields.Add(_RichEditControl.Document.CaretPosition, "DOCVARIABLE " & _CurrObject.DocVariableString)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    Private Sub BusinessDirectory_ListView_ControlsCreated(sender As Object, e As EventArgs)
        Dim _CurrObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' CType requires the list to use a TreeListEditor and throws for any other editor type.
        Dim _ActEditor As TreeListEditors.Win.TreeListEditor = CType(CType(View, DevExpress.ExpressApp.ListView).Editor, TreeListEditors.Win.TreeListEditor)
        Dim _TreeList As TreeList = _ActEditor.TreeList

        AddHandler _TreeList.FilterNode, AddressOf _TreeList_FilterNode
    End Sub

    ''' <summary>
    ''' e.Handled = True takes node visibility out of the tree list's own filtering, so each node
    ''' keeps whatever Visible value this handler leaves.
    ''' </summary>
    Private Sub _TreeList_FilterNode(sender As Object, e As FilterNodeEventArgs)
        e.Handled = True

        ' Filtering can still be raised after the controller has lost its view.
        If View Is Nothing Then Exit Sub

        Dim _CurrObjSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _TreePpist As ObjectTreeListNode = TryCast(e.Node, ObjectTreeListNode)
        Dim _BusinessDireactory As BusinessDirectory = TryCast(_TreePpist.Object, BusinessDirectory)

        If _BusinessDireactory IsNot Nothing Then
            ' Only the role record FindObject returns for the entry is checked. When there is
            ' none, the node's visibility is left unchanged.
            Dim _BusinessDirectory_Roles As BusinessDirectory_Roles = _CurrObjSpace.FindObject(Of BusinessDirectory_Roles)(CriteriaOperator.Parse("BusinessDirectory=?", _BusinessDireactory))

            If _BusinessDirectory_Roles IsNot Nothing Then
                If SecuritySystemHelper.IsUserInRoleCurrentUser(_BusinessDirectory_Roles.Role.Name) Then
                    _TreePpist.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the extension of the stored file name, such as .docx for Offer.docx, with its
    ''' original case. The content is written to a temp file under that name and deleted again. The
    ''' extension is read from the path, not from the content.
    ''' </summary>
    Private Function GetFileType(_FileData As DevExpress.Persistent.BaseImpl.FileData) As String
        Dim ReturnString As String = ""
        Dim _DocumnetFileName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(_FileData.FileName))
        Dim _GetDocuemntFile As System.IO.Stream

        ' FileMode.Create overwrites any temp file that already has the same name.
        _GetDocuemntFile = New System.IO.FileStream(_DocumnetFileName, IO.FileMode.Create)
        _FileData.SaveToStream(_GetDocuemntFile)
        _GetDocuemntFile.Close()

        ReturnString = System.IO.Path.GetExtension(_DocumnetFileName)

        If IO.File.Exists(_DocumnetFileName) Then
            IO.File.Delete(_DocumnetFileName)
        End If

        Return ReturnString
    End Function

    ''' <summary>
    ''' Writes the stored content to the temp folder under its own name, overwriting any file of
    ''' that name, and returns the path. The file stays there for the caller to load.
    ''' </summary>
    Private Function GetFile(_DocumentFile As DevExpress.Persistent.BaseImpl.FileData) As String
        Dim _DocumnetFileName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(_DocumentFile.FileName))
        Dim _GetDocuemntFile As System.IO.Stream

        _GetDocuemntFile = New System.IO.FileStream(_DocumnetFileName, IO.FileMode.Create)
        _DocumentFile.SaveToStream(_GetDocuemntFile)
        _GetDocuemntFile.Close()

        Return _DocumnetFileName
    End Function

    ''' <summary>
    ''' Takes the RichEditUserControl created for the RTFText item and stores its inner
    ''' RichEditControl in the field that the insert and save actions use.
    ''' </summary>
    Private Sub RichEditContolViewItem_ControlCreated(sender As Object, e As System.EventArgs)
        Dim _MyControl As Object = TryCast(sender, ViewItem).Control
        Dim _MyRichEditUserControl As RichEditUserControl = TryCast(_MyControl, RichEditUserControl)

        _RichEditControl = TryCast(_MyControl, RichEditUserControl).RichEditControl
    End Sub

    ''' <summary>
    ''' Once the SpreadXML editor exists, wraps its command factory in CustomCommandFactoryServise,
    ''' passing the old service, the control and the view. It then loads the entry's stored workbook
    ''' into the control.
    ''' </summary>
    Private Sub _SpreadXML_ViewItem_ControlCreated(sender As Object, e As System.EventArgs)
        Dim _CurrObjSelected As OpenSpreadDocument_Popup = TryCast(View.SelectedObjects(0), OpenSpreadDocument_Popup)
        Dim _MyControl As Object = TryCast(sender, ViewItem).Control
        Dim _SpreadUserControl As SpreadUserControl = TryCast(_MyControl, SpreadUserControl)

        _SpreadsheetControl = TryCast(_MyControl, SpreadUserControl).SpreadsheetControl1
        _ISpreadsheetCommandFactoryService = _SpreadsheetControl.GetService(Of DevExpress.XtraSpreadsheet.Services.ISpreadsheetCommandFactoryService)()

        _SpreadsheetControl.ReplaceService(Of DevExpress.XtraSpreadsheet.Services.ISpreadsheetCommandFactoryService)(New CustomCommandFactoryServise(
                                              _ISpreadsheetCommandFactoryService,
                                              _SpreadsheetControl,
                                              View))

        ' The nested checks skip loading when there is no popup object, entry or stored file.
        If _CurrObjSelected IsNot Nothing Then
            If _CurrObjSelected.BusinessDirectory IsNot Nothing Then
                If _CurrObjSelected.BusinessDirectory.FileData IsNot Nothing Then
                    Dim _DocumnetFileName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(_CurrObjSelected.BusinessDirectory.FileData.FileName))
                    Dim _GetDocuemntFile As System.IO.Stream

                    _GetDocuemntFile = New System.IO.FileStream(_DocumnetFileName, IO.FileMode.Create)
                    _CurrObjSelected.BusinessDirectory.FileData.SaveToStream(_GetDocuemntFile)
                    _GetDocuemntFile.Close()

                    ' The stored bytes are reopened from the temp file. The format is fixed to
                    ' OpenXml for both .xls and .xlsx entries.
                    Dim fs As System.IO.FileStream = System.IO.File.Open(_DocumnetFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim sr As New System.IO.StreamReader(fs)
                    Dim document As DevExpress.Spreadsheet.IWorkbook = _SpreadsheetControl.Document

                    fs.Seek(0, IO.SeekOrigin.Begin)
                    document.LoadDocument(fs, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
                    fs.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the file at _ActFile into the given FileData and returns that same object. FileName is
    ''' set to the bare name, so a full temp path ending in Offer.rtf gives Offer.rtf.
    ''' </summary>
    Private Function LoadOtherFile(_ActFile As String, _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData
        Dim fs As System.IO.FileStream = System.IO.File.Open(_ActFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim sr As New System.IO.StreamReader(fs)

        fs.Seek(0, IO.SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, fs)
        _FileData.FileName = System.IO.Path.GetFileName(_ActFile)
        sr.Close()
        fs.Close()

        Return _FileData
    End Function

    ''' <summary>
    ''' Creation time in local time, used to fill FileCreated after a save or export.
    ''' </summary>
    Private Function GetFileCreatedDate(_ActFile As String) As Date
        Return System.IO.File.GetCreationTime(_ActFile)
    End Function

    ''' <summary>
    ''' Last write time in local time, used to fill FileModified.
    ''' </summary>
    Private Function GetFileModifiedDate(_ActFile As String) As Date
        Return System.IO.File.GetLastWriteTime(_ActFile)
    End Function
End Class
