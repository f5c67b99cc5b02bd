Partial Class DashboardDesignerUserControl
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim galleryItemGroup1 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim galleryItemGroup2 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim galleryItemGroup3 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim galleryItemGroup4 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        '
        'DashboardBarController1
        '
        Me.DashboardBarController1.BarItems.Add(Me.GalleryChartSeriesTypeItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsNoneBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelArgumentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieTooltipsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsNoneBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieStylePieBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieStyleDonutBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieShowCaptionsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleFullCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleHalfCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLeftQuarterCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleRightQuarterCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleThreeForthCircularBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearHorizontalBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeStyleLinearVerticalBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GaugeShowCaptionsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageLoadBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageImportBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeClipBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeStretchBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeSqueezeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageSizeModeZoomBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomLeftBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomCenterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentTopRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentCenterRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ImageAlignmentBottomRightBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.TextBoxEditTextBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedLineSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterStackedAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RangeFilterFullStackedAreaSeriesTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotInitialStateBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotAutoExpandColumnBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotAutoExpandRowBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapShowLegendBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryMapLegendPositionItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapLoadBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapImportBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapDefaultShapefileBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapWorldCountriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapEuropeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapAsiaBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapNorthAmericaBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapSouthAmericaBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapAfricaBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapUSABarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapCanadaBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditSqlConnectionBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditOlapConnectionBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditObjectDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditEFDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RenameDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ServerModeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGeoPointMapBarSubItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGeoPointMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertBubbleMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPieMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertFilterElementSubItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertComboBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertListBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertTreeViewBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGroupBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPivotBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGridBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChartBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGaugeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToCardBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChoroplethMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertGeoPointMapBaseBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGeoPointMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToBubbleMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToRangeFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToComboBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToListBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToTreeViewBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RemoveDataItemsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.TransposeItemBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditRulesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteGroupBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardColorSchemeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GroupMasterFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GroupIgnoreMasterFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GeoPointMapClusterizationBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridWordWrapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridAutoFitToContentsColumnWidthModeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridAutoFitToGridColumnWidthModeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ManualGridColumnWidthModeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ComboBoxStandardTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ComboBoxCheckedTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ListBoxCheckedTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ListBoxRadioTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.TreeViewAutoExpandBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FilterElementShowAllValueBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapLockNavigationBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapFullExtentBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChoroplethMapShapeLabelsAttributeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MapShapeTitleAttributeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChangeWeightedLegendTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.WeightedLegendNoneBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.WeightedLegendLinearBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.WeightedLegendNestedBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryWeightedLegendPositionItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieMapIsWeightedBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.UseGlobalColorsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.UseLocalColorsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditActualColorsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditExcelDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.AddQueryBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditQueryBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RenameQueryBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditQueryFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteQueryBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertScatterChartBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPivotBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGridBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChartBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToScatterChartBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGaugeBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToCardBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChoroplethMapBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertGeoPointMapBaseBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGeoPointMapBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToBubbleMapBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieMapBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToRangeFilterBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToFilterElementsBaseBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToComboBoxBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToListBoxBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToTreeViewBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardAutomaticUpdatesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.UpdateDataBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartTargetDimensionsPointsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieTargetDimensionsPointsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ScatterChartRotateBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ScatterChartXAxisSettingsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ScatterChartYAxisSettingsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ScatterChartPointLabelOptionsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ScatterChartShowLegendBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryScatterChartLegendPositionItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowColumnTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowRowTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowGrandTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowColumnGrandTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PivotShowRowGrandTotalsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.AddCalculatedFieldBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertDashboardItemTypeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPivotBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGridBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChartBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToScatterChartBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGaugeBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToCardBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToChoroplethMapBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertGeoPointMapBaseBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToGeoPointMapBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToBubbleMapBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToPieMapBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToRangeFilterBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToFilterElementsBaseBarItem2)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToComboBoxBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToListBoxBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.ConvertToTreeViewBarItem3)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardParametersBarItem1)
        Me.DashboardBarController1.Control = Me.DashboardDesigner1
        '
        'EditExcelDataSourceBarItem1
        '
        Me.EditExcelDataSourceBarItem1.Id = 192
        Me.EditExcelDataSourceBarItem1.Name = "EditExcelDataSourceBarItem1"
        '
        'AddQueryBarItem1
        '
        Me.AddQueryBarItem1.Id = 193
        Me.AddQueryBarItem1.Name = "AddQueryBarItem1"
        '
        'EditQueryBarItem1
        '
        Me.EditQueryBarItem1.Id = 194
        Me.EditQueryBarItem1.Name = "EditQueryBarItem1"
        '
        'RenameQueryBarItem1
        '
        Me.RenameQueryBarItem1.Id = 195
        Me.RenameQueryBarItem1.Name = "RenameQueryBarItem1"
        '
        'EditQueryFilterBarItem1
        '
        Me.EditQueryFilterBarItem1.Id = 196
        Me.EditQueryFilterBarItem1.Name = "EditQueryFilterBarItem1"
        '
        'DeleteQueryBarItem1
        '
        Me.DeleteQueryBarItem1.Id = 197
        Me.DeleteQueryBarItem1.Name = "DeleteQueryBarItem1"
        '
        'InsertScatterChartBarItem1
        '
        Me.InsertScatterChartBarItem1.Id = 198
        Me.InsertScatterChartBarItem1.Name = "InsertScatterChartBarItem1"
        '
        'ConvertToPivotBarItem2
        '
        Me.ConvertToPivotBarItem2.Id = -1
        Me.ConvertToPivotBarItem2.Name = "ConvertToPivotBarItem2"
        '
        'ConvertToGridBarItem2
        '
        Me.ConvertToGridBarItem2.Id = -1
        Me.ConvertToGridBarItem2.Name = "ConvertToGridBarItem2"
        '
        'ConvertToChartBarItem2
        '
        Me.ConvertToChartBarItem2.Id = -1
        Me.ConvertToChartBarItem2.Name = "ConvertToChartBarItem2"
        '
        'ConvertToScatterChartBarItem1
        '
        Me.ConvertToScatterChartBarItem1.Id = 199
        Me.ConvertToScatterChartBarItem1.Name = "ConvertToScatterChartBarItem1"
        '
        'ConvertToPieBarItem2
        '
        Me.ConvertToPieBarItem2.Id = -1
        Me.ConvertToPieBarItem2.Name = "ConvertToPieBarItem2"
        '
        'ConvertToGaugeBarItem2
        '
        Me.ConvertToGaugeBarItem2.Id = -1
        Me.ConvertToGaugeBarItem2.Name = "ConvertToGaugeBarItem2"
        '
        'ConvertToCardBarItem2
        '
        Me.ConvertToCardBarItem2.Id = -1
        Me.ConvertToCardBarItem2.Name = "ConvertToCardBarItem2"
        '
        'ConvertToChoroplethMapBarItem2
        '
        Me.ConvertToChoroplethMapBarItem2.Id = -1
        Me.ConvertToChoroplethMapBarItem2.Name = "ConvertToChoroplethMapBarItem2"
        '
        'ConvertGeoPointMapBaseBarItem2
        '
        Me.ConvertGeoPointMapBaseBarItem2.Id = -1
        Me.ConvertGeoPointMapBaseBarItem2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToGeoPointMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToBubbleMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToPieMapBarItem1)})
        Me.ConvertGeoPointMapBaseBarItem2.Name = "ConvertGeoPointMapBaseBarItem2"
        '
        'ConvertToGeoPointMapBarItem2
        '
        Me.ConvertToGeoPointMapBarItem2.Id = -1
        Me.ConvertToGeoPointMapBarItem2.Name = "ConvertToGeoPointMapBarItem2"
        '
        'ConvertToBubbleMapBarItem2
        '
        Me.ConvertToBubbleMapBarItem2.Id = -1
        Me.ConvertToBubbleMapBarItem2.Name = "ConvertToBubbleMapBarItem2"
        '
        'ConvertToPieMapBarItem2
        '
        Me.ConvertToPieMapBarItem2.Id = -1
        Me.ConvertToPieMapBarItem2.Name = "ConvertToPieMapBarItem2"
        '
        'ConvertToRangeFilterBarItem2
        '
        Me.ConvertToRangeFilterBarItem2.Id = -1
        Me.ConvertToRangeFilterBarItem2.Name = "ConvertToRangeFilterBarItem2"
        '
        'ConvertToFilterElementsBaseBarItem1
        '
        Me.ConvertToFilterElementsBaseBarItem1.Id = 200
        Me.ConvertToFilterElementsBaseBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToComboBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToListBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToTreeViewBarItem1)})
        Me.ConvertToFilterElementsBaseBarItem1.Name = "ConvertToFilterElementsBaseBarItem1"
        '
        'ConvertToComboBoxBarItem2
        '
        Me.ConvertToComboBoxBarItem2.Id = -1
        Me.ConvertToComboBoxBarItem2.Name = "ConvertToComboBoxBarItem2"
        '
        'ConvertToListBoxBarItem2
        '
        Me.ConvertToListBoxBarItem2.Id = -1
        Me.ConvertToListBoxBarItem2.Name = "ConvertToListBoxBarItem2"
        '
        'ConvertToTreeViewBarItem2
        '
        Me.ConvertToTreeViewBarItem2.Id = -1
        Me.ConvertToTreeViewBarItem2.Name = "ConvertToTreeViewBarItem2"
        '
        'DashboardAutomaticUpdatesBarItem1
        '
        Me.DashboardAutomaticUpdatesBarItem1.Id = 201
        Me.DashboardAutomaticUpdatesBarItem1.Name = "DashboardAutomaticUpdatesBarItem1"
        '
        'UpdateDataBarItem1
        '
        Me.UpdateDataBarItem1.Id = 202
        Me.UpdateDataBarItem1.Name = "UpdateDataBarItem1"
        '
        'ScatterChartToolsBar1
        '
        Me.ScatterChartToolsBar1.Control = Me.DashboardDesigner1
        Me.ScatterChartToolsBar1.DockCol = 3
        Me.ScatterChartToolsBar1.DockRow = 0
        Me.ScatterChartToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ScatterChartToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.ScatterChartRotateBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ScatterChartXAxisSettingsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ScatterChartYAxisSettingsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ScatterChartPointLabelOptionsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ScatterChartShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryScatterChartLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseGlobalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseLocalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditActualColorsBarItem1)})
        Me.ScatterChartToolsBar1.Visible = False
        '
        'ChartTargetDimensionsPointsBarItem1
        '
        Me.ChartTargetDimensionsPointsBarItem1.Id = 203
        Me.ChartTargetDimensionsPointsBarItem1.Name = "ChartTargetDimensionsPointsBarItem1"
        '
        'PieTargetDimensionsPointsBarItem1
        '
        Me.PieTargetDimensionsPointsBarItem1.Id = 204
        Me.PieTargetDimensionsPointsBarItem1.Name = "PieTargetDimensionsPointsBarItem1"
        '
        'ScatterChartRotateBarItem1
        '
        Me.ScatterChartRotateBarItem1.Id = 205
        Me.ScatterChartRotateBarItem1.Name = "ScatterChartRotateBarItem1"
        '
        'ScatterChartXAxisSettingsBarItem1
        '
        Me.ScatterChartXAxisSettingsBarItem1.Id = 206
        Me.ScatterChartXAxisSettingsBarItem1.Name = "ScatterChartXAxisSettingsBarItem1"
        '
        'ScatterChartYAxisSettingsBarItem1
        '
        Me.ScatterChartYAxisSettingsBarItem1.Id = 207
        Me.ScatterChartYAxisSettingsBarItem1.Name = "ScatterChartYAxisSettingsBarItem1"
        '
        'ScatterChartPointLabelOptionsBarItem1
        '
        Me.ScatterChartPointLabelOptionsBarItem1.Id = 208
        Me.ScatterChartPointLabelOptionsBarItem1.Name = "ScatterChartPointLabelOptionsBarItem1"
        '
        'ScatterChartShowLegendBarItem1
        '
        Me.ScatterChartShowLegendBarItem1.Id = 209
        Me.ScatterChartShowLegendBarItem1.Name = "ScatterChartShowLegendBarItem1"
        '
        'GalleryScatterChartLegendPositionItem1
        '
        Me.GalleryScatterChartLegendPositionItem1.Gallery.ColumnCount = 3
        galleryItemGroup1.Caption = "Inside Horizontal"
        galleryItemGroup2.Caption = "Inside Vertical"
        galleryItemGroup3.Caption = "Outside Horizontal"
        galleryItemGroup4.Caption = "Outside Vertical"
        Me.GalleryScatterChartLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {galleryItemGroup1, galleryItemGroup2, galleryItemGroup3, galleryItemGroup4})
        Me.GalleryScatterChartLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryScatterChartLegendPositionItem1.Gallery.RowCount = 8
        Me.GalleryScatterChartLegendPositionItem1.Id = 210
        Me.GalleryScatterChartLegendPositionItem1.Name = "GalleryScatterChartLegendPositionItem1"
        '
        'PivotShowTotalsBarItem1
        '
        Me.PivotShowTotalsBarItem1.Id = 211
        Me.PivotShowTotalsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowColumnTotalsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowRowTotalsBarItem1)})
        Me.PivotShowTotalsBarItem1.Name = "PivotShowTotalsBarItem1"
        Me.PivotShowTotalsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'PivotShowColumnTotalsBarItem1
        '
        Me.PivotShowColumnTotalsBarItem1.Id = 212
        Me.PivotShowColumnTotalsBarItem1.Name = "PivotShowColumnTotalsBarItem1"
        '
        'PivotShowRowTotalsBarItem1
        '
        Me.PivotShowRowTotalsBarItem1.Id = 213
        Me.PivotShowRowTotalsBarItem1.Name = "PivotShowRowTotalsBarItem1"
        '
        'PivotShowGrandTotalsBarItem1
        '
        Me.PivotShowGrandTotalsBarItem1.Id = 214
        Me.PivotShowGrandTotalsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowColumnGrandTotalsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowRowGrandTotalsBarItem1)})
        Me.PivotShowGrandTotalsBarItem1.Name = "PivotShowGrandTotalsBarItem1"
        Me.PivotShowGrandTotalsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'PivotShowColumnGrandTotalsBarItem1
        '
        Me.PivotShowColumnGrandTotalsBarItem1.Id = 215
        Me.PivotShowColumnGrandTotalsBarItem1.Name = "PivotShowColumnGrandTotalsBarItem1"
        '
        'PivotShowRowGrandTotalsBarItem1
        '
        Me.PivotShowRowGrandTotalsBarItem1.Id = 216
        Me.PivotShowRowGrandTotalsBarItem1.Name = "PivotShowRowGrandTotalsBarItem1"
        '
        'AddCalculatedFieldBarItem1
        '
        Me.AddCalculatedFieldBarItem1.Id = 219
        Me.AddCalculatedFieldBarItem1.Name = "AddCalculatedFieldBarItem1"
        '
        'ConvertDashboardItemTypeBarItem1
        '
        Me.ConvertDashboardItemTypeBarItem1.Id = 217
        Me.ConvertDashboardItemTypeBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToPivotBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToGridBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToChartBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToScatterChartBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToPieBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToGaugeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToCardBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToChoroplethMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertGeoPointMapBaseBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToRangeFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToFilterElementsBaseBarItem1)})
        Me.ConvertDashboardItemTypeBarItem1.Name = "ConvertDashboardItemTypeBarItem1"
        '
        'ConvertToPivotBarItem3
        '
        Me.ConvertToPivotBarItem3.Id = -1
        Me.ConvertToPivotBarItem3.Name = "ConvertToPivotBarItem3"
        '
        'ConvertToGridBarItem3
        '
        Me.ConvertToGridBarItem3.Id = -1
        Me.ConvertToGridBarItem3.Name = "ConvertToGridBarItem3"
        '
        'ConvertToChartBarItem3
        '
        Me.ConvertToChartBarItem3.Id = -1
        Me.ConvertToChartBarItem3.Name = "ConvertToChartBarItem3"
        '
        'ConvertToScatterChartBarItem2
        '
        Me.ConvertToScatterChartBarItem2.Id = -1
        Me.ConvertToScatterChartBarItem2.Name = "ConvertToScatterChartBarItem2"
        '
        'ConvertToPieBarItem3
        '
        Me.ConvertToPieBarItem3.Id = -1
        Me.ConvertToPieBarItem3.Name = "ConvertToPieBarItem3"
        '
        'ConvertToGaugeBarItem3
        '
        Me.ConvertToGaugeBarItem3.Id = -1
        Me.ConvertToGaugeBarItem3.Name = "ConvertToGaugeBarItem3"
        '
        'ConvertToCardBarItem3
        '
        Me.ConvertToCardBarItem3.Id = -1
        Me.ConvertToCardBarItem3.Name = "ConvertToCardBarItem3"
        '
        'ConvertToChoroplethMapBarItem3
        '
        Me.ConvertToChoroplethMapBarItem3.Id = -1
        Me.ConvertToChoroplethMapBarItem3.Name = "ConvertToChoroplethMapBarItem3"
        '
        'ConvertGeoPointMapBaseBarItem3
        '
        Me.ConvertGeoPointMapBaseBarItem3.Id = -1
        Me.ConvertGeoPointMapBaseBarItem3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToGeoPointMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToBubbleMapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToPieMapBarItem1)})
        Me.ConvertGeoPointMapBaseBarItem3.Name = "ConvertGeoPointMapBaseBarItem3"
        '
        'ConvertToGeoPointMapBarItem3
        '
        Me.ConvertToGeoPointMapBarItem3.Id = -1
        Me.ConvertToGeoPointMapBarItem3.Name = "ConvertToGeoPointMapBarItem3"
        '
        'ConvertToBubbleMapBarItem3
        '
        Me.ConvertToBubbleMapBarItem3.Id = -1
        Me.ConvertToBubbleMapBarItem3.Name = "ConvertToBubbleMapBarItem3"
        '
        'ConvertToPieMapBarItem3
        '
        Me.ConvertToPieMapBarItem3.Id = -1
        Me.ConvertToPieMapBarItem3.Name = "ConvertToPieMapBarItem3"
        '
        'ConvertToRangeFilterBarItem3
        '
        Me.ConvertToRangeFilterBarItem3.Id = -1
        Me.ConvertToRangeFilterBarItem3.Name = "ConvertToRangeFilterBarItem3"
        '
        'ConvertToFilterElementsBaseBarItem2
        '
        Me.ConvertToFilterElementsBaseBarItem2.Id = -1
        Me.ConvertToFilterElementsBaseBarItem2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToComboBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToListBoxBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertToTreeViewBarItem1)})
        Me.ConvertToFilterElementsBaseBarItem2.Name = "ConvertToFilterElementsBaseBarItem2"
        '
        'ConvertToComboBoxBarItem3
        '
        Me.ConvertToComboBoxBarItem3.Id = -1
        Me.ConvertToComboBoxBarItem3.Name = "ConvertToComboBoxBarItem3"
        '
        'ConvertToListBoxBarItem3
        '
        Me.ConvertToListBoxBarItem3.Id = -1
        Me.ConvertToListBoxBarItem3.Name = "ConvertToListBoxBarItem3"
        '
        'ConvertToTreeViewBarItem3
        '
        Me.ConvertToTreeViewBarItem3.Id = -1
        Me.ConvertToTreeViewBarItem3.Name = "ConvertToTreeViewBarItem3"
        '
        'DashboardParametersBarItem1
        '
        Me.DashboardParametersBarItem1.Id = 218
        Me.DashboardParametersBarItem1.Name = "DashboardParametersBarItem1"
        '
        'DashboardDesignerUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DashboardDesigner1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "DashboardDesignerUserControl"
        Me.Size = New System.Drawing.Size(851, 434)
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DashboardPopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DashboardBarController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
