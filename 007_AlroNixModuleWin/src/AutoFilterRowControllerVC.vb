' Keeps a grid list view empty until the user enters an auto-filter. While the grid's active
' filter is empty, a "1=0" criterion is added to the collection source under the key
' FalseCriteria, and it is removed once a filter exists. The ControlsCreated handler reads the
' grid from currentView, which must already hold the list view, and subscribes to the filter's
' Changed event.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.SpreadsheetSource
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Xpo
Imports DevExpress.XtraEditors.Controls

Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class AutoFilterRowControllerVC
    Inherits DevExpress.ExpressApp.ViewController

    Dim currentView As DevExpress.ExpressApp.ListView
    Dim gridView As ColumnView
    ''' <summary>
    ''' A criterion that no row satisfies, so applying it returns no objects.
    ''' </summary>
    Dim falseCriteria As CriteriaOperator = CriteriaOperator.Parse("1=0")

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub

    Private Sub AutoFilterRowController_ControlsCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim gridControl As GridControl = TryCast(currentView.Control, GridControl)
        gridView = TryCast(gridControl.FocusedView, ColumnView)
        If gridView.ActiveFilter.IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        End If
        AddHandler gridView.ActiveFilter.Changed, AddressOf ActiveFilter_Changed
    End Sub

    Private Sub ActiveFilter_Changed(sender As Object, e As EventArgs)
        ' Assigning by key overwrites any earlier FalseCriteria entry, so repeated empty filters
        ' never stack duplicates; removal checks ContainsKey first so a missing key is skipped.
        If CType(sender, ViewFilter).IsEmpty Then
            currentView.CollectionSource.Criteria("FalseCriteria") = falseCriteria
        Else
            If currentView.CollectionSource.Criteria.ContainsKey("FalseCriteria") Then
                Call currentView.CollectionSource.Criteria.Remove("FalseCriteria")
            End If
        End If
    End Sub

End Class
