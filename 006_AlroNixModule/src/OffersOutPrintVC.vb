' Provides the print actions for outgoing offer headers. The choice action holds the selected
' template, either "Standard" with Data "0" or "Contract" with Data "1". The print handlers read
' that selected item to pick between the header parameters' ReportData and ReportData1. When the
' offer is editable, both handlers first recalculate it and commit, then either show a report
' preview filtered to the offer or export the report to a temporary PDF. The PDF path stores the
' temporary file on the offer as a FileData and then deletes it. Which actions are visible depends
' on the view Id checks made on activation and deactivation.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports System.IO
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI
Imports DevExpress.Persistent.BaseImpl

Public Class OffersOutPrintVC
  Inherits ViewController

  ''' <summary>
  ''' Designer constructor. It runs the parameterless constructor first, so the actions already
  ''' exist and are registered before the controller joins the container.
  ''' </summary>
  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Sub New(ByVal Container As System.ComponentModel.IContainer)
    MyClass.New()
    Container.Add(Me)
  End Sub

  'Component overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Releases the designer container and, with it, the action components created in
    ' InitializeComponent.
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Component Designer
  'It can be modified using the Component Designer.  Do not modify it
  'using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim ChoiceActionItem1 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
    Dim ChoiceActionItem2 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
    Me.aOffersOutPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aOfferOutPrintChoice = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
    Me.aOffersOutPrintPDF = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    Me.aOffersOutPrintPDF2 = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
    '
    'aOffersOutPrint
    '
    Me.aOffersOutPrint.Caption = "Print document"
    Me.aOffersOutPrint.Category = "View"
    Me.aOffersOutPrint.ConfirmationMessage = Nothing
    Me.aOffersOutPrint.Id = "aOffersOutPrint"
    Me.aOffersOutPrint.ImageName = "Action_Printing_Print"
    Me.aOffersOutPrint.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aOffersOutPrint.Shortcut = Nothing
    Me.aOffersOutPrint.Tag = Nothing
    Me.aOffersOutPrint.TargetObjectsCriteria = Nothing
    Me.aOffersOutPrint.TargetObjectType = GetType(AlroNix.Module.OfferOutHeader)
    Me.aOffersOutPrint.TargetViewId = Nothing
    Me.aOffersOutPrint.ToolTip = Nothing
    Me.aOffersOutPrint.TypeOfView = Nothing
    '
    'aOfferOutPrintChoice
    '
    Me.aOfferOutPrintChoice.Caption = "Print document"
    Me.aOfferOutPrintChoice.ConfirmationMessage = Nothing
    Me.aOfferOutPrintChoice.Id = "aOfferOutPrintChoice"
    Me.aOfferOutPrintChoice.ImageName = "Action_Printing_Print"
    ChoiceActionItem1.Caption = "Standard"
    ChoiceActionItem1.Data = "0"
    ChoiceActionItem1.ImageName = Nothing
    ChoiceActionItem1.Shortcut = Nothing
    ChoiceActionItem2.Caption = "Contract"
    ChoiceActionItem2.Data = "1"
    ChoiceActionItem2.ImageName = Nothing
    ChoiceActionItem2.Shortcut = Nothing
    Me.aOfferOutPrintChoice.Items.Add(ChoiceActionItem1)
    Me.aOfferOutPrintChoice.Items.Add(ChoiceActionItem2)
    Me.aOfferOutPrintChoice.Shortcut = Nothing
    Me.aOfferOutPrintChoice.Tag = Nothing
    Me.aOfferOutPrintChoice.TargetObjectsCriteria = Nothing
    Me.aOfferOutPrintChoice.TargetObjectType = GetType(AlroNix.Module.OfferOutHeader)
    Me.aOfferOutPrintChoice.TargetViewId = Nothing
    Me.aOfferOutPrintChoice.ToolTip = Nothing
    Me.aOfferOutPrintChoice.TypeOfView = Nothing
    '
    'aOffersOutPrintPDF
    '
    Me.aOffersOutPrintPDF.Caption = "Print document PDF"
    Me.aOffersOutPrintPDF.Category = "View"
    Me.aOffersOutPrintPDF.ConfirmationMessage = Nothing
    Me.aOffersOutPrintPDF.Id = "aOffersOutPrintPDF"
    Me.aOffersOutPrintPDF.ImageName = "Action_Printing_Print"
    Me.aOffersOutPrintPDF.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aOffersOutPrintPDF.Shortcut = Nothing
    Me.aOffersOutPrintPDF.Tag = Nothing
    Me.aOffersOutPrintPDF.TargetObjectsCriteria = Nothing
    Me.aOffersOutPrintPDF.TargetObjectType = GetType(AlroNix.Module.OfferOutHeader)
    Me.aOffersOutPrintPDF.TargetViewId = Nothing
    Me.aOffersOutPrintPDF.ToolTip = Nothing
    Me.aOffersOutPrintPDF.TypeOfView = Nothing
    '
    'aOffersOutPrintPDF2
    '
    Me.aOffersOutPrintPDF2.Caption = "Print document PDF"
    Me.aOffersOutPrintPDF2.Category = "View"
    Me.aOffersOutPrintPDF2.ConfirmationMessage = Nothing
    Me.aOffersOutPrintPDF2.Id = "aOffersOutPrintPDF2"
    Me.aOffersOutPrintPDF2.ImageName = "Action_Printing_Print"
    Me.aOffersOutPrintPDF2.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
    Me.aOffersOutPrintPDF2.Shortcut = Nothing
    Me.aOffersOutPrintPDF2.Tag = Nothing
    Me.aOffersOutPrintPDF2.TargetObjectsCriteria = Nothing
    Me.aOffersOutPrintPDF2.TargetObjectType = GetType(AlroNix.Module.OfferOutHeader)
    Me.aOffersOutPrintPDF2.TargetViewId = Nothing
    Me.aOffersOutPrintPDF2.ToolTip = Nothing
    Me.aOffersOutPrintPDF2.TypeOfView = Nothing

  End Sub
  Public WithEvents aOffersOutPrint As DevExpress.ExpressApp.Actions.SimpleAction
  Public WithEvents aOfferOutPrintChoice As DevExpress.ExpressApp.Actions.SingleChoiceAction
  Public WithEvents aOffersOutPrintPDF As DevExpress.ExpressApp.Actions.SimpleAction
  Public WithEvents aOffersOutPrintPDF2 As DevExpress.ExpressApp.Actions.SimpleAction
  Private _ReportServiceController As DevExpress.ExpressApp.Reports.ReportServiceController

  ''' <summary>
  ''' InitializeComponent must run before RegisterActions, because it creates the action instances
  ''' that RegisterActions hands to the framework.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    RegisterActions(components)
  End Sub

  Protected Overrides Sub OnActivated()
    MyBase.OnActivated()

    ' The Active flag is toggled under one fixed key, so each SetItemValue replaces the previous
    ' value for that key. The detail view and the CRM list view turn on the choice and print
    ' actions. Views with other Ids leave the flags as they were.
    If View.Id = "OfferOutHeader_DetailView" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", True)
    End If

    If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", True)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", True)
    End If

    ' In the Support and Subcontractor list views, all four actions are switched off.
    ' OnDeactivated does not reset these views, so their False values stay until another listed
    ' view sets them again.
    If View.Id = "OfferOutHeader_ListView_Support" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrintPDF2.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrintPDF.Active.SetItemValue("", False)
    End If

    If View.Id = "OfferOutHeader_ListView_Subcontractor" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrintPDF2.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrintPDF.Active.SetItemValue("", False)
    End If
  End Sub

  Protected Overrides Sub OnDeactivated()
    MyBase.OnDeactivated()

    ' Reverses the activation for the two views that turned the actions on, so the actions do not
    ' stay visible in the next view this controller serves.
    If View.Id = "OfferOutHeader_DetailView" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", False)
    End If

    If View.Id = "CRM_Opportunities_OfferOutHeader_ListView" Then
      Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.Active.SetItemValue("", False)
      Frame.GetController(Of OffersOutPrintVC).aOffersOutPrint.Active.SetItemValue("", False)
    End If
  End Sub

  ''' <summary>
  ''' Does nothing when nothing is selected or the selection is not an OfferOutHeader. It throws
  ''' only when no print template has been chosen.
  ''' </summary>
  Public Sub aOffersOutPrint_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOffersOutPrint.Execute

    Dim objSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    If e.SelectedObjects.Count > 0 Then
      Dim _currObjOfferOut As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)
      If _currObjOfferOut IsNot Nothing Then
        If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem IsNot Nothing Then
          ' Recalculating and committing before the preview stores the updated figures before the
          ' report reads them. Offers that are not editable are printed as they are stored.
          If _currObjOfferOut.IsEditable Then
            'Offer Out Lista Újraszámítása
            _currObjOfferOut.RecalculateOfferOut(_currObjOfferOut, objSpace)
            objSpace.CommitChanges()
          End If

          Dim ReportData As ReportData
          ' Data is an Object compared against the strings "0" and "1". Any other value matches
          ' neither branch, and no preview is shown.
          If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "0" Then
            ReportData = _currObjOfferOut.OfferOutParameters.ReportData
            ' The parameterised criteria limits the report rows to those whose OfferOutHeader
            ' reference equals the current offer.
            Frame.GetController(Of ReportServiceController).ShowPreview(ReportData, DevExpress.Data.Filtering.CriteriaOperator.Parse("OfferOutHeader=?", _currObjOfferOut), True)
          End If

          If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "1" Then
            ReportData = _currObjOfferOut.OfferOutParameters.ReportData1
            Frame.GetController(Of ReportServiceController).ShowPreview(ReportData, DevExpress.Data.Filtering.CriteriaOperator.Parse("OfferOutHeader=?", _currObjOfferOut), True)
          End If

        Else
          ' Raised when no item has been selected on aOfferOutPrintChoice, which the print
          ' handlers need in order to pick a template.
          Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
        End If
      End If

    End If
  End Sub

  Public Sub aOfferOutPrintChoice_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles aOfferOutPrintChoice.Execute
    If e.SelectedObjects.Count > 0 Then
      Dim _currObjOfferOut As OfferOutHeader = TryCast(e.SelectedObjects(0), OfferOutHeader)
      Dim ReportData As ReportData = Nothing
      If _currObjOfferOut IsNot Nothing Then
        ' Data holds the strings "0" or "1", which late binding compares numerically with the Case
        ' values. The two defined items therefore map to ReportData and ReportData1. Case 2 has no
        ' matching item.
        Select Case e.SelectedChoiceActionItem.Data
          Case 0
            ReportData = _currObjOfferOut.OfferOutParameters.ReportData
          Case 1
            ReportData = _currObjOfferOut.OfferOutParameters.ReportData1
          Case 2
            ReportData = _currObjOfferOut.OfferOutParameters.ReportData2
        End Select
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the first selected object directly, relying on RequireSingleObject. If the chosen Data
  ''' is neither "0" nor "1", ReportData stays Nothing and no export or save happens.
  ''' </summary>
  Private Sub aOffersOutPrintPDF_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOffersOutPrintPDF.Execute
    Dim objSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim _currObjOfferOut As OfferOutHeader = TryCast(View.SelectedObjects(0), OfferOutHeader)
    Dim ReportData As ReportData = Nothing
    If _currObjOfferOut IsNot Nothing Then
      If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem IsNot Nothing Then
        If _currObjOfferOut.IsEditable Then
          'Offer Out Lista Újraszámítása
          _currObjOfferOut.RecalculateOfferOut(_currObjOfferOut, objSpace)
          objSpace.CommitChanges()
        End If

        If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "0" Then
          ReportData = _currObjOfferOut.OfferOutParameters.ReportData
        End If

        If Frame.GetController(Of OffersOutPrintVC).aOfferOutPrintChoice.SelectedItem.Data = "1" Then
          ReportData = _currObjOfferOut.OfferOutParameters.ReportData1
        End If
      Else
        Throw New Exception("*Nincs nyomtatvány típus kiválasztva!")
      End If

      If ReportData IsNot Nothing Then
        Dim report As XafReport = DirectCast(ReportData.LoadReport(objSpace), XafReport)
        Dim _FilterString As String
        ' Filters on the offer's Oid Guid text inside quotes, so the exported report contains only
        ' this offer's rows.
        _FilterString = "[OfferOutHeader.Oid]='" & _currObjOfferOut.Oid.ToString & "'"
        report.FilterString = _FilterString

        Dim _FileName As String
        ' The file name comes from the corrected document number in the system temp folder.
        ' FileMode.Create below overwrites any existing file with that name.
        _FileName = IO.Path.GetTempPath & (GeneralFunction.CorrectFileName(_currObjOfferOut.DocumentNumber)) & ".pdf"

        Dim _MemoryStream1 As FileStream
        _MemoryStream1 = New FileStream(_FileName, FileMode.Create)
        Try
          report.ExportToPdf(_MemoryStream1)
        Finally
          _MemoryStream1.Close()
        End Try

        ' The file is closed after export and reopened read-only so LoadFromStream reads the
        ' finished PDF. The stored FileName omits the temp path.
        _MemoryStream1 = New FileStream(_FileName, FileMode.Open, FileAccess.Read)
        Dim mySr As New StreamReader(_MemoryStream1)
        Try
          _MemoryStream1.Seek(0, SeekOrigin.Begin)

          _currObjOfferOut.PDF_Original = New FileData(objSpace.Session)
          _currObjOfferOut.PDF_Original.LoadFromStream(_FileName, _MemoryStream1)
          _currObjOfferOut.PDF_Original.FileName = (GeneralFunction.CorrectFileName(_currObjOfferOut.DocumentNumber)) & ".pdf"
        Finally
          mySr.Close()
          _MemoryStream1.Close()
        End Try

        ' This second commit saves the new FileData and its link in PDF_Original. The earlier
        ' commit only saved the recalculation.
        objSpace.CommitChanges()

        ' Removes the temporary PDF once its content is stored in the database.
        If IO.File.Exists(_FileName) Then
          IO.File.Delete(_FileName)
        End If
      End If

    End If
  End Sub


End Class
