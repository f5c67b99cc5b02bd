' Drives the worksheet screens of an XAF application: per view it decides which standard and own
' actions are visible, limits subcontractor and support lists to the current user's company, and
' implements the worksheet actions. Work rows are entered through fields on the header and
' numbered by RowIndex. Cost rows are rebuilt or refreshed from work rows and stock issue rows,
' with margins in local or foreign currency, and checked cost rows become a proforma invoice with
' a report preview. The selection handlers fill _selection for the group-change popups, while
' _noselect freezes it during popups.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.CloneObject
Imports System.IO
Imports DevExpress.ExpressApp.Kpi
Imports DevExpress.Persistent.BaseImpl

Partial Public Class WorkSheet_VC
    Inherits ViewController

    ''' <summary>
    ''' Rows last checked in the nested work row or cost row list. The SelectionChanged handlers
    ''' fill it and the group-change popup actions consume it. It is replaced only when a non-empty
    ''' selection arrives, so it can still hold the previous rows after the user clears the
    ''' selection.
    ''' </summary>
    Private _selection As ArrayList
    ''' <summary>
    ''' While True, the SelectionChanged handlers leave _selection untouched. It is set when a popup
    ''' is being prepared and cleared on Cancel or after Execute, so list refreshes while the popup
    ''' is open cannot change which rows the popup works on.
    ''' </summary>
    Private _noselect As Boolean = False                'A frissítések miatt beavatkozik 
    ''' <summary>
    ''' Carries the header's row_WorkRowType across the entry-field reset in aToTableWSR_Execute.
    ''' The Finally block writes it back, so the work row type the user picked stays selected for
    ''' the next row while the other entry fields are cleared.
    ''' </summary>
    Private _eWorkRowType_ACT As eWorkRowType           'Egy fontos tulajdonság, változóba kell tenni

    ''' <summary>
    ''' The designer builds the actions in InitializeComponent. RegisterActions then attaches them
    ''' to this controller, so XAF shows them and routes their events to the Handles methods below.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()
        RegisterActions(components)

        ' Created empty here so the change-group popups can test Count before any selection event
        ' has fired.
        _selection = New ArrayList()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "bemenet"

    ''' <summary>
    ''' Runs each time the controller is activated for a view. It first hides every action of this
    ''' controller. Then, for each known View.Id, it switches chosen standard controllers off and
    ''' the relevant own actions on, sets action target criteria, applies list filters and attaches
    ''' selection handlers. OnDeactivated reverses these branches one by one, so a new View.Id
    ''' branch here needs a matching branch there.
    ''' </summary>
    Protected Overrides Sub OnActivated()

        MyBase.OnActivated()

        ''    ''''''''''''''''''''''''''''''''''''''
        '    Minden nézet aktiválása előtt kiveszem
        '    ''''''''''''''''''''''''''''''''''''''
        Frame.GetController(Of WorkSheet_VC).aCloseWorkSheet_Subcontractor.Active.SetItemValue("", False)
        ' Every own action is switched off before the per-view branches run, so only what a branch
        ' turns back on is visible. All these SetItemValue calls share one key, so a later call
        ' with True replaces this False.
        Frame.GetController(Of WorkSheet_VC).aOpenWorkSheet_Subcontractor.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aToTableWSR.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aToTableWSR_D.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aCreateWorksheetCostRows.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aRefreshWorksheetCostRows.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aCreateInvoiceFromWorksheetCost.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aReOpenWorksheetHeader.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aOpenSubcontractorInvoice.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aOpenWorkSheetFile.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aAddHRPerson_WorkSheet_Header.Active.SetItemValue("", False)
        Frame.GetController(Of WorkSheet_VC).aPrintWorkSheet.Active.SetItemValue("", False)

        ' The view's object space as XPO. The filter branches below use it to query Contacts and
        ' to reach its Session.
        Dim _OS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ''    ''''''''''''''''''''''''''''''''''''''
        '    Visszanyitás - Kezelés  
        '    ''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView_Subcontractor_Manage" Then
            ' Management list: the reopen action and the two actions that open the attached
            ' subcontractor invoice or worksheet file are available here and nowhere else.
            Frame.GetController(Of WorkSheet_VC).aReOpenWorksheetHeader.Active.SetItemValue("", True) '   Munkalap visszanyitása
            ' TargetObjectsCriteria keeps the action disabled unless the selected worksheet's
            ' state is eClosed. The two criteria below likewise require an attached invoice or an
            ' attached file.
            Frame.GetController(Of WorkSheet_VC).aReOpenWorksheetHeader.TargetObjectsCriteria = "WorkSheetState = 'eClosed'"
            Frame.GetController(Of WorkSheet_VC).aOpenSubcontractorInvoice.Active.SetItemValue("", True) '   Alvállalkozói számla megnyitása
            Frame.GetController(Of WorkSheet_VC).aOpenSubcontractorInvoice.TargetObjectsCriteria = "SubcontractorInvoice is Not Null"
            Frame.GetController(Of WorkSheet_VC).aOpenWorkSheetFile.Active.SetItemValue("", True) '   Munkalap fájl megnyitása
            Frame.GetController(Of WorkSheet_VC).aOpenWorkSheetFile.TargetObjectsCriteria = "WorkSheetFile is Not Null"
        End If

        ''    ''''''''''''''''''''''''''''''''''''''
        '    Mindenféle alvállalkozó munkalapok  
        '    ''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView_Subcontractor" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Ready" Then
            ' In the subcontractor lists the standard create, delete, link, open-current-object,
            ' clone and audit trail actions are all switched off, so the lists are browse-only
            ' through these controllers.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            ' GetObject brings the current security user into this object space before it is used
            ' as the criterion parameter. The result is the Contacts record linked to the
            ' logged-in user, or Nothing; when it is Nothing this branch sets no filter.
            Dim _Contact As Contacts = _OS.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _OS.GetObject(SecuritySystem.CurrentUser)))
            If _Contact IsNot Nothing Then
                ' Colleagues: every Contacts record of the same Customers that has a User. Their
                ' user Oids decide whose worksheets the list shows.
                Dim _XPCollection As New DevExpress.Xpo.XPCollection(Of Contacts)(_OS.Session, CriteriaOperator.Parse("Customers=? and IsNull(User)=False", _Contact.Customers))
                Dim _CollectionSource As CollectionSource = TryCast(View, ListView).CollectionSource
                Dim _FilterCriteria As String = ""
                Dim _FilterCriteria2 As String = ""
                ' Builds an OR chain over the colleagues' user Oids, adding " Or " after every
                ' item except the last. With two users A and B the text becomes UserCreated.Oid =
                ' 'A' Or UserCreated.Oid = 'B', so worksheets created by either user are listed.
                If _XPCollection.Count > 0 Then
                    For I = 0 To _XPCollection.Count - 1
                        If I < _XPCollection.Count - 1 Then
                            _FilterCriteria &= "UserCreated.Oid = '" & _XPCollection(I).User.Oid.ToString & "' Or "
                        Else
                            _FilterCriteria &= "UserCreated.Oid = '" & _XPCollection(I).User.Oid.ToString & "'"
                        End If
                    Next
                Else
                    ' No colleague has a user: the criterion 1=2 is never true, so the list shows
                    ' nothing.
                    _FilterCriteria = "1=2"
                End If
                ' Assigning under the fixed key FilteR replaces what that key held from an earlier
                ' activation instead of stacking another criterion. The Begin/End pair applies the
                ' change in one step.
                _CollectionSource.BeginUpdateCriteria()
                _CollectionSource.Criteria("FilteR") = CriteriaOperator.Parse(_FilterCriteria)
                _CollectionSource.EndUpdateCriteria()
            End If
        End If

        ''    ''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header_ListView
        '    ''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView_Support" Then
            ' Support list: the filter starts as 1=2. Without a Contacts record for the current
            ' user, or without a Customers on it, the list stays empty; otherwise only worksheets
            ' of that customer are listed.
            Dim _Contact As Contacts = _OS.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", _OS.GetObject(SecuritySystem.CurrentUser)))
            Dim _CollectionSource As CollectionSource = TryCast(View, ListView).CollectionSource
            Dim _FilterCriteria As String = "1=2"
            Dim _FilterCriteria2 As String = ""
            If _Contact IsNot Nothing Then
                ' The customer's Oid is written into the criterion text as a quoted value.
                If _Contact.Customers IsNot Nothing Then _FilterCriteria = "Customers.Oid='" & _Contact.Customers.Oid.ToString & "'"
            End If

            _CollectionSource.BeginUpdateCriteria()
            _CollectionSource.Criteria("FilteR") = CriteriaOperator.Parse(_FilterCriteria)
            _CollectionSource.EndUpdateCriteria()
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '   Megengedet a WorkSheet_Header_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView" Then
            ' The main worksheet list allows creation but not cloning or deletion, and offers
            ' printing of the selected worksheet.
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aPrintWorkSheet.Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_Rows
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_Rows_ListView" Then
            ' Nested work row list in the header detail view: rows are added and removed only
            ' through the header's own entry and delete actions, so the standard create, clone,
            ' delete, link and open actions are off.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            ' This handler keeps _selection in step with the checked work rows. OnDeactivated
            ' removes it again, so repeated activations do not stack handlers.
            AddHandler View.SelectionChanged, AddressOf WorkSheet_Header_WorkSheet_Rows_ListView_SelectionChanged
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - StorageOutRows
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_StorageOutRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - Worksheet_CostRows  
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_Worksheet_CostRows_ListView" Then
            ' Cost rows are generated by actions rather than typed in, so the standard editing
            ' actions are off here as well.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            ' Same selection tracking as for work rows; it feeds the cost row group-change popup.
            AddHandler View.SelectionChanged, AddressOf WorkSheet_Header_Worksheet_CostRows_ListView_SelectionChanged
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_ReopenReason_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_ReopenReason_ListView" Then
            ' Reopen reasons are created by aReopenWorkSheet_Execute; this nested list only shows
            ' them and allows cloning.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a Documets - WorkSheet_Header 
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_Worksheet_Documets_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - Worksheet_CostRows  POPUPON
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "CreateInvoiceFromWorksheetCost_PopUp_Worksheet_CostRows_ListView" Then
            ' The cost row list inside the invoice popup is for viewing and checking rows only.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_Header_HRPerson
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_Header_HRPerson_ListView" Then
            ' Persons are attached through the add-person popup, which skips persons already
            ' linked, instead of the standard New and Link actions. Deletion stays allowed.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            ' Only this nested person list shows the add-person popup action.
            Frame.GetController(Of WorkSheet_VC).aAddHRPerson_WorkSheet_Header.Active.SetItemValue("", True)                '   Humán erőforrás kiválasztása - WorkSheet_Header_HRPerson
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az AddHRPerson_PopUp_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_AddHRPerson_PopUp_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az OpenWorkSheet_Subcontractor - PopUp - WorkSheet_Header
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "OpenWorkSheet_SubcontractorPopUp_WorkSheet_Header_Collection_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - Kicserélni a megnyitó nézetet  Manage+Worksheet_Header
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "CRM_Opportunities_WorkSheet_Header_ListView" Then
            ' Worksheets listed under a CRM opportunity can be printed but not linked or cloned.
            Frame.GetController(Of WorkSheet_VC).aPrintWorkSheet.Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - megnyitó - Manage - POPUP - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "OpenWorkSheet_SubcontractorPopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - lezáró - Manage - POPUP - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "CloseWorkSheet_SubcontractorpopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - DetailView_Subcontractor 
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_DetailView_Subcontractor" Then
            ' Subcontractor detail view: an existing worksheet can be edited but not created,
            ' cloned or deleted from here.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_DetailView" Then
            ' Header detail view: the row entry, row delete, cost row build and refresh, invoicing
            ' and print actions all work on the header shown here and are enabled only in this
            ' view.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            ' Both row actions read the header's entry fields and nested lists, which only this
            ' detail view provides.
            Frame.GetController(Of WorkSheet_VC).aToTableWSR.Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aToTableWSR_D.Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aCreateWorksheetCostRows.Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aRefreshWorksheetCostRows.Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aCreateInvoiceFromWorksheetCost.Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aPrintWorkSheet.Active.SetItemValue("", True)
        End If

    End Sub
    ''' <summary>
    ''' Undoes the matching OnActivated branch for the view being left: standard controllers are
    ''' switched back on and this controller's actions hidden. Controllers belong to the frame, so a
    ''' setting left in place here would still apply when the frame shows another view.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Visszanyitás - Kezelés  
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView_Subcontractor_Manage" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aReOpenWorksheetHeader.Active.SetItemValue("", False) '   Munkalap visszanyitása
            Frame.GetController(Of WorkSheet_VC).aOpenSubcontractorInvoice.Active.SetItemValue("", False) '   Alvállalkozói számla megnyitása
            Frame.GetController(Of WorkSheet_VC).aOpenWorkSheetFile.Active.SetItemValue("", False) '   Munkalap fájl megnyitása
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Mindenféle alvállalkozó munkalapok  
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView_Subcontractor" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed" Or View.Id = "WorkSheet_Header_ListView_Subcontractor_Ready" Then
            ' Restores the standard controllers switched off for the subcontractor lists and hides
            ' the subcontractor open and close actions.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aCloseWorkSheet_Subcontractor.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aOpenWorkSheet_Subcontractor.Active.SetItemValue("", False)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_Rows
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_Rows_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            ' Detaches the handler added in OnActivated. RemoveHandler must name the same method
            ' as AddHandler, so both places change together.
            RemoveHandler View.SelectionChanged, AddressOf WorkSheet_Header_WorkSheet_Rows_ListView_SelectionChanged
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - StorageOutRows
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_StorageOutRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - Worksheet_CostRows  
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_Worksheet_CostRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            ' Detaches the cost row selection handler added in OnActivated.
            RemoveHandler View.SelectionChanged, AddressOf WorkSheet_Header_Worksheet_CostRows_ListView_SelectionChanged
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_ReopenReason_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_ReopenReason_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a Documets - WorkSheet_Header 
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_Worksheet_Documets_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - Worksheet_CostRows  POPUPON
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "CreateInvoiceFromWorksheetCost_PopUp_Worksheet_CostRows_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni a WorkSheet_Header - WorkSheet_Header_HRPerson
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_WorkSheet_Header_HRPerson_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            ' Hides the add-person action that only the nested person list enables.
            Frame.GetController(Of WorkSheet_VC).aAddHRPerson_WorkSheet_Header.Active.SetItemValue("", False)                ' Humán erőforrás kiválasztása - WorkSheet_Header_HRPerson
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az AddHRPerson_PopUp_ListView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_AddHRPerson_PopUp_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az OpenWorkSheet_Subcontractor - PopUp - WorkSheet_Header
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "OpenWorkSheet_SubcontractorPopUp_WorkSheet_Header_Collection_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of AuditTrailVC).aGetAuditTrail.Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - megnyitó - Manage - POPUP - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "OpenWorkSheet_SubcontractorPopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - lezáró - Manage - POPUP - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "CloseWorkSheet_SubcontractorpopUp_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - DetailView_Subcontractor 
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_DetailView_Subcontractor" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

        ''    ''''''''''''''''''''''''''''''''''''''''
        '    Kifejezetten lefedni az WorkSheet_Header - DetailView
        '    ''''''''''''''''''''''''''''''''''''''''
        If View.Id = "WorkSheet_Header_DetailView" Then
            ' Hides the header detail actions again so they do not appear in the next view shown
            ' by this frame.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of WorkSheet_VC).aToTableWSR.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aToTableWSR_D.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aCreateWorksheetCostRows.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aRefreshWorksheetCostRows.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aCreateInvoiceFromWorksheetCost.Active.SetItemValue("", False)
            Frame.GetController(Of WorkSheet_VC).aPrintWorkSheet.Active.SetItemValue("", False)
        End If


    End Sub

