Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.PivotGrid.Win

''' <summary>
''' Adds drill-down to the cashflow pivot. A click on a data cell records criteria built from
''' the cell's row and column field values, and the action opens the rows matching that cell.
''' </summary>
Public Class GLReportCashflowVC
    Inherits AlroNix.Module.GLReportCashflowVC

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aViewPivotDetailCashflow = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aViewPivotDetailCashflow
        '
        Me.aViewPivotDetailCashflow.Caption = "aView Pivot Detail Cashflow"
        Me.aViewPivotDetailCashflow.ConfirmationMessage = Nothing
        Me.aViewPivotDetailCashflow.Id = "aViewPivotDetailCashflow"
        Me.aViewPivotDetailCashflow.ImageName = Nothing
        Me.aViewPivotDetailCashflow.Shortcut = Nothing
        Me.aViewPivotDetailCashflow.Tag = Nothing
        Me.aViewPivotDetailCashflow.TargetObjectsCriteria = Nothing
        Me.aViewPivotDetailCashflow.TargetObjectType = GetType(AlroNix.Module.GLReportCashflowRows)
        Me.aViewPivotDetailCashflow.TargetViewId = "GLReportCashflowHeader_GLReportCashflowRows_ListView_Pivot"
        Me.aViewPivotDetailCashflow.ToolTip = Nothing
        Me.aViewPivotDetailCashflow.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' Targets only GLReportCashflowRows in the pivot list view id set in InitializeComponent.
    ''' </summary>
    Friend WithEvents aViewPivotDetailCashflow As DevExpress.ExpressApp.Actions.SimpleAction

#End Region

    Private _WaitFormClass As WaitFormClass
    Public Sub New()
        _WaitFormClass = New WaitFormClass
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Only this pivot view gets the cell-click handler. Other views reached by the base
        ' controller never build criteria.
        If View.Id = "GLReportCashflowHeader_GLReportCashflowRows_ListView_Pivot" Then
            _PivotGridListEditor = TryCast(TryCast(View, DevExpress.ExpressApp.ListView).Editor, PivotGridListEditor)
            If _PivotGridListEditor IsNot Nothing Then
                _PivotGrdidControl = _PivotGridListEditor.PivotGridControl
                AddHandler _PivotGrdidControl.CellClick, AddressOf PivotGrdidControl_CellClick
            End If
        End If
    End Sub
    Private Sub aViewPivotDetailCashflow_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPivotDetailCashflow.Execute
        Dim _DetailOs As DevExpress.ExpressApp.Xpo.XPObjectSpace
        Dim _MasterOs As DevExpress.ExpressApp.Xpo.XPObjectSpace
        Dim _DetailCs As DevExpress.ExpressApp.CollectionSource
        Dim _MasterHeader As GLReportCashflowHeader

        _DetailOs = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        'Create an object space for the detail
        _MasterOs = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' When a collection is passed to the constructor of a CollectionSource,
        ' for types that support modifications (such as persistent objects),
        ' this constructor creates a new collection and copies all the objects from the passed collection to the new one.
        ' The object space of the created collection is the same as the one of the passed collection.
        ' For other types, the constructor simply uses the passed collection as its List.
        ' To specify which object type's list the collection should contain, pass the type to the CollectionSource's constructor.
        _DetailCs = New DevExpress.ExpressApp.CollectionSource(_MasterOs, GetType(AlroNix.Module.GLReportCashflowRows))
        ' Inside a header's detail view, the master comes from the nested property collection.
        ' In a standalone list it is taken from the first row's header, so the list is assumed
        ' to hold rows of one header. It stays Nothing when that list is empty.
        If TypeOf TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource Is DevExpress.ExpressApp.PropertyCollectionSource Then
            ' Inside your Controller you’ll have a reference to the actual Header object (the master Object), 
            _MasterHeader = TryCast(TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource).MasterObject, GLReportCashflowHeader)
        Else
            If TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.List.Count > 0 Then
                _MasterHeader = TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource.List.Item(0), GLReportCashflowRows).GLReportCashflowHeader
            End If
        End If
        If LTrim(RTrim(_Criteria <> "")) AndAlso _MasterHeader IsNot Nothing Then

            ' set the special criteria to the new CollectionSource
            _DetailCs.BeginUpdateCriteria()
            _DetailCs.Criteria("MasterFilter") = CriteriaOperator.Parse("GLReportCashflowHeader.Oid=?", _MasterHeader.Oid)
            _DetailCs.Criteria("DetailFilter") = CriteriaOperator.Parse(_Criteria)
            _DetailCs.EndUpdateCriteria()
            ' Show a new list view built on the newly created collection source via the ShowViewParameters.CreatedView property.
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLReportCashflowRows_ListView_PivotDetail", _DetailCs, True)
        Else
            _MasterOs.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Only cells whose row and column values are both of type Value rebuild the criteria. A
    ''' click on any total cell leaves the previous cell's criteria in place.
    ''' </summary>
    Private Sub PivotGrdidControl_CellClick(ByVal sender As Object, ByVal e As PivotCellEventArgs)


        If e.RowValueType = PivotGridValueType.Value Then
            If e.ColumnValueType = PivotGridValueType.Value Then
                ' Cleared per qualifying click, so criteria never carry over from an earlier
                ' cell.
                _Criteria = ""
                Dim findField As PivotGridField
                Dim findFieldColumn As PivotGridField
                Dim findValue As String
                For Each findField In e.GetRowFields()
                    findValue = CStr(_PivotGrdidControl.GetFieldValue(findField, e.RowIndex))
                    ' Blank field values are skipped, so that field does not restrict the
                    ' rows. Apostrophes are doubled to stay inside the string literal. For
                    ' example, row field X = Bob's and column field Y = 3 give X='Bob''s' CRLF
                    ' and Y='3' CRLF.
                    If LTrim(RTrim(findValue)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = findField.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria & Replace(findValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & findField.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria & Replace(findValue, "'", "''") & "'" & vbCrLf
                        End If
                    End If

                Next
                For Each findFieldColumn In e.GetColumnFields()
                    findValue = CStr(_PivotGrdidControl.GetFieldValue(findFieldColumn, e.ColumnIndex))
                    If LTrim(RTrim(findValue)) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = findFieldColumn.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria & Replace(findValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & findFieldColumn.ExpressionFieldName.ToString & "='"
                            _Criteria = _Criteria & Replace(findValue, "'", "''") & "'" & vbCrLf
                        End If
                    End If

                Next

            End If
        End If
    End Sub

    Private _PivotGridListEditor As PivotGridListEditor
    Private _PivotGrdidControl As PivotGridControl
    ''' <summary>
    ''' Kept between clicks. The action always uses whatever qualifying cell was clicked last.
    ''' </summary>
    Private _Criteria As String = ""
End Class
