' Windows-side subclass of the module's CRMEstateStatisticsVC. It wires the base controller's
' progress events to a WaitFormClass while active. For the pivot list view it also hooks the pivot
' grid's display-text event so that two enum-valued fields show localized captions instead of raw
' values. The pivot hook is set up once the view's controls exist, because the grid control is
' only available then.
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Scheduler.Win
Imports DevExpress.XtraScheduler
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.PivotGrid.Win
Imports DevExpress.XtraPivotGrid

Public Class CRMEstateStatisticsVC
    Inherits AlroNix.Module.CRMEstateStatisticsVC

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Receives the base controller's progress events between activation and deactivation.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' The handlers are attached on every activation and removed on every deactivation, so each
    ''' activation sees exactly one copy.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'Specify a wait form class
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        'Un-specify a wait form class
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub


    ''' <summary>
    ''' References to the pivot editor and its grid, filled in only for the pivot list view.
    ''' </summary>
    Private _PivotGridListEditor As PivotGridListEditor
    Private _PivotGrdidControl As PivotGridControl

    ''' <summary>
    ''' The editor's control is created only at this point, so the grid cannot be reached from
    ''' OnActivated.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' Only the view with this exact Id gets the localized display text; other views of the
        ' same class keep raw values.
        If View.Id = "CRMEstateStatistics_ListView_Pivot" Then
            ' If the list view's editor is not a pivot editor, TryCast yields Nothing and the grid
            ' is not hooked.
            _PivotGridListEditor = TryCast(TryCast(View, ListView).Editor, PivotGridListEditor)

            If _PivotGridListEditor IsNot Nothing Then
                _PivotGrdidControl = _PivotGridListEditor.PivotGridControl
                AddHandler _PivotGrdidControl.FieldValueDisplayText, AddressOf PivotGridControl_FieldValueDisplayText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called for each field value the grid renders; only the two named fields are rewritten, and
    ''' every other field keeps its default text.
    ''' </summary>
    Private Sub PivotGridControl_FieldValueDisplayText(ByVal sender As Object, ByVal e As PivotFieldDisplayTextEventArgs)
        ' Grand-total and other cells can arrive without a field, so those cells are left alone.
        If e.Field IsNot Nothing Then
            If e.Field.Name = "Field_Immovables.ImmovablesTypes" Then
                ' Looks up the shown value as an item under the enum's node in the application
                ' model's localization, for example the caption stored for that member of
                ' eImmovablesTypes.
                e.DisplayText = CaptionHelper.GetLocalizedText("Enums\AlroNix.Module.eImmovablesTypes", e.DisplayText.ToString())
            End If
            If e.Field.Name = "Field_Immovables.ImmovableSoldState" Then
                e.DisplayText = CaptionHelper.GetLocalizedText("Enums\AlroNix.Module.eImmovableSoldState", e.DisplayText.ToString())
            End If
        End If
    End Sub
End Class
