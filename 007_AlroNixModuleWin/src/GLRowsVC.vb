' Windows-side controller that extends the module's GLRowsVC. On activation it routes the base
' controller's DoWork, InitWork and FinalWork events to a WaitFormClass instance, and it removes
' them on deactivation. For the GLRows_ListView_Bank view it hooks the grid's CellValueChanged
' event. An edit in the CurrencyRate2 column then recomputes the row's converted amounts, commits
' the object space, and calls GLFunctions.ReconfigurePCI with the row's header and partner data.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports AlroNix.Module

Public Class GLRowsVC
    Inherits AlroNix.Module.GLRowsVC

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Chains to the parameterless constructor first, so InitializeComponent and RegisterActions
    ''' run before the instance joins the container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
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
        components = New System.ComponentModel.Container()
    End Sub

    #End Region

    Public Sub New ()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' The same instance is used in AddHandler and RemoveHandler, so the delegates compare equal
    ''' and removal detaches exactly what was attached.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Set only for the bank list view with a grid editor; otherwise it stays Nothing and the
    ''' unhook in OnDeactivated is skipped.
    ''' </summary>
    Dim _GridListEditor As GridListEditor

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
       If _GridListEditor IsNot Nothing AndAlso _GridListEditor.GridView IsNot Nothing Then
            RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf GLRows_ListView_Bank_CellValueChanged
        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "GLRows_ListView_Bank" Then
            'avem editarea pe grid
            _GridListEditor = TryCast(TryCast(View, DevExpress.ExpressApp.ListView).Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)
            ' Only a grid-based editor exposes GridView, so only that case is hooked.
            If _GridListEditor IsNot Nothing Then
                AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf GLRows_ListView_Bank_CellValueChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after a cell edit is accepted by the grid; only the CurrencyRate2 column triggers the
    ''' recalculation.
    ''' </summary>
    Private Sub GLRows_ListView_Bank_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        If e.Column.FieldName = "CurrencyRate2" Then
            Dim objectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            ' A separate unit of work on the same data layer is passed to ReconfigurePCI and
            ' disposed at End Using.
            Using _Myuow As DevExpress.Xpo.UnitOfWork = New DevExpress.Xpo.UnitOfWork(objectSpace.Session.DataLayer)
            ' The sender is the grid view that raised the event; GetRow maps the row handle to the
            ' bound GLRows object.
            Dim MyRowObj As GLRows = TryCast(CType(sender, DevExpress.XtraGrid.Views.Base.ColumnView).GetRow(e.RowHandle), GLRows)
            If MyRowObj IsNot Nothing Then
                ' Amounts are rounded to two decimals with halves away from zero, e.g. 10 × 4.5625
                ' = 45.625 becomes 45.63.
                MyRowObj.InAmountDEV2 = Math.Round(MyRowObj.InAmountDEV * e.Value, 2, MidpointRounding.AwayFromZero)
                MyRowObj.OutAmountDEV2 = Math.Round(MyRowObj.OutAmountDEV * e.Value, 2, MidpointRounding.AwayFromZero)

                ' The rate is stored explicitly as a Double before the commit, so it is saved
                ' together with the recomputed amounts.
                MyRowObj.CurrencyRate2 = CDbl(e.Value)
                ' Committing first puts the row's new values in storage before ReconfigurePCI
                ' works through its own unit of work.
                objectSpace.CommitChanges()

                ' ReconfigurePCI needs the header's CustomersFrom, so rows without a header skip
                ' it.
                If MyRowObj.GLHeader IsNot Nothing Then
                    'modificam ajustarile de curs
                    GLFunctions.ReconfigurePCI(_Myuow, MyRowObj.GLHeader.CustomersFrom, MyRowObj.Customer, MyRowObj.PartnerType, MyRowObj.ConnectInfo)
                End If
            End If
            End Using
        End If
    End Sub
End Class
