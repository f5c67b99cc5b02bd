' Extends the module-level invoice controller with Windows-only behavior. On activation it hides
' the storno action. For InvoiceHeader_ListView it also routes the base class's InitWork, DoWork
' and FinalWork events to a wait form. When the grid controls exist, a SelectionChanged handler
' turns the storno action and the delete controller on or off according to the single selected
' invoice. An action exports the selected invoice's report to a PDF in the temp folder and opens
' it as an attachment in a new Outlook mail addressed to the customer's invoice e-mail addresses.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data

Public Class InvoiceVC
    Inherits AlroNix.Module.InvoiceVC

    ''' <summary>
    ''' One wait-form helper exists per controller. The same instance is used for AddHandler and
    ''' RemoveHandler, so the delegates match and detaching works.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        'Storno deaktivalása, ha fejléc
        Frame.GetController(Of AlroNix.Module.InvoiceVC).Actions.Item("aStornoInvoice").Active.SetItemValue("", False)
        ' The wait-form handlers are attached only for the invoice header list view, and
        ' OnDeactivated detaches them under the same condition.
        If View.Id = "InvoiceHeader_ListView" Then

            AddHandler DoWork, AddressOf _WaitFormClass.DoWork
            AddHandler InitWork, AddressOf _WaitFormClass.Initwork
            AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        If View.Id = "InvoiceHeader_ListView" Then
            RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
            RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
            RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
            ' TryCast and the null checks skip the selection handler's removal when the editor is
            ' not a grid or its GridView was never created.
            Dim gridEditor As GridListEditor = TryCast(CType(View, ListView).Editor, GridListEditor)
            If gridEditor IsNot Nothing AndAlso gridEditor.GridView IsNot Nothing Then
                RemoveHandler gridEditor.GridView.SelectionChanged, AddressOf GridView_SelectionChanged
            End If
        End If
        ' The base deactivation runs last, so View and its editor can still be reached during the
        ' cleanup above.
        MyBase.OnDeactivated()
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "InvoiceHeader_ListView" Then
            Dim lisEditor As ListEditor = CType(View, ListView).Editor
            ' The direct CType requires the list view to use a GridListEditor here.
            Dim TGV_Invoices As GridView = CType(lisEditor, GridListEditor).GridView

            ' The handler is attached each time view controls are created and is detached in
            ' OnDeactivated.
            AddHandler TGV_Invoices.SelectionChanged, AddressOf GridView_SelectionChanged

        End If
    End Sub
    ''' <summary>
    ''' The selection is read from the controller's View, not from the sender grid.
    ''' </summary>
    Sub GridView_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs)
        Dim View As GridView = TryCast(sender, GridView)
        If Me.View Is Nothing Then
            Return
        End If
        ' With exactly one selected invoice, storno is active only when the invoice is not already
        ' a storno, and deletion is allowed only when it is editable. With zero or several
        ' selected, storno is disabled and the delete controller keeps its last state.
        If Me.View.SelectedObjects.Count = 1 Then
            Dim _InvoiceHeader As InvoiceHeader = TryCast(Me.View.SelectedObjects(0), InvoiceHeader)
            If _InvoiceHeader IsNot Nothing Then
                If Me.View.Id = "InvoiceHeader_ListView" Then
                    '//Aktív a storno, ha nem stornó
                    If Not _InvoiceHeader.IsStorno Then
                        Frame.GetController(Of AlroNix.Module.InvoiceVC).Actions.Item("aStornoInvoice").Active.SetItemValue("", True)
                    Else
                        Frame.GetController(Of AlroNix.Module.InvoiceVC).Actions.Item("aStornoInvoice").Active.SetItemValue("", False)
                    End If
                    '//Törlés aktív, ha szerkeszthető
                    If Not _InvoiceHeader.IsEditable Then
                        ' This switches off the whole DeleteObjectsViewController, not just one
                        ' action. It uses the key "", so the next single selection can turn it
                        ' back on.
                        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                    Else
                        Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                    End If
                End If
            End If

        Else
            Frame.GetController(Of AlroNix.Module.InvoiceVC).Actions.Item("aStornoInvoice").Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Expects at least one selected object, because SelectedObjects(0) is read directly. The
    ''' report is chosen by currency, filtered to the invoice, and written as a PDF to the temp
    ''' folder. A new mail then gets that file attached and one recipient for each non-blank entry
    ''' of the customer's invoice e-mail list, and it is displayed modally.
    ''' </summary>
    Private Sub CreatePDFAndSendToDefaultMailClient()
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _InvoiceHeader As InvoiceHeader = TryCast(Me.View.SelectedObjects(0), InvoiceHeader)
        Dim _ReportData As ReportData = Nothing
        '// Create Outlook application
        Dim _OutlookApp As New Microsoft.Office.Interop.Outlook.Application()
        Dim _outlookNameSpace As Microsoft.Office.Interop.Outlook.NameSpace     ' service object
        '// Class-level objects for aepocalyptic finally
        Dim _outlookMailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing
        Dim _outlookMailRecipients As Microsoft.Office.Interop.Outlook.Recipients = Nothing
        Dim _outlookMailRecipient As Microsoft.Office.Interop.Outlook.Recipient = Nothing
        Dim _outlookAttachments As Microsoft.Office.Interop.Outlook.Attachments = Nothing
        Dim _outlookAttachment As Microsoft.Office.Interop.Outlook.Attachment = Nothing

        '// Create MAPI namespace and log on current user
        _outlookNameSpace = _OutlookApp.GetNamespace("MAPI")
        ' Logs on to MAPI without showing a profile dialog (ShowDialog False) and in a new session
        ' (NewSession True).
        _outlookNameSpace.Logon(, , False, True)
        '// Create e-mail item
        If _InvoiceHeader IsNot Nothing Then
            If _InvoiceHeader IsNot Nothing Then
                ' An invoice in "HUF" uses the InvoiceType's ReportData layout. Any other
                ' currency, for example "EUR", uses ReportData_DEV. If the chosen layout is
                ' Nothing, nothing is sent.
                If _InvoiceHeader.CurrencyName.ShortName = "HUF" Then
                    _ReportData = _InvoiceHeader.InvoiceType.ReportData
                Else
                    _ReportData = _InvoiceHeader.InvoiceType.ReportData_DEV
                End If
            End If
            If _ReportData IsNot Nothing Then

                Dim _Report As XafReport = CType(_ReportData.LoadReport(objectSpace), XafReport)
                '//Filter
                _Report.FilterString = "[InvoiceHeader.Oid]='" & _InvoiceHeader.Oid.ToString & "'"
                '//Streammé írni
                Dim _path As String = System.IO.Path.GetTempPath()
                Dim _DocumentNumbercorrect As String = GeneralFunction.CorrectFileName(_InvoiceHeader.DocumentNumber)
                ' The file name is the temp path plus the sanitized document number plus ".pdf".
                ' FileMode.Create overwrites an earlier file, so sending the same invoice again
                ' replaces its PDF.
                Dim _FileName As String = _path & _DocumentNumbercorrect & ".pdf"
                Dim _Stream As New System.IO.FileStream(_FileName, System.IO.FileMode.Create)
                _Report.ExportToPdf(_Stream)

                ' The stream is closed before the attachment is added, so Outlook reads a complete
                ' file that is no longer held open.
                _Stream.Close()

                Try
                    _outlookMailItem = CType(_OutlookApp.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), Microsoft.Office.Interop.Outlook.MailItem)
                    _outlookMailItem.Subject = "SZÁMLA"
                    '// Attach file to the e-mail
                    _outlookAttachments = _outlookMailItem.Attachments
                    _outlookAttachment = _outlookAttachments.Add(_FileName)

                    '// Add recipient to the e-mail
                    _outlookMailRecipients = _outlookMailItem.Recipients
                    Dim sep() As Char = {";"c}
                    Dim i As String
                    For Each i In If(_InvoiceHeader.Customers.EMail_Invoice, "").Split(sep)
                        If LTrim(RTrim(i)) <> "" Then

                            _outlookMailRecipient = _outlookMailRecipients.Add(i)
                        End If

                    Next
                    ' Only the last added recipient is resolved, and the message is shown only if
                    ' that one resolves, or if there is no recipient at all.
                    If _outlookMailRecipient IsNot Nothing Then
                        _outlookMailRecipient.Resolve()
                    End If

                    '// Display, send or edit your e-mail
                    If _outlookMailRecipient Is Nothing OrElse _outlookMailRecipient.Resolved = True Then
                        ' Display(True) shows the mail modally, so this method waits until the
                        ' user closes the mail window.
                        _outlookMailItem.Display(True)
                    Else
                        System.Windows.Forms.MessageBox.Show("There is no such record in your address book.")
                    End If
                Catch ex As Exception
                    ' Any failure while building the mail is reported in a message box. The
                    ' exported PDF stays in the temp folder.
                    System.Windows.Forms.MessageBox.Show(ex.Message, "An exception is occured in the code of add-in.")
                Finally
                    ' Releases the COM wrappers for the last recipient, the recipient collection
                    ' and the mail item, skipping any that were never obtained.
                    If Not IsNothing(_outlookMailRecipient) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_outlookMailRecipient) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_outlookMailRecipient)
                    If Not IsNothing(_outlookMailRecipients) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_outlookMailRecipients) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_outlookMailRecipients)
                    If Not IsNothing(_outlookMailItem) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(_outlookMailItem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_outlookMailItem)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handler for the send-invoice action; all of the work happens in
    ''' CreatePDFAndSendToDefaultMailClient.
    ''' </summary>
    Private Sub aGeneratePDFandSendDefaultMailClient_Invoice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGeneratePDFandSendDefaultMailClient_Invoice.Execute
        CreatePDFAndSendToDefaultMailClient()


    End Sub

End Class
