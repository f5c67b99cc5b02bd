' Provides a Windows view controller for rich-text document templates and a non-persistent popup
' object that holds one variable name. On the template's detail view, the controller captures the
' editor control of the DocumentBody item, so the insert action can place a DOCVARIABLE field at
' the caret. The create action first lists the field codes of the stored RTF as rows of a new
' creator header shown in a popup. On confirmation, it replaces the fields with the rows' values
' and exports the result to a temp file in the chosen format. It then uploads that file as a
' BusinessDirectory entry under the chosen folder, deletes the temp file and commits.
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraRichEdit
Imports System.IO

''' <summary>
''' Non-persistent carrier for the variable name typed into the insert popup. Nothing is saved; it
''' only feeds the insert Execute handler.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
<NonPersistent()> _
Public Class RTFDocumanetsHandler_DocVariable_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Dim _DocVariableString As String
    Public Property DocVariableString() As String
        Get
            Return _DocVariableString
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocVariableString", _DocVariableString, value)
        End Set
    End Property
End Class

''' <summary>
''' InitializeComponent must run before RegisterActions so that the actions are in the components
''' container when they are registered.
''' </summary>
Public Class RTFDocumentsHandlerVC
    Inherits Global.AlroNix.[Module].RTFDocumentsHandlerVC
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(Me.components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only the template detail view hooks the editor. In any other view _RichEditControl stays
        ' unset.
        If View.Id = "RTFDocumentsHandler_DetailView" Then
            Dim PO As RTFDocumentsHandler = TryCast(View.SelectedObjects(0), RTFDocumentsHandler)


            Dim DV As DevExpress.ExpressApp.DetailView = TryCast(Me.View, DevExpress.ExpressApp.DetailView)
            Dim RichEditContolVI As DevExpress.ExpressApp.Editors.ViewItem = DV.FindItem("DocumentBody")
            If RichEditContolVI IsNot Nothing Then
                ' The editor control may not exist yet when the view is activated, so it is
                ' captured in the ControlCreated handler rather than here.
                AddHandler RichEditContolVI.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If

        End If
    End Sub


    '''' 0. eRTFExportFileType eleme
    '''' tipus a header objektumba állítva!!!
    '''' FileName header objektumba állítva!!!


    Private Sub aRFTDocuments_CreateBusinessDirectoryDocument_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aRFTDocuments_CreateBusinessDirectoryDocument.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace
            ' A fresh object space keeps the header and rows built for the popup apart from the
            ' current view's unsaved changes.
            os = Application.CreateObjectSpace
            Dim RTFD_F As RTFDocumentsHandler
            RTFD_F = Me.View.SelectedObjects(0)
            If RTFD_F Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            ' A RichEditControl that is never shown parses the stored RTF so its fields can be
            ' enumerated. Using disposes it once the popup view is built.
            Using RREC As New DevExpress.XtraRichEdit.RichEditControl
            RREC.RtfText = RTFD_F.DocumentBody

            Dim hf As New RTFDocumentsCreatorHeader(os.Session)

            Dim Fields As DevExpress.XtraRichEdit.API.Native.FieldCollection = RREC.Document.Fields
            Dim SubDoc As DevExpress.XtraRichEdit.API.Native.Document = RREC.Document

            ' Creates one row per field, in document order, with the field's code text as
            ' InfoString. For example, a body with DOCVARIABLE Name and DOCVARIABLE City fields
            ' yields two rows with those codes.
            For Each fi As Field In Fields

                Dim creatorRow As New RTFDocumentsCreatorRows(os.Session)

                With creatorRow
                    .RTFDocumentsCreatorHeader = hf
                    .InfoString = SubDoc.GetText(fi.CodeRange)
                End With
                hf.RTFDocumentsCreatorRows.Add(creatorRow)
            Next
            hf.FileName = RTFD_F.ShortName

            ' The popup view is bound to the new object space, and its header object reaches
            ' Execute through e.PopupWindow.
            e.View = Application.CreateDetailView(os, "RTFDocumentsCreatorHeader_DetailView", False, hf)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try

    End Sub
    Private Sub aRFTDocuments_CreateBusinessDirectoryDocument_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aRFTDocuments_CreateBusinessDirectoryDocument.Execute
        Try
            Dim os As XPObjectSpace
            ' The uploaded entry is created and committed in the current view's object space, not
            ' the popup's.
            os = Me.View.ObjectSpace

            Dim RTFD_F As RTFDocumentsHandler
            RTFD_F = Me.View.SelectedObjects(0)
            If RTFD_F Is Nothing Then
                Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
            End If

            Using RREC As New DevExpress.XtraRichEdit.RichEditControl
            ' The RTF is reloaded from the stored body, so replacements work on a fresh copy and
            ' the template record itself is not changed here.
            RREC.RtfText = RTFD_F.DocumentBody


            Dim hf As RTFDocumentsCreatorHeader
            hf = e.PopupWindow.View.SelectedObjects(0)
            Dim FieldCtrl As Short = 0
            Dim Fields As DevExpress.XtraRichEdit.API.Native.FieldCollection = RREC.Document.Fields


            ' Update batching holds back layout work while the fields are replaced one after
            ' another.
            RREC.BeginUpdate()
            Dim SubDoc As DevExpress.XtraRichEdit.API.Native.Document = RREC.Document
            SubDoc.BeginUpdate()


            ' Each row's ValueString replaces a whole field, both code and result, as plain text.
            For Each obj As RTFDocumentsCreatorRows In hf.RTFDocumentsCreatorRows
                Dim fi As DevExpress.XtraRichEdit.API.Native.Field = Fields(FieldCtrl)
                fi.ShowCodes = True

                Dim temp As String = SubDoc.GetText(fi.CodeRange)
                Dim fieldValue As String = obj.ValueString

                ' The start position is kept before Delete because the field's range no longer
                ' exists afterwards.
                Dim fieldStart As DocumentPosition = fi.Range.Start
                SubDoc.Delete(fi.Range)
                SubDoc.InsertText(fieldStart, fieldValue)
            Next

            SubDoc.EndUpdate()
            RREC.EndUpdate()


            Dim PathS As String = System.IO.Path.GetTempPath()
            Dim CombineS As String

            ' The extension and format follow the chosen type. For example, FileName Offer with
            ' ePDF writes Offer.pdf into the temp folder. GetTempPath returns a path ending in a
            ' separator, so plain concatenation forms a valid path.
            Select Case hf.RTFExportFileType
                Case eRTFExportFileType.ePDF
                    CombineS = hf.FileName & ".pdf"
                    RREC.ExportToPdf(PathS + CombineS)
                Case eRTFExportFileType.eRTF
                    CombineS = hf.FileName & ".rtf"
                    RREC.SaveDocument(PathS + CombineS, DocumentFormat.Rtf)
                Case eRTFExportFileType.eWord
                    CombineS = hf.FileName & ".doc"
                    RREC.SaveDocument(PathS + CombineS, DocumentFormat.Doc)
                Case eRTFExportFileType.eWordXDoc
                    CombineS = hf.FileName & ".docx"
                    RREC.SaveDocument(PathS + CombineS, DocumentFormat.WordML)
            End Select
            ' Only a file that was actually written is uploaded, as a non-folder entry named with
            ' its extension.
            If File.Exists(PathS + CombineS) Then
                ''''' Feltölti
                Dim IB As New BusinessDirectory(os.Session)
                With IB
                    ' GetObject brings the folder chosen in the popup's object space into this
                    ' one, so the reference belongs to the same session as the new entry.
                    .BusinessDirectory_Parent = os.GetObject(hf.BusinessDirectory)
                    .IsFolder = False
                    .ShortName = CombineS
                    .FileData = LoadOtherFile(PathS + CombineS, New DevExpress.Persistent.BaseImpl.FileData(os.Session))
                    ' Creation and modification times come from the freshly written temp file, not
                    ' from the template.
                    .FileCreated = GetFileCreatedDate(PathS + CombineS)
                    .FileModified = GetFileModifiedDate((PathS + CombineS))
                End With

                ' The temp file is removed once its contents are loaded into FileData.
                System.IO.File.Delete(PathS + CombineS)
            End If
            ' The commit runs even when no file was exported, and it saves whatever pending
            ' changes this object space holds.
            os.CommitChanges()
            End Using
        Catch ex As Exception
            ' An exception thrown before CommitChanges leaves the new entry uncommitted and is
            ' only reported in a message box.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub

    ''' <summary>
    ''' Set by the ControlCreated handler while a template detail view is open. The insert action
    ''' relies on it.
    ''' </summary>
    Private _RichEditControl As DevExpress.XtraRichEdit.RichEditControl
    Private Sub aRTFDocuments_InsertRTFDocVariable_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aRTFDocuments_InsertRTFDocVariable.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace
            os = Application.CreateObjectSpace
            Dim DD As New RTFDocumanetsHandler_DocVariable_PopUp(os.Session)
            e.View = Application.CreateDetailView(os, "RTFDocumanetsHandler_DocVariable_PopUp_DetailView", False, DD)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub
    Private Sub aRTFDocuments_InsertRTFDocVariable_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aRTFDocuments_InsertRTFDocVariable.Execute
        Try

            Dim DD As RTFDocumanetsHandler_DocVariable_PopUp
            DD = TryCast(e.PopupWindow.View.SelectedObjects(0), RTFDocumanetsHandler_DocVariable_PopUp)
            Dim [SuB] As DevExpress.XtraRichEdit.API.Native.SubDocument = Me._RichEditControl.Document
            ' Inserts a field whose code is DOCVARIABLE followed by the typed name, for example
            ' DOCVARIABLE Name, at the caret of the editor on screen.
            [SuB].Fields.Add(Me._RichEditControl.Document.CaretPosition, "DOCVARIABLE " & DD.DocVariableString)


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        End Try
    End Sub
    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)

        ' Takes the inner RichEditControl of the view item's RichEditUserControl and keeps it for
        ' the insert action.
        Dim viewItemControl As Object = TryCast(sender, DevExpress.ExpressApp.Editors.ViewItem).Control
        Dim userControl As RichEditUserControl = TryCast(viewItemControl, RichEditUserControl)
        Me._RichEditControl = TryCast(viewItemControl, RichEditUserControl).RichEditControl
    End Sub

    ''' <summary>
    ''' Rewinds the stream and loads the file's bytes into the given FileData. It then sets FileName
    ''' to the bare file name without its directory and returns the same FileData instance.
    ''' </summary>
    Private Function LoadOtherFile(ByVal _ActFile As String, ByVal _FileData As DevExpress.Persistent.BaseImpl.FileData) As DevExpress.Persistent.BaseImpl.FileData
        Dim FileStreamS As New System.IO.FileStream(_ActFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim ReaderS As New System.IO.StreamReader(FileStreamS)
        FileStreamS.Seek(0, System.IO.SeekOrigin.Begin)
        _FileData.LoadFromStream(_ActFile, FileStreamS)
        _FileData.FileName = System.IO.Path.GetFileName(_ActFile)
        ReaderS.Close()
        FileStreamS.Close()
        Return _FileData
    End Function
    Private Function GetFileCreatedDate(ByVal _ActFile As String) As DateTime
        ' Reads the creation time from the file system, in local time.
        Return System.IO.File.GetCreationTime(_ActFile)
    End Function
    Private Function GetFileModifiedDate(ByVal _ActFile As String) As DateTime
        ' Reads the last write time from the file system, in local time.
        Return System.IO.File.GetLastWriteTime(_ActFile)
    End Function

End Class
