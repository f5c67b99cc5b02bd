Imports DevExpress.ExpressApp
Imports DevExpress.DashboardCommon
Imports DevExpress.DashboardWin
Imports DevExpress.DashboardWin.Bars
Imports DashboardCommon = DevExpress.DashboardCommon
Imports DashboardWin = DevExpress.DashboardWin
Imports DevExpress.XtraBars.Localization
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports XtraBars = DevExpress.XtraBars

Partial Public Class DashboardDesignerUserControl
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim GalleryItemGroup7 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup8 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup9 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Me.GaugeStyleRightQuarterCircularBarItem1.Name = "GaugeStyleRightQuarterCircularBarItem1"
        Me.GaugeStyleThreeForthCircularBarItem1.Id = 85
        Me.GaugeStyleThreeForthCircularBarItem1.Name = "GaugeStyleThreeForthCircularBarItem1"
        Me.GaugeStyleLinearHorizontalBarItem1.Id = 86
        Me.GaugeStyleLinearHorizontalBarItem1.Name = "GaugeStyleLinearHorizontalBarItem1"
        Me.GaugeStyleLinearVerticalBarItem1.Id = 87
        Me.GaugeStyleLinearVerticalBarItem1.Name = "GaugeStyleLinearVerticalBarItem1"
        Me.GaugeShowCaptionsBarItem1.Id = 88
        Me.GaugeShowCaptionsBarItem1.Name = "GaugeShowCaptionsBarItem1"
        Me.CardsToolsBar1.Control = Me.DashboardDesigner1
        Me.CardsToolsBar1.DockCol = 14
        Me.CardsToolsBar1.DockRow = 0
        Me.CardsToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.CardsToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentAutoArrangeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInColumnsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInRowsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangementCountBarItem1)})
        Me.CardsToolsBar1.Visible = False
        Me.RangeFilterToolsBar1.Control = Me.DashboardDesigner1
        Me.RangeFilterToolsBar1.DockCol = 13
        Me.RangeFilterToolsBar1.DockRow = 0
        Me.RangeFilterToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.RangeFilterToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterLineSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterStackedLineSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterFullStackedLineSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterAreaSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterStackedAreaSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RangeFilterFullStackedAreaSeriesTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1)})
        Me.RangeFilterToolsBar1.Visible = False
        Me.RangeFilterLineSeriesTypeBarItem1.Id = 89
        Me.RangeFilterLineSeriesTypeBarItem1.Name = "RangeFilterLineSeriesTypeBarItem1"
        Me.RangeFilterStackedLineSeriesTypeBarItem1.Id = 90
        Me.RangeFilterStackedLineSeriesTypeBarItem1.Name = "RangeFilterStackedLineSeriesTypeBarItem1"
        Me.RangeFilterFullStackedLineSeriesTypeBarItem1.Id = 91
        Me.RangeFilterFullStackedLineSeriesTypeBarItem1.Name = "RangeFilterFullStackedLineSeriesTypeBarItem1"
        Me.RangeFilterAreaSeriesTypeBarItem1.Id = 92
        Me.RangeFilterAreaSeriesTypeBarItem1.Name = "RangeFilterAreaSeriesTypeBarItem1"
        Me.RangeFilterStackedAreaSeriesTypeBarItem1.Id = 93
        Me.RangeFilterStackedAreaSeriesTypeBarItem1.Name = "RangeFilterStackedAreaSeriesTypeBarItem1"
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem1.Id = 94
        Me.RangeFilterFullStackedAreaSeriesTypeBarItem1.Name = "RangeFilterFullStackedAreaSeriesTypeBarItem1"
        Me.MapToolsBar1.Control = Me.DashboardDesigner1
        Me.MapToolsBar1.DockCol = 12
        Me.MapToolsBar1.DockRow = 0
        Me.MapToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.MapToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryMapLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapDefaultShapefileBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.MapToolsBar1.Visible = False
        Me.MapShowLegendBarItem1.Id = 95
        Me.MapShowLegendBarItem1.Name = "MapShowLegendBarItem1"
        Me.GalleryMapLegendPositionItem1.Gallery.ColumnCount = 3
        GalleryItemGroup7.Caption = "Vertical"
        GalleryItemGroup8.Caption = "Horizontal"
        Me.GalleryMapLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup7, GalleryItemGroup8})
        Me.GalleryMapLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryMapLegendPositionItem1.Gallery.RowCount = 4
        Me.GalleryMapLegendPositionItem1.Id = 96
        Me.GalleryMapLegendPositionItem1.Name = "GalleryMapLegendPositionItem1"
        Me.MapLoadBarItem1.Id = 97
        Me.MapLoadBarItem1.Name = "MapLoadBarItem1"
        Me.MapImportBarItem1.Id = 98
        Me.MapImportBarItem1.Name = "MapImportBarItem1"
        Me.MapDefaultShapefileBarItem1.Id = 99
        Me.MapDefaultShapefileBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MapWorldCountriesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapEuropeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapAsiaBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapNorthAmericaBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapSouthAmericaBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapAfricaBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapUSABarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapCanadaBarItem1)})
        Me.MapDefaultShapefileBarItem1.Name = "MapDefaultShapefileBarItem1"
        Me.MapDefaultShapefileBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        Me.MapWorldCountriesBarItem1.Id = 100
        Me.MapWorldCountriesBarItem1.Name = "MapWorldCountriesBarItem1"
        Me.MapEuropeBarItem1.Id = 101
        Me.MapEuropeBarItem1.Name = "MapEuropeBarItem1"
        Me.MapAsiaBarItem1.Id = 102
        Me.MapAsiaBarItem1.Name = "MapAsiaBarItem1"
        Me.MapNorthAmericaBarItem1.Id = 103
        Me.MapNorthAmericaBarItem1.Name = "MapNorthAmericaBarItem1"
        Me.MapSouthAmericaBarItem1.Id = 104
        Me.MapSouthAmericaBarItem1.Name = "MapSouthAmericaBarItem1"
        Me.MapAfricaBarItem1.Id = 105
        Me.MapAfricaBarItem1.Name = "MapAfricaBarItem1"
        Me.MapUSABarItem1.Id = 106
        Me.MapUSABarItem1.Name = "MapUSABarItem1"
        Me.MapCanadaBarItem1.Id = 107
        Me.MapCanadaBarItem1.Name = "MapCanadaBarItem1"
        Me.ImageToolsBar1.Control = Me.DashboardDesigner1
        Me.ImageToolsBar1.DockCol = 11
        Me.ImageToolsBar1.DockRow = 0
        Me.ImageToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ImageToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ImageLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ImageImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeClipBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeStretchBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeSqueezeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageSizeModeZoomBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopLeftBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterLeftBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomLeftBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopCenterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterCenterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomCenterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentTopRightBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentCenterRightBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageAlignmentBottomRightBarItem1)})
        Me.ImageToolsBar1.Visible = False
        Me.ImageLoadBarItem1.Id = 108
        Me.ImageLoadBarItem1.Name = "ImageLoadBarItem1"
        Me.ImageImportBarItem1.Id = 109
        Me.ImageImportBarItem1.Name = "ImageImportBarItem1"
        Me.ImageSizeModeClipBarItem1.Id = 110
        Me.ImageSizeModeClipBarItem1.Name = "ImageSizeModeClipBarItem1"
        Me.ImageSizeModeStretchBarItem1.Id = 111
        Me.ImageSizeModeStretchBarItem1.Name = "ImageSizeModeStretchBarItem1"
        Me.ImageSizeModeSqueezeBarItem1.Id = 112
        Me.ImageSizeModeSqueezeBarItem1.Name = "ImageSizeModeSqueezeBarItem1"
        Me.ImageSizeModeZoomBarItem1.Id = 113
        Me.ImageSizeModeZoomBarItem1.Name = "ImageSizeModeZoomBarItem1"
        Me.ImageAlignmentTopLeftBarItem1.Id = 114
        Me.ImageAlignmentTopLeftBarItem1.Name = "ImageAlignmentTopLeftBarItem1"
        Me.ImageAlignmentTopLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterLeftBarItem1.Id = 115
        Me.ImageAlignmentCenterLeftBarItem1.Name = "ImageAlignmentCenterLeftBarItem1"
        Me.ImageAlignmentCenterLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomLeftBarItem1.Id = 116
        Me.ImageAlignmentBottomLeftBarItem1.Name = "ImageAlignmentBottomLeftBarItem1"
        Me.ImageAlignmentBottomLeftBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentTopCenterBarItem1.Id = 117
        Me.ImageAlignmentTopCenterBarItem1.Name = "ImageAlignmentTopCenterBarItem1"
        Me.ImageAlignmentTopCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterCenterBarItem1.Id = 118
        Me.ImageAlignmentCenterCenterBarItem1.Name = "ImageAlignmentCenterCenterBarItem1"
        Me.ImageAlignmentCenterCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomCenterBarItem1.Id = 119
        Me.ImageAlignmentBottomCenterBarItem1.Name = "ImageAlignmentBottomCenterBarItem1"
        Me.ImageAlignmentBottomCenterBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentTopRightBarItem1.Id = 120
        Me.ImageAlignmentTopRightBarItem1.Name = "ImageAlignmentTopRightBarItem1"
        Me.ImageAlignmentTopRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentCenterRightBarItem1.Id = 121
        Me.ImageAlignmentCenterRightBarItem1.Name = "ImageAlignmentCenterRightBarItem1"
        Me.ImageAlignmentCenterRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.ImageAlignmentBottomRightBarItem1.Id = 122
        Me.ImageAlignmentBottomRightBarItem1.Name = "ImageAlignmentBottomRightBarItem1"
        Me.ImageAlignmentBottomRightBarItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        Me.TextBoxToolsBar1.Control = Me.DashboardDesigner1
        Me.TextBoxToolsBar1.DockCol = 10
        Me.TextBoxToolsBar1.DockRow = 0
        Me.TextBoxToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.TextBoxToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.TextBoxEditTextBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.TextBoxToolsBar1.Visible = False
        Me.TextBoxEditTextBarItem1.Id = 123
        Me.TextBoxEditTextBarItem1.Name = "TextBoxEditTextBarItem1"
        Me.ChoroplethMapToolsBar1.Control = Me.DashboardDesigner1
        Me.ChoroplethMapToolsBar1.DockCol = 9
        Me.ChoroplethMapToolsBar1.DockRow = 0
        Me.ChoroplethMapToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ChoroplethMapToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapDefaultShapefileBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapLockNavigationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapFullExtentBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.ChoroplethMapShapeLabelsAttributeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryMapLegendPositionItem1)})
        Me.ChoroplethMapToolsBar1.Visible = False
        Me.MapLockNavigationBarItem1.Id = 170
        Me.MapLockNavigationBarItem1.Name = "MapLockNavigationBarItem1"
        Me.MapFullExtentBarItem1.Id = 171
        Me.MapFullExtentBarItem1.Name = "MapFullExtentBarItem1"
        Me.ChoroplethMapShapeLabelsAttributeBarItem1.Id = 172
        Me.ChoroplethMapShapeLabelsAttributeBarItem1.Name = "ChoroplethMapShapeLabelsAttributeBarItem1"
        Me.GeoPointMapToolsBar1.Control = Me.DashboardDesigner1
        Me.GeoPointMapToolsBar1.DockCol = 8
        Me.GeoPointMapToolsBar1.DockRow = 0
        Me.GeoPointMapToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.GeoPointMapToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GeoPointMapClusterizationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapDefaultShapefileBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapLockNavigationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapFullExtentBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShapeTitleAttributeBarItem1)})
        Me.GeoPointMapToolsBar1.Visible = False
        Me.GeoPointMapClusterizationBarItem1.Id = 173
        Me.GeoPointMapClusterizationBarItem1.Name = "GeoPointMapClusterizationBarItem1"
        Me.MapShapeTitleAttributeBarItem1.Id = 174
        Me.MapShapeTitleAttributeBarItem1.Name = "MapShapeTitleAttributeBarItem1"
        Me.BubbleMapToolsBar1.Control = Me.DashboardDesigner1
        Me.BubbleMapToolsBar1.DockCol = 7
        Me.BubbleMapToolsBar1.DockRow = 0
        Me.BubbleMapToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.BubbleMapToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GeoPointMapClusterizationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapDefaultShapefileBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapLockNavigationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapFullExtentBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShapeTitleAttributeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryMapLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChangeWeightedLegendTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryWeightedLegendPositionItem1)})
        Me.BubbleMapToolsBar1.Visible = False
        Me.ChangeWeightedLegendTypeBarItem1.Id = 175
        Me.ChangeWeightedLegendTypeBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.WeightedLegendNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.WeightedLegendLinearBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.WeightedLegendNestedBarItem1)})
        Me.ChangeWeightedLegendTypeBarItem1.Name = "ChangeWeightedLegendTypeBarItem1"
        Me.ChangeWeightedLegendTypeBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        Me.WeightedLegendNoneBarItem1.Id = 176
        Me.WeightedLegendNoneBarItem1.Name = "WeightedLegendNoneBarItem1"
        Me.WeightedLegendLinearBarItem1.Id = 177
        Me.WeightedLegendLinearBarItem1.Name = "WeightedLegendLinearBarItem1"
        Me.WeightedLegendNestedBarItem1.Id = 178
        Me.WeightedLegendNestedBarItem1.Name = "WeightedLegendNestedBarItem1"
        Me.GalleryWeightedLegendPositionItem1.Gallery.ColumnCount = 3
        GalleryItemGroup9.Caption = "Position"
        Me.GalleryWeightedLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup9})
        Me.GalleryWeightedLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryWeightedLegendPositionItem1.Gallery.RowCount = 2
        Me.GalleryWeightedLegendPositionItem1.Id = 179
        Me.GalleryWeightedLegendPositionItem1.Name = "GalleryWeightedLegendPositionItem1"
        Me.PieMapToolsBar1.Control = Me.DashboardDesigner1
        Me.PieMapToolsBar1.DockCol = 6
        Me.PieMapToolsBar1.DockRow = 0
        Me.PieMapToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.PieMapToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GeoPointMapClusterizationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapLoadBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapImportBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapDefaultShapefileBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapLockNavigationBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.MapFullExtentBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShapeTitleAttributeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryMapLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChangeWeightedLegendTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryWeightedLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieMapIsWeightedBarItem1)})
        Me.PieMapToolsBar1.Visible = False
        Me.PieMapIsWeightedBarItem1.Id = 180
        Me.PieMapIsWeightedBarItem1.Name = "PieMapIsWeightedBarItem1"
        Me.FilterElementToolsBar1.Control = Me.DashboardDesigner1
        Me.FilterElementToolsBar1.DockCol = 5
        Me.FilterElementToolsBar1.DockRow = 0
        Me.FilterElementToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.FilterElementToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.ComboBoxStandardTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ComboBoxCheckedTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ListBoxCheckedTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ListBoxRadioTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TreeViewAutoExpandBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.FilterElementShowAllValueBarItem1)})
        Me.FilterElementToolsBar1.Visible = False
        Me.ComboBoxStandardTypeBarItem1.Id = 181
        Me.ComboBoxStandardTypeBarItem1.Name = "ComboBoxStandardTypeBarItem1"
        Me.ComboBoxCheckedTypeBarItem1.Id = 182
        Me.ComboBoxCheckedTypeBarItem1.Name = "ComboBoxCheckedTypeBarItem1"
        Me.ListBoxCheckedTypeBarItem1.Id = 183
        Me.ListBoxCheckedTypeBarItem1.Name = "ListBoxCheckedTypeBarItem1"
        Me.ListBoxRadioTypeBarItem1.Id = 184
        Me.ListBoxRadioTypeBarItem1.Name = "ListBoxRadioTypeBarItem1"
        Me.TreeViewAutoExpandBarItem1.Id = 185
        Me.TreeViewAutoExpandBarItem1.Name = "TreeViewAutoExpandBarItem1"
        Me.FilterElementShowAllValueBarItem1.Id = 186
        Me.FilterElementShowAllValueBarItem1.Name = "FilterElementShowAllValueBarItem1"
        Me.GroupToolsBar1.Control = Me.DashboardDesigner1
        Me.GroupToolsBar1.DockCol = 4
        Me.GroupToolsBar1.DockRow = 0
        Me.GroupToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.GroupToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.GroupMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GroupIgnoreMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.GroupToolsBar1.Visible = False
        Me.GroupMasterFilterBarItem1.Id = 187
        Me.GroupMasterFilterBarItem1.Name = "GroupMasterFilterBarItem1"
        Me.GroupIgnoreMasterFilterBarItem1.Id = 188
        Me.GroupIgnoreMasterFilterBarItem1.Name = "GroupIgnoreMasterFilterBarItem1"
        'barDockControlTop
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(851, 31)
        'barDockControlBottom
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 434)
        Me.barDockControlBottom.Size = New System.Drawing.Size(851, 0)
        'barDockControlLeft
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 31)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 403)
        'barDockControlRight
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(851, 31)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 403)
        'DashboardPopupMenu1
        Me.DashboardPopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ShowItemCaptionBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DuplicateItemBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteItemBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ConvertDashboardItemTypeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.RemoveDataItemsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TransposeItemBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditRulesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditItemNamesBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteGroupBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.EditFilterBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.ClearFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UpdateDataBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.MapLoadBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.MapImportBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapDefaultShapefileBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MapFullExtentBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageLoadBarItem1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.ImageImportBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.TextBoxEditTextBarItem1, True)})
        Me.DashboardPopupMenu1.Manager = Me.BarManager1
        Me.DashboardPopupMenu1.Name = "DashboardPopupMenu1"
        'DashboardBarController1
        Me.DashboardBarController1.BarItems.Add(Me.FileNewBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileOpenBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.FileSaveAsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.UndoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.RedoBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.NewDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteDataSourceBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditDataSourceFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ClearDataSourceFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPivotBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGridBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertChartBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertPiesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertGaugesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertCardsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertChoroplethMapBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertRangeFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertImageBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.InsertTextBoxBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DuplicateItemBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DeleteItemBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardTitleBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.SetCurrencyCultureBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DashboardSkinsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ClearFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MasterFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.MultipleValuesMasterFilterBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.DrillDownBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.IgnoreMasterFiltersBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.CrossDataSourceFilteringBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartTargetDimensionsArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartTargetDimensionsSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieTargetDimensionsArgumentsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.PieTargetDimensionsSeriesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ShowItemCaptionBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.EditItemNamesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentAutoArrangeBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInColumnsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangeInRowsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ContentArrangementCountBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridHorizontalLinesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridVerticalLinesBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridMergeCellsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridBandedRowsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GridColumnHeadersBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartRotateBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartXAxisSettingsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartYAxisSettingsBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.ChartShowLegendBarItem1)
        Me.DashboardBarController1.BarItems.Add(Me.GalleryChartLegendPositionItem1)

    End Sub

End Class
