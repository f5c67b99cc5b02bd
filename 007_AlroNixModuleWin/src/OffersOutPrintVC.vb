' Windows subclass of the outgoing-offer print controller that adds a mail action and handles the
' aOffersOutPrintPDF2 action. The mail action exports the selected finalized offer's report to a
' temporary PDF, attaches it to a new OutlookEMail object and opens that mail in a detail view.
' The PDF action needs the RichEdit control of the DocumentBody item, captured when that item's
' control is created. It recalculates and saves an editable offer, exports the rich text and the
' report to temporary PDFs, merges them rich text first, stores the result as PDF_Original,
' commits, and opens the file. In both actions the print choice's Data "0" or "1" picks ReportData
' or ReportData1.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports System.IO
Imports Gnostice.PDFOne
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraReports.UI

Public Class OffersOutPrintVC
    Inherits AlroNix.[Module].OffersOutPrintVC

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets the Execute handler below bind through Handles; its visibility is switched
    ''' per view in OnActivated.
    ''' </summary>
    Friend WithEvents aOfferOutSendMailDeatil As DevExpress.ExpressApp.Actions.SimpleAction
    Private _ReportServiceController As ReportServiceController
    ''' <summary>
    ''' Filled only by the DocumentBody control-created handler and cleared on deactivation, so the
    ''' PDF action refuses to run until that control exists in the current view.
    ''' </summary>
    Private _RichEditControl As RichEditControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOfferOutSendMailDeatil = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOfferOutPrintChoice
        '
        Me.aOfferOutPrintChoice.Caption = "Print documentWIN"
        '
        'aOfferOutSendMailDeatil
        '
        Me.aOfferOutSendMailDeatil.Caption = "Send offer out header via outlook"
        Me.aOfferOutSendMailDeatil.Category = ""
        Me.aOfferOutSendMailDeatil.ConfirmationMessage = Nothing
        Me.aOfferOutSendMailDeatil.Id = "aOfferOutSendMailDeatil"
        Me.aOfferOutSendMailDeatil.ImageName = "mail2"
        Me.aOfferOutSendMailDeatil.Shortcut = Nothing
        Me.aOfferOutSendMailDeatil.Tag = Nothing
        Me.aOfferOutSendMailDeatil.TargetObjectsCriteria = Nothing
        Me.aOfferOutSendMailDeatil.TargetViewId = ""
        Me.aOfferOutSendMailDeatil.ToolTip = Nothing
        Me.aOfferOutSendMailDeatil.TypeOfView = Nothing
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The action is hidden first and shown again only for the offer detail view or the
        ' opportunity's offer list; each call reuses the same empty key, so the last call decides.
        Me.Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", False)
        If View.Id = "OfferOutHeader_DetailView" Then
            Me.Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", True)
        End If
        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            Me.Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", True)
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        _RichEditControl = Nothing
        ' Leaving the detail view hides the action, while leaving the opportunity's offer list
        ' leaves it active.
        If View.Id = "OfferOutHeader_DetailView" Then
            Me.Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", False)
        End If
        If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
            Me.Frame.GetController(Of OffersOutPrintVC).aOfferOutSendMailDeatil.Active.SetItemValue("", True)
        End If

    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
        If View.Id = "OfferOutHeader_DetailView" Then
            Dim dv As DetailView = TryCast(View, DetailView)
            ' The item's control can be created later than the view's controls, for example when
            ' its tab is first shown, so the control is captured in ControlCreated rather than
            ' read here.
            Dim RichEditContolViewItem As ViewItem = dv.FindItem("DocumentBody")
            If RichEditContolViewItem IsNot Nothing Then
                AddHandler RichEditContolViewItem.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If

    End Sub
    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Object = TryCast(sender, ViewItem).Control

        Dim RichEditUserControl As RichEditUserControl = TryCast(obj, RichEditUserControl)

        ' Keeps the inner RichEditControl, which the PDF action exports to produce the
        ' document-body pages.
        _RichEditControl = TryCast(obj, RichEditUserControl).RichEditControl


    End Sub
    Private Sub aOfferOutSendMailDeatil_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOfferOutSendMailDeatil.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' With nothing selected the exception reaches the Catch below and is shown in a
            ' message box.
            If Me.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen ajánlat sem!")

            End If
            Dim Offersheader As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)

            ' Only non-editable offers are mailed; an editable one falls to the Else branch and is
            ' rejected.
            If Not Offersheader.IsEditable Then
                Dim ReportData As ReportData
                If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem Is Nothing Then Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
                Select Case Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data
                    Case "0"
                        ReportData = Offersheader.OfferOutParameters.ReportData
                    Case "1"
                        ReportData = Offersheader.OfferOutParameters.ReportData1
                    Case Else
                        Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
                End Select

                If ReportData IsNot Nothing Then
                    Dim objectspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

                    ' The temp file name is built from the document number, so a DocumentNumber of
                    ' "A-100" gives the temp folder plus CorrectFileName("A-100.pdf").
                    Dim path As String = System.IO.Path.GetTempPath() & CorrectFileName(Offersheader.DocumentNumber & ".pdf")

                    Dim report As XafReport = ReportData.LoadReport(objectspace)
                    ' Limits the report to rows of this offer; for an Oid of 42 the filter is
                    ' "[OfferOutHeader.Oid]='42'".
                    report.FilterString = "[OfferOutHeader.Oid]='" & Offersheader.Oid.ToString & "'"
                    ' FileMode.Create overwrites any earlier export with the same name in the temp
                    ' folder.
                    Dim str As New FileStream(path, FileMode.Create)
                    report.ExportToPdf(str)
                    str.Close()
                    ' The mail, attachment link and file object are created in the current view's
                    ' object space, which the mail detail view reuses, so they are saved only when
                    ' that space is committed.
                    Dim Mail As OutlookEMail = objectspace.CreateObject(Of OutlookEMail)
                    Dim MailAttach As OutlookEMailAttachments = objectspace.CreateObject(Of OutlookEMailAttachments)
                    Dim Attach1 As DocumentFileData = objectspace.CreateObject(Of DocumentFileData)

                    ' The export stream was closed above, so the finished PDF is reopened for
                    ' reading into the attachment.
                    str = New FileStream(path, FileMode.Open)
                    Try
                    If Offersheader.CRM_Opportunities IsNot Nothing Then
                        Mail.CRM_Leads = Offersheader.CRM_Opportunities.CRM_Leads
                        Mail.CRM_Opportunities = Offersheader.CRM_Opportunities
                    End If

                    Mail.Recipients = Offersheader.Contact.Email
                    ' A missing address, whether empty or Nothing (both compare equal to "" in
                    ' Visual Basic), is replaced by a notice in the recipients field, so the mail
                    ' still opens and shows why it has no address.
                    If Mail.Recipients = "" Then Mail.Recipients = "A kapcsolattartónak nincs e-mail címe."
                    Mail.Subject = "Árajánlat"
                    Dim AttachFileName As String = Offersheader.DocumentNumber & ".pdf"
                    Attach1.File = New DevExpress.Persistent.BaseImpl.FileData(objectspace.Session)
                    ' The stream is loaded under the uncorrected name, which is then overwritten
                    ' by the corrected file name on the next line.
                    Attach1.File.LoadFromStream(AttachFileName, str)
                    Attach1.File.FileName = CorrectFileName(Offersheader.DocumentNumber & ".pdf")
                    MailAttach.DocumentFileData = Attach1

                    Mail.OutlookEMailAttachments.Add(MailAttach)
                    Finally
                    str.Close()
                    ' Once the attachment's FileData has read the PDF, or building the mail has
                    ' failed, the temp file can go.
                    If System.IO.File.Exists(path) Then
                        System.IO.File.Delete(path)
                    End If
                    End Try
                    ' The created mail detail view is shown as the action's result, and the user
                    ' can edit or send it there.
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectspace, "OutlookEMail_DetailView", False, Mail)
                    Me.View.Refresh()

                Else
                    Throw New UserFriendlyException("Üres a ReportData1 property!")
                End If
            Else
                Throw New UserFriendlyException("Csak végleges kimenő árajánlatot lehet e-mailben pdf-ként elküldeni.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aOffersOutPrintPDF2_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOffersOutPrintPDF2.Execute
        Try
            If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem Is Nothing Then Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
            ' Requires the DocumentBody control captured in RichEditContolViewItem_ControlCreated;
            ' without it the rich text pages could not be exported.
            If _RichEditControl Is Nothing Then
                Throw New Exception("*A PDF elkészítéséhez aktiválni kell a ""Dokumentum"" fület a részletes nézetben!")
            End If


            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


            Dim Offersheader As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
            ' An editable offer is recalculated and committed first, so the report, which loads
            ' its data through the object space, reads the saved totals.
            If Offersheader.IsEditable Then
                Offersheader.RecalculateOfferOut(Offersheader, os)
                os.CommitChanges()
            End If

            ' pathPDF2 is only a file name, used both for the temp file and as the name stored in
            ' FileData; pathPDF is its full temp path.
            Dim pathPDF2 As String = CorrectFileName(Offersheader.DocumentNumber) & ".pdf"
            ' Fixed intermediate names are reused on every run and overwritten through
            ' FileMode.Create.
            Dim pathPDF1 As String = System.IO.Path.GetTempPath() & "Report.pdf"
            Dim pathPDF10 As String = System.IO.Path.GetTempPath() & "RTF.pdf"
            Dim pathPDF As String = System.IO.Path.GetTempPath() & pathPDF2
            Dim docOriginalPDF As New Gnostice.PDFOne.PDFDocument("YOUR-PDFONE-LICENSE-KEY")

            Dim docTEMP1 As New Gnostice.PDFOne.PDFDocument("YOUR-PDFONE-LICENSE-KEY")
            Dim docTEMP As New Gnostice.PDFOne.PDFDocument("YOUR-PDFONE-LICENSE-KEY")
            Dim ReportData As ReportData
            Dim FileStream As System.IO.FileStream
            Select Case Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data
                Case "0"
                    ReportData = Offersheader.OfferOutParameters.ReportData
                Case "1"
                    ReportData = Offersheader.OfferOutParameters.ReportData1
                Case Else
                    Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
            End Select




            ' When the chosen ReportData is Nothing, docOriginalPDF stays unloaded and the merged
            ' file receives only the rich text pages.
            If ReportData IsNot Nothing Then
                Dim report As XafReport = ReportData.LoadReport(os)
                Dim filterString As String = "[OfferOutHeader.Oid]='" & Offersheader.Oid.ToString & "'"
                FileStream = New System.IO.FileStream(pathPDF1, System.IO.FileMode.Create)
                report.FilterString = filterString
                report.ExportToPdf(FileStream)
                FileStream.Close()
                docOriginalPDF.Load(pathPDF1)
            End If


            If _RichEditControl IsNot Nothing Then

                FileStream = New System.IO.FileStream(pathPDF10, System.IO.FileMode.Create)
                _RichEditControl.ExportToPdf(FileStream)
                FileStream.Close()
                docTEMP1.Load(pathPDF10)

            End If
            ' The merge order sets the page order: document-body pages first, then the report
            ' pages.
            docTEMP.Merge(docTEMP1)
            docTEMP.Merge(docOriginalPDF)

            docTEMP.Save(pathPDF)
            docTEMP.Close()
            docTEMP1.Close()
            docOriginalPDF.Close()

            ' The merged file is reopened so its bytes can be stored on the offer as PDF_Original;
            ' the following commit saves that together with any other pending changes.
            FileStream = New System.IO.FileStream(pathPDF, System.IO.FileMode.Open)
            Dim file1 As New DevExpress.Persistent.BaseImpl.FileData(os.Session)
            file1.LoadFromStream(pathPDF2, FileStream)
            Offersheader.PDF_Original = file1

            FileStream.Close()
            os.CommitChanges()

            ' Opens the merged PDF from the temp folder with the program the system associates
            ' with PDF files.
            System.Diagnostics.Process.Start(pathPDF)

        Catch ex As Exception
            ' Any failure in the steps above ends here, and the message is shown with a localized
            ' caption.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
