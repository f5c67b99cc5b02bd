' Connects the module's GL controller to the Windows wait form and computes running balances for
' GL detail rows. On activation the base progress events are forwarded to the wait form, and they
' are detached again on deactivation. On GLDetails_ListView, the grid view is captured once its
' controls exist. aUpdateRolling then walks that grid in row order, keeps a running total per
' account, and writes it back to each row.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB.Helpers
Imports System.Data.OleDb
Imports AlroNix.Module
Imports DevExpress.ExpressApp.Win.Editors
Partial Public Class GLBaseVC
    Inherits AlroNix.Module.GLBaseVC

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register the actions in this controller in the Outlook Inspired and Pers-Action UI Elements 
        ' You can override this behavior by moving controllers into arbitrary XtraTabPages in the DesignTimeTabs.xml file. 
        ' For more information, follow the URL:
        ' http://documentation.devexpress.com/#Xaf/CustomDocument3078
        Me.RegisterActions(components)
    End Sub
    Private _WaitFormClass As New WaitFormClass
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The base class raises these events during its own long operations, and they drive the
        ' progress form.
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
        ' _GridView is only assigned for this list view, and aUpdateRolling reads it.
        If View.Id = "GLDetails_ListView" Then
            AddHandler View.ControlsCreated, AddressOf View_ControlsCreated
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
        ' Perform various tasks depending on the target View.
    End Sub
    Dim _GridView As GridView
    Private Sub View_ControlsCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim le As GridListEditor = CType(CType(View, ListView).Editor, GridListEditor)
        ' The grid is taken from the list editor once the view's controls have been created.
        _GridView = CType( CType(View, ListView).Editor, GridListEditor).GridView
        If _GridView IsNot Nothing Then
        End If
    End Sub
    Private Sub aUpdateRolling_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aUpdateRolling.Execute
        Dim _ChartOfAccounts As String = ""
        Dim tmp As String = ""
        Dim _AmountRolling As Double = 0
        Try
            ' Row indexes 0 to DataRowCount-1 follow the grid's current sort and filter, so rows
            ' of one account must be adjacent for correct totals.
            Dim rowcount As Integer = _GridView.DataRowCount
            _WaitFormClass.Initwork(1, 1, rowcount)
            For i As Integer = 0 To rowcount - 1
                _WaitFormClass.DoWork()
                Dim obj As GLDetails = TryCast(_GridView.GetRow(i), GLDetails)
                tmp = obj.ChartOfAccounts.AccountNumber
                ' The total restarts whenever the account number changes. For example, rows A:100,
                ' A:-30, B:50 give 100, 70, 50.
                If tmp <> _ChartOfAccounts Then
                    _AmountRolling = 0
                    _ChartOfAccounts = tmp
                End If
                _AmountRolling += obj.AmountHUF_Ballance
                obj.AmountHUF_Rolling = _AmountRolling
            Next
        Finally
            ' The wait form is closed even if a row throws.
            _WaitFormClass.FinalWork()
        End Try
     
    End Sub
End Class
