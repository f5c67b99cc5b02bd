' Adds four actions: regenerating the Intrastat rows of a header, recalculating HUF prices and
' weights on incoming delivery note rows, passing weights on to the storage rows that point at
' them, and printing a header. Long loops report progress through events. InitWork gives the
' range, DoWork fires once per item and FinalWork marks the end. The generate handler reads the
' header in the view's object space, then writes the new rows in a second object space it creates
' itself. Errors in most handlers end in a message box rather than being rethrown.
Imports DevExpress.Data.Filtering

Public Class IntrastatHeader_VC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Owns the four actions built in InitializeComponent and is disposed with the controller.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    'Required by the Visual Component Manager
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the actions are created and registered before
        ' the controller joins the container.
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Required by the Visual Component Manager
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aIntrastatHeader_GenerateIntrastatRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aIntrastatCheckPrice = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aIntrastatCheckWeight = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintIntrastat = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aIntrastatHeader_GenerateIntrastatRows
        '
        Me.aIntrastatHeader_GenerateIntrastatRows.Caption = "aIntrastatHeader_GenerateIntrastatRows"
        Me.aIntrastatHeader_GenerateIntrastatRows.Category = "RecordEdit"
        Me.aIntrastatHeader_GenerateIntrastatRows.ConfirmationMessage = "Are you sure ? All data will lost !"
        Me.aIntrastatHeader_GenerateIntrastatRows.Id = "aIntrastatHeader_GenerateIntrastatRows"
        Me.aIntrastatHeader_GenerateIntrastatRows.ImageName = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.Shortcut = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.Tag = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.TargetObjectsCriteria = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.TargetObjectType = GetType(IntrastatHeader)
        Me.aIntrastatHeader_GenerateIntrastatRows.TargetViewId = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aIntrastatHeader_GenerateIntrastatRows.ToolTip = Nothing
        Me.aIntrastatHeader_GenerateIntrastatRows.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aIntrastatCheckPrice
        '
        Me.aIntrastatCheckPrice.Caption = "aIntrastat Check Price"
        Me.aIntrastatCheckPrice.ConfirmationMessage = Nothing
        Me.aIntrastatCheckPrice.Id = "aIntrastatCheckPrice"
        Me.aIntrastatCheckPrice.ImageName = Nothing
        Me.aIntrastatCheckPrice.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aIntrastatCheckPrice.Shortcut = Nothing
        Me.aIntrastatCheckPrice.Tag = Nothing
        Me.aIntrastatCheckPrice.TargetObjectsCriteria = Nothing
        Me.aIntrastatCheckPrice.TargetObjectType = GetType(DeliveryNoteInRows)
        Me.aIntrastatCheckPrice.TargetViewId = "DeliveryNoteInRows_ListView_INTRASTAT"
        Me.aIntrastatCheckPrice.ToolTip = Nothing
        Me.aIntrastatCheckPrice.TypeOfView = Nothing
        '
        'aIntrastatCheckWeight
        '
        Me.aIntrastatCheckWeight.Caption = "aIntrastat Check Weight"
        Me.aIntrastatCheckWeight.ConfirmationMessage = Nothing
        Me.aIntrastatCheckWeight.Id = "aIntrastatCheckWeight"
        Me.aIntrastatCheckWeight.ImageName = Nothing
        Me.aIntrastatCheckWeight.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aIntrastatCheckWeight.Shortcut = Nothing
        Me.aIntrastatCheckWeight.Tag = Nothing
        Me.aIntrastatCheckWeight.TargetObjectsCriteria = Nothing
        Me.aIntrastatCheckWeight.TargetObjectType = GetType(DeliveryNoteInRows)
        Me.aIntrastatCheckWeight.TargetViewId = Nothing
        Me.aIntrastatCheckWeight.ToolTip = Nothing
        Me.aIntrastatCheckWeight.TypeOfView = Nothing
        '
        'aPrintIntrastat
        '
        Me.aPrintIntrastat.Caption = "aPrint Intrastat"
        Me.aPrintIntrastat.ConfirmationMessage = Nothing
        Me.aPrintIntrastat.Id = "aPrintIntrastat"
        Me.aPrintIntrastat.ImageName = "Action_Printing_Print"
        Me.aPrintIntrastat.Shortcut = Nothing
        Me.aPrintIntrastat.Tag = Nothing
        Me.aPrintIntrastat.TargetObjectsCriteria = Nothing
        Me.aPrintIntrastat.TargetObjectType = GetType(IntrastatHeader)
        Me.aPrintIntrastat.TargetViewId = Nothing
        Me.aPrintIntrastat.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aPrintIntrastat.ToolTip = Nothing
        Me.aPrintIntrastat.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    Friend WithEvents aIntrastatHeader_GenerateIntrastatRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aIntrastatCheckPrice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aIntrastatCheckWeight As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintIntrastat As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Must run after InitializeComponent, since it registers the actions that call placed in
        ' components.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Listeners get the range once, one DoWork per item and then FinalWork. In the generate and
    ''' check price handlers FinalWork is raised in Finally, so it also fires after an error.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event FinalWork()
    Public Event DoWork()

    ''' <summary>
    ''' Deletes and commits the header's existing rows before building new ones, so the old rows are
    ''' already gone if the rebuild then fails. The confirmation message warns of this.
    ''' </summary>
    Private Sub aIntrastatHeader_GenerateIntrastatRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aIntrastatHeader_GenerateIntrastatRows.Execute

        Try

            Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            ' In a detail view the first selected object is the header being shown.
            Dim vl As IntrastatHeader = TryCast(View.SelectedObjects(0), IntrastatHeader)

            Dim xpc As New DevExpress.Xpo.XPCollection(Of IntrastatRows)(os.Session, CriteriaOperator.Parse("IntrastatHeader=?", vl))
            os.Delete(xpc)
            os.CommitChanges()

            ' The new rows are written in this separate object space. The header is brought in
            ' with GetObject so each row refers to an object from the same session.
            Using lOS As DevExpress.ExpressApp.Xpo.XPObjectSpace = DirectCast(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)

            ' Takes rows whose header date falls in the header's year and month. The full
            ' DateExecution is a group key, so each day forms its own group. Amount is the sum of
            ' (ListPriceHUF - DiscountPriceHUF) * QTT, for example (1000-100)*3 + (500-0)*2 =
            ' 3700.
            Dim qIntrastat = From c In New DevExpress.Xpo.XPQuery(Of DeliveryNoteInRows)(lOS.Session) _
                             Where c.DeliveryNoteInHeader.DateExecution.Year = vl.DateExecution.Year And _
                                 c.DeliveryNoteInHeader.DateExecution.Month = vl.DateExecution.Month _
                             Group By _
                                 c.DeliveryNoteInHeader.ShipmentOption, _
                                 c.Products.CustomsTariff, _
                                 c.DeliveryNoteInHeader.Customers.Address1.Country, _
                                 c.Products.CountryFrom, _
                                 c.ShipingCode, _
                                 c.ITransactionNumber, _
                                 c.DeliveryNoteInHeader.DateExecution _
                             Into g = Group _
                             Select ShipmentOption, CustomTariffs = CustomsTariff, ITransactionNumber, CountryFrom, ShipingCode, CountrySender = Country, DateExecution, AmountHUF_Sum = g.Sum(Function(inv) (inv.ListPriceHUF - inv.DiscountPriceHUF) * inv.QTT), Area_Sum = g.Sum(Function(inv) inv.Area), Weight_Sum = g.Sum(Function(inv) inv.Weight)

            ' Counts only the rows written, so RowIndex stays 1, 2, 3… even when groups are
            ' skipped.
            Dim RowNumber As Long = 1
            ' The maximum is the number of groups, including groups that will be skipped. Count
            ' runs the query once and For Each runs it again.
            RaiseEvent InitWork(1, 1, qIntrastat.Count)
            For Each ri In qIntrastat

                RaiseEvent DoWork()

                ' Writes only groups whose sender country ShortName is in GLOBAL_EUMemberStates.
                If GeneralFunction.GLOBAL_EUMemberStates.Contains(ri.CountrySender.GetMemberValue("ShortName")) Then

                    Dim _IntrastatRows As New IntrastatRows(lOS.Session)
                    With _IntrastatRows
                        .IntrastatHeader = lOS.GetObject(vl)
                        .RowIndex = RowNumber
                        .ITransactionNumber = ri.ITransactionNumber
                        .ShipmentOption = ri.ShipmentOption
                        .CustomsTariffs = ri.CustomTariffs
                        .CountrySender = ri.CountrySender
                        .ShipingCode = ri.ShipingCode
                        .CountryFrom = ri.CountryFrom
                        .AmountHUF = ri.AmountHUF_Sum
                        .Area = ri.Area_Sum
                        .Weight = ri.Weight_Sum
                    End With

                    RowNumber = RowNumber + 1

                End If

            Next
            lOS.CommitChanges()
            End Using

            ' Refreshes the view only when refreshing is allowed, so it can show the rows
            ' committed through the other object space.
            If Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.Enabled Then
                Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.DoExecute()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Works only on non-HUF rows that have at least one DeliveryNoteInRRFC entry. ListPriceHUF
    ''' becomes ListPriceDEV * CurrencyRate rounded to a whole number away from zero, for example
    ''' 10.37 * 385.5 = 3997.635, which gives 3998. All changes are committed once, after the loop.
    ''' </summary>
    Private Sub aIntrastatCheckPrice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aIntrastatCheckPrice.Execute

        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        Try

        Dim _row As DeliveryNoteInRows

        For Each _row In View.SelectedObjects

            RaiseEvent DoWork()

            If _row.DeliveryNoteInHeader.CurrencyName.ShortName <> "HUF" Then
                If _row.DeliveryNoteInRRFC.Count > 0 Then
                    _row.ListPriceHUF = Math.Round(_row.ListPriceDEV * _row.DeliveryNoteInHeader.CurrencyRate, 0, MidpointRounding.AwayFromZero)

                    ' Weight is filled in only when it is zero or negative. WeightMode is switched
                    ' even when NettoWeight is 0 and Weight stays unchanged. Otherwise Weight =
                    ' QTT * NettoWeight to 4 decimals with banker's rounding, for example 3 *
                    ' 1.23456 = 3.70368, which gives 3.7037.
                    If _row.Weight <= 0 Then
                        _row.WeightMode = eWeightMode.eTotalWeightperQuantity
                        If _row.Products.NettoWeight <> 0.0 Then
                            _row.Weight = Math.Round(_row.QTT * _row.Products.NettoWeight, 4, MidpointRounding.ToEven)
                        End If

                    End If

                End If
            End If

        Next


        os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Hiba!")
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub


    ''' <summary>
    ''' For each selected delivery note row, gives every storage row linked to it its share of the
    ''' weight: weight / QTT * storage QTT, to 2 decimals away from zero. For example 10 / 4 * 3 =
    ''' 7.5. A zero weight or zero QTT leaves the storage row's weight as it was.
    ''' </summary>
    Private Sub SimpleAction1_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aIntrastatCheckWeight.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        Dim _row As DeliveryNoteInRows

        For Each _row In View.SelectedObjects

            RaiseEvent DoWork()

            Dim _StorageInRows As New DevExpress.Xpo.XPCollection(Of StorageInRows)(os.Session, CriteriaOperator.Parse("DeliveryNoteInRows=?", _row))
            For Each _rowb As StorageInRows In _StorageInRows

                If _rowb.DeliveryNoteInRows IsNot Nothing Then
                    If _rowb.DeliveryNoteInRows.Weight <> 0 Then
                        If _rowb.DeliveryNoteInRows.QTT <> 0 Then
                            _rowb.Weight = Math.Round(_rowb.DeliveryNoteInRows.Weight / _rowb.DeliveryNoteInRows.QTT * _rowb.QTT, 2, MidpointRounding.AwayFromZero)
                        End If
                    End If
                End If

                ' A storage row that came from another storage row is linked again to that
                ' source's delivery note row. Its weight is then recalculated from that row, which
                ' replaces the value set above.
                If _rowb.StorageInRowsFrom IsNot Nothing Then
                    If _rowb.StorageInRowsFrom.DeliveryNoteInRows IsNot Nothing Then

                        _rowb.DeliveryNoteInRows = _rowb.StorageInRowsFrom.DeliveryNoteInRows
                        If _rowb.StorageInRowsFrom.DeliveryNoteInRows.Weight <> 0 Then
                            If _rowb.StorageInRowsFrom.DeliveryNoteInRows.QTT <> 0 Then
                                _rowb.Weight = Math.Round(_rowb.StorageInRowsFrom.DeliveryNoteInRows.Weight / _rowb.StorageInRowsFrom.DeliveryNoteInRows.QTT * _rowb.QTT, 2, MidpointRounding.AwayFromZero)
                            End If
                        End If
                    End If
                End If

                ' Storage rows derived from this one take its link and its weight per unit, with
                ' no rounding. For example 7.5 / 3 * 2 = 5.
                Dim _StorageFromOther As New DevExpress.Xpo.XPCollection(Of StorageInRows)(os.Session, CriteriaOperator.Parse("StorageInRowsFrom=?", _rowb))
                For Each _rowf As StorageInRows In _StorageFromOther
                    _rowf.DeliveryNoteInRows = _rowb.DeliveryNoteInRows
                    If _rowb.QTT <> 0 Then
                        _rowf.Weight = (_rowb.Weight / _rowb.QTT) * _rowf.QTT
                    End If
                Next

                ' Commits after each storage row, so rows already handled stay saved if a later
                ' one fails.
                os.CommitChanges()

            Next

        Next

        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Previews the report set in the header's IntrastatParameters, limited by the criteria to
    ''' records whose IntrastatHeader.Oid is this header's Oid. A missing header or a missing report
    ''' raises an exception that the Catch shows in a message box.
    ''' </summary>
    Private Sub aPrintIntrastat_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintIntrastat.Execute
        Try

            Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
            Dim vl As IntrastatHeader = TryCast(View.SelectedObjects(0), IntrastatHeader)
            If vl Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim _r As DevExpress.Persistent.BaseImpl.ReportData = vl.IntrastatParameters.Report
            If _r Is Nothing Then
                Throw New Exception("*Nincs beállítva nyomtatvány!" & vbCrLf & "A folyamat megszakadt!")
            End If

            Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(_r, DevExpress.Data.Filtering.CriteriaOperator.Parse("IntrastatHeader.Oid=?", vl.Oid), True)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
