' Windows-side controller that lets a balance header detail view edit a stored OpenXml
' spreadsheet. On activation it routes the base controller's DoWork, InitWork and FinalWork events
' to a wait form. In the BallanceHeader_DetailView it also hooks the SpreadXML item's control
' creation and the save action. When the control appears, the header's stored file is written to a
' temp file, loaded into the spreadsheet, given custom functions and filled with header data.
' Before each save, the cover sheet is filled in, the document is written to a temp file and
' copied into a new FileData on the header. The print preview, import, export and recalculate
' actions all work on the cached spreadsheet control.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors

Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet

Imports WaitClass
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Utils

Partial Public Class BallanceVC
    Inherits AlroNix.[Module].BallanceVC

    ''' <summary>
    ''' Receives the base controller's work events, so a wait form can show while long work runs.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Spreadsheet inside the SpreadXML item's user control. It stays Nothing until that control is
    ''' created, which is why each action checks it before use.
    ''' </summary>
    Private _SpreadsheetControl As SpreadsheetControl

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Runs after InitializeComponent, because the designer code is what fills the components
        ' container that the actions are registered from.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Each AddHandler here has a matching RemoveHandler in OnDeactivated; otherwise a
        ' reactivated controller would call the wait form twice per event.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

        If View.Id = "BallanceHeader_DetailView" Then
            Dim dv As DetailView
            dv = TryCast(View, DetailView)

            Dim _ViewItem As Editors.ViewItem
            _ViewItem = dv.FindItem("SpreadXML")

            If Not (_ViewItem Is Nothing) Then
                AddHandler _ViewItem.ControlCreated, AddressOf _SpreadXML_ViewItem_ControlCreated
                ' Executing fires before the object space is saved, so the FileData assigned in
                ' SaveAction_Executing is stored in the same save.
                AddHandler Me.Frame.GetController(Of Modificationscontroller).SaveAction.Executing, AddressOf SaveAction_Executing
            End If
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

        If View.Id = "BallanceHeader_DetailView" Then
            ' Only detached for the detail view id, which matches where it was attached; if
            ' SpreadXML was missing it was never added, and removing an absent handler is
            ' harmless.
            RemoveHandler Me.Frame.GetController(Of Modificationscontroller).SaveAction.Executing, AddressOf SaveAction_Executing
        End If
    End Sub

