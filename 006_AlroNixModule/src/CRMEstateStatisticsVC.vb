' Filters four ContractRows list views to rows whose Controlling is flagged IsEstateStatistics,
' and offers an action that builds or refreshes one CRMEstateStatistics record for every
' apartment, garage, office and container. The action works in its own object space and walks the
' four kinds in a fixed order. For each item it finds or creates the statistics record, prices it
' with GetNettoPriceHUF (falling back to the item's list price) and commits. Progress is reported
' through InitWork, DoWork and FinalWork, so a listener sees four separate init-to-final cycles.
' InitializeComponent must run before RegisterActions so the action exists when it is registered.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports System.ComponentModel

Public Class CRMEstateStatisticsVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the action is created and registered
    ''' before the controller joins the container.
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
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components owns the SimpleAction, so it is released only on an explicit dispose and not
        ' during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Controller Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.aCRMEstateStatisticsCreate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCRMEstateStatisticsCreate
        '
        Me.aCRMEstateStatisticsCreate.Caption = "aCRMEstate Statistics Create"
        Me.aCRMEstateStatisticsCreate.ConfirmationMessage = Nothing
        Me.aCRMEstateStatisticsCreate.Id = "aCRMEstateStatisticsCreate"
        Me.aCRMEstateStatisticsCreate.ImageName = Nothing
        Me.aCRMEstateStatisticsCreate.Shortcut = Nothing
        Me.aCRMEstateStatisticsCreate.Tag = Nothing
        Me.aCRMEstateStatisticsCreate.TargetObjectsCriteria = Nothing
        Me.aCRMEstateStatisticsCreate.TargetObjectType = GetType(AlroNix.Module.CRMEstateStatistics)
        Me.aCRMEstateStatisticsCreate.TargetViewId = Nothing
        Me.aCRMEstateStatisticsCreate.ToolTip = Nothing
        Me.aCRMEstateStatisticsCreate.TypeOfView = Nothing
        '
        'CRMEstateStatisticsVC
        '

    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clause on aCRMEstateStatisticsCreate_Execute attach the action's
    ''' Execute event.
    ''' </summary>
    Friend WithEvents aCRMEstateStatisticsCreate As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only these four list view Ids are filtered; any other view of the same type keeps its
        ' unfiltered list.
        If Me.View.Id = "ContractRows_ListView_Apartments" Or Me.View.Id = "ContractRows_ListView_Offices" Or Me.View.Id = "ContractRows_ListView_Garages" Or Me.View.Id = "ContractRows_ListView_Containers" Then
            ' The Controlling lookup uses the view's own session, so the InOperator compares
            ' objects from the same session as the listed rows.
            Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim _ListView As DevExpress.ExpressApp.ListView = TryCast(Me.View, DevExpress.ExpressApp.ListView)
            Dim _XPCollControlling As New DevExpress.Xpo.XPCollection(Of Controlling)(os.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("IsEstateStatistics=True"))
            ' Wrapping the change in Begin/EndUpdateCriteria makes the collection source reload
            ' once. If no Controlling is flagged, the In list is empty and the view shows no rows.
            _ListView.CollectionSource.BeginUpdateCriteria()
            _ListView.CollectionSource.Criteria("") = New DevExpress.Data.Filtering.InOperator("Controlling", _XPCollControlling)
            _ListView.CollectionSource.EndUpdateCriteria()
        End If
    End Sub
    Private Sub aCRMEstateStatisticsCreate_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCRMEstateStatisticsCreate.Execute
        ' A new object space keeps these bulk edits and commits apart from the object space of the
        ' current view.
        Dim _os As DevExpress.ExpressApp.Xpo.XPObjectSpace = Application.CreateObjectSpace()
        Dim _XPCollApartments As New DevExpress.Xpo.XPCollection(Of Apartments)(_os.Session)
        ' Progress range runs from 1 to the item count in steps of 1, with one DoWork per item.
        RaiseEvent InitWork(1, 1, _XPCollApartments.Count)
        For Each _Apartments As Apartments In _XPCollApartments
            RaiseEvent DoWork()
            Dim _Imm As Immovables = _Apartments
            ' Looking the record up by its Immovables first makes reruns update the existing
            ' statistics instead of adding duplicates.
            Dim _CRMEstateStatistics As CRMEstateStatistics = _os.FindObject(Of CRMEstateStatistics)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Immovables=?", _Imm))
            If _CRMEstateStatistics Is Nothing Then
                _CRMEstateStatistics = _os.CreateObject(Of CRMEstateStatistics)()
            End If
            _CRMEstateStatistics.QTT_Sold = 1
            ' A non-zero contract total means the item counts as sold and is marked eSold. A zero
            ' total keeps the list price and leaves the sold state unchanged.
            _CRMEstateStatistics.NettoPriceHUF = GetNettoPriceHUF(_os, _Imm.UniqueObjects)
            If _CRMEstateStatistics.NettoPriceHUF = 0 Then
                _CRMEstateStatistics.NettoPriceHUF = _Apartments.PriceNettoHUF
            Else
                If _Imm.ImmovableSoldState <> eImmovableSoldState.eSold Then
                    _Imm.ImmovableSoldState = eImmovableSoldState.eSold
                End If
            End If

            _CRMEstateStatistics.Immovables = _Imm
            _CRMEstateStatistics.AreaNettoForSale_Sold = _Apartments.AreaNettoForSale
            ' Committing per item saves finished items progressively; the commit after the loop
            ' flushes anything still pending.
            _os.CommitChanges()
        Next
        _os.CommitChanges()
        RaiseEvent FinalWork()

        Dim _XPCollGarages As New DevExpress.Xpo.XPCollection(Of Garages)(_os.Session)
        RaiseEvent InitWork(1, 1, _XPCollGarages.Count)
        For Each _Grg As Garages In _XPCollGarages
            RaiseEvent DoWork()
            Dim _Imm As Immovables = _Grg
            Dim _CRMEstateStatistics As CRMEstateStatistics = _os.FindObject(Of CRMEstateStatistics)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Immovables=?", _Imm))
            If _CRMEstateStatistics Is Nothing Then
                _CRMEstateStatistics = _os.CreateObject(Of CRMEstateStatistics)()
            End If
            _CRMEstateStatistics.QTT_Sold = 1
            _CRMEstateStatistics.NettoPriceHUF = GetNettoPriceHUF(_os, _Imm.UniqueObjects)
            If _CRMEstateStatistics.NettoPriceHUF = 0 Then
                _CRMEstateStatistics.NettoPriceHUF = _Grg.PriceNettoHUF
            Else
                If _Imm.ImmovableSoldState <> eImmovableSoldState.eSold Then
                    _Imm.ImmovableSoldState = eImmovableSoldState.eSold
                End If
            End If


            _CRMEstateStatistics.Immovables = _Imm
            ' Garages and containers take AreaNetto, while apartments and offices take
            ' AreaNettoForSale.
            _CRMEstateStatistics.AreaNettoForSale_Sold = _Grg.AreaNetto
            _os.CommitChanges()
        Next
        _os.CommitChanges()
        RaiseEvent FinalWork()

        Dim _XPCollOffices As New DevExpress.Xpo.XPCollection(Of Offices)(_os.Session)
        RaiseEvent InitWork(1, 1, _XPCollOffices.Count)
        For Each _Ofc As Offices In _XPCollOffices
            RaiseEvent DoWork()
            Dim _Imm As Immovables = _Ofc
            Dim _CRMEstateStatistics As CRMEstateStatistics = _os.FindObject(Of CRMEstateStatistics)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Immovables=?", _Imm))
            If _CRMEstateStatistics Is Nothing Then
                _CRMEstateStatistics = _os.CreateObject(Of CRMEstateStatistics)()
            End If
            _CRMEstateStatistics.QTT_Sold = 1
            _CRMEstateStatistics.NettoPriceHUF = GetNettoPriceHUF(_os, _Imm.UniqueObjects)
            If _CRMEstateStatistics.NettoPriceHUF = 0 Then
                _CRMEstateStatistics.NettoPriceHUF = _Ofc.PriceNettoHUF
            Else
                If _Imm.ImmovableSoldState <> eImmovableSoldState.eSold Then
                    _Imm.ImmovableSoldState = eImmovableSoldState.eSold
                End If
            End If
            _CRMEstateStatistics.Immovables = _Imm
            _CRMEstateStatistics.AreaNettoForSale_Sold = _Ofc.AreaNettoForSale
            _os.CommitChanges()
        Next
        _os.CommitChanges()
        RaiseEvent FinalWork()

        Dim _XPCollContainer As New DevExpress.Xpo.XPCollection(Of Container)(_os.Session)
        RaiseEvent InitWork(1, 1, _XPCollContainer.Count)
        For Each _Contr As Container In _XPCollContainer
            RaiseEvent DoWork()
            Dim _Imm As Immovables = _Contr
            Dim _CRMEstateStatistics As CRMEstateStatistics = _os.FindObject(Of CRMEstateStatistics)(DevExpress.Data.Filtering.CriteriaOperator.Parse("Immovables=?", _Imm))
            ' For containers, the sold state is set whenever a statistics record already existed,
            ' whatever the price. A zero price here only triggers the list-price fallback.
            If _CRMEstateStatistics Is Nothing Then
                _CRMEstateStatistics = _os.CreateObject(Of CRMEstateStatistics)()
            Else
                If _Imm.ImmovableSoldState <> eImmovableSoldState.eSold Then
                    _Imm.ImmovableSoldState = eImmovableSoldState.eSold
                End If
            End If
            _CRMEstateStatistics.QTT_Sold = 1
            _CRMEstateStatistics.NettoPriceHUF = GetNettoPriceHUF(_os, _Imm.UniqueObjects)
            If _CRMEstateStatistics.NettoPriceHUF = 0 Then
                _CRMEstateStatistics.NettoPriceHUF = _Contr.PriceNettoHUF

            End If
            _CRMEstateStatistics.Immovables = _Imm
            _CRMEstateStatistics.AreaNettoForSale_Sold = _Contr.AreaNetto
            _os.CommitChanges()
        Next
        _os.CommitChanges()
        RaiseEvent FinalWork()

    End Sub
    ''' <summary>
    ''' Sums the contract rows of the unique object whose Controlling is flagged IsEstateStatistics.
    ''' Each row adds QTT times NettoPriceHUF, rounded to a whole number with halves away from zero.
    ''' For example, rows of 2 × 1250.25 (2500.5, so 2501) and 1 × 999.5 (1000) give 3501. No
    ''' matching rows gives 0, which callers read as unsold.
    ''' </summary>
    Private Function GetNettoPriceHUF(_onew As DevExpress.ExpressApp.Xpo.XPObjectSpace, _UniqueObjects As UniqueObjects) As Double
        Dim _XPCollContractRowsLast As New DevExpress.Xpo.XPCollection(Of ContractRows)(_onew.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("UniqueObjects=?", _UniqueObjects))
        Dim _XPCollControlling As New DevExpress.Xpo.XPCollection(Of Controlling)(_onew.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("IsEstateStatistics=True"))
        _XPCollContractRowsLast.Filter = New DevExpress.Data.Filtering.InOperator("Controlling", _XPCollControlling)
        ' The function name serves as the running total.
        GetNettoPriceHUF = 0
        For Each _R As ContractRows In _XPCollContractRowsLast
            GetNettoPriceHUF += Math.Round(_R.QTT * _R.NettoPriceHUF, 0, MidpointRounding.AwayFromZero)

        Next
        Return GetNettoPriceHUF
    End Function
    ''' <summary>
    ''' Raised by the action for each collection: InitWork once with its bounds, DoWork per item,
    ''' and FinalWork at the end.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

End Class
