' Declares a partial XAF view controller: its component container, a set of SimpleAction fields, a
' private Long, and constructor and disposal logic tied to an IContainer. Construction through a
' container runs the parameterless constructor first and then registers the instance, so the
' container controls its lifetime.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.XtraEditors
Imports Npgsql
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraLayout.Utils
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.XtraReports.UI

Partial Public Class SQLImportsVC
    Inherits ViewController

    ''' <summary>
    ''' Created and filled outside this part. Dispose frees it only on an explicit dispose, and only
    ''' when it is not Nothing.
    ''' </summary>
    Private components As IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these actions, and assigning a new action to a
    ''' field moves those handlers onto it.
    ''' </summary>
    Friend WithEvents Import_Customers As SimpleAction
    Friend WithEvents Import_Country As SimpleAction
    Friend WithEvents Import_Controlling As SimpleAction
    Friend WithEvents Import_Procucts As SimpleAction
    Friend WithEvents Import_Storage As SimpleAction
    Friend WithEvents Import_ChartsOfAccounts As SimpleAction
    Friend WithEvents Import_CustomersGLParameters As SimpleAction
    Friend WithEvents Import_LiquidAssets As SimpleAction
    Friend WithEvents Import_VAT As SimpleAction
    Friend WithEvents Import_GL As SimpleAction
    Friend WithEvents Import_ProcuctsGroups As SimpleAction
    Friend WithEvents Import_Invoices As SimpleAction
    Friend WithEvents Import_UniqueObject As SimpleAction
    Friend WithEvents Import_Invoices_Business As SimpleAction
    Friend WithEvents Import_GLAccounts As SimpleAction
    Friend WithEvents Import_CostHolder As SimpleAction
    Friend WithEvents Import_CostPlace As SimpleAction
    Friend WithEvents JobNumberObject As SimpleAction
    Friend WithEvents Import_GLBank As SimpleAction
    Friend WithEvents Import_GCassa As SimpleAction
    Friend WithEvents Import_SpecTran As SimpleAction
    Friend WithEvents Import_Contacts As SimpleAction
    Friend WithEvents Import_GCompensation As SimpleAction
    Friend WithEvents Import_HRPerson As SimpleAction
    Friend WithEvents Import_OrderOut As SimpleAction
    Friend WithEvents Import_Circulation As SimpleAction
    Friend WithEvents Import_Operations As SimpleAction
    Friend WithEvents Import_Offers As SimpleAction
    Friend WithEvents aScriptUpdate As SimpleAction
    Friend WithEvents Import_OrderIn As SimpleAction
    Friend WithEvents Import_Pricing As SimpleAction
    Private _Maximum As Long

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As IContainer)
        ' Runs the parameterless constructor before registration, so the instance is fully built
        ' when the container sees it.
        Me.New()
        ' Disposing the container disposes this controller too. Passing Nothing fails here with a
        ' NullReferenceException.
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False (finalizer path), managed components are left untouched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths so the base ViewController always releases its own state.
        MyBase.Dispose(disposing)
    End Sub
End Class