#Region "SpreadHandle"

    Private Sub _SpreadXML_ViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As BallanceHeader
        ' In a detail view the first selected object is the current header; TryCast yields Nothing
        ' for any other type, which the check below handles.
        obj = TryCast(View.SelectedObjects(0), BallanceHeader)

        Dim _object As Object
        _object = (TryCast(sender, ViewItem)).Control

        Dim _SpreadSimpleUserControl As SpreadSimpleUserControl
        _SpreadSimpleUserControl = TryCast(_object, SpreadSimpleUserControl)
        _SpreadsheetControl = (TryCast(_object, SpreadSimpleUserControl)).SpreadsheetControl1

        If Not (obj Is Nothing) Then
            If Not (obj.SpreadFileData Is Nothing) Then
                Dim _TempFileName As String
                ' The temp file takes the stored file's own name, so it is overwritten each time
                ' the same file is opened.
                _TempFileName = Path.Combine(Path.GetTempPath(), obj.SpreadFileData.FileName)

                Dim _WritableStream As Stream
                _WritableStream = New FileStream(_TempFileName, FileMode.Create)
                obj.SpreadFileData.SaveToStream(_WritableStream)
                _WritableStream.Close()

                Dim _ReadableStream As New FileStream(_TempFileName, FileMode.Open, FileAccess.Read)

                Dim _ReadableStreamReader As New StreamReader(_ReadableStream)

                Dim _SpreadsheetComponent As IWorkbook
                _SpreadsheetComponent = _SpreadsheetControl.Document

                _ReadableStream.Seek(0, SeekOrigin.Begin)

                ' The document is loaded from a file stream, not from the FileData directly; the
                ' stream is closed right after the load.
                _SpreadsheetComponent.LoadDocument(_ReadableStream, DevExpress.Spreadsheet.DocumentFormat.OpenXml)

                _ReadableStream.Close()


                ' Runs only after the document is loaded, since it writes into named worksheets of
                ' that document.
                InitSpread(obj)
            End If
        End If
    End Sub

    Private Sub SaveAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim obj As BallanceHeader
        obj = TryCast(View.SelectedObjects(0), BallanceHeader)

        Dim _objectSpace As XPObjectSpace
        _objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        If Not (_SpreadsheetControl Is Nothing) Then
            Dim _WorkbookPath As String

            ' Cover cells are written before serialization so they are included in the stored
            ' copy.
            FormatSpread(obj)

            ' A fixed temp name is used, so each save truncates the same file.
            _WorkbookPath = Path.Combine(Path.GetTempPath(), "BALANCE.XML")

            Dim _WritableStream As Stream
            _WritableStream = New FileStream(_WorkbookPath, FileMode.Create)
            _SpreadsheetControl.Document.SaveDocument(_WritableStream, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
            _WritableStream.Close()


            Dim _ReadableStream As New FileStream(_WorkbookPath, FileMode.Open, FileAccess.Read)

            Dim _ReadableStreamReader As New StreamReader(_ReadableStream)

            _ReadableStream.Seek(0, SeekOrigin.Begin)

            Dim _FileData As FileData
            ' A new FileData is created in the view's object space on every save, rather than
            ' updating the existing one in place.
            _FileData = _objectSpace.CreateObject(Of FileData)()
            _FileData.LoadFromStream("BALANCE.XML", _ReadableStream)
            _ReadableStream.Close()
            obj.SpreadFileData = _FileData
        End If
    End Sub

    Private Sub InitSpread(ByVal _BallanceHeader As BallanceHeader)
        Dim _objectSpace As XPObjectSpace
        _objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        ' Built from the current header and object space.
        Dim _BallanceSpreadCustomFunctions As New BallanceSpreadCustomFunctions(_BallanceHeader, _objectSpace)

        Dim _Workbook As IWorkbook
        _Workbook = _SpreadsheetControl.Document

        ' Registration is by name. If a function with this name is already in the workbook, the
        ' new instance is discarded and the one already registered stays.
        If Not (_Workbook.CustomFunctions.Contains(_BallanceSpreadCustomFunctions.Name)) Then
            _Workbook.CustomFunctions.Add(_BallanceSpreadCustomFunctions)
        End If

        Dim _Worksheet As Worksheet
        _Worksheet = _Workbook.Worksheets("Borító")
        ' The dashes are removed, then each character goes into its own cell, skipping columns C
        ' and F. Example: "01-09-123456" becomes "0109123456", giving A3 "0", B3 "1", D3 "0", E3
        ' "9", G3 through L3 "1","2","3","4","5","6". Mid returns an empty string for positions
        ' past the end, so shorter numbers leave the trailing cells blank.
        _Worksheet.Cells("A3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 1, 1))
        _Worksheet.Cells("B3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 2, 1))
        _Worksheet.Cells("D3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 3, 1))
        _Worksheet.Cells("E3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 4, 1))
        _Worksheet.Cells("G3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 5, 1))
        _Worksheet.Cells("H3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 6, 1))
        _Worksheet.Cells("I3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 7, 1))
        _Worksheet.Cells("J3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 8, 1))
        _Worksheet.Cells("K3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 9, 1))
        _Worksheet.Cells("L3").SetValue(Mid(Replace(_BallanceHeader.CustomersFrom.CompanyRegistrationNumber, "-", ""), 10, 1))

        _Worksheet = _Workbook.Worksheets("Eszközök A")
        ' R11 takes the end date of the previous trial balance and T11 the end date of the current
        ' one, both as yyyy.MM.dd text, not date values.
        _Worksheet.Cells("R11").SetValue(Format(_BallanceHeader.TrialBalanceHeaderBefore.DateTo.Date, "yyyy.MM.dd"))
        _Worksheet.Cells("T11").SetValue(Format(_BallanceHeader.TrialBalanceHeader.DateTo.Date, "yyyy.MM.dd"))
    End Sub

    Private Sub FormatSpread(ByVal _BallanceHeader As BallanceHeader)
        Dim _Workbook As IWorkbook
        _Workbook = _SpreadsheetControl.Document

        Dim _Worksheet As Worksheet
        _Worksheet = _Workbook.Worksheets("Borító")

        Dim _MritableRange As DevExpress.Spreadsheet.Range
        _MritableRange = _Worksheet.GetUsedRange()

        _Worksheet.Cells("B14").SetValue(_BallanceHeader.CustomersFrom.FullName)

        ' Written as "ZipPostal. City, Street" from the customer's first address.
        _Worksheet.Cells("B15").SetValue(_BallanceHeader.CustomersFrom.Address1.ZipPostal & ". " & _BallanceHeader.CustomersFrom.Address1.City & ", " & _BallanceHeader.CustomersFrom.Address1.Street)

        ' The period text uses the current trial balance's start and end dates, joined by " - ".
        _Worksheet.Cells("B20").SetValue("Beszámolási idõszak:    " & Format(_BallanceHeader.TrialBalanceHeader.DateFrom.Date, "yyyy.MM.dd") & " - " & Format(_BallanceHeader.TrialBalanceHeader.DateTo.Date, "yyyy.MM.dd"))
        _Worksheet.Cells("B17").SetValue(Format(_BallanceHeader.TrialBalanceHeader.DateTo.Date, "yyyy.MM.dd") & "-i mérleg fordulónapi")
    End Sub

    Private Sub aSpreadPrintPreview_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSpreadPrintPreview.Execute
        Dim _Workbook As IWorkbook
        ' When the control was never created, _Workbook stays Nothing and the preview is skipped.
        If Not (_SpreadsheetControl Is Nothing) Then _Workbook = _SpreadsheetControl.Document

        If Not (_Workbook Is Nothing) Then
            ' Both Using blocks dispose the printing objects once the modal preview dialog is
            ' closed.
            Using _printingSystem As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
                Using _printableComponentLink As DevExpress.XtraPrinting.PrintableComponentLink = New DevExpress.XtraPrinting.PrintableComponentLink(_printingSystem)
                    _printableComponentLink.Component = _Workbook
                    _printableComponentLink.CreateDocument()
                    _printableComponentLink.ShowPreviewDialog()
                End Using
            End Using
        End If
    End Sub

    Private Sub aSpreadImportXML_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSpreadImportXML.Execute
        Dim dlg As New OpenFileDialog()
        dlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        dlg.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        dlg.FilterIndex = 1
        dlg.RestoreDirectory = True
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Replaces the loaded document in the control only; the header's stored FileData
            ' changes only when the save action next runs.
            _SpreadsheetControl.LoadDocument(dlg.FileName, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
        End If
    End Sub

    Private Sub aSpreadExportXML_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSpreadExportXML.Execute
        Dim dlg As New SaveFileDialog()
        dlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        dlg.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        dlg.FilterIndex = 1
        dlg.RestoreDirectory = True
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Writes the document as shown, without the cover-sheet text that FormatSpread adds on
            ' save.
            _SpreadsheetControl.SaveDocument(dlg.FileName, DevExpress.Spreadsheet.DocumentFormat.OpenXml)
        End If
    End Sub

    Private Sub aSpreadRecalculate_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSpreadRecalculate.Execute
        Dim _Workbook As IWorkbook
        If Not (_SpreadsheetControl Is Nothing) Then
            _Workbook = _SpreadsheetControl.Document
            ' Recalculates every formula in the workbook, including any that use the registered
            ' custom functions.
            _Workbook.Calculate()
        End If
    End Sub

#End Region

End Class
