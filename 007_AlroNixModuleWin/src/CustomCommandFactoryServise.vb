' Replaces the spreadsheet control's built-in File Save command with one that writes the workbook
' back into the file stored on the object shown in the current XAF view. The factory wrapper
' passes every command ID to the wrapped service except FileSave, for which it returns a
' SaveCommand bound to the control and view it was given. SaveCommand writes the document as
' OpenXml to a temporary file, loads that file into the BusinessDirectory's FileData, and commits
' the view's object space.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Services
Imports System.IO
Imports AlroNix.[Module]


Public Class CustomCommandFactoryServise
    Inherits SpreadsheetCommandFactoryServiceWrapper
    Dim m_Control As SpreadsheetControl
    Dim m_View As DevExpress.ExpressApp.View

    Private Property Control As SpreadsheetControl
        Get
            Return m_Control
        End Get
        Set(value As SpreadsheetControl)
            m_Control = value
        End Set
    End Property

    Private Property View As DevExpress.ExpressApp.View
        Get
            Return m_View
        End Get
        Set(value As DevExpress.ExpressApp.View)
            m_View = value
        End Set
    End Property

    Public Sub New(service As ISpreadsheetCommandFactoryService, _control As SpreadsheetControl, _view As DevExpress.ExpressApp.View)
        MyBase.New(service)
        Control = _control
        View = _view
    End Sub

    Public Overrides Function CreateCommand(id As DevExpress.XtraSpreadsheet.Commands.SpreadsheetCommandId) As DevExpress.XtraSpreadsheet.Commands.SpreadsheetCommand
        Dim command = MyBase.CreateCommand(id)
        ' The base command is still created first, but for FileSave it is discarded and a new
        ' SaveCommand is returned on every call.
        If id = SpreadsheetCommandId.FileSave Then
            Return New SaveCommand(Control, View)
        End If
        Return command
    End Function
End Class


Public Class SaveCommand
    Inherits SaveDocumentCommand
    Dim m_View As DevExpress.ExpressApp.View
    Dim m_Control As SpreadsheetControl


    Private Property SpreadControl As SpreadsheetControl
        Get
            Return m_Control
        End Get
        Set(value As SpreadsheetControl)
            m_Control = value
        End Set
    End Property

    Private Property View As DevExpress.ExpressApp.View
        Get
            Return m_View
        End Get
        Set(value As DevExpress.ExpressApp.View)
            m_View = value
        End Set
    End Property

    Public Sub New(control As DevExpress.XtraSpreadsheet.ISpreadsheetControl, _view As DevExpress.ExpressApp.View)
        MyBase.New(control)
        SpreadControl = CType(control, SpreadsheetControl)

        View = _view
    End Sub

    Public Overrides Sub Execute()
        ' Precondition: the view's first selected object is an OpenSpreadDocument_Popup whose
        ' BusinessDirectory has FileData; with any other selection TryCast gives Nothing and the
        ' member accesses below fail.
        Dim spreadDocumentPopup As OpenSpreadDocument_Popup = TryCast(View.SelectedObjects(0), OpenSpreadDocument_Popup)
        Dim directory As BusinessDirectory = spreadDocumentPopup.BusinessDirectory
        Dim objSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim tempFileName As String = Path.Combine(Path.GetTempPath(), spreadDocumentPopup.BusinessDirectory.FileData.FileName)

        ' FileMode.Create truncates any earlier temp file of the same name, and the stream is
        ' closed before reopening so the full OpenXml package is on disk.
        Dim originalOpenStream As Stream = New FileStream(tempFileName, FileMode.Create)

        SpreadControl.Document.SaveDocument(originalOpenStream, DevExpress.Spreadsheet.DocumentFormat.OpenXml)

        originalOpenStream.Close()

        Dim fs As New FileStream(tempFileName, FileMode.Open, FileAccess.Read)
        Dim sr As New IO.StreamReader(fs)

        fs.Seek(0, SeekOrigin.Begin)
        ' The stored file keeps its name and takes the temp file's bytes, reaching the database
        ' only through the commit below.
        spreadDocumentPopup.BusinessDirectory.FileData.LoadFromStream(spreadDocumentPopup.BusinessDirectory.FileData.FileName, fs)
        fs.Close()

        objSpace.CommitChanges()
    End Sub

End Class