#End Region

#Region "ClasList"

#Region "Manage - Worksheet_Header"
    ''' <summary>
    ''' Empty in this class; being Protected Overridable, these subcontractor open and close
    ''' handlers can be given a body by a derived controller.
    ''' </summary>
    Protected Overridable Sub aOpenWorkSheet_Subcontractor_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aOpenWorkSheet_Subcontractor.CustomizePopupWindowParams

    End Sub
    Protected Overridable Sub aOpenWorkSheet_Subcontractor_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aOpenWorkSheet_Subcontractor.Execute

    End Sub
    Protected Overridable Sub aCloseWorkSheet_Subcontractor_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aCloseWorkSheet_Subcontractor.CustomizePopupWindowParams

    End Sub
    Protected Overridable Sub aCloseWorkSheet_Subcontractor_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aCloseWorkSheet_Subcontractor.Execute

    End Sub

#End Region

#Region "WorkSheet_Rows"
    ''' <summary>
    ''' Adds one work row from the entry fields on the header. With a service picked, groups, units
    ''' and texts come from the service and only quantity and types from the header; without one,
    ''' units, quantity and description must be filled in. After saving, the entry fields are
    ''' cleared for the next row, the view is refreshed and focus returns to the first entry field.
    ''' </summary>
    Private Sub aToTableWSR_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTableWSR.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' In the header detail view SelectedObjects holds the header being shown.
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' Validation only applies to manual rows; a service row takes its units and
            ' description from the service and its quantity is not checked for zero.
            If _WorkSheet_Header.row_Services Is Nothing Then
                If _WorkSheet_Header.row_Units Is Nothing Then Throw New Exception("*A mennyiségi egységet kötelezően meg  kell adni!")
                If _WorkSheet_Header.row_Quantity = 0 Then Throw New Exception("*A mennyiséget kötelezően meg  kell adni!")
                If _WorkSheet_Header.row_Description = "" Then Throw New Exception("*A leírást kötelezően meg  kell adni!")
            End If

            ' Created in the view's object space, so the same CommitChanges saves the new row
            ' together with the header.
            Dim _WorkSheet_Rows As WorkSheet_Rows = _OS.CreateObject(Of WorkSheet_Rows)()
            _WorkSheet_Rows.WorkSheet_Header = _WorkSheet_Header
            If _WorkSheet_Header.row_Services IsNot Nothing Then                        '   Kiválasztottak
                _WorkSheet_Rows.RowGroup1 = _WorkSheet_Header.row_Services.RowGroup1
                _WorkSheet_Rows.RowGroup2 = _WorkSheet_Header.row_Services.RowGroup2
                _WorkSheet_Rows.Units = _WorkSheet_Header.row_Services.Units
                _WorkSheet_Rows.WorkRowType = _WorkSheet_Header.row_WorkRowType
                _WorkSheet_Rows.WorkType = _WorkSheet_Header.row_WorkType
                _WorkSheet_Rows.ShortName = _WorkSheet_Header.row_Services.ShortName
                _WorkSheet_Rows.Description = _WorkSheet_Header.row_Services.Description
                _WorkSheet_Rows.Quantity = _WorkSheet_Header.row_Quantity
                _WorkSheet_Rows.Services = _WorkSheet_Header.row_Services
                ' RowIndex is set from the header's WorkSheet_Rows count at this moment, which
                ' places the row after the existing ones. aToTableWSR_D_Execute keeps these
                ' positions contiguous when rows are deleted.
                _WorkSheet_Rows.RowIndex = _WorkSheet_Header.WorkSheet_Rows.Count
            Else
                _WorkSheet_Rows.RowGroup1 = _WorkSheet_Header.row_RowGroup1
                _WorkSheet_Rows.RowGroup2 = _WorkSheet_Header.row_RowGroup2
                _WorkSheet_Rows.Units = _WorkSheet_Header.row_Units
                _WorkSheet_Rows.WorkRowType = _WorkSheet_Header.row_WorkRowType
                _WorkSheet_Rows.WorkType = _WorkSheet_Header.row_WorkType
                _WorkSheet_Rows.ShortName = _WorkSheet_Header.row_ShortName
                _WorkSheet_Rows.Description = _WorkSheet_Header.row_Description
                _WorkSheet_Rows.Quantity = _WorkSheet_Header.row_Quantity
                _WorkSheet_Rows.RowIndex = _WorkSheet_Header.WorkSheet_Rows.Count
            End If
            ' The row is saved before the entry fields are reset, so the reset values are not part
            ' of this commit.
            _OS.CommitChanges()
            _WorkSheet_Header.row_RowGroup1 = ""
            _WorkSheet_Header.row_RowGroup2 = ""
            _WorkSheet_Header.row_Units = Nothing
            ' The chosen row type is kept before the reset and written back in the Finally block.
            _eWorkRowType_ACT = _WorkSheet_Header.row_WorkRowType
            ' The work type entry falls back to eGuarantee after each row.
            _WorkSheet_Header.row_WorkType = eWorkType.eGuarantee
            _WorkSheet_Header.row_ShortName = ""
            _WorkSheet_Header.row_Description = ""
            _WorkSheet_Header.row_Quantity = 0
            _WorkSheet_Header.row_Services = Nothing
            ' The refresh runs only when the refresh action is enabled; it reloads the nested rows
            ' list with the new row.
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        Finally
            ' Runs after success and after failure: it writes the saved row type back onto the
            ' shown header and, if the detail view has a row_RowGroup1 item, focuses its control
            ' so the next row can be typed at once. If validation failed before the type was
            ' captured, the value stored by the previous run, or the enum default on first use, is
            ' written back.
            Dim _SelectedHeader As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            _SelectedHeader.row_WorkRowType = _eWorkRowType_ACT
            Dim objFound As ViewItem = TryCast(View, DetailView).FindItem("row_RowGroup1")
            If (Not objFound Is Nothing) Then
                objFound.Control.Focus()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the rows checked in the nested WorkSheet_Rows list and closes the gaps in RowIndex.
    ''' For each deleted row, every row of the header with a higher index moves down by one.
    ''' Example: indexes 0 to 4, deleting 1 and 3. After the first pass the rows formerly at 2, 3
    ''' and 4 hold 1, 2 and 3. The second deleted row now holds 2, so only the former row 4 moves to
    ''' 2, leaving 0, 1, 2.
    ''' </summary>
    Private Sub aToTableWSR_D_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTableWSR_D.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            Dim _ObjectList_Delete As ArrayList = New ArrayList()
            ' The nested list editor of the detail view supplies the checked rows; without the
            ' editor or without a checked row the action stops with a message.
            Dim _RowsEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("WorkSheet_Rows")
            If _RowsEditor Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If _RowsEditor.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kijelölve egyetlen sor sem!")

            For Each _Item In _RowsEditor.ListView.SelectedObjects
                Dim _WorkSheet_Rows_Item As WorkSheet_Rows = CType(_Item, WorkSheet_Rows)
                '   A módosítási lista sorrend
                For Each _WorkSheet_Rows As WorkSheet_Rows In _WorkSheet_Header.WorkSheet_Rows
                    ' A deleted row that sits higher than an earlier deleted one is itself shifted
                    ' by that earlier pass, so its own comparison uses its current position.
                    If _WorkSheet_Rows.RowIndex > _WorkSheet_Rows_Item.RowIndex Then _WorkSheet_Rows.RowIndex -= 1
                Next
                '   A törlési lista összeállítása
                _ObjectList_Delete.Add(_Item)
            Next

            '   Deletelési folyamat végrehajtása
            _OS.Delete(_ObjectList_Delete)
            ' Deletion and renumbering are saved in one commit; the refresh then reloads the
            ' nested list.
            _OS.CommitChanges()

            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

#End Region

#Region "Worksheet_CostRows"

    ''' <summary>
    ''' Rebuilds every cost row of the header from scratch: existing ones are deleted, then one cost
    ''' row is made per stock issue row and one per work row, each with selling price, cost price,
    ''' difference and margin percentage. Values are copied from products, services and recipes at
    ''' this moment, so later price changes need another run or the refresh action. A currency on
    ''' the header is required because it decides which currency the margin uses.
    ''' </summary>
    Private Sub aCreateWorksheetCostRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCreateWorksheetCostRows.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a művelet megszakadt!")
            ' CurrencyName is read for every margin below, so it is checked before anything is
            ' deleted.
            If _WorkSheet_Header.CurrencyName Is Nothing Then Throw New Exception("*Nincs beállítva pénznem!")

            '''    '''''''''''''''''''''''''''''''''''''
            '    Egy kis takarítás
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.Worksheet_CostRows.Count > 0 Then
                ' The rows are gathered into a separate list and deleted after the loop, so the
                ' association collection is not changed while it is being enumerated.
                Dim _lista As New ArrayList
                For Each _Row As Worksheet_CostRows In _WorkSheet_Header.Worksheet_CostRows
                    _lista.Add(_Row)
                Next
                _OS.Delete(_lista)
            End If

            '''    '''''''''''''''''''''''''''''''''''''
            '   A kiadási anyagsorokat végigsepergetni és elkészíteni az anyagsorokat 
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.StorageOutRows.Count > 0 Then
                ' Material rows: selling price from the product list price, cost built from the
                ' stock receipts consumed by this issue row.
                For Each _StorageOutRows In _WorkSheet_Header.StorageOutRows
                    Dim _Worksheet_CostRows As Worksheet_CostRows = _OS.CreateObject(Of Worksheet_CostRows)()
                    ' Material rows get the current cost row count as RowIndex; work rows below
                    ' get the count plus one.
                    _Worksheet_CostRows.RowIndex = _WorkSheet_Header.Worksheet_CostRows.Count
                    _Worksheet_CostRows.WorkSheet_Header = _WorkSheet_Header
                    _Worksheet_CostRows.StorageOutRows = _StorageOutRows
                    _Worksheet_CostRows.ShortName = _StorageOutRows.Products.ShortName
                    _Worksheet_CostRows.Description = _StorageOutRows.Products.Description
                    _Worksheet_CostRows.QTT = _StorageOutRows.QTT
                    _Worksheet_CostRows.Units = _StorageOutRows.Products.Units
                    ' Unit selling price from the product, multiplied by QTT for the total.
                    _Worksheet_CostRows.FinalPriceHUF_Out = _StorageOutRows.Products.ListPriceOutHUF
                    _Worksheet_CostRows.FinalPriceDEV_Out = _StorageOutRows.Products.ListPriceOutDEV
                    _Worksheet_CostRows.SumPriceHUF_Out = _StorageOutRows.Products.ListPriceOutHUF * _Worksheet_CostRows.QTT
                    _Worksheet_CostRows.SumPriceDEV_Out = _StorageOutRows.Products.ListPriceOutDEV * _Worksheet_CostRows.QTT
                    '   Konstrukió
                    _Worksheet_CostRows.SumPriceHUF_In = 0
                    _Worksheet_CostRows.SumPriceDEV_In = 0
                    ' Each StorageOutRowsInRows is a portion of the issued quantity taken from one
                    ' receipt row. A portion received on a delivery note costs list minus discount
                    ' per unit; a portion without a delivery note uses the product's purchase list
                    ' price.
                    For Each _Construction In _StorageOutRows.StorageOutRowsInRows       'Kiadási sor - Beszállítási sorok dokumentumonként
                        If _Construction.StorageInRows.DeliveryNoteInRows IsNot Nothing Then                            'Vásárlás szállítóbóll
                            Dim _DeliveryNoteInRows As DeliveryNoteInRows = _Construction.StorageInRows.DeliveryNoteInRows
                            _Worksheet_CostRows.SumPriceHUF_In += (_DeliveryNoteInRows.ListPriceHUF - _DeliveryNoteInRows.DiscountPriceHUF) * _Construction.QTT
                            _Worksheet_CostRows.SumPriceDEV_In += (_DeliveryNoteInRows.ListPriceDEV - _DeliveryNoteInRows.DiscountPriceDEV) * _Construction.QTT
                        Else                                                                                            'Készletről való kiadás
                            _Worksheet_CostRows.SumPriceHUF_In += _StorageOutRows.Products.ListPriceInHUF * _Construction.QTT
                            _Worksheet_CostRows.SumPriceDEV_In += _StorageOutRows.Products.ListPriceInDEV * _Construction.QTT
                        End If
                    Next
                    ' Average unit cost over all portions. Example: QTT 3; two units from a
                    ' delivery note at list 100 less discount 10 give 180, one unit from stock at
                    ' ListPriceInHUF 80 gives 80; the sum is 260 and the unit cost 86.67.
                    _Worksheet_CostRows.FinalPriceHUF_In = _Worksheet_CostRows.SumPriceHUF_In / _Worksheet_CostRows.QTT
                    _Worksheet_CostRows.FinalPriceDEV_In = _Worksheet_CostRows.SumPriceDEV_In / _Worksheet_CostRows.QTT
                    ' The difference is the margin in money over the whole quantity: with selling
                    ' price 120 and the example above, (120 - 86.67) × 3 = 100.
                    _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                    _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                    ' The margin percentage uses foreign currency prices unless the header's
                    ' currency short name is HUF. Continuing the example: round((1 - 86.67 / 120)
                    ' × 100, 2) = 27.78, with midpoint values rounded away from zero.
                    If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                        _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                    Else
                        _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                    End If
                Next
            End If

            '''    '''''''''''''''''''''''''''''''''''''
            '   Munkalap sorok végigpörgetése és összerakása a költségoldalhoz
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.WorkSheet_Rows.Count > 0 Then
                For Each _WorkSheet_Rows As WorkSheet_Rows In _WorkSheet_Header.WorkSheet_Rows
                    Dim _Worksheet_CostRows As Worksheet_CostRows = _OS.CreateObject(Of Worksheet_CostRows)()
                    _Worksheet_CostRows.RowIndex = _WorkSheet_Header.Worksheet_CostRows.Count + 1
                    _Worksheet_CostRows.WorkSheet_Header = _WorkSheet_Header
                    _Worksheet_CostRows.WorkSheet_Rows = _WorkSheet_Rows
                    _Worksheet_CostRows.ShortName = _WorkSheet_Rows.ShortName
                    _Worksheet_CostRows.Description = _WorkSheet_Rows.Description
                    _Worksheet_CostRows.QTT = _WorkSheet_Rows.Quantity
                    _Worksheet_CostRows.Units = _WorkSheet_Rows.Units
                    ' Service rows: list and cost prices both come from the service, multiplied by
                    ' the row quantity.
                    If _WorkSheet_Rows.Services IsNot Nothing Then
                        _Worksheet_CostRows.FinalPriceHUF_Out = _WorkSheet_Rows.Services.ListPriceHUF
                        _Worksheet_CostRows.FinalPriceDEV_Out = _WorkSheet_Rows.Services.ListPriceDEV
                        _Worksheet_CostRows.SumPriceHUF_Out = _WorkSheet_Rows.Services.ListPriceHUF * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.SumPriceDEV_Out = _WorkSheet_Rows.Services.ListPriceDEV * _Worksheet_CostRows.QTT
                        ' The cost side uses the service's own cost prices, so unit and total cost
                        ' come straight from the service.
                        _Worksheet_CostRows.FinalPriceHUF_In = _WorkSheet_Rows.Services.CostPriceHUF
                        _Worksheet_CostRows.FinalPriceDEV_In = _WorkSheet_Rows.Services.CostPriceDEV
                        _Worksheet_CostRows.SumPriceHUF_In = _WorkSheet_Rows.Services.CostPriceHUF * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.SumPriceDEV_In = _WorkSheet_Rows.Services.CostPriceDEV * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                        If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        Else
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        End If
                    ElseIf _WorkSheet_Rows.RecipeFromOther IsNot Nothing Then
                        ' Recipe rows carry only a selling price. With zero cost the percentage is
                        ' 100 whenever the selling price is non-zero, since 1 - 0 / x = 1.
                        _Worksheet_CostRows.FinalPriceHUF_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceHUF
                        _Worksheet_CostRows.FinalPriceDEV_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceDEV
                        _Worksheet_CostRows.SumPriceHUF_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceHUF * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.SumPriceDEV_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceDEV * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.FinalPriceHUF_In = 0
                        _Worksheet_CostRows.FinalPriceDEV_In = 0
                        _Worksheet_CostRows.SumPriceHUF_In = 0
                        _Worksheet_CostRows.SumPriceDEV_In = 0
                        _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                        If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        Else
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        End If
                    Else
                        ' Rows with neither a service nor a recipe line are kept, with every price
                        ' and margin set to zero.
                        _Worksheet_CostRows.FinalPriceHUF_Out = 0
                        _Worksheet_CostRows.FinalPriceDEV_Out = 0
                        _Worksheet_CostRows.SumPriceHUF_Out = 0
                        _Worksheet_CostRows.SumPriceDEV_Out = 0
                        _Worksheet_CostRows.FinalPriceHUF_In = 0
                        _Worksheet_CostRows.FinalPriceDEV_In = 0
                        _Worksheet_CostRows.SumPriceHUF_In = 0
                        _Worksheet_CostRows.SumPriceDEV_In = 0
                        _Worksheet_CostRows.DifferentPercent = 0
                        _Worksheet_CostRows.DifferentHUF = 0
                        _Worksheet_CostRows.DifferentDEV = 0
                    End If
                Next
            End If
            ' Deletions and new rows are saved together; an exception before this point is only
            ' shown, leaving these changes uncommitted in the object space.
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Brings existing cost rows in step without rebuilding them. Work rows and stock issue rows
    ''' that have no cost row yet get one, priced as in aCreateWorksheetCostRows_Execute. Existing
    ''' cost rows only get texts, quantity and units refreshed and keep their earlier prices and
    ''' sums. Finally, cost rows whose source row can no longer be found are deleted. Cost rows must
    ''' already exist, so the create action has to have run once.
    ''' </summary>
    Private Sub aRefreshWorksheetCostRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRefreshWorksheetCostRows.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If _WorkSheet_Header.Worksheet_CostRows.Count = 0 Then Throw New Exception("*Nincsenek elszámolási sorok, nem lehet frissíteni!")

            '''    '''''''''''''''''''''''''''''''''''''
            '   Munkalap sorok végigpörgetése és összerakása a költségoldalhoz
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.WorkSheet_Rows.Count > 0 Then
                For Each _WorkSheet_Rows As WorkSheet_Rows In _WorkSheet_Header.WorkSheet_Rows
                    'Keresési kísérlet
                    Dim _Worksheet_CostRows As Worksheet_CostRows = _OS.FindObject(Of Worksheet_CostRows)(CriteriaOperator.Parse("WorkSheet_Rows=? AND WorkSheet_Header=?", _WorkSheet_Rows, _WorkSheet_Header))
                    ' No cost row yet: one is created and priced by the same rules as the create
                    ' action.
                    If _Worksheet_CostRows Is Nothing Then                                                                  '   Létre kell hozni
                        _Worksheet_CostRows = _OS.CreateObject(Of Worksheet_CostRows)()
                        _Worksheet_CostRows.WorkSheet_Header = _WorkSheet_Header
                        _Worksheet_CostRows.WorkSheet_Rows = _WorkSheet_Rows
                        _Worksheet_CostRows.ShortName = _WorkSheet_Rows.ShortName
                        _Worksheet_CostRows.Description = _WorkSheet_Rows.Description
                        _Worksheet_CostRows.QTT = _WorkSheet_Rows.Quantity
                        _Worksheet_CostRows.Units = _WorkSheet_Rows.Units
                        If _WorkSheet_Rows.Services IsNot Nothing Then
                            _Worksheet_CostRows.FinalPriceHUF_Out = _WorkSheet_Rows.Services.ListPriceHUF
                            _Worksheet_CostRows.FinalPriceDEV_Out = _WorkSheet_Rows.Services.ListPriceDEV
                            _Worksheet_CostRows.SumPriceHUF_Out = _WorkSheet_Rows.Services.ListPriceHUF * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.SumPriceDEV_Out = _WorkSheet_Rows.Services.ListPriceDEV * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.FinalPriceHUF_In = _WorkSheet_Rows.Services.CostPriceHUF
                            _Worksheet_CostRows.FinalPriceDEV_In = _WorkSheet_Rows.Services.CostPriceDEV
                            _Worksheet_CostRows.SumPriceHUF_In = _WorkSheet_Rows.Services.CostPriceHUF * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.SumPriceDEV_In = _WorkSheet_Rows.Services.CostPriceDEV * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                            If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                                _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                            Else
                                _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                            End If
                        ElseIf _WorkSheet_Rows.RecipeFromOther IsNot Nothing Then
                            _Worksheet_CostRows.FinalPriceHUF_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceHUF
                            _Worksheet_CostRows.FinalPriceDEV_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceDEV
                            _Worksheet_CostRows.SumPriceHUF_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceHUF * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.SumPriceDEV_Out = _WorkSheet_Rows.RecipeFromOther.ListPriceDEV * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.FinalPriceHUF_In = 0
                            _Worksheet_CostRows.FinalPriceDEV_In = 0
                            _Worksheet_CostRows.SumPriceHUF_In = 0
                            _Worksheet_CostRows.SumPriceDEV_In = 0
                            _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                            _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                            If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                                _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                            Else
                                _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                            End If
                        Else
                            _Worksheet_CostRows.FinalPriceHUF_Out = 0
                            _Worksheet_CostRows.FinalPriceDEV_Out = 0
                            _Worksheet_CostRows.SumPriceHUF_Out = 0
                            _Worksheet_CostRows.SumPriceDEV_Out = 0
                            _Worksheet_CostRows.FinalPriceHUF_In = 0
                            _Worksheet_CostRows.FinalPriceDEV_In = 0
                            _Worksheet_CostRows.SumPriceHUF_In = 0
                            _Worksheet_CostRows.SumPriceDEV_In = 0
                            _Worksheet_CostRows.DifferentPercent = 0
                            _Worksheet_CostRows.DifferentHUF = 0
                            _Worksheet_CostRows.DifferentDEV = 0
                        End If
                    Else                                                                                                    'Frissíteni kell
                        ' Existing row: prices and sums stay as calculated earlier; only the
                        ' descriptive fields and quantity follow the work row.
                        _Worksheet_CostRows.ShortName = _WorkSheet_Rows.ShortName
                        _Worksheet_CostRows.Description = _WorkSheet_Rows.Description
                        _Worksheet_CostRows.QTT = _WorkSheet_Rows.Quantity
                        _Worksheet_CostRows.Units = _WorkSheet_Rows.Units
                    End If
                Next
            End If

            '''    '''''''''''''''''''''''''''''''''''''
            '   A kiadási anyagsorokat végigsepergetni és elkészíteni az anyagsorokat 
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.StorageOutRows.Count > 0 Then
                For Each _StorageOutRows In _WorkSheet_Header.StorageOutRows
                    ' Same find-or-create pattern for stock issue rows, matched by the
                    ' StorageOutRows link.
                    Dim _Worksheet_CostRows As Worksheet_CostRows = _OS.FindObject(Of Worksheet_CostRows)(CriteriaOperator.Parse("StorageOutRows=? AND WorkSheet_Header=?", _StorageOutRows, _WorkSheet_Header))
                    If _Worksheet_CostRows Is Nothing Then
                        _Worksheet_CostRows = _OS.CreateObject(Of Worksheet_CostRows)()
                        _Worksheet_CostRows.WorkSheet_Header = _WorkSheet_Header
                        _Worksheet_CostRows.StorageOutRows = _StorageOutRows
                        _Worksheet_CostRows.ShortName = _StorageOutRows.Products.ShortName
                        _Worksheet_CostRows.Description = _StorageOutRows.Products.Description
                        _Worksheet_CostRows.QTT = _StorageOutRows.QTT
                        _Worksheet_CostRows.Units = _StorageOutRows.Products.Units
                        _Worksheet_CostRows.FinalPriceHUF_Out = _StorageOutRows.Products.ListPriceOutHUF
                        _Worksheet_CostRows.FinalPriceDEV_Out = _StorageOutRows.Products.ListPriceOutDEV
                        _Worksheet_CostRows.SumPriceHUF_Out = _StorageOutRows.Products.ListPriceOutHUF * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.SumPriceDEV_Out = _StorageOutRows.Products.ListPriceOutDEV * _Worksheet_CostRows.QTT
                        '   Konstrukió
                        _Worksheet_CostRows.SumPriceHUF_In = 0
                        _Worksheet_CostRows.SumPriceDEV_In = 0
                        For Each _Construction In _StorageOutRows.StorageOutRowsInRows       'Kiadási sor - Beszállítási sorok dokumentumonként
                            If _Construction.StorageInRows.DeliveryNoteInRows IsNot Nothing Then                            'Vásárlás szállítóbóll
                                Dim _DeliveryNoteInRows As DeliveryNoteInRows = _Construction.StorageInRows.DeliveryNoteInRows
                                _Worksheet_CostRows.SumPriceHUF_In += (_DeliveryNoteInRows.ListPriceHUF - _DeliveryNoteInRows.DiscountPriceHUF) * _Construction.QTT
                                _Worksheet_CostRows.SumPriceDEV_In += (_DeliveryNoteInRows.ListPriceDEV - _DeliveryNoteInRows.DiscountPriceDEV) * _Construction.QTT
                            Else                                                                                            'Készletről való kiadás
                                _Worksheet_CostRows.SumPriceHUF_In += _StorageOutRows.Products.ListPriceInHUF * _Construction.QTT
                                _Worksheet_CostRows.SumPriceDEV_In += _StorageOutRows.Products.ListPriceInDEV * _Construction.QTT
                            End If
                        Next
                        _Worksheet_CostRows.FinalPriceHUF_In = _Worksheet_CostRows.SumPriceHUF_In / _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.FinalPriceDEV_In = _Worksheet_CostRows.SumPriceDEV_In / _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.DifferentHUF = (_Worksheet_CostRows.FinalPriceHUF_Out - _Worksheet_CostRows.FinalPriceHUF_In) * _Worksheet_CostRows.QTT
                        _Worksheet_CostRows.DifferentDEV = (_Worksheet_CostRows.FinalPriceDEV_Out - _Worksheet_CostRows.FinalPriceDEV_In) * _Worksheet_CostRows.QTT
                        If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceDEV_In / _Worksheet_CostRows.FinalPriceDEV_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        Else
                            _Worksheet_CostRows.DifferentPercent = Math.Round((1 - (_Worksheet_CostRows.FinalPriceHUF_In / _Worksheet_CostRows.FinalPriceHUF_Out)) * 100, 2, MidpointRounding.AwayFromZero)
                        End If
                        'Költségsor létrehozása - Első vagy tovább elszámolás
                    Else
                        ' Existing material row: only product texts, quantity and units are
                        ' refreshed.
                        _Worksheet_CostRows.ShortName = _StorageOutRows.Products.ShortName
                        _Worksheet_CostRows.Description = _StorageOutRows.Products.Description
                        _Worksheet_CostRows.QTT = _StorageOutRows.QTT
                        _Worksheet_CostRows.Units = _StorageOutRows.Products.Units
                    End If
                Next
            End If

            '''    '''''''''''''''''''''''''''''''''''''
            '   Megnézem, hogy van-e árva költségsor, ami veszített a kreáló munkalap sorából 
            '''    '''''''''''''''''''''''''''''''''''
            If _WorkSheet_Header.Worksheet_CostRows.Count > 0 Then
                ' Orphan sweep: each cost row's source is looked up again by Oid. If the lookup
                ' finds nothing, the cost row is queued for deletion; otherwise its texts,
                ' quantity and units are copied from the source once more.
                Dim _ObjectList_Delete As ArrayList = New ArrayList()
                For Each _Worksheet_CostRows As Worksheet_CostRows In _WorkSheet_Header.Worksheet_CostRows
                    Dim _WorkSheet_Rows As WorkSheet_Rows = Nothing
                    Dim _StorageOutRows As StorageOutRows = Nothing
                    If _Worksheet_CostRows.StorageOutRows IsNot Nothing Then
                        ' Looking the stock issue row up by Oid tells whether it can still be
                        ' found.
                        _StorageOutRows = _OS.FindObject(Of StorageOutRows)(CriteriaOperator.Parse("Oid=?", _Worksheet_CostRows.StorageOutRows.Oid))
                        If _StorageOutRows Is Nothing Then
                            _ObjectList_Delete.Add(_Worksheet_CostRows)
                        Else
                            _Worksheet_CostRows.ShortName = _StorageOutRows.Products.ShortName
                            _Worksheet_CostRows.Description = _StorageOutRows.Products.Description
                            _Worksheet_CostRows.QTT = _StorageOutRows.QTT
                            _Worksheet_CostRows.Units = _StorageOutRows.Products.Units
                        End If
                    End If
                    If _Worksheet_CostRows.WorkSheet_Rows IsNot Nothing Then
                        _WorkSheet_Rows = _OS.FindObject(Of WorkSheet_Rows)(CriteriaOperator.Parse("Oid=?", _Worksheet_CostRows.WorkSheet_Rows.Oid))
                        If _WorkSheet_Rows Is Nothing Then
                            _ObjectList_Delete.Add(_Worksheet_CostRows)
                        Else
                            If _Worksheet_CostRows.WorkSheet_Rows IsNot Nothing Then
                                _Worksheet_CostRows.ShortName = _WorkSheet_Rows.ShortName
                                _Worksheet_CostRows.Description = _WorkSheet_Rows.Description
                                _Worksheet_CostRows.QTT = _WorkSheet_Rows.Quantity
                                _Worksheet_CostRows.Units = _WorkSheet_Rows.Units
                            End If
                        End If
                    End If
                    _WorkSheet_Rows = Nothing
                    _StorageOutRows = Nothing
                Next
                ' Queued orphans are deleted, and every update from the three passes is saved in
                ' this single commit.
                _OS.Delete(_ObjectList_Delete)
                _OS.CommitChanges()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Closing the invoice popup without confirming ends the selection freeze.
    ''' </summary>
    Private Sub aCreateInvoiceFromWorksheetCost_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateInvoiceFromWorksheetCost.Cancel
        _noselect = False
    End Sub
    ''' <summary>
    ''' Prepares the invoice popup in its own object space, so nothing entered there touches the
    ''' worksheet until Execute copies it. The popup object is prefilled with the worksheet's
    ''' customer and the worksheet itself, both loaded into that space; the customer lookup uses its
    ''' Oid, so the header needs Customers set.
    ''' </summary>
    Private Sub aCreateInvoiceFromWorksheetCost_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aCreateInvoiceFromWorksheetCost.CustomizePopupWindowParams
        _noselect = True
        Dim _OS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _CreateInvoiceFromWorksheetCost_PopUp As CreateInvoiceFromWorksheetCost_PopUp = _OS.CreateObject(Of CreateInvoiceFromWorksheetCost_PopUp)()
        Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
        _CreateInvoiceFromWorksheetCost_PopUp.Customers = _OS.GetObjectByKey(Of Customers)(_WorkSheet_Header.Customers.Oid)
        _CreateInvoiceFromWorksheetCost_PopUp.WorkSheet_Header = _OS.GetObject(_WorkSheet_Header)
        e.View = Application.CreateDetailView(_OS, "CreateInvoiceFromWorksheetCost_PopUp_DetailView", False, _CreateInvoiceFromWorksheetCost_PopUp)
    End Sub
    ''' <summary>
    ''' Creates a proforma invoice from the cost rows checked in the nested list. It refuses when
    ''' every cost row is already invoiced or none is checked, runs the refresh action first, builds
    ''' an InvoiceHeader from the popup data, adds one InvoiceRows per checked cost row not yet
    ''' invoiced and links it back, commits, and previews the invoice report for the header's
    ''' currency.
    ''' </summary>
    Private Sub aCreateInvoiceFromWorksheetCost_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aCreateInvoiceFromWorksheetCost.Execute
        Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _NumberGenerator As NumberGenerator
        Try
            ' The popup object lives in the popup's object space; its references are re-fetched
            ' below by Oid into the view's object space before they are assigned.
            Dim _CreateInvoiceFromWorksheetCost_PopUp As CreateInvoiceFromWorksheetCost_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CreateInvoiceFromWorksheetCost_PopUp)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If _WorkSheet_Header.Worksheet_CostRows.Count = 0 Then Throw New Exception("*Nincsenek elszámolási sorok, nem lehet számlázni!")
            If _WorkSheet_Header.Worksheet_CostRows.Count > 0 Then
                ' Looks for at least one cost row without an InvoiceRows link; if there is none,
                ' nothing is left to invoice.
                Dim _ujekell As Boolean = False
                For Each _Worksheet_CostRows As Worksheet_CostRows In _WorkSheet_Header.Worksheet_CostRows
                    If _Worksheet_CostRows.InvoiceRows Is Nothing Then
                        _ujekell = True
                        Exit For
                    End If
                Next
                If _ujekell = False Then Throw New Exception("*Nincs olyan költségsor, amelyről nem készült volna számla!")

                ' The rows to invoice are the ones checked in the nested Worksheet_CostRows
                ' editor, not rows chosen in the popup.
                Dim _CostRowsEditor As ListPropertyEditor = TryCast(View, DetailView).FindItem("Worksheet_CostRows")
                If _CostRowsEditor Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
                If _CostRowsEditor.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kijelölve egyetlen sor sem!")
                'Kicsit frissititek


                Frame.GetController(Of WorkSheet_VC).aRefreshWorksheetCostRows.DoExecute()
                ' The refresh action called above has already committed its own changes, so the
                ' rollback below cannot undo them. A missing customer, invoice type, payment
                ' option or bank choice in the popup makes these Oid reads throw
                ' NullReferenceException, which leads to that rollback.
                Dim _InvoiceHeader As InvoiceHeader = _OS.CreateObject(Of InvoiceHeader)()
                _InvoiceHeader.CustomersFrom = _WorkSheet_Header.CustomersFrom
                _InvoiceHeader.Customers = _OS.GetObjectByKey(Of Customers)(_CreateInvoiceFromWorksheetCost_PopUp.Customers.Oid)
                _InvoiceHeader.InvoiceType = _OS.GetObjectByKey(Of InvoiceType)(_CreateInvoiceFromWorksheetCost_PopUp.InvoiceType.Oid)
                _InvoiceHeader.DateExecution = _CreateInvoiceFromWorksheetCost_PopUp.DateExecution
                _InvoiceHeader.DatePayment = _CreateInvoiceFromWorksheetCost_PopUp.DatePayment
                _InvoiceHeader.PaymentOption = _OS.GetObjectByKey(Of PaymentOption)(_CreateInvoiceFromWorksheetCost_PopUp.PaymentOption.Oid)
                _InvoiceHeader.BankInformation = _OS.GetObjectByKey(Of BankInformation)(_CreateInvoiceFromWorksheetCost_PopUp.BankInformation.Oid)
                _InvoiceHeader.Description = _CreateInvoiceFromWorksheetCost_PopUp.Description
                _InvoiceHeader.DescriptionHeader = _CreateInvoiceFromWorksheetCost_PopUp.DescriptionHeader
                _InvoiceHeader.InvoicePeriod = _CreateInvoiceFromWorksheetCost_PopUp.InvoicePeriod
                _InvoiceHeader.CurrencyRate = _CreateInvoiceFromWorksheetCost_PopUp.CurrencyRate
                ' The invoice starts as a non-editable proforma. Its proforma number comes from
                ' the invoice type's proforma generator when one is set; otherwise no number is
                ' assigned here.
                _InvoiceHeader.IsProforma = True
                _InvoiceHeader.IsEditable = False
                If _InvoiceHeader.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                    _NumberGenerator = _InvoiceHeader.InvoiceType.NumberGeneratorProforma
                    _InvoiceHeader.DocumentNumberProforma = _NumberGenerator.GetNewNumber(_NumberGenerator, "", "")       '   Saját szám generálása
                End If
                ' Copies customer, issuer and bank details into the invoice's Saved_ fields before
                ' any rows are added.
                SetInvoiceSaveProperties(_InvoiceHeader)
                For Each _Worksheet_CostRows As Worksheet_CostRows In _CostRowsEditor.ListView.SelectedObjects
                    ' Re-fetched by Oid, so the cost row used below comes from the view's object
                    ' space.
                    Dim _Worksheet_CostRows2 As Worksheet_CostRows = _OS.FindObject(Of Worksheet_CostRows)(CriteriaOperator.Parse("Oid=?", _Worksheet_CostRows.Oid))
                    ' Rows already invoiced are skipped even when checked, so no cost row is
                    ' invoiced twice.
                    If _Worksheet_CostRows2.InvoiceRows Is Nothing Then
                        Dim _InvoiceRows As InvoiceRows = _OS.CreateObject(Of InvoiceRows)()
                        _InvoiceRows.InvoiceHeader = _InvoiceHeader
                        _InvoiceRows.JobNumberObjects = _WorkSheet_Header.JobNumberObjects
                        _InvoiceRows.UniqueObjects = _WorkSheet_Header.UniqueObjects
                        _InvoiceRows.CostPlace = _WorkSheet_Header.CostPlace
                        _InvoiceRows.CostHolder = _WorkSheet_Header.CostHolder
                        _InvoiceRows.Controlling = _Worksheet_CostRows2.Controlling
                        _InvoiceRows.InvoiceRowtype = eInvoiceRowType.FromWorkSheet
                        _InvoiceRows.Worksheet_CostRows = _Worksheet_CostRows2
                        _InvoiceRows.RowIndex = _Worksheet_CostRows2.RowIndex
                        If _Worksheet_CostRows2.StorageOutRows IsNot Nothing Then
                            _InvoiceRows.CustomsTariffs = _Worksheet_CostRows2.StorageOutRows.Products.CustomsTariff
                        Else
                            _InvoiceRows.CustomsTariffs = Nothing
                        End If
                        _InvoiceRows.ShortName = _Worksheet_CostRows2.ShortName
                        _InvoiceRows.Description = _Worksheet_CostRows2.Description
                        ' The invoice row takes the cost row's unit selling price and quantity
                        ' with no discount, and keeps the cost row's RowIndex.
                        _InvoiceRows.ListPriceHUF = _Worksheet_CostRows2.FinalPriceHUF_Out
                        _InvoiceRows.ListPriceDEV = _Worksheet_CostRows2.FinalPriceDEV_Out
                        _InvoiceRows.DiscountPriceHUF = 0
                        _InvoiceRows.DiscountPriceDEV = 0
                        _InvoiceRows.QTT = _Worksheet_CostRows2.QTT
                        _InvoiceRows.Units = _Worksheet_CostRows2.Units
                        ' VAT: the product's for material rows, else the service's, else the VAT
                        ' marked DefaultForBusinnes. A recipe-based work row has no service and
                        ' therefore takes the default VAT.
                        If _Worksheet_CostRows2.StorageOutRows IsNot Nothing Then
                            _InvoiceRows.VAT = _Worksheet_CostRows2.StorageOutRows.Products.VAT
                        ElseIf _Worksheet_CostRows2.WorkSheet_Rows.Services IsNot Nothing Then
                            _InvoiceRows.VAT = _Worksheet_CostRows2.WorkSheet_Rows.Services.VAT
                        Else
                            _InvoiceRows.VAT = _OS.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
                        End If
                        ' The back link marks the cost row as invoiced, both for the check above
                        ' and for later runs of this action.
                        _Worksheet_CostRows2.InvoiceRows = _InvoiceRows
                    End If
                Next
                ' Header, rows and back links are saved in one commit before the report is looked
                ' up.
                _OS.CommitChanges()
                Dim _ReportData As ReportData = Nothing
                ' Report choice by currency: HUF uses the invoice type's ReportData, any other
                ' currency its ReportData_DEV when that is set. With no report nothing is
                ' previewed, but the invoice is already saved.
                If _WorkSheet_Header.CurrencyName.ShortName = "HUF" Then _ReportData = _OS.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData.Oid), True)
                If _WorkSheet_Header.CurrencyName.ShortName <> "HUF" AndAlso _InvoiceHeader.InvoiceType.ReportData_DEV IsNot Nothing Then _ReportData = _OS.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _InvoiceHeader.InvoiceType.ReportData_DEV.Oid), True)
                ' The preview is filtered to the new invoice header.
                If _ReportData IsNot Nothing Then Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("InvoiceHeader.Oid=?", _InvoiceHeader.Oid), True)
            End If
        Catch ex As NullReferenceException
            MsgBox("Minta Péter!" & vbCrLf & ex.Message)
            ' Discards uncommitted changes of the view's object space after a null reference, such
            ' as the invoice header and rows built so far.
            _OS.Rollback()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
        ' Reached after success and after either handled exception, so the selection freeze always
        ' ends here.
        _noselect = False
    End Sub

#End Region

#Region "Header"

    ''' <summary>
    ''' Sets a closed worksheet back to eOpened and saves at once; OnActivated limits the action to
    ''' eClosed rows in the management list.
    ''' </summary>
    Private Sub aReOpenWorksheetHeader_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aReOpenWorksheetHeader.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            _WorkSheet_Header.WorkSheetState = eWorkSheetState.eOpened
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the attached worksheet file into the temp folder under its stored file name and opens
    ''' it with the program the operating system associates with that file type. Path.GetFileName
    ''' keeps only the name part, and FileMode.Create overwrites an earlier copy with the same name.
    ''' The stream is closed before Process.Start so the file is complete when the other program
    ''' opens it.
    ''' </summary>
    Private Sub aOpenWorkSheetFile_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOpenWorkSheetFile.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If _WorkSheet_Header.WorkSheetFile Is Nothing Then Throw New Exception("*Nincs csatolt munkalap!")

            Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(_WorkSheet_Header.WorkSheetFile.FileName))
            Dim _FileStream As Stream = New FileStream(filePath, FileMode.Create)
            _WorkSheet_Header.WorkSheetFile.SaveToStream(_FileStream)
            _FileStream.Close()
            System.Diagnostics.Process.Start(filePath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same temp-file-and-open steps for the attached subcontractor invoice.
    ''' </summary>
    Private Sub aOpenSubcontractorInvoice_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aOpenSubcontractorInvoice.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            If _WorkSheet_Header.SubcontractorInvoice Is Nothing Then Throw New Exception("*Nincs csatolt alvállalkozói számla!")

            Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(_WorkSheet_Header.SubcontractorInvoice.FileName))
            Dim _FileStream As Stream = New FileStream(filePath, FileMode.Create)
            _WorkSheet_Header.SubcontractorInvoice.SaveToStream(_FileStream)
            _FileStream.Close()
            System.Diagnostics.Process.Start(filePath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Previews the report configured on the worksheet's WorkSheetType, filtered to this
    ''' worksheet's Oid; a worksheet without a type gets a message instead.
    ''' </summary>
    Private Sub aPrintWorkSheet_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPrintWorkSheet.Execute
        Try
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            Dim view_Os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            If _WorkSheet_Header.WorkSheetType Is Nothing Then Throw New Exception("*Nincs beállítva munkalap típus!")
            Dim _ReportData As ReportData = _WorkSheet_Header.WorkSheetType.ReportData
            If _ReportData IsNot Nothing Or _WorkSheet_Header Is Nothing Then Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, CriteriaOperator.Parse("Oid=?", _WorkSheet_Header.Oid), True)
        Catch ex As NullReferenceException
            MsgBox(ex.Message, MsgBoxStyle.Information, Nothing)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel of the work row group popup ends the selection freeze.
    ''' </summary>
    Private Sub aWorkSheet_Rows_ChangeRows_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aWorkSheet_Rows_ChangeRows.Cancel
        _noselect = False
    End Sub
    ''' <summary>
    ''' The freeze starts before the check, so refreshes while the popup is open keep _selection as
    ''' it is. With nothing selected the message is shown and no popup view is assigned.
    ''' </summary>
    Private Sub aWorkSheet_Rows_ChangeRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aWorkSheet_Rows_ChangeRows.CustomizePopupWindowParams
        _noselect = True
        Try
            If _selection.Count = 0 Then Throw New Exception("*Nincs kiválasztott sor!")
            Dim _OS As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _Worksheet_Rows_ChangeGroup As Worksheet_Rows_ChangeGroup = _OS.CreateObject(Of Worksheet_Rows_ChangeGroup)()
            e.View = Application.CreateDetailView(_OS, "Worksheet_Rows_ChangeGroup_DetailView", False, _Worksheet_Rows_ChangeGroup)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the popup's group values to every work row in _selection, but only for groups whose
    ''' Change_ flag is ticked. Example: Change_RowGroup1 ticked with value A and Change_RowGroup2
    ''' not ticked: all selected rows get RowGroup1 A and keep their RowGroup2.
    ''' </summary>
    Private Sub aWorkSheet_Rows_ChangeRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aWorkSheet_Rows_ChangeRows.Execute
        Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        ' GetObject brings the popup object into the view's object space so its values can be read
        ' next to the rows being saved.
        Dim _Worksheet_Rows_ChangeGroup As Worksheet_Rows_ChangeGroup = _OS.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), Worksheet_Rows_ChangeGroup))

        If _Worksheet_Rows_ChangeGroup.Change_RowGroup1 = True Then
            For Each _WorkSheet_Rows As WorkSheet_Rows In _selection
                _WorkSheet_Rows.RowGroup1 = _Worksheet_Rows_ChangeGroup.RowGroup1
            Next
        End If
        If _Worksheet_Rows_ChangeGroup.Change_RowGroup2 = True Then
            For Each _WorkSheet_Rows As WorkSheet_Rows In _selection
                _WorkSheet_Rows.RowGroup2 = _Worksheet_Rows_ChangeGroup.RowGroup2
            Next
        End If
        _OS.CommitChanges()
        _noselect = False
    End Sub

    ''' <summary>
    ''' Keeps _selection equal to the checked cost rows. It does nothing while a popup holds the
    ''' freeze, and an empty selection leaves the previous list in place.
    ''' </summary>
    Private Sub WorkSheet_Header_Worksheet_CostRows_ListView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.View Is Nothing Then Exit Sub 'Workaround T570, T608. When debugging, the method is called twice for some reason.
        If _noselect Then Exit Sub
        If View.SelectedObjects.Count > 0 Then
            _selection.Clear()
            For Each _WorkSheet_Rows As Worksheet_CostRows In View.SelectedObjects
                _selection.Add(_WorkSheet_Rows)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Work row counterpart of the handler above.
    ''' </summary>
    Private Sub WorkSheet_Header_WorkSheet_Rows_ListView_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.View Is Nothing Then Exit Sub 'Workaround T570, T608. When debugging, the method is called twice for some reason.
        If _noselect Then Exit Sub
        If View.SelectedObjects.Count > 0 Then
            _selection.Clear()
            ' Items are stored as plain objects here; aWorkSheet_Rows_ChangeRows_Execute casts
            ' them to WorkSheet_Rows.
            For Each _WorkSheet_Rows As Object In View.SelectedObjects
                _selection.Add(_WorkSheet_Rows)
            Next
        End If
    End Sub
    Private Sub aWorkSheet_CostRows_ChangeRows_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aWorkSheet_CostRows_ChangeRows.Cancel
        _noselect = False
    End Sub
    ''' <summary>
    ''' Same freeze and empty-selection check as the work row popup, for cost rows.
    ''' </summary>
    Private Sub aWorkSheet_CostRows_ChangeRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aWorkSheet_CostRows_ChangeRows.CustomizePopupWindowParams
        _noselect = True
        Try
            If _selection.Count = 0 Then Throw New Exception("*Nincs kiválasztott sor!")
            Dim _OS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _Worksheet_CostRows_ChangeGroup As Worksheet_CostRows_ChangeGroup = _OS.CreateObject(Of Worksheet_CostRows_ChangeGroup)()
            e.View = Application.CreateDetailView(_OS, "Worksheet_CostRows_ChangeGroup_DetailView", False, _Worksheet_CostRows_ChangeGroup)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Cost row group change: besides the two groups it can set Controlling, each only when its
    ''' Change_ flag is ticked. Controlling is re-fetched by Oid in the view's object space because
    ''' the popup object holds it from another space.
    ''' </summary>
    Private Sub aWorkSheet_CostRows_ChangeRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aWorkSheet_CostRows_ChangeRows.Execute
        Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim _Worksheet_CostRows_ChangeGroup As Worksheet_CostRows_ChangeGroup = _OS.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), Worksheet_CostRows_ChangeGroup))

        If _Worksheet_CostRows_ChangeGroup.Change_RowGroup1 = True Then
            For Each _Worksheet_CostRows As Worksheet_CostRows In _selection
                _Worksheet_CostRows.RowGroup1 = _Worksheet_CostRows_ChangeGroup.RowGroup1
            Next
        End If
        If _Worksheet_CostRows_ChangeGroup.Change_RowGroup2 = True Then
            For Each _Worksheet_CostRows As Worksheet_CostRows In _selection
                _Worksheet_CostRows.RowGroup2 = _Worksheet_CostRows_ChangeGroup.RowGroup2
            Next
        End If
        If _Worksheet_CostRows_ChangeGroup.Change_Controlling = True Then
            For Each _Worksheet_CostRows As Worksheet_CostRows In _selection
                _Worksheet_CostRows.Controlling = _OS.GetObjectByKey(Of Controlling)(_Worksheet_CostRows_ChangeGroup.Controlling.Oid)
            Next
        End If
        _OS.CommitChanges()
        _noselect = False
    End Sub

    ''' <summary>
    ''' Closes the worksheet: state eClosed, DateClosed taken from GeneralFunction.GetSQLTime
    ''' through the view's session, and both saved at once.
    ''' </summary>
    Private Sub aCloseWorkSheet_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCloseWorkSheet.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            _WorkSheet_Header.WorkSheetState = eWorkSheetState.eClosed
            _WorkSheet_Header.DateClosed = GeneralFunction.GetSQLTime(_OS.Session)
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the worksheet eReadyforClose without setting a closing date.
    ''' </summary>
    Private Sub aSetReadyToCloseWorkSheet_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSetReadyToCloseWorkSheet.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            _WorkSheet_Header.WorkSheetState = eWorkSheetState.eReadyforClose
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The reopen popup gets its own object space and a fresh ReopenWorkSheet_PopUp, so each
    ''' reopening starts with empty reason fields.
    ''' </summary>
    Private Sub aReopenWorkSheet_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aReopenWorkSheet.CustomizePopupWindowParams
        Dim _OS As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _ReopenWorkSheet_PopUp As ReopenWorkSheet_PopUp = _OS.CreateObject(Of ReopenWorkSheet_PopUp)()
        e.View = Application.CreateDetailView(_OS, "ReopenWorkSheet_PopUp_DetailView", False, _ReopenWorkSheet_PopUp)
    End Sub
    ''' <summary>
    ''' Reopening requires a reason type. The state becomes eReopened, and a WorkSheet_ReopenReason
    ''' row records the type and description against the header; both changes go into one commit.
    ''' The reason type is re-fetched by Oid because the popup object comes from another object
    ''' space.
    ''' </summary>
    Private Sub aReopenWorkSheet_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aReopenWorkSheet.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _ReopenWorkSheet_PopUp As ReopenWorkSheet_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ReopenWorkSheet_PopUp)
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            If _ReopenWorkSheet_PopUp.WorkSheet_ReopenReason_Type Is Nothing Then Throw New Exception("*Az újranyitás típúsát kötelező megadni!")
            _WorkSheet_Header.WorkSheetState = eWorkSheetState.eReopened
            Dim _WorkSheet_ReopenReason As WorkSheet_ReopenReason = _OS.CreateObject(Of WorkSheet_ReopenReason)()
            _WorkSheet_ReopenReason.WorkSheet_Header = _WorkSheet_Header
            _WorkSheet_ReopenReason.WorkSheet_ReopenReason_Type = _OS.GetObjectByKey(Of WorkSheet_ReopenReason_Type)(_ReopenWorkSheet_PopUp.WorkSheet_ReopenReason_Type.Oid)
            _WorkSheet_ReopenReason.Description = _ReopenWorkSheet_PopUp.Description
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the person picker: for every HRPerson a WorkSheet_Header_AddHRPerson_PopUp wrapper is
    ''' created in a new object space and added to a collection source, and the list view shows
    ''' those wrappers.
    ''' </summary>
    Private Sub aAddHRPerson_WorkSheet_Header_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAddHRPerson_WorkSheet_Header.CustomizePopupWindowParams
        Try
            Dim _OS As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _collectionSource_AddHRPerson As New CollectionSource(_OS, GetType(WorkSheet_Header_AddHRPerson_PopUp))
            Dim _all_HRPerson As New XPCollection(Of HRPerson)(_OS.Session)
            ' Reads every HRPerson through the popup space's session, with no filter.
            For Each _HRPerson As HRPerson In _all_HRPerson
                Dim _AddHRPersonPopUp As WorkSheet_Header_AddHRPerson_PopUp = _OS.CreateObject(Of WorkSheet_Header_AddHRPerson_PopUp)()
                _AddHRPersonPopUp.HRPerson = _HRPerson
                _collectionSource_AddHRPerson.Add(_AddHRPersonPopUp)
            Next
            e.View = Application.CreateListView("WorkSheet_Header_AddHRPerson_PopUp_ListView", _collectionSource_AddHRPerson, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Links each picked person to the header that owns the nested list. An existing
    ''' WorkSheet_Header_HRPerson pair is left alone, so picking someone already linked creates no
    ''' duplicate.
    ''' </summary>
    Private Sub aAddHRPerson_WorkSheet_Header_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAddHRPerson_WorkSheet_Header.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' The action runs in the nested person list; its PropertyCollectionSource's
            ' MasterObject is the worksheet header that owns the list.
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, WorkSheet_Header)
            For Each _HRPerson As WorkSheet_Header_AddHRPerson_PopUp In e.PopupWindow.View.SelectedObjects
                ' The wrapper's HRPerson belongs to the popup object space, so GetObject is used
                ' to compare and assign it in the view's space.
                Dim _WorkSheet_Header_HRPerson As WorkSheet_Header_HRPerson = _OS.FindObject(Of WorkSheet_Header_HRPerson)(CriteriaOperator.Parse("WorkSheet_Header=? AND HRPerson=?", _WorkSheet_Header, _OS.GetObject(_HRPerson.HRPerson)))
                If _WorkSheet_Header_HRPerson Is Nothing Then
                    ' Created through the constructor on the view's session, so the commit below
                    ' saves it.
                    _WorkSheet_Header_HRPerson = New WorkSheet_Header_HRPerson(_OS.Session)
                    _WorkSheet_Header_HRPerson.WorkSheet_Header = _WorkSheet_Header
                    _WorkSheet_Header_HRPerson.HRPerson = _OS.GetObject(_HRPerson.HRPerson)
                End If
            Next
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Freezes customer, issuer and bank details on the invoice as text, so the invoice keeps them
    ''' even if those records change later. Each value is read through a chain of references and
    ''' ToString.
    ''' </summary>
    Private Sub SetInvoiceSaveProperties(ByVal _InvoiceHeader As InvoiceHeader)
        ' A missing reference (error 91) or a type mismatch (error 13) on any line jumps to L0,
        ' which resumes at the statement after the failing one, so only that field stays unset and
        ' the rest are still copied.
        On Error GoTo L0

        _InvoiceHeader.Saved_Customers_Name = _InvoiceHeader.Customers.Name.ToString
        _InvoiceHeader.Saved_Customers_Address_Country = _InvoiceHeader.Customers.Address1.Country.ToString
        _InvoiceHeader.Saved_Customers_Address_ZipPostal = _InvoiceHeader.Customers.Address1.ZipPostal.ToString
        _InvoiceHeader.Saved_Customers_Address_Street = _InvoiceHeader.Customers.Address1.Street.ToString
        _InvoiceHeader.Saved_Customers_Address_City = _InvoiceHeader.Customers.Address1.City.ToString
        _InvoiceHeader.Saved_Customers_Address_StateProvince = _InvoiceHeader.Customers.Address1.StateProvince.ToString
        _InvoiceHeader.Saved_Customers_VATNumber = _InvoiceHeader.Customers.VATNumber.ToString
        _InvoiceHeader.Saved_Customers_VATNumberEU = _InvoiceHeader.Customers.VATNumberEU.ToString

        _InvoiceHeader.Saved_CustomersFrom_Name = _InvoiceHeader.CustomersFrom.Name.ToString
        _InvoiceHeader.Saved_CustomersFrom_Address_Country = _InvoiceHeader.CustomersFrom.Address1.Country.ToString
        _InvoiceHeader.Saved_CustomersFrom_Address_ZipPostal = _InvoiceHeader.CustomersFrom.Address1.ZipPostal.ToString
        _InvoiceHeader.Saved_CustomersFrom_Address_Street = _InvoiceHeader.CustomersFrom.Address1.Street.ToString
        _InvoiceHeader.Saved_CustomersFrom_Address_City = _InvoiceHeader.CustomersFrom.Address1.City.ToString
        _InvoiceHeader.Saved_CustomersFrom_Address_StateProvince = _InvoiceHeader.CustomersFrom.Address1.StateProvince.ToString
        _InvoiceHeader.Saved_CustomersFrom_VATNumber = _InvoiceHeader.CustomersFrom.VATNumber.ToString
        _InvoiceHeader.Saved_CustomersFrom_VATNumberEU = _InvoiceHeader.CustomersFrom.VATNumberEU.ToString

        ' Bank data comes from the BankInformation chosen in the invoice popup.
        _InvoiceHeader.Saved_CustomersFrom_Bank_ShortName = _InvoiceHeader.BankInformation.FullBankAccount.ToString
        _InvoiceHeader.Saved_CustomersFrom_Bank_IBAN = _InvoiceHeader.BankInformation.IBAN.ToString
        _InvoiceHeader.Saved_CustomersFrom_Bank_SWIFT = _InvoiceHeader.BankInformation.SWIFT.ToString
        _InvoiceHeader.Saved_CustomersFrom_Bank_AccountNumber = _InvoiceHeader.BankInformation.AccountNumber.ToString

' Also reached after the last assignment without any error; Err().Number is then 0 and neither
' Resume runs.
L0:
        If Err().Number = 91 Then Resume Next       'Érvénytelen tulajdonság érték
        If Err().Number = 13 Then Resume Next       'Type mismatch
    End Sub
#End Region

#End Region
    ''' <summary>
    ''' Inserts the lines of the recipe chosen on the header into the nested work row list. Recipe
    ''' lines that already have a work row on this header are skipped, so running it again only adds
    ''' the lines still missing. New rows are payable manual rows carrying the recipe line's groups,
    ''' texts, units and quantity plus a link to the line.
    ''' </summary>
    Private Sub aWorkSheet_InsertRecipe_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aWorkSheet_InsertRecipe.Execute
        Try
            Dim _OS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' The header is the master object of the nested list this action runs in.
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, WorkSheet_Header)
            If _WorkSheet_Header Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            ' Both a recipe and at least one recipe line are required, and the message names which
            ' is missing.
            If _WorkSheet_Header.Recipe Is Nothing Then Throw New Exception("*Nincs kiválasztva egyetlen recept se a munkalap fejlécén!" & vbCrLf & "Kérem ellenőrizze!")
            If _WorkSheet_Header.Recipe.RecipeFromOther.Count = 0 Then Throw New Exception("*A kiválasztott receptnek nincs egyetlen beilleszthető sora sem!" & vbCrLf & "Kérem ellenőrizze!")

            '  Objektum berakás
            If _WorkSheet_Header.Recipe.RecipeFromOther.Count > 0 Then
                For Each _RecipeFromOther As RecipeFromOther In _WorkSheet_Header.Recipe.RecipeFromOther
                    ' The link to the recipe line serves as the duplicate check.
                    Dim _WorkSheet_Rows As WorkSheet_Rows = _OS.FindObject(Of WorkSheet_Rows)(CriteriaOperator.Parse("RecipeFromOther=? AND WorkSheet_Header=?", _RecipeFromOther, _WorkSheet_Header))
                    If _WorkSheet_Rows Is Nothing Then
                        _WorkSheet_Rows = _OS.CreateObject(Of WorkSheet_Rows)()
                        _WorkSheet_Rows.WorkSheet_Header = _WorkSheet_Header
                        _WorkSheet_Rows.RowGroup1 = _RecipeFromOther.RowGroup1
                        _WorkSheet_Rows.RowGroup2 = _RecipeFromOther.RowGroup2
                        ' Recipe rows are always payable and manual, whatever the header's entry
                        ' fields hold.
                        _WorkSheet_Rows.WorkType = eWorkType.ePayable
                        _WorkSheet_Rows.WorkRowType = eWorkRowType.eManual
                        _WorkSheet_Rows.Description = _RecipeFromOther.Description
                        _WorkSheet_Rows.ShortName = _RecipeFromOther.ShortName
                        _WorkSheet_Rows.Units = _RecipeFromOther.Units
                        _WorkSheet_Rows.Quantity = _RecipeFromOther.QTT
                        ' This link also makes the cost row actions price the row from the recipe
                        ' line.
                        _WorkSheet_Rows.RecipeFromOther = _RecipeFromOther
                        ' Placed after the existing rows using the current row count.
                        _WorkSheet_Rows.RowIndex = _WorkSheet_Header.WorkSheet_Rows.Count
                    End If
                Next
            End If
            ' All inserted rows are saved in one commit.
            _OS.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
