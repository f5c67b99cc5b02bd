Partial Public Class DashboardDesignerUserControl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.DashboardDesigner1 = New DevExpress.DashboardWin.DashboardDesigner()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.HomeBar1 = New DevExpress.DashboardWin.Bars.HomeBar()
        Me.FileNewBarItem1 = New DevExpress.DashboardWin.Bars.FileNewBarItem()
        Me.FileOpenBarItem1 = New DevExpress.DashboardWin.Bars.FileOpenBarItem()
        Me.FileSaveBarItem1 = New DevExpress.DashboardWin.Bars.FileSaveBarItem()
        Me.FileSaveAsBarItem1 = New DevExpress.DashboardWin.Bars.FileSaveAsBarItem()
        Me.UndoBarItem1 = New DevExpress.DashboardWin.Bars.UndoBarItem()
        Me.RedoBarItem1 = New DevExpress.DashboardWin.Bars.RedoBarItem()
        Me.InsertPivotBarItem1 = New DevExpress.DashboardWin.Bars.InsertPivotBarItem()
        Me.InsertGridBarItem1 = New DevExpress.DashboardWin.Bars.InsertGridBarItem()
        Me.InsertChartBarItem1 = New DevExpress.DashboardWin.Bars.InsertChartBarItem()
        Me.InsertPiesBarItem1 = New DevExpress.DashboardWin.Bars.InsertPiesBarItem()
        Me.InsertGaugesBarItem1 = New DevExpress.DashboardWin.Bars.InsertGaugesBarItem()
        Me.InsertCardsBarItem1 = New DevExpress.DashboardWin.Bars.InsertCardsBarItem()
        Me.InsertChoroplethMapBarItem1 = New DevExpress.DashboardWin.Bars.InsertChoroplethMapBarItem()
        Me.InsertRangeFilterBarItem1 = New DevExpress.DashboardWin.Bars.InsertRangeFilterBarItem()
        Me.InsertImageBarItem1 = New DevExpress.DashboardWin.Bars.InsertImageBarItem()
        Me.InsertTextBoxBarItem1 = New DevExpress.DashboardWin.Bars.InsertTextBoxBarItem()
        Me.DuplicateItemBarItem1 = New DevExpress.DashboardWin.Bars.DuplicateItemBarItem()
        Me.DeleteItemBarItem1 = New DevExpress.DashboardWin.Bars.DeleteItemBarItem()
        Me.DashboardTitleBarItem1 = New DevExpress.DashboardWin.Bars.DashboardTitleBarItem()
        Me.SetCurrencyCultureBarItem1 = New DevExpress.DashboardWin.Bars.SetCurrencyCultureBarItem()
        Me.InsertGeoPointMapBarSubItem1 = New DevExpress.DashboardWin.Bars.InsertGeoPointMapBarSubItem()
        Me.InsertGeoPointMapBarItem1 = New DevExpress.DashboardWin.Bars.InsertGeoPointMapBarItem()
        Me.InsertBubbleMapBarItem1 = New DevExpress.DashboardWin.Bars.InsertBubbleMapBarItem()
        Me.InsertPieMapBarItem1 = New DevExpress.DashboardWin.Bars.InsertPieMapBarItem()
        Me.InsertFilterElementSubItem1 = New DevExpress.DashboardWin.Bars.InsertFilterElementSubItem()
        Me.InsertComboBoxBarItem1 = New DevExpress.DashboardWin.Bars.InsertComboBoxBarItem()
        Me.InsertListBoxBarItem1 = New DevExpress.DashboardWin.Bars.InsertListBoxBarItem()
        Me.InsertTreeViewBarItem1 = New DevExpress.DashboardWin.Bars.InsertTreeViewBarItem()
        Me.InsertGroupBarItem1 = New DevExpress.DashboardWin.Bars.InsertGroupBarItem()
        Me.ConvertToPivotBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToPivotBarItem()
        Me.ConvertToGridBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToGridBarItem()
        Me.ConvertToChartBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToChartBarItem()
        Me.ConvertToPieBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToPieBarItem()
        Me.ConvertToGaugeBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToGaugeBarItem()
        Me.ConvertToCardBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToCardBarItem()
        Me.ConvertToChoroplethMapBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToChoroplethMapBarItem()
        Me.ConvertGeoPointMapBaseBarItem1 = New DevExpress.DashboardWin.Bars.ConvertGeoPointMapBaseBarItem()
        Me.ConvertToGeoPointMapBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToGeoPointMapBarItem()
        Me.ConvertToBubbleMapBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToBubbleMapBarItem()
        Me.ConvertToPieMapBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToPieMapBarItem()
        Me.ConvertToRangeFilterBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToRangeFilterBarItem()
        Me.ConvertToComboBoxBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToComboBoxBarItem()
        Me.ConvertToListBoxBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToListBoxBarItem()
        Me.ConvertToTreeViewBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToTreeViewBarItem()
        Me.RemoveDataItemsBarItem1 = New DevExpress.DashboardWin.Bars.RemoveDataItemsBarItem()
        Me.TransposeItemBarItem1 = New DevExpress.DashboardWin.Bars.TransposeItemBarItem()
        Me.EditRulesBarItem1 = New DevExpress.DashboardWin.Bars.EditRulesBarItem()
        Me.DeleteGroupBarItem1 = New DevExpress.DashboardWin.Bars.DeleteGroupBarItem()
        Me.DashboardColorSchemeBarItem1 = New DevExpress.DashboardWin.Bars.DashboardColorSchemeBarItem()
        Me.DataSourceBar1 = New DevExpress.DashboardWin.Bars.DataSourceBar()
        Me.NewDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.NewDataSourceBarItem()
        Me.DeleteDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.DeleteDataSourceBarItem()
        Me.EditDataSourceFilterBarItem1 = New DevExpress.DashboardWin.Bars.EditDataSourceFilterBarItem()
        Me.ClearDataSourceFilterBarItem1 = New DevExpress.DashboardWin.Bars.ClearDataSourceFilterBarItem()
        Me.EditSqlConnectionBarItem1 = New DevExpress.DashboardWin.Bars.EditSqlConnectionBarItem()
        Me.EditOlapConnectionBarItem1 = New DevExpress.DashboardWin.Bars.EditOlapConnectionBarItem()
        Me.EditObjectDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.EditObjectDataSourceBarItem()
        Me.EditEFDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.EditEFDataSourceBarItem()
        Me.RenameDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.RenameDataSourceBarItem()
        Me.ServerModeBarItem1 = New DevExpress.DashboardWin.Bars.ServerModeBarItem()
        Me.ViewBar1 = New DevExpress.DashboardWin.Bars.ViewBar()
        Me.DashboardSkinsBarItem1 = New DevExpress.DashboardWin.Bars.DashboardSkinsBarItem()
        Me.PivotToolsBar1 = New DevExpress.DashboardWin.Bars.PivotToolsBar()
        Me.EditFilterBarItem1 = New DevExpress.DashboardWin.Bars.EditFilterBarItem()
        Me.ClearFilterBarItem1 = New DevExpress.DashboardWin.Bars.ClearFilterBarItem()
        Me.IgnoreMasterFiltersBarItem1 = New DevExpress.DashboardWin.Bars.IgnoreMasterFiltersBarItem()
        Me.ShowItemCaptionBarItem1 = New DevExpress.DashboardWin.Bars.ShowItemCaptionBarItem()
        Me.EditItemNamesBarItem1 = New DevExpress.DashboardWin.Bars.EditItemNamesBarItem()
        Me.PivotInitialStateBarItem1 = New DevExpress.DashboardWin.Bars.PivotInitialStateBarItem()
        Me.PivotAutoExpandColumnBarItem1 = New DevExpress.DashboardWin.Bars.PivotAutoExpandColumnBarItem()
        Me.PivotAutoExpandRowBarItem1 = New DevExpress.DashboardWin.Bars.PivotAutoExpandRowBarItem()
        Me.GridToolsBar1 = New DevExpress.DashboardWin.Bars.GridToolsBar()
        Me.MasterFilterBarItem1 = New DevExpress.DashboardWin.Bars.MasterFilterBarItem()
        Me.MultipleValuesMasterFilterBarItem1 = New DevExpress.DashboardWin.Bars.MultipleValuesMasterFilterBarItem()
        Me.DrillDownBarItem1 = New DevExpress.DashboardWin.Bars.DrillDownBarItem()
        Me.CrossDataSourceFilteringBarItem1 = New DevExpress.DashboardWin.Bars.CrossDataSourceFilteringBarItem()
        Me.GridHorizontalLinesBarItem1 = New DevExpress.DashboardWin.Bars.GridHorizontalLinesBarItem()
        Me.GridVerticalLinesBarItem1 = New DevExpress.DashboardWin.Bars.GridVerticalLinesBarItem()
        Me.GridMergeCellsBarItem1 = New DevExpress.DashboardWin.Bars.GridMergeCellsBarItem()
        Me.GridBandedRowsBarItem1 = New DevExpress.DashboardWin.Bars.GridBandedRowsBarItem()
        Me.GridColumnHeadersBarItem1 = New DevExpress.DashboardWin.Bars.GridColumnHeadersBarItem()
        Me.GridWordWrapBarItem1 = New DevExpress.DashboardWin.Bars.GridWordWrapBarItem()
        Me.GridAutoFitToContentsColumnWidthModeBarItem1 = New DevExpress.DashboardWin.Bars.GridAutoFitToContentsColumnWidthModeBarItem()
        Me.GridAutoFitToGridColumnWidthModeBarItem1 = New DevExpress.DashboardWin.Bars.GridAutoFitToGridColumnWidthModeBarItem()
        Me.ManualGridColumnWidthModeBarItem1 = New DevExpress.DashboardWin.Bars.ManualGridColumnWidthModeBarItem()
        Me.ChartToolsBar1 = New DevExpress.DashboardWin.Bars.ChartToolsBar()
        Me.ChartTargetDimensionsArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.ChartTargetDimensionsArgumentsBarItem()
        Me.ChartTargetDimensionsSeriesBarItem1 = New DevExpress.DashboardWin.Bars.ChartTargetDimensionsSeriesBarItem()
        Me.ChartRotateBarItem1 = New DevExpress.DashboardWin.Bars.ChartRotateBarItem()
        Me.ChartXAxisSettingsBarItem1 = New DevExpress.DashboardWin.Bars.ChartXAxisSettingsBarItem()
        Me.ChartYAxisSettingsBarItem1 = New DevExpress.DashboardWin.Bars.ChartYAxisSettingsBarItem()
        Me.ChartShowLegendBarItem1 = New DevExpress.DashboardWin.Bars.ChartShowLegendBarItem()
        Me.GalleryChartLegendPositionItem1 = New DevExpress.DashboardWin.Bars.GalleryChartLegendPositionItem()
        Me.GalleryChartSeriesTypeItem1 = New DevExpress.DashboardWin.Bars.GalleryChartSeriesTypeItem()
        Me.UseGlobalColorsBarItem1 = New DevExpress.DashboardWin.Bars.UseGlobalColorsBarItem()
        Me.UseLocalColorsBarItem1 = New DevExpress.DashboardWin.Bars.UseLocalColorsBarItem()
        Me.EditActualColorsBarItem1 = New DevExpress.DashboardWin.Bars.EditActualColorsBarItem()
        Me.PiesToolsBar1 = New DevExpress.DashboardWin.Bars.PiesToolsBar()
        Me.PieTargetDimensionsArgumentsBarItem1 = New DevExpress.DashboardWin.Bars.PieTargetDimensionsArgumentsBarItem()
        Me.PieTargetDimensionsSeriesBarItem1 = New DevExpress.DashboardWin.Bars.PieTargetDimensionsSeriesBarItem()
        Me.ContentAutoArrangeBarItem1 = New DevExpress.DashboardWin.Bars.ContentAutoArrangeBarItem()
        Me.ContentArrangeInColumnsBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangeInColumnsBarItem()
        Me.ContentArrangeInRowsBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangeInRowsBarItem()
        Me.ContentArrangementCountBarItem1 = New DevExpress.DashboardWin.Bars.ContentArrangementCountBarItem()
        Me.RepositoryItemSpinEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.PieLabelsDataLabelsBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsBarItem()
        Me.PieLabelsDataLabelsNoneBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsNoneBarItem()
        Me.PieLabelsDataLabelArgumentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelArgumentBarItem()
        Me.PieLabelsDataLabelsValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueBarItem()
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndValueBarItem()
        Me.PieLabelsDataLabelsPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsPercentBarItem()
        Me.PieLabelsDataLabelsValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsValueAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentAndPercentBarItem()
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsDataLabelsArgumentValueAndPercentBarItem()
        Me.PieTooltipsBarItem1 = New DevExpress.DashboardWin.Bars.PieTooltipsBarItem()
        Me.PieLabelsTooltipsNoneBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsNoneBarItem()
        Me.PieLabelsTooltipsArgumentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentBarItem()
        Me.PieLabelsTooltipsValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueBarItem()
        Me.PieLabelsTooltipsArgumentAndValueBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndValueBarItem()
        Me.PieLabelsTooltipsPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsPercentBarItem()
        Me.PieLabelsTooltipsValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsValueAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentAndPercentBarItem()
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1 = New DevExpress.DashboardWin.Bars.PieLabelsTooltipsArgumentValueAndPercentBarItem()
        Me.PieStylePieBarItem1 = New DevExpress.DashboardWin.Bars.PieStylePieBarItem()
        Me.PieStyleDonutBarItem1 = New DevExpress.DashboardWin.Bars.PieStyleDonutBarItem()
        Me.PieShowCaptionsBarItem1 = New DevExpress.DashboardWin.Bars.PieShowCaptionsBarItem()
        Me.GaugesToolsBar1 = New DevExpress.DashboardWin.Bars.GaugesToolsBar()
        Me.GaugeStyleFullCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleFullCircularBarItem()
        Me.GaugeStyleHalfCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleHalfCircularBarItem()
        Me.GaugeStyleLeftQuarterCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLeftQuarterCircularBarItem()
        Me.GaugeStyleRightQuarterCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleRightQuarterCircularBarItem()
        Me.GaugeStyleThreeForthCircularBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleThreeForthCircularBarItem()
        Me.GaugeStyleLinearHorizontalBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearHorizontalBarItem()
        Me.GaugeStyleLinearVerticalBarItem1 = New DevExpress.DashboardWin.Bars.GaugeStyleLinearVerticalBarItem()
        Me.GaugeShowCaptionsBarItem1 = New DevExpress.DashboardWin.Bars.GaugeShowCaptionsBarItem()
        Me.CardsToolsBar1 = New DevExpress.DashboardWin.Bars.CardsToolsBar()
        Me.RangeFilterToolsBar1 = New DevExpress.DashboardWin.Bars.RangeFilterToolsBar()
        Me.RangeFilterLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterLineSeriesTypeBarItem()
        Me.RangeFilterStackedLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterStackedLineSeriesTypeBarItem()
        Me.RangeFilterFullStackedLineSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedLineSeriesTypeBarItem()
        Me.RangeFilterAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterAreaSeriesTypeBarItem()
        Me.RangeFilterStackedAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterStackedAreaSeriesTypeBarItem()
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem1 = New DevExpress.DashboardWin.Bars.RangeFilterFullStackedAreaSeriesTypeBarItem()
        Me.MapToolsBar1 = New DevExpress.DashboardWin.Bars.MapToolsBar()
        Me.MapShowLegendBarItem1 = New DevExpress.DashboardWin.Bars.MapShowLegendBarItem()
        Me.GalleryMapLegendPositionItem1 = New DevExpress.DashboardWin.Bars.GalleryMapLegendPositionItem()
        Me.MapLoadBarItem1 = New DevExpress.DashboardWin.Bars.MapLoadBarItem()
        Me.MapImportBarItem1 = New DevExpress.DashboardWin.Bars.MapImportBarItem()
        Me.MapDefaultShapefileBarItem1 = New DevExpress.DashboardWin.Bars.MapDefaultShapefileBarItem()
        Me.MapWorldCountriesBarItem1 = New DevExpress.DashboardWin.Bars.MapWorldCountriesBarItem()
        Me.MapEuropeBarItem1 = New DevExpress.DashboardWin.Bars.MapEuropeBarItem()
        Me.MapAsiaBarItem1 = New DevExpress.DashboardWin.Bars.MapAsiaBarItem()
        Me.MapNorthAmericaBarItem1 = New DevExpress.DashboardWin.Bars.MapNorthAmericaBarItem()
        Me.MapSouthAmericaBarItem1 = New DevExpress.DashboardWin.Bars.MapSouthAmericaBarItem()
        Me.MapAfricaBarItem1 = New DevExpress.DashboardWin.Bars.MapAfricaBarItem()
        Me.MapUSABarItem1 = New DevExpress.DashboardWin.Bars.MapUSABarItem()
        Me.MapCanadaBarItem1 = New DevExpress.DashboardWin.Bars.MapCanadaBarItem()
        Me.ImageToolsBar1 = New DevExpress.DashboardWin.Bars.ImageToolsBar()
        Me.ImageLoadBarItem1 = New DevExpress.DashboardWin.Bars.ImageLoadBarItem()
        Me.ImageImportBarItem1 = New DevExpress.DashboardWin.Bars.ImageImportBarItem()
        Me.ImageSizeModeClipBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeClipBarItem()
        Me.ImageSizeModeStretchBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeStretchBarItem()
        Me.ImageSizeModeSqueezeBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeSqueezeBarItem()
        Me.ImageSizeModeZoomBarItem1 = New DevExpress.DashboardWin.Bars.ImageSizeModeZoomBarItem()
        Me.ImageAlignmentTopLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopLeftBarItem()
        Me.ImageAlignmentCenterLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterLeftBarItem()
        Me.ImageAlignmentBottomLeftBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomLeftBarItem()
        Me.ImageAlignmentTopCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopCenterBarItem()
        Me.ImageAlignmentCenterCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterCenterBarItem()
        Me.ImageAlignmentBottomCenterBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomCenterBarItem()
        Me.ImageAlignmentTopRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentTopRightBarItem()
        Me.ImageAlignmentCenterRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentCenterRightBarItem()
        Me.ImageAlignmentBottomRightBarItem1 = New DevExpress.DashboardWin.Bars.ImageAlignmentBottomRightBarItem()
        Me.TextBoxToolsBar1 = New DevExpress.DashboardWin.Bars.TextBoxToolsBar()
        Me.TextBoxEditTextBarItem1 = New DevExpress.DashboardWin.Bars.TextBoxEditTextBarItem()
        Me.ChoroplethMapToolsBar1 = New DevExpress.DashboardWin.Bars.ChoroplethMapToolsBar()
        Me.MapLockNavigationBarItem1 = New DevExpress.DashboardWin.Bars.MapLockNavigationBarItem()
        Me.MapFullExtentBarItem1 = New DevExpress.DashboardWin.Bars.MapFullExtentBarItem()
        Me.ChoroplethMapShapeLabelsAttributeBarItem1 = New DevExpress.DashboardWin.Bars.ChoroplethMapShapeLabelsAttributeBarItem()
        Me.GeoPointMapToolsBar1 = New DevExpress.DashboardWin.Bars.GeoPointMapToolsBar()
        Me.GeoPointMapClusterizationBarItem1 = New DevExpress.DashboardWin.Bars.GeoPointMapClusterizationBarItem()
        Me.MapShapeTitleAttributeBarItem1 = New DevExpress.DashboardWin.Bars.MapShapeTitleAttributeBarItem()
        Me.BubbleMapToolsBar1 = New DevExpress.DashboardWin.Bars.BubbleMapToolsBar()
        Me.ChangeWeightedLegendTypeBarItem1 = New DevExpress.DashboardWin.Bars.ChangeWeightedLegendTypeBarItem()
        Me.WeightedLegendNoneBarItem1 = New DevExpress.DashboardWin.Bars.WeightedLegendNoneBarItem()
        Me.WeightedLegendLinearBarItem1 = New DevExpress.DashboardWin.Bars.WeightedLegendLinearBarItem()
        Me.WeightedLegendNestedBarItem1 = New DevExpress.DashboardWin.Bars.WeightedLegendNestedBarItem()
        Me.GalleryWeightedLegendPositionItem1 = New DevExpress.DashboardWin.Bars.GalleryWeightedLegendPositionItem()
        Me.PieMapToolsBar1 = New DevExpress.DashboardWin.Bars.PieMapToolsBar()
        Me.PieMapIsWeightedBarItem1 = New DevExpress.DashboardWin.Bars.PieMapIsWeightedBarItem()
        Me.FilterElementToolsBar1 = New DevExpress.DashboardWin.Bars.FilterElementToolsBar()
        Me.ComboBoxStandardTypeBarItem1 = New DevExpress.DashboardWin.Bars.ComboBoxStandardTypeBarItem()
        Me.ComboBoxCheckedTypeBarItem1 = New DevExpress.DashboardWin.Bars.ComboBoxCheckedTypeBarItem()
        Me.ListBoxCheckedTypeBarItem1 = New DevExpress.DashboardWin.Bars.ListBoxCheckedTypeBarItem()
        Me.ListBoxRadioTypeBarItem1 = New DevExpress.DashboardWin.Bars.ListBoxRadioTypeBarItem()
        Me.TreeViewAutoExpandBarItem1 = New DevExpress.DashboardWin.Bars.TreeViewAutoExpandBarItem()
        Me.FilterElementShowAllValueBarItem1 = New DevExpress.DashboardWin.Bars.FilterElementShowAllValueBarItem()
        Me.GroupToolsBar1 = New DevExpress.DashboardWin.Bars.GroupToolsBar()
        Me.GroupMasterFilterBarItem1 = New DevExpress.DashboardWin.Bars.GroupMasterFilterBarItem()
        Me.GroupIgnoreMasterFilterBarItem1 = New DevExpress.DashboardWin.Bars.GroupIgnoreMasterFilterBarItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.DashboardPopupMenu1 = New DevExpress.DashboardWin.DashboardPopupMenu(Me.components)
        Me.DashboardBarController1 = New DevExpress.DashboardWin.Bars.DashboardBarController()
        Me.EditExcelDataSourceBarItem1 = New DevExpress.DashboardWin.Bars.EditExcelDataSourceBarItem()
        Me.AddQueryBarItem1 = New DevExpress.DashboardWin.Bars.AddQueryBarItem()
        Me.EditQueryBarItem1 = New DevExpress.DashboardWin.Bars.EditQueryBarItem()
        Me.RenameQueryBarItem1 = New DevExpress.DashboardWin.Bars.RenameQueryBarItem()
        Me.EditQueryFilterBarItem1 = New DevExpress.DashboardWin.Bars.EditQueryFilterBarItem()
        Me.DeleteQueryBarItem1 = New DevExpress.DashboardWin.Bars.DeleteQueryBarItem()
        Me.InsertScatterChartBarItem1 = New DevExpress.DashboardWin.Bars.InsertScatterChartBarItem()
        Me.ConvertToPivotBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToPivotBarItem()
        Me.ConvertToGridBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToGridBarItem()
        Me.ConvertToChartBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToChartBarItem()
        Me.ConvertToScatterChartBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToScatterChartBarItem()
        Me.ConvertToPieBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToPieBarItem()
        Me.ConvertToGaugeBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToGaugeBarItem()
        Me.ConvertToCardBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToCardBarItem()
        Me.ConvertToChoroplethMapBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToChoroplethMapBarItem()
        Me.ConvertGeoPointMapBaseBarItem2 = New DevExpress.DashboardWin.Bars.ConvertGeoPointMapBaseBarItem()
        Me.ConvertToGeoPointMapBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToGeoPointMapBarItem()
        Me.ConvertToBubbleMapBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToBubbleMapBarItem()
        Me.ConvertToPieMapBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToPieMapBarItem()
        Me.ConvertToRangeFilterBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToRangeFilterBarItem()
        Me.ConvertToFilterElementsBaseBarItem1 = New DevExpress.DashboardWin.Bars.ConvertToFilterElementsBaseBarItem()
        Me.ConvertToComboBoxBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToComboBoxBarItem()
        Me.ConvertToListBoxBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToListBoxBarItem()
        Me.ConvertToTreeViewBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToTreeViewBarItem()
        Me.DashboardAutomaticUpdatesBarItem1 = New DevExpress.DashboardWin.Bars.DashboardAutomaticUpdatesBarItem()
        Me.UpdateDataBarItem1 = New DevExpress.DashboardWin.Bars.UpdateDataBarItem()
        Me.ScatterChartToolsBar1 = New DevExpress.DashboardWin.Bars.ScatterChartToolsBar()
        Me.ChartTargetDimensionsPointsBarItem1 = New DevExpress.DashboardWin.Bars.ChartTargetDimensionsPointsBarItem()
        Me.PieTargetDimensionsPointsBarItem1 = New DevExpress.DashboardWin.Bars.PieTargetDimensionsPointsBarItem()
        Me.ScatterChartRotateBarItem1 = New DevExpress.DashboardWin.Bars.ScatterChartRotateBarItem()
        Me.ScatterChartXAxisSettingsBarItem1 = New DevExpress.DashboardWin.Bars.ScatterChartXAxisSettingsBarItem()
        Me.ScatterChartYAxisSettingsBarItem1 = New DevExpress.DashboardWin.Bars.ScatterChartYAxisSettingsBarItem()
        Me.ScatterChartPointLabelOptionsBarItem1 = New DevExpress.DashboardWin.Bars.ScatterChartPointLabelOptionsBarItem()
        Me.ScatterChartShowLegendBarItem1 = New DevExpress.DashboardWin.Bars.ScatterChartShowLegendBarItem()
        Me.GalleryScatterChartLegendPositionItem1 = New DevExpress.DashboardWin.Bars.GalleryScatterChartLegendPositionItem()
        Me.PivotShowTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowTotalsBarItem()
        Me.PivotShowColumnTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowColumnTotalsBarItem()
        Me.PivotShowRowTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowRowTotalsBarItem()
        Me.PivotShowGrandTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowGrandTotalsBarItem()
        Me.PivotShowColumnGrandTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowColumnGrandTotalsBarItem()
        Me.PivotShowRowGrandTotalsBarItem1 = New DevExpress.DashboardWin.Bars.PivotShowRowGrandTotalsBarItem()
        Me.AddCalculatedFieldBarItem1 = New DevExpress.DashboardWin.Bars.AddCalculatedFieldBarItem()
        Me.ConvertDashboardItemTypeBarItem1 = New DevExpress.DashboardWin.Bars.ConvertDashboardItemTypeBarItem()
        Me.ConvertToPivotBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToPivotBarItem()
        Me.ConvertToGridBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToGridBarItem()
        Me.ConvertToChartBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToChartBarItem()
        Me.ConvertToScatterChartBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToScatterChartBarItem()
        Me.ConvertToPieBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToPieBarItem()
        Me.ConvertToGaugeBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToGaugeBarItem()
        Me.ConvertToCardBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToCardBarItem()
        Me.ConvertToChoroplethMapBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToChoroplethMapBarItem()
        Me.ConvertGeoPointMapBaseBarItem3 = New DevExpress.DashboardWin.Bars.ConvertGeoPointMapBaseBarItem()
        Me.ConvertToGeoPointMapBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToGeoPointMapBarItem()
        Me.ConvertToBubbleMapBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToBubbleMapBarItem()
        Me.ConvertToPieMapBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToPieMapBarItem()
        Me.ConvertToRangeFilterBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToRangeFilterBarItem()
        Me.ConvertToFilterElementsBaseBarItem2 = New DevExpress.DashboardWin.Bars.ConvertToFilterElementsBaseBarItem()
        Me.ConvertToComboBoxBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToComboBoxBarItem()
        Me.ConvertToListBoxBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToListBoxBarItem()
        Me.ConvertToTreeViewBarItem3 = New DevExpress.DashboardWin.Bars.ConvertToTreeViewBarItem()
        Me.DashboardParametersBarItem1 = New DevExpress.DashboardWin.Bars.DashboardParametersBarItem()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardPopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DashboardBarController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarAndDockingController1
        '
        Me.BarAndDockingController1.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.BarAndDockingController1.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'DashboardDesigner1
        '
        Me.DashboardDesigner1.AllowEditComponentName = True
        Me.DashboardDesigner1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DashboardDesigner1.Location = New System.Drawing.Point(0, 31)
        Me.DashboardDesigner1.MenuManager = Me.BarManager1
        Me.DashboardDesigner1.Name = "DashboardDesigner1"
        Me.DashboardDesigner1.PopupMenu = Me.DashboardPopupMenu1
        Me.DashboardDesigner1.Size = New System.Drawing.Size(851, 403)
        Me.DashboardDesigner1.TabIndex = 0
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.HomeBar1, Me.DataSourceBar1, Me.ViewBar1, Me.PivotToolsBar1, Me.GridToolsBar1, Me.ChartToolsBar1, Me.PiesToolsBar1, Me.GaugesToolsBar1, Me.CardsToolsBar1, Me.RangeFilterToolsBar1, Me.MapToolsBar1, Me.ImageToolsBar1, Me.TextBoxToolsBar1, Me.ChoroplethMapToolsBar1, Me.GeoPointMapToolsBar1, Me.BubbleMapToolsBar1, Me.PieMapToolsBar1, Me.FilterElementToolsBar1, Me.GroupToolsBar1, Me.ScatterChartToolsBar1})
        Me.BarManager1.Controller = Me.BarAndDockingController1
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.FileNewBarItem1, Me.FileOpenBarItem1, Me.FileSaveBarItem1, Me.FileSaveAsBarItem1, Me.UndoBarItem1, Me.RedoBarItem1, Me.NewDataSourceBarItem1, Me.DeleteDataSourceBarItem1, Me.EditDataSourceFilterBarItem1, Me.ClearDataSourceFilterBarItem1, Me.InsertPivotBarItem1, Me.InsertGridBarItem1, Me.InsertChartBarItem1, Me.InsertPiesBarItem1, Me.InsertGaugesBarItem1, Me.InsertCardsBarItem1, Me.InsertChoroplethMapBarItem1, Me.InsertRangeFilterBarItem1, Me.InsertImageBarItem1, Me.InsertTextBoxBarItem1, Me.DuplicateItemBarItem1, Me.DeleteItemBarItem1, Me.DashboardTitleBarItem1, Me.SetCurrencyCultureBarItem1, Me.DashboardSkinsBarItem1, Me.EditFilterBarItem1, Me.ClearFilterBarItem1, Me.MasterFilterBarItem1, Me.MultipleValuesMasterFilterBarItem1, Me.DrillDownBarItem1, Me.IgnoreMasterFiltersBarItem1, Me.CrossDataSourceFilteringBarItem1, Me.ChartTargetDimensionsArgumentsBarItem1, Me.ChartTargetDimensionsSeriesBarItem1, Me.PieTargetDimensionsArgumentsBarItem1, Me.PieTargetDimensionsSeriesBarItem1, Me.ShowItemCaptionBarItem1, Me.EditItemNamesBarItem1, Me.ContentAutoArrangeBarItem1, Me.ContentArrangeInColumnsBarItem1, Me.ContentArrangeInRowsBarItem1, Me.ContentArrangementCountBarItem1, Me.GridHorizontalLinesBarItem1, Me.GridVerticalLinesBarItem1, Me.GridMergeCellsBarItem1, Me.GridBandedRowsBarItem1, Me.GridColumnHeadersBarItem1, Me.ChartRotateBarItem1, Me.ChartXAxisSettingsBarItem1, Me.ChartYAxisSettingsBarItem1, Me.ChartShowLegendBarItem1, Me.GalleryChartLegendPositionItem1, Me.GalleryChartSeriesTypeItem1, Me.PieLabelsDataLabelsBarItem1, Me.PieLabelsDataLabelsNoneBarItem1, Me.PieLabelsDataLabelArgumentBarItem1, Me.PieLabelsDataLabelsValueBarItem1, Me.PieLabelsDataLabelsArgumentAndValueBarItem1, Me.PieLabelsDataLabelsPercentBarItem1, Me.PieLabelsDataLabelsValueAndPercentBarItem1, Me.PieLabelsDataLabelsArgumentAndPercentBarItem1, Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1, Me.PieTooltipsBarItem1, Me.PieLabelsTooltipsNoneBarItem1, Me.PieLabelsTooltipsArgumentBarItem1, Me.PieLabelsTooltipsValueBarItem1, Me.PieLabelsTooltipsArgumentAndValueBarItem1, Me.PieLabelsTooltipsPercentBarItem1, Me.PieLabelsTooltipsValueAndPercentBarItem1, Me.PieLabelsTooltipsArgumentAndPercentBarItem1, Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1, Me.PieStylePieBarItem1, Me.PieStyleDonutBarItem1, Me.PieShowCaptionsBarItem1, Me.GaugeStyleFullCircularBarItem1, Me.GaugeStyleHalfCircularBarItem1, Me.GaugeStyleLeftQuarterCircularBarItem1, Me.GaugeStyleRightQuarterCircularBarItem1, Me.GaugeStyleThreeForthCircularBarItem1, Me.GaugeStyleLinearHorizontalBarItem1, Me.GaugeStyleLinearVerticalBarItem1, Me.GaugeShowCaptionsBarItem1, Me.ImageLoadBarItem1, Me.ImageImportBarItem1, Me.ImageSizeModeClipBarItem1, Me.ImageSizeModeStretchBarItem1, Me.ImageSizeModeSqueezeBarItem1, Me.ImageSizeModeZoomBarItem1, Me.ImageAlignmentTopLeftBarItem1, Me.ImageAlignmentCenterLeftBarItem1, Me.ImageAlignmentBottomLeftBarItem1, Me.ImageAlignmentTopCenterBarItem1, Me.ImageAlignmentCenterCenterBarItem1, Me.ImageAlignmentBottomCenterBarItem1, Me.ImageAlignmentTopRightBarItem1, Me.ImageAlignmentCenterRightBarItem1, Me.ImageAlignmentBottomRightBarItem1, Me.TextBoxEditTextBarItem1, Me.RangeFilterLineSeriesTypeBarItem1, Me.RangeFilterStackedLineSeriesTypeBarItem1, Me.RangeFilterFullStackedLineSeriesTypeBarItem1, Me.RangeFilterAreaSeriesTypeBarItem1, Me.RangeFilterStackedAreaSeriesTypeBarItem1, Me.RangeFilterFullStackedAreaSeriesTypeBarItem1, Me.PivotInitialStateBarItem1, Me.PivotAutoExpandColumnBarItem1, Me.PivotAutoExpandRowBarItem1, Me.MapShowLegendBarItem1, Me.GalleryMapLegendPositionItem1, Me.MapLoadBarItem1, Me.MapImportBarItem1, Me.MapDefaultShapefileBarItem1, Me.MapWorldCountriesBarItem1, Me.MapEuropeBarItem1, Me.MapAsiaBarItem1, Me.MapNorthAmericaBarItem1, Me.MapSouthAmericaBarItem1, Me.MapAfricaBarItem1, Me.MapUSABarItem1, Me.MapCanadaBarItem1, Me.EditSqlConnectionBarItem1, Me.EditOlapConnectionBarItem1, Me.EditObjectDataSourceBarItem1, Me.EditEFDataSourceBarItem1, Me.RenameDataSourceBarItem1, Me.ServerModeBarItem1, Me.InsertGeoPointMapBarSubItem1, Me.InsertGeoPointMapBarItem1, Me.InsertBubbleMapBarItem1, Me.InsertPieMapBarItem1, Me.InsertFilterElementSubItem1, Me.InsertComboBoxBarItem1, Me.InsertListBoxBarItem1, Me.InsertTreeViewBarItem1, Me.InsertGroupBarItem1, Me.ConvertToPivotBarItem1, Me.ConvertToGridBarItem1, Me.ConvertToChartBarItem1, Me.ConvertToPieBarItem1, Me.ConvertToGaugeBarItem1, Me.ConvertToCardBarItem1, Me.ConvertToChoroplethMapBarItem1, Me.ConvertToGeoPointMapBarItem1, Me.ConvertToBubbleMapBarItem1, Me.ConvertToPieMapBarItem1, Me.ConvertGeoPointMapBaseBarItem1, Me.ConvertToRangeFilterBarItem1, Me.ConvertToComboBoxBarItem1, Me.ConvertToListBoxBarItem1, Me.ConvertToTreeViewBarItem1, Me.RemoveDataItemsBarItem1, Me.TransposeItemBarItem1, Me.EditRulesBarItem1, Me.DeleteGroupBarItem1, Me.DashboardColorSchemeBarItem1, Me.GroupMasterFilterBarItem1, Me.GroupIgnoreMasterFilterBarItem1, Me.GeoPointMapClusterizationBarItem1, Me.GridWordWrapBarItem1, Me.GridAutoFitToContentsColumnWidthModeBarItem1, Me.GridAutoFitToGridColumnWidthModeBarItem1, Me.ManualGridColumnWidthModeBarItem1, Me.ComboBoxStandardTypeBarItem1, Me.ComboBoxCheckedTypeBarItem1, Me.ListBoxCheckedTypeBarItem1, Me.ListBoxRadioTypeBarItem1, Me.TreeViewAutoExpandBarItem1, Me.FilterElementShowAllValueBarItem1, Me.MapLockNavigationBarItem1, Me.MapFullExtentBarItem1, Me.ChoroplethMapShapeLabelsAttributeBarItem1, Me.MapShapeTitleAttributeBarItem1, Me.ChangeWeightedLegendTypeBarItem1, Me.WeightedLegendNoneBarItem1, Me.WeightedLegendLinearBarItem1, Me.WeightedLegendNestedBarItem1, Me.GalleryWeightedLegendPositionItem1, Me.PieMapIsWeightedBarItem1, Me.UseGlobalColorsBarItem1, Me.UseLocalColorsBarItem1, Me.EditActualColorsBarItem1, Me.EditExcelDataSourceBarItem1, Me.AddQueryBarItem1, Me.EditQueryBarItem1, Me.RenameQueryBarItem1, Me.EditQueryFilterBarItem1, Me.DeleteQueryBarItem1, Me.InsertScatterChartBarItem1, Me.ConvertToScatterChartBarItem1, Me.ConvertToFilterElementsBaseBarItem1, Me.DashboardAutomaticUpdatesBarItem1, Me.UpdateDataBarItem1, Me.ChartTargetDimensionsPointsBarItem1, Me.PieTargetDimensionsPointsBarItem1, Me.ScatterChartRotateBarItem1, Me.ScatterChartXAxisSettingsBarItem1, Me.ScatterChartYAxisSettingsBarItem1, Me.ScatterChartPointLabelOptionsBarItem1, Me.ScatterChartShowLegendBarItem1, Me.GalleryScatterChartLegendPositionItem1, Me.PivotShowTotalsBarItem1, Me.PivotShowColumnTotalsBarItem1, Me.PivotShowRowTotalsBarItem1, Me.PivotShowGrandTotalsBarItem1, Me.PivotShowColumnGrandTotalsBarItem1, Me.PivotShowRowGrandTotalsBarItem1, Me.AddCalculatedFieldBarItem1, Me.ConvertDashboardItemTypeBarItem1, Me.DashboardParametersBarItem1})
        Me.BarManager1.MaxItemId = 220
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSpinEdit1})
        '
        'HomeBar1
        '
        Me.HomeBar1.Control = Me.DashboardDesigner1
        Me.HomeBar1.DockCol = 0
        Me.HomeBar1.DockRow = 0
        Me.HomeBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.HomeBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.FileNewBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FileOpenBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FileSaveBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FileSaveAsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UndoBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RedoBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertPivotBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertGridBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertChartBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertPiesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertGaugesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertCardsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertChoroplethMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertRangeFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertImageBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertTextBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.DuplicateItemBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.DeleteItemBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.DashboardTitleBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetCurrencyCultureBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertGeoPointMapBarSubItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertFilterElementSubItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertGroupBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.RemoveDataItemsBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.TransposeItemBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditRulesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.DeleteGroupBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.DashboardColorSchemeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertScatterChartBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DashboardAutomaticUpdatesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.UpdateDataBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ConvertDashboardItemTypeBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.DashboardParametersBarItem1)})
        '
        'FileNewBarItem1
        '
        Me.FileNewBarItem1.Id = 0
        Me.FileNewBarItem1.Name = "FileNewBarItem1"
        '
        'FileOpenBarItem1
        '
        Me.FileOpenBarItem1.Id = 1
        Me.FileOpenBarItem1.Name = "FileOpenBarItem1"
        '
        'FileSaveBarItem1
        '
        Me.FileSaveBarItem1.Id = 2
        Me.FileSaveBarItem1.Name = "FileSaveBarItem1"
        '
        'FileSaveAsBarItem1
        '
        Me.FileSaveAsBarItem1.Id = 3
        Me.FileSaveAsBarItem1.Name = "FileSaveAsBarItem1"
        '
        'UndoBarItem1
        '
        Me.UndoBarItem1.Id = 4
        Me.UndoBarItem1.Name = "UndoBarItem1"
        '
        'RedoBarItem1
        '
        Me.RedoBarItem1.Id = 5
        Me.RedoBarItem1.Name = "RedoBarItem1"
        '
        'InsertPivotBarItem1
        '
        Me.InsertPivotBarItem1.Id = 6
        Me.InsertPivotBarItem1.Name = "InsertPivotBarItem1"
        '
        'InsertGridBarItem1
        '
        Me.InsertGridBarItem1.Id = 7
        Me.InsertGridBarItem1.Name = "InsertGridBarItem1"
        '
        'InsertChartBarItem1
        '
        Me.InsertChartBarItem1.Id = 8
        Me.InsertChartBarItem1.Name = "InsertChartBarItem1"
        '
        'InsertPiesBarItem1
        '
        Me.InsertPiesBarItem1.Id = 9
        Me.InsertPiesBarItem1.Name = "InsertPiesBarItem1"
        '
        'InsertGaugesBarItem1
        '
        Me.InsertGaugesBarItem1.Id = 10
        Me.InsertGaugesBarItem1.Name = "InsertGaugesBarItem1"
        '
        'InsertCardsBarItem1
        '
        Me.InsertCardsBarItem1.Id = 11
        Me.InsertCardsBarItem1.Name = "InsertCardsBarItem1"
        '
        'InsertChoroplethMapBarItem1
        '
        Me.InsertChoroplethMapBarItem1.Id = 12
        Me.InsertChoroplethMapBarItem1.Name = "InsertChoroplethMapBarItem1"
        '
        'InsertRangeFilterBarItem1
        '
        Me.InsertRangeFilterBarItem1.Id = 14
        Me.InsertRangeFilterBarItem1.Name = "InsertRangeFilterBarItem1"
        '
        'InsertImageBarItem1
        '
        Me.InsertImageBarItem1.Id = 15
        Me.InsertImageBarItem1.Name = "InsertImageBarItem1"
        '
        'InsertTextBoxBarItem1
        '
        Me.InsertTextBoxBarItem1.Id = 16
        Me.InsertTextBoxBarItem1.Name = "InsertTextBoxBarItem1"
        '
        'DuplicateItemBarItem1
        '
        Me.DuplicateItemBarItem1.Id = 17
        Me.DuplicateItemBarItem1.Name = "DuplicateItemBarItem1"
        '
        'DeleteItemBarItem1
        '
        Me.DeleteItemBarItem1.Id = 18
        Me.DeleteItemBarItem1.Name = "DeleteItemBarItem1"
        '
        'DashboardTitleBarItem1
        '
        Me.DashboardTitleBarItem1.Id = 19
        Me.DashboardTitleBarItem1.Name = "DashboardTitleBarItem1"
        '
        'SetCurrencyCultureBarItem1
        '
        Me.SetCurrencyCultureBarItem1.Id = 20
        Me.SetCurrencyCultureBarItem1.Name = "SetCurrencyCultureBarItem1"
        '
        'InsertGeoPointMapBarSubItem1
        '
        Me.InsertGeoPointMapBarSubItem1.Id = 124
        Me.InsertGeoPointMapBarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.InsertGeoPointMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertBubbleMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertPieMapBarItem1)})
        Me.InsertGeoPointMapBarSubItem1.Name = "InsertGeoPointMapBarSubItem1"
        Me.InsertGeoPointMapBarSubItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'InsertGeoPointMapBarItem1
        '
        Me.InsertGeoPointMapBarItem1.Id = 125
        Me.InsertGeoPointMapBarItem1.Name = "InsertGeoPointMapBarItem1"
        '
        'InsertBubbleMapBarItem1
        '
        Me.InsertBubbleMapBarItem1.Id = 126
        Me.InsertBubbleMapBarItem1.Name = "InsertBubbleMapBarItem1"
        '
        'InsertPieMapBarItem1
        '
        Me.InsertPieMapBarItem1.Id = 127
        Me.InsertPieMapBarItem1.Name = "InsertPieMapBarItem1"
        '
        'InsertFilterElementSubItem1
        '
        Me.InsertFilterElementSubItem1.Id = 128
        Me.InsertFilterElementSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.InsertComboBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertListBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertTreeViewBarItem1)})
        Me.InsertFilterElementSubItem1.Name = "InsertFilterElementSubItem1"
        Me.InsertFilterElementSubItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'InsertComboBoxBarItem1
        '
        Me.InsertComboBoxBarItem1.Id = 129
        Me.InsertComboBoxBarItem1.Name = "InsertComboBoxBarItem1"
        '
        'InsertListBoxBarItem1
        '
        Me.InsertListBoxBarItem1.Id = 130
        Me.InsertListBoxBarItem1.Name = "InsertListBoxBarItem1"
        '
        'InsertTreeViewBarItem1
        '
        Me.InsertTreeViewBarItem1.Id = 131
        Me.InsertTreeViewBarItem1.Name = "InsertTreeViewBarItem1"
        '
        'InsertGroupBarItem1
        '
        Me.InsertGroupBarItem1.Id = 132
        Me.InsertGroupBarItem1.Name = "InsertGroupBarItem1"
        '
        'ConvertToPivotBarItem1
        '
        Me.ConvertToPivotBarItem1.Id = 134
        Me.ConvertToPivotBarItem1.Name = "ConvertToPivotBarItem1"
        '
        'ConvertToGridBarItem1
        '
        Me.ConvertToGridBarItem1.Id = 135
        Me.ConvertToGridBarItem1.Name = "ConvertToGridBarItem1"
        '
        'ConvertToChartBarItem1
        '
        Me.ConvertToChartBarItem1.Id = 136
        Me.ConvertToChartBarItem1.Name = "ConvertToChartBarItem1"
        '
        'ConvertToPieBarItem1
        '
        Me.ConvertToPieBarItem1.Id = 137
        Me.ConvertToPieBarItem1.Name = "ConvertToPieBarItem1"
        '
        'ConvertToGaugeBarItem1
        '
        Me.ConvertToGaugeBarItem1.Id = 138
        Me.ConvertToGaugeBarItem1.Name = "ConvertToGaugeBarItem1"
        '
        'ConvertToCardBarItem1
        '
        Me.ConvertToCardBarItem1.Id = 139
        Me.ConvertToCardBarItem1.Name = "ConvertToCardBarItem1"
        '
        'ConvertToChoroplethMapBarItem1
        '
        Me.ConvertToChoroplethMapBarItem1.Id = 140
        Me.ConvertToChoroplethMapBarItem1.Name = "ConvertToChoroplethMapBarItem1"
        '
        'ConvertGeoPointMapBaseBarItem1
        '
        Me.ConvertGeoPointMapBaseBarItem1.Id = 141
        Me.ConvertGeoPointMapBaseBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToGeoPointMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToBubbleMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToPieMapBarItem1)})
        Me.ConvertGeoPointMapBaseBarItem1.Name = "ConvertGeoPointMapBaseBarItem1"
        '
        'ConvertToGeoPointMapBarItem1
        '
        Me.ConvertToGeoPointMapBarItem1.Id = 142
        Me.ConvertToGeoPointMapBarItem1.Name = "ConvertToGeoPointMapBarItem1"
        '
        'ConvertToBubbleMapBarItem1
        '
        Me.ConvertToBubbleMapBarItem1.Id = 143
        Me.ConvertToBubbleMapBarItem1.Name = "ConvertToBubbleMapBarItem1"
        '
        'ConvertToPieMapBarItem1
        '
        Me.ConvertToPieMapBarItem1.Id = 144
        Me.ConvertToPieMapBarItem1.Name = "ConvertToPieMapBarItem1"
        '
        'ConvertToRangeFilterBarItem1
        '
        Me.ConvertToRangeFilterBarItem1.Id = 145
        Me.ConvertToRangeFilterBarItem1.Name = "ConvertToRangeFilterBarItem1"
        '
        'ConvertToComboBoxBarItem1
        '
        Me.ConvertToComboBoxBarItem1.Id = 146
        Me.ConvertToComboBoxBarItem1.Name = "ConvertToComboBoxBarItem1"
        '
        'ConvertToListBoxBarItem1
        '
        Me.ConvertToListBoxBarItem1.Id = 147
        Me.ConvertToListBoxBarItem1.Name = "ConvertToListBoxBarItem1"
        '
        'ConvertToTreeViewBarItem1
        '
        Me.ConvertToTreeViewBarItem1.Id = 148
        Me.ConvertToTreeViewBarItem1.Name = "ConvertToTreeViewBarItem1"
        '
        'RemoveDataItemsBarItem1
        '
        Me.RemoveDataItemsBarItem1.Id = 149
        Me.RemoveDataItemsBarItem1.Name = "RemoveDataItemsBarItem1"
        '
        'TransposeItemBarItem1
        '
        Me.TransposeItemBarItem1.Id = 150
        Me.TransposeItemBarItem1.Name = "TransposeItemBarItem1"
        '
        'EditRulesBarItem1
        '
        Me.EditRulesBarItem1.Id = 151
        Me.EditRulesBarItem1.Name = "EditRulesBarItem1"
        '
        'DeleteGroupBarItem1
        '
        Me.DeleteGroupBarItem1.Id = 152
        Me.DeleteGroupBarItem1.Name = "DeleteGroupBarItem1"
        '
        'DashboardColorSchemeBarItem1
        '
        Me.DashboardColorSchemeBarItem1.Id = 153
        Me.DashboardColorSchemeBarItem1.Name = "DashboardColorSchemeBarItem1"
        '
        'DataSourceBar1
        '
        Me.DataSourceBar1.Control = Me.DashboardDesigner1
        Me.DataSourceBar1.DockCol = 1
        Me.DataSourceBar1.DockRow = 0
        Me.DataSourceBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.DataSourceBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.NewDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditDataSourceFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ClearDataSourceFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditSqlConnectionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditOlapConnectionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditObjectDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditEFDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RenameDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ServerModeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditExcelDataSourceBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.AddQueryBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditQueryBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RenameQueryBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditQueryFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteQueryBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.AddCalculatedFieldBarItem1)})
        '
        'NewDataSourceBarItem1
        '
        Me.NewDataSourceBarItem1.Id = 21
        Me.NewDataSourceBarItem1.Name = "NewDataSourceBarItem1"
        '
        'DeleteDataSourceBarItem1
        '
        Me.DeleteDataSourceBarItem1.Id = 23
        Me.DeleteDataSourceBarItem1.Name = "DeleteDataSourceBarItem1"

        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()

    End Sub

End Class
