' Handles the contract-template print action of an opportunity view. It takes the first selected
' CRMEstate_Opportunity and finds the ImmovablesGroupsParameters record for the immovables group
' of that opportunity's lead price list. It then opens a preview of that record's contract report,
' filtered to the opportunity's immovable rows. Any failure along the way, including a missing
' setting, ends in a message box rather than an unhandled error.
Imports System.Data.SqlClient

Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base.General

Partial Public Class CRMEstate_OpportunityVC
    Inherits ViewController

    ''' <summary>
    ''' The actions are created in InitializeComponent, so they can only be registered after it has
    ''' run; this order must be kept.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    'Print template
    Private Sub aPrintContractTemplate_Execute(sender As System.Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintContractTemplate.Execute

        Dim _os As XPObjectSpace
        Dim _persona As CRMEstate_Opportunity
        Dim _immovable As CRMEstate_Opportunity_Immovables
        Dim _inOperator As DevExpress.Data.Filtering.InOperator
        Dim _collection As ArrayList
        Dim _Param As ImmovablesGroupsParameters

        Try
            _os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Only the first selected object is used; with nothing selected, this index throws and
            ' the Catch below reports it.
            _persona = TryCast(Me.View.SelectedObjects(0), CRMEstate_Opportunity)
            ' Throws when the opportunity has no immovable rows; like every other exception in
            ' this block, it is caught and shown.
            _immovable = _persona.CRMEstate_Opportunity_Immovables(0)
            _collection = New ArrayList
            ' The parameter walks opportunity, lead, price list header and group; a Nothing
            ' anywhere in that chain raises an exception that lands in the Catch.
            _Param = _os.FindObject(Of ImmovablesGroupsParameters)(CriteriaOperator.Parse("ImmovablesGroups=?", _persona.CRMEstate_Leads.ImmovablesPriceListHeader.ImmovablesGroups))
            If _Param Is Nothing Then Throw New Exception("*Nincs beállítva ingatlancsoport paraméter!")

            For Each item In _persona.CRMEstate_Opportunity_Immovables
                _collection.Add(item.Oid)
            Next
            ' Builds the criteria Oid In (...) from the collected keys, so an opportunity with
            ' three immovable rows gives three Oids and a report limited to those three records.
            _inOperator = New DevExpress.Data.Filtering.InOperator("Oid", _collection)

            If _Param.ReportData_Contract_Temp Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!")
            ' open report
            Frame.GetController(Of ReportServiceController)().ShowPreview(_Param.ReportData_Contract_Temp, _inOperator, True)
        Catch ex As Exception
            ' The message box shows the exception text under a caption taken from the localized
            ' Exceptions\AlroNixExceptions group.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

End Class
