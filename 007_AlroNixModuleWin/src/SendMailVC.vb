' Adds two detail-view actions that export a PDF and attach it to a new e-mail object created in a
' fresh object space, then open that e-mail's detail view for editing. For leads, the PDF comes
' from the rich edit control in the DocumentBody item. That control is captured only after
' OnViewControlsCreated hooks the item's ControlCreated event, so the lead action depends on the
' view having built it first. For opportunities, the PDF comes from a report template found
' through the parameters of the lead's immovables group, filtered to the current opportunity. Both
' paths write the PDF to a fixed temp-folder file, reopen it for reading and load it into a
' FileData object.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports AlroNix.[Module].Win
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Win.Templates
Imports DevExpress.ExpressApp.Xpo.DB
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Reports.Win
Imports System.IO
Imports DevExpress.XtraRichEdit
Imports DevExpress.ExpressApp.Win.SystemModule

Public Class SendMailVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        ' Exposes the actions created in the designer container through this controller so the
        ' framework can show them.
        Me.RegisterActions(components)
    End Sub
    Private reportService As WinReportServiceController
    Private printingService As PrintingController
    ''' <summary>
    ''' Buffer that reportService_CustomShowPreview fills with HTML and that both send actions
    ''' rewind; _StreamReader wraps it for the controller's lifetime.
    ''' </summary>
    Private _MemoryStream As New MemoryStream
    Private _StreamReader As New StreamReader(_MemoryStream)
    ''' <summary>
    ''' Set only by RichEditContolViewItem_ControlCreated, so it stays Nothing until a lead detail
    ''' view has built its DocumentBody control; the lead export then throws into that action's
    ''' catch.
    ''' </summary>
    Private _RichEditControl As RichEditControl

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so the actions exist before the controller
        ' joins the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing the container also disposes the two actions that were created into it.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.aSendMailCRMEstate_Leads = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSendEMailLawyerDocument = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSendMailCRMEstate_Leads
        '
        Me.aSendMailCRMEstate_Leads.Caption = "Send mail"
        Me.aSendMailCRMEstate_Leads.Category = "aSendMailCRMEstate_Leads"
        Me.aSendMailCRMEstate_Leads.ConfirmationMessage = Nothing
        Me.aSendMailCRMEstate_Leads.Id = "aSendMailCRMEstate_Leads"
        Me.aSendMailCRMEstate_Leads.ImageName = "mail2"
        Me.aSendMailCRMEstate_Leads.Shortcut = Nothing
        Me.aSendMailCRMEstate_Leads.Tag = Nothing
        Me.aSendMailCRMEstate_Leads.TargetObjectsCriteria = Nothing
        Me.aSendMailCRMEstate_Leads.TargetObjectType = GetType(AlroNix.[Module].CRMEstate_Leads)
        Me.aSendMailCRMEstate_Leads.TargetViewId = ""
        Me.aSendMailCRMEstate_Leads.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSendMailCRMEstate_Leads.ToolTip = Nothing
        Me.aSendMailCRMEstate_Leads.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aSendEMailLawyerDocument
        '
        Me.aSendEMailLawyerDocument.Caption = "Send EMail Lawyer Document"
        Me.aSendEMailLawyerDocument.Category = ""
        Me.aSendEMailLawyerDocument.ConfirmationMessage = Nothing
        Me.aSendEMailLawyerDocument.Id = "aSendEMailLawyerDocument"
        Me.aSendEMailLawyerDocument.ImageName = Nothing
        Me.aSendEMailLawyerDocument.Shortcut = Nothing
        Me.aSendEMailLawyerDocument.Tag = Nothing
        Me.aSendEMailLawyerDocument.TargetObjectsCriteria = Nothing
        Me.aSendEMailLawyerDocument.TargetObjectType = GetType(AlroNix.[Module].CRMEstate_Opportunity)
        Me.aSendEMailLawyerDocument.TargetViewId = Nothing
        Me.aSendEMailLawyerDocument.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSendEMailLawyerDocument.ToolTip = Nothing
        Me.aSendEMailLawyerDocument.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    Friend WithEvents aSendMailCRMEstate_Leads As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSendEMailLawyerDocument As DevExpress.ExpressApp.Actions.SimpleAction
#End Region

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Only the view with this exact Id gets the hook; other views leave _RichEditControl as it
        ' was.
        If Me.View.Id = "CRMEstate_Leads_DetailView" Then
            Dim View As DetailView = TryCast(Me.View, DetailView)
            Dim va As ViewItem = (View).FindItem("DocumentBody")
            If va IsNot Nothing Then
                ' Subscribing to ControlCreated lets the handler pick up the control whenever the
                ' item builds it, instead of reading Control at this point.
                AddHandler va.ControlCreated, AddressOf RichEditContolViewItem_ControlCreated
            End If
        End If
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Fetched on each activation so the references belong to the frame this controller is
        ' currently active in.
        reportService = Frame.GetController(Of WinReportServiceController)()
        printingService = Frame.GetController(Of PrintingController)()
    End Sub
    Private Sub aSendMailReportCRMEstate_Leads_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs)

    End Sub
    Private Sub reportService_CustomShowPreview(ByVal sender As Object, ByVal e As CustomShowPreviewEventArgs)
        ' CreateDocument builds the pages before ExportToHtml writes them into the shared
        ' _MemoryStream; setting Handled stops the normal preview from being shown.
        CType(e.Report, DevExpress.XtraReports.UI.XtraReport).CreateDocument()
        CType(e.Report, DevExpress.XtraReports.UI.XtraReport).ExportToHtml(_MemoryStream)
        e.Handled = True
    End Sub
    Private Sub aSendMailCRMEstate_Leads_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSendMailCRMEstate_Leads.Execute
        Try
            Dim MyXPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Every object below is created in this new space, and the e-mail detail view opens on
            ' it as a root view, so saving there commits the e-mail and attachment together.
            Dim objectSpace As XPObjectSpace = DirectCast(Me.Application.CreateObjectSpace, XPObjectSpace)
            ' If the current object is not a lead, obj is Nothing, and the later obj.Oid access
            ' lands in the catch.
            Dim obj As CRMEstate_Leads = TryCast(Me.View.SelectedObjects(0), CRMEstate_Leads)

            ' The name is fixed in the temp folder, so each send overwrites the previous export.
            Dim fileName As String = Path.GetTempPath & "Ajánlat.pdf"
            Dim fs As FileStream = New FileStream(fileName, FileMode.Create)
            Try
                ' Finally closes the file even when the export fails, before it is reopened
                ' read-only.
                _RichEditControl.ExportToPdf(fs)
            Finally
                fs.Close()
            End Try
            ' Reopened from the start so LoadFromStream reads the whole PDF.
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim _StreamReader1 As New StreamReader(fs)
            fs.Seek(0, SeekOrigin.Begin)

            Dim OutlookEMailAttachments As OutlookEMailAttachments = objectSpace.CreateObject(Of OutlookEMailAttachments)()
            Dim DocumentFileData As DocumentFileData = objectSpace.CreateObject(Of DocumentFileData)()
            DocumentFileData.File = New DevExpress.Persistent.BaseImpl.FileData(objectSpace.Session)
            DocumentFileData.File.LoadFromStream("Ajánlat.pdf", fs)
            DocumentFileData.File.FileName = "Ajánlat.pdf"
            OutlookEMailAttachments.DocumentFileData = objectSpace.GetObject(Of DocumentFileData)(DocumentFileData)
            _StreamReader1.Close()
            fs.Close()

            _MemoryStream.Position = 0
            Dim OutlookEMail As OutlookEMail = objectSpace.CreateObject(Of OutlookEMail)()
            OutlookEMail.HTMLBody = ""
            OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate
            ' The lead is re-fetched by key so the e-mail references an instance from its own
            ' object space, not from the view's.
            OutlookEMail.CRMEstate_Leads = objectSpace.GetObjectByKey(Of CRMEstate_Leads)(obj.Oid)
            ' An empty or missing address still opens the e-mail, with a placeholder in Recipients
            ' instead of an error.
            If obj.EMail = "" Or obj.EMail Is Nothing Then
                OutlookEMail.Recipients = "< = Nincs beállítva e-mail cím az ügyfélhez! = >"
            Else
                OutlookEMail.Recipients = obj.EMail
            End If
            OutlookEMail.OutlookEMailAttachments.Add(OutlookEMailAttachments)
            ' Nothing is saved here; the e-mail view is shown for the user to review and commit.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectSpace, "OutlookEMail_DetailView", True, OutlookEMail)


        Catch ex As Exception
            ' Any failure, including a missing rich edit control or selection, shows a message box
            ' with a localized caption, and no view opens.
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    Private Sub RichEditContolViewItem_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim RichEditUserControl As Object = TryCast(sender, ViewItem).Control
        ' sender is the DocumentBody view item; its control is cast to RichEditUserControl, and
        ' the inner RichEditControl is kept for the lead export.
        _RichEditControl = TryCast(RichEditUserControl, RichEditUserControl).RichEditControl
    End Sub
    Private Sub aSendEMailLawyerDocument_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSendEMailLawyerDocument.Execute
        Try
            Dim MyXPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim objectSpace As XPObjectSpace = DirectCast(Me.Application.CreateObjectSpace, XPObjectSpace)
            Dim obj As CRMEstate_Opportunity = TryCast(Me.View.SelectedObjects(0), CRMEstate_Opportunity)
            ' Guards the selected object before the navigation chain below dereferences it.
            If obj Is Nothing Then
                Throw New Exception(("*Váratlan hiba történt, a folyamat megszakadt!"))
            End If

            ' Walks from opportunity to lead, price list header and immovables group, then finds
            ' that group's parameters by Oid; a Nothing anywhere in the chain throws into the
            ' catch.
            Dim ImmovablesGroupsParameters As ImmovablesGroupsParameters = objectSpace.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups.Oid=?", obj.CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups.Oid))
            If ImmovablesGroupsParameters Is Nothing Then
                Throw New Exception("*Nincsenek beállítva a(z) " & obj.CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups.ShortName & " paraméterei!")
            End If

            ' The contract template report configured for the group supplies the lawyer document.
            Dim ReportData As ReportData = ImmovablesGroupsParameters.ReportData_Contract_Temp

            If ReportData Is Nothing Then
                Throw New Exception("*Nincs beállítva az ügyvédi segédanyag nyomtatvány!" & vbNewLine & "Kérem, ellenõrizze!")
            End If
            Dim _XafReport As XafReport = ReportData.LoadReport(objectSpace)


            ' Limits the report to the current opportunity; for example, an Oid whose text is 42
            ' yields [CRMEstate_Opportunity.Oid]='42'.
            _XafReport.FilterString = "[CRMEstate_Opportunity.Oid]='" & obj.Oid.ToString & "'"

            Dim fileName As String = Path.GetTempPath & "Ügyvédi segédlet.pdf"
            Dim fs As FileStream = New FileStream(fileName, FileMode.Create)
            Try
                _XafReport.ExportToPdf(fs)
            Finally
                fs.Close()
            End Try
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim _StreamReader1 As New StreamReader(fs)
            fs.Seek(0, SeekOrigin.Begin)

            Dim OutlookEMailAttachments As OutlookEMailAttachments = objectSpace.CreateObject(Of OutlookEMailAttachments)()
            Dim DocumentFileData As DocumentFileData = objectSpace.CreateObject(Of DocumentFileData)()
            DocumentFileData.File = New DevExpress.Persistent.BaseImpl.FileData(objectSpace.Session)
            DocumentFileData.File.LoadFromStream("Ügyvédi segédlet.pdf", fs)
            DocumentFileData.File.FileName = "Ügyvédi segédlet.pdf"
            ' Assigned directly because both objects were created in objectSpace.
            OutlookEMailAttachments.DocumentFileData = DocumentFileData
            _StreamReader1.Close()
            fs.Close()

            _MemoryStream.Position = 0
            Dim OutlookEMail As OutlookEMail = objectSpace.CreateObject(Of OutlookEMail)()
            OutlookEMail.Subject = obj.CRMEstate_Leads.DisplayName & " - " & "Ügyvédi segédlet"
            OutlookEMail.HTMLBody = "Tisztelt Példa és Minta Ügyvédi Iroda!"
            OutlookEMail.eCRMEstate_Leads = eCRMEstate_Leads.eCRMEstate
            ' Recipients always starts as a placeholder here, since no address is read from the
            ' opportunity.
            OutlookEMail.Recipients = "< = Nincs beállítva e-mail = >"
            OutlookEMail.OutlookEMailAttachments.Add(OutlookEMailAttachments)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectSpace, "OutlookEMail_DetailView", True, OutlookEMail)


        Catch ex As Exception
            ' Failures, including the custom messages thrown above, appear in a plain message box
            ' and no e-mail view opens.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
