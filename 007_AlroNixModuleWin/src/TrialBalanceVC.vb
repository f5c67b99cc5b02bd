' Windows-side controller that extends the module's TrialBalanceVC. For the two trial-balance list
' views it turns off grid sorting and grouping and hooks RowCellStyle to show certain rows in
' bold. The style handler keeps per-row state in fields. InBold is reset when the row handle
' changes, decided when the ShortNameFormatted cell is styled, and applied to that cell and to the
' row's later cells. One bold font is created on first use, shared, and disposed with the
' controller.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports AlroNix.Module

Public Class TrialBalanceVC
    Inherits AlroNix.Module.TrialBalanceVC

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Carries the bold decision from the ShortNameFormatted cell to the later cells of the same
    ''' row.
    ''' </summary>
    Dim InBold As Boolean = False
    Dim CurrentRowHandle As Integer = -1
    Dim LastRowHandle As Integer = -1
    ''' <summary>
    ''' Owned by this controller: created lazily in gridView_RowCellStyle and released in Dispose.
    ''' </summary>
    Dim BoldFont As Font = Nothing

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
        ' Releases the shared bold font and clears the field, so a repeated Dispose does not touch
        ' it again.
        If disposing AndAlso BoldFont IsNot Nothing Then
            BoldFont.Dispose()
            BoldFont = Nothing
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
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "TrialBalanceHeader_TrialBalance_ListView" Or View.Id = "TrialBalanceHeader_TrialBalanceOpenClose_ListView" Then
            Dim _ListEditor As DevExpress.ExpressApp.Editors.ListEditor = DirectCast(View, DevExpress.ExpressApp.ListView).Editor
            ' DirectCast assumes both views use a grid list editor and throws if they do not.
            Dim _gridView As GridView = DirectCast(_ListEditor, GridListEditor).GridView
            _gridView.OptionsCustomization.AllowSort = False 'nu permite sortarea coloanelor din grid
            _gridView.OptionsCustomization.AllowGroup = False 'nu permite gruparea coloanelor din grid
            AddHandler _gridView.RowCellStyle, AddressOf gridView_RowCellStyle
        End If

    End Sub
    Private Sub gridView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        ' A new row handle starts the row as not bold; cells styled before the ShortNameFormatted
        ' column in that pass keep the normal font.
        CurrentRowHandle = e.RowHandle
        If LastRowHandle <> CurrentRowHandle Then
            LastRowHandle = CurrentRowHandle
            InBold = False
        End If
        If e.Column.FieldName = "ShortNameFormatted" Then
            ' The first space-separated word decides the style, e.g. "12 Capital" gives "12"
            ' (length 2, bold), while "1011 Cash" gives "1011" (length 4, normal).
            Dim cellText = LTrim(RTrim(CStr(e.CellValue)))
            Dim result() As String = Split(cellText, " ")
            If Len(result(0)) <= 2 Then
                InBold = True
            Else
                InBold = False
            End If
        End If
        If InBold Then
            ' The bold font is derived from the first styled cell's font and then reused for every
            ' later bold cell.
            If BoldFont Is Nothing Then BoldFont = New Font(e.Appearance.Font, FontStyle.Bold)
            e.Appearance.Font = BoldFont
        End If
    End Sub

   ''' <summary>
   ''' One WaitFormClass per controller; the same instance is attached on activation and detached on
   ''' deactivation.
   ''' </summary>
   Dim _WaitFormClass As New WaitFormClass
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
End Class
