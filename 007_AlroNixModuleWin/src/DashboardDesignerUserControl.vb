' Declares the fields of a Windows Forms user control built on the DevExpress dashboard libraries.
' Most are bar items, each of which converts a dashboard item into another item kind. The rest are
' private values recording a user name, password, database, SQL server and server type. The bar
' items are declared WithEvents, so methods of this class can attach to their events with Handles
' clauses. No field is created or assigned here.
Imports DevExpress.DashboardCommon
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.XtraBars
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.DashboardWin
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Utils.Menu
Imports DevExpress.DashboardWin.Bars
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DashboardDesignerUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The ListBox and TreeView converters each appear twice (suffixes 2 and 3). Each pair is two
    ''' separate fields of the same type, so each field is wired and handled on its own.
    ''' </summary>
    Friend WithEvents ConvertToListBoxBarItem2 As DevExpress.DashboardWin.Bars.ConvertToListBoxBarItem
    Friend WithEvents ConvertToTreeViewBarItem2 As DevExpress.DashboardWin.Bars.ConvertToTreeViewBarItem
    Friend WithEvents ConvertToPivotBarItem3 As DevExpress.DashboardWin.Bars.ConvertToPivotBarItem
    Friend WithEvents ConvertToGridBarItem3 As DevExpress.DashboardWin.Bars.ConvertToGridBarItem
    Friend WithEvents ConvertToChartBarItem3 As DevExpress.DashboardWin.Bars.ConvertToChartBarItem
    Friend WithEvents ConvertToScatterChartBarItem2 As DevExpress.DashboardWin.Bars.ConvertToScatterChartBarItem
    Friend WithEvents ConvertToPieBarItem3 As DevExpress.DashboardWin.Bars.ConvertToPieBarItem
    Friend WithEvents ConvertToGaugeBarItem3 As DevExpress.DashboardWin.Bars.ConvertToGaugeBarItem
    Friend WithEvents ConvertToCardBarItem3 As DevExpress.DashboardWin.Bars.ConvertToCardBarItem
    Friend WithEvents ConvertToChoroplethMapBarItem3 As DevExpress.DashboardWin.Bars.ConvertToChoroplethMapBarItem
    ''' <summary>
    ''' This field and ConvertToFilterElementsBaseBarItem2 are declared with a base bar item type
    ''' rather than one concrete conversion target.
    ''' </summary>
    Friend WithEvents ConvertGeoPointMapBaseBarItem3 As DevExpress.DashboardWin.Bars.ConvertGeoPointMapBaseBarItem
    Friend WithEvents ConvertToGeoPointMapBarItem3 As DevExpress.DashboardWin.Bars.ConvertToGeoPointMapBarItem
    Friend WithEvents ConvertToBubbleMapBarItem3 As DevExpress.DashboardWin.Bars.ConvertToBubbleMapBarItem
    Friend WithEvents ConvertToPieMapBarItem3 As DevExpress.DashboardWin.Bars.ConvertToPieMapBarItem
    Friend WithEvents ConvertToRangeFilterBarItem3 As DevExpress.DashboardWin.Bars.ConvertToRangeFilterBarItem
    Friend WithEvents ConvertToFilterElementsBaseBarItem2 As DevExpress.DashboardWin.Bars.ConvertToFilterElementsBaseBarItem
    Friend WithEvents ConvertToComboBoxBarItem3 As DevExpress.DashboardWin.Bars.ConvertToComboBoxBarItem
    Friend WithEvents ConvertToListBoxBarItem3 As DevExpress.DashboardWin.Bars.ConvertToListBoxBarItem
    Friend WithEvents ConvertToTreeViewBarItem3 As DevExpress.DashboardWin.Bars.ConvertToTreeViewBarItem

    ''' <summary>
    ''' Each string field is Nothing until assigned, so any code that reads it must handle Nothing.
    ''' </summary>
    Private _DashboardViewerInfo As String
    Private _UserName As String
    Private _Password As String
    Private _Database As String
    Private _SQLServer As String
    Private _SQLType As eSQLType
End Class
