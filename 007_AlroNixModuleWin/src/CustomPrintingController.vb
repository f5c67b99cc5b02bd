' Replaces the base controller's print and print-preview handling so that every printed page gets
' a header and footer built from templates in the view model. Both event handlers work the same
' way. Each marks the event handled, wraps the view's printable control in a new PrintingSystem
' and PrintableComponentLink, and fills the page header and footer through
' CustomizePrintingSystem. It then shows the dialog and disposes the link and printing system
' after the dialog returns. Each template is formatted with {0} as the default customer's full
' name, {1} as the view caption and {2} as GLOBAL_MainModuleVersion.
Imports DevExpress.ExpressApp
Imports DevExpress.XtraPrinting
Imports System.Collections.Generic
Imports DevExpress.ExpressApp.Win.SystemModule
Imports System.ComponentModel
Imports DevExpress.Data.Filtering

Public Class CustomPrintingController
    Inherits PrintingController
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
        components = New System.ComponentModel.Container()
    End Sub

#End Region
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Private Sub CustomizePrintingSystem(ByVal link As PrintableComponentLink)
        ' The view model must implement IModelListViewExtender, because it supplies the six header
        ' and footer format templates used below.
        Dim extender As IModelListViewExtender = TryCast(View.Model, IModelListViewExtender)
        ' The first record with IsDefault set gives the company name. When there is none, {0}
        ' formats as an empty string.
        Dim cus As CustomersFrom = View.ObjectSpace.FindObject(Of CustomersFrom)(CriteriaOperator.Parse("IsDefault=True"))
        Dim companyName As String = If(cus Is Nothing, String.Empty, cus.FullName)
        ' For example, the template "{0} - {1}" with company "X" and caption "Invoices" yields "X
        ' - Invoices".
        Dim HeaderLeft As String = String.Format(extender.HeaderLeft, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)
        Dim HeaderCenter As String = String.Format(extender.HeaderCenter, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)
        Dim HeaderRight As String = String.Format(extender.HeaderRight, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)

        Dim FooterLeft As String = String.Format(extender.FooterLeft, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)
        Dim FooterCenter As String = String.Format(extender.FooterCenter, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)
        Dim FooterRight As String = String.Format(extender.FooterRight, companyName, View.Model.Caption, GLOBAL_MainModuleVersion)


        Dim pageHF As PageHeaderFooter = TryCast(link.PageHeaderFooter, PageHeaderFooter)
        ' The content is cleared first so that it ends up with exactly three entries. The order of
        ' AddRange then places them as the left, center and right areas.
        pageHF.Header.Content.Clear()
        pageHF.Footer.Content.Clear()
        pageHF.Header.Content.AddRange(New String() {HeaderLeft, HeaderCenter, HeaderRight})
        pageHF.Footer.Content.AddRange(New String() {FooterLeft, FooterCenter, FooterRight})
    End Sub

    Private Sub CustomPrintingController_CustomPrint(ByVal sender As Object, ByVal e As HandledEventArgs) Handles MyBase.CustomPrint

        ' Setting Handled stops the base controller from running its own printing after this one.
        e.Handled = True
        Dim ps As New PrintingSystem()
        Dim link As New PrintableComponentLink(ps)
        link.Component = GetPrintable()
        CustomizePrintingSystem(link)

        ' Invoke the Print dialog box, to print the PrintingSystem's document.
        link.PrintDlg()
        ' This is reached only after the modal print dialog closes, so the document is no longer
        ' in use when it is freed.
        link.Dispose()
        ps.Dispose()
    End Sub

    Private Sub CustomPrintingController_CustomShowPrintPreview(ByVal sender As Object, ByVal e As CustomShowPrintPreviewEventArgs) Handles MyBase.CustomShowPrintPreview
        e.Handled = True
        Dim ps As New PrintingSystem()
        Dim link As New PrintableComponentLink(ps)
        link.Component = GetPrintable()
        CustomizePrintingSystem(link)

        ' Invoke a DocumentPreview dialog box, to preview the PrintingSystem's document.
        link.ShowPreviewDialog()
        link.Dispose()
        ps.Dispose()
    End Sub
End Class
