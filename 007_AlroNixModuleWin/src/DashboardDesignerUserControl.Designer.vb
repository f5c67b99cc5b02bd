Partial Class DashboardDesignerUserControl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim GalleryItemGroup70 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItem16 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DashboardDesignerUserControl))
        Dim GalleryItem17 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem18 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem19 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem20 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem21 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem22 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem23 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem24 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem25 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem26 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem27 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem28 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem29 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItem30 As DevExpress.XtraBars.Ribbon.GalleryItem = New DevExpress.XtraBars.Ribbon.GalleryItem()
        Dim GalleryItemGroup71 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup72 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup73 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup74 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup75 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup76 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup77 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim GalleryItemGroup78 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem10 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem11 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem12 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup79 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem13 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem14 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem15 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem16 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem17 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem18 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup80 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem19 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem20 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem21 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem22 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem23 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem24 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem25 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup81 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem26 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem27 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup82 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem28 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim GalleryItemGroup83 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim ChartSeriesTypeGalleryItem29 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem30 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        Dim ChartSeriesTypeGalleryItem31 As DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem = New DevExpress.DashboardWin.Bars.ChartSeriesTypeGalleryItem()
        '
        'editDataSourceFilterBarItem1
        '
        Me.EditDataSourceFilterBarItem1.Id = 26
        Me.EditDataSourceFilterBarItem1.Name = "EditDataSourceFilterBarItem1"
        '
        'clearDataSourceFilterBarItem1
        '
        Me.ClearDataSourceFilterBarItem1.Id = 27
        Me.ClearDataSourceFilterBarItem1.Name = "ClearDataSourceFilterBarItem1"
        '
        'editSqlConnectionBarItem1
        '
        Me.EditSqlConnectionBarItem1.Id = 155
        Me.EditSqlConnectionBarItem1.Name = "EditSqlConnectionBarItem1"
        '
        'editOlapConnectionBarItem1
        '
        Me.EditOlapConnectionBarItem1.Id = 156
        Me.EditOlapConnectionBarItem1.Name = "EditOlapConnectionBarItem1"
        '
        'editObjectDataSourceBarItem1
        '
        Me.EditObjectDataSourceBarItem1.Id = 157
        Me.EditObjectDataSourceBarItem1.Name = "EditObjectDataSourceBarItem1"
        '
        'editEFDataSourceBarItem1
        '
        Me.EditEFDataSourceBarItem1.Id = 158
        Me.EditEFDataSourceBarItem1.Name = "EditEFDataSourceBarItem1"
        '
        'renameDataSourceBarItem1
        '
        Me.RenameDataSourceBarItem1.Id = 159
        Me.RenameDataSourceBarItem1.Name = "RenameDataSourceBarItem1"
        '
        'serverModeBarItem1
        '
        Me.ServerModeBarItem1.Id = 160
        Me.ServerModeBarItem1.Name = "ServerModeBarItem1"
        '
        'viewBar1
        '
        Me.ViewBar1.Control = Me.DashboardDesigner1
        Me.ViewBar1.DockCol = 2
        Me.ViewBar1.DockRow = 0
        Me.ViewBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ViewBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.DashboardSkinsBarItem1)})
        '
        'dashboardSkinsBarItem1
        '
        Me.DashboardSkinsBarItem1.Gallery.AllowHoverImages = True
        Me.DashboardSkinsBarItem1.Gallery.ColumnCount = 4
        Me.DashboardSkinsBarItem1.Gallery.FixedHoverImageSize = False
        GalleryItemGroup70.Caption = "Standard Skins"
        GalleryItem16.Caption = "DevExpress Style"
        GalleryItem16.Checked = True
        GalleryItem16.Hint = "DevExpress Style"
        GalleryItem16.HoverImage = CType(resources.GetObject("GalleryItem1.HoverImage"), System.Drawing.Image)
        GalleryItem16.Image = CType(resources.GetObject("GalleryItem1.Image"), System.Drawing.Image)
        GalleryItem16.Tag = "DevExpress Style"
        GalleryItem17.Caption = "DevExpress Dark Style"
        GalleryItem17.Hint = "DevExpress Dark Style"
        GalleryItem17.HoverImage = CType(resources.GetObject("GalleryItem2.HoverImage"), System.Drawing.Image)
        GalleryItem17.Image = CType(resources.GetObject("GalleryItem2.Image"), System.Drawing.Image)
        GalleryItem17.Tag = "DevExpress Dark Style"
        GalleryItem18.Caption = "Office 2016 Colorful"
        GalleryItem18.Hint = "Office 2016 Colorful"
        GalleryItem18.HoverImage = CType(resources.GetObject("GalleryItem3.HoverImage"), System.Drawing.Image)
        GalleryItem18.Image = CType(resources.GetObject("GalleryItem3.Image"), System.Drawing.Image)
        GalleryItem18.Tag = "Office 2016 Colorful"
        GalleryItem19.Caption = "Office 2016 Dark"
        GalleryItem19.Hint = "Office 2016 Dark"
        GalleryItem19.HoverImage = CType(resources.GetObject("GalleryItem4.HoverImage"), System.Drawing.Image)
        GalleryItem19.Image = CType(resources.GetObject("GalleryItem4.Image"), System.Drawing.Image)
        GalleryItem19.Tag = "Office 2016 Dark"
        GalleryItem20.Caption = "Office 2013 White"
        GalleryItem20.Hint = "Office 2013 White"
        GalleryItem20.HoverImage = CType(resources.GetObject("GalleryItem5.HoverImage"), System.Drawing.Image)
        GalleryItem20.Image = CType(resources.GetObject("GalleryItem5.Image"), System.Drawing.Image)
        GalleryItem20.Tag = "Office 2013"
        GalleryItem21.Caption = "Office 2013 Dark Gray"
        GalleryItem21.Hint = "Office 2013 Dark Gray"
        GalleryItem21.HoverImage = CType(resources.GetObject("GalleryItem6.HoverImage"), System.Drawing.Image)
        GalleryItem21.Image = CType(resources.GetObject("GalleryItem6.Image"), System.Drawing.Image)
        GalleryItem21.Tag = "Office 2013 Dark Gray"
        GalleryItem22.Caption = "Office 2013 Light Gray"
        GalleryItem22.Hint = "Office 2013 Light Gray"
        GalleryItem22.HoverImage = CType(resources.GetObject("GalleryItem7.HoverImage"), System.Drawing.Image)
        GalleryItem22.Image = CType(resources.GetObject("GalleryItem7.Image"), System.Drawing.Image)
        GalleryItem22.Tag = "Office 2013 Light Gray"
        GalleryItem23.Caption = "Office 2010 Blue"
        GalleryItem23.Hint = "Office 2010 Blue"
        GalleryItem23.HoverImage = CType(resources.GetObject("GalleryItem8.HoverImage"), System.Drawing.Image)
        GalleryItem23.Image = CType(resources.GetObject("GalleryItem8.Image"), System.Drawing.Image)
        GalleryItem23.Tag = "Office 2010 Blue"
        GalleryItem24.Caption = "Office 2010 Black"
        GalleryItem24.Hint = "Office 2010 Black"
        GalleryItem24.HoverImage = CType(resources.GetObject("GalleryItem9.HoverImage"), System.Drawing.Image)
        GalleryItem24.Image = CType(resources.GetObject("GalleryItem9.Image"), System.Drawing.Image)
        GalleryItem24.Tag = "Office 2010 Black"
        GalleryItem25.Caption = "Office 2010 Silver"
        GalleryItem25.Hint = "Office 2010 Silver"
        GalleryItem25.HoverImage = CType(resources.GetObject("GalleryItem10.HoverImage"), System.Drawing.Image)
        GalleryItem25.Image = CType(resources.GetObject("GalleryItem10.Image"), System.Drawing.Image)
        GalleryItem25.Tag = "Office 2010 Silver"
        GalleryItem26.Caption = "Visual Studio 2013 Blue"
        GalleryItem26.Hint = "Visual Studio 2013 Blue"
        GalleryItem26.HoverImage = CType(resources.GetObject("GalleryItem11.HoverImage"), System.Drawing.Image)
        GalleryItem26.Image = CType(resources.GetObject("GalleryItem11.Image"), System.Drawing.Image)
        GalleryItem26.Tag = "Visual Studio 2013 Blue"
        GalleryItem27.Caption = "Visual Studio 2013 Dark"
        GalleryItem27.Hint = "Visual Studio 2013 Dark"
        GalleryItem27.HoverImage = CType(resources.GetObject("GalleryItem12.HoverImage"), System.Drawing.Image)
        GalleryItem27.Image = CType(resources.GetObject("GalleryItem12.Image"), System.Drawing.Image)
        GalleryItem27.Tag = "Visual Studio 2013 Dark"
        GalleryItem28.Caption = "Visual Studio 2013 Light"
        GalleryItem28.Hint = "Visual Studio 2013 Light"
        GalleryItem28.HoverImage = CType(resources.GetObject("GalleryItem13.HoverImage"), System.Drawing.Image)
        GalleryItem28.Image = CType(resources.GetObject("GalleryItem13.Image"), System.Drawing.Image)
        GalleryItem28.Tag = "Visual Studio 2013 Light"
        GalleryItem29.Caption = "Seven Classic"
        GalleryItem29.Hint = "Seven Classic"
        GalleryItem29.HoverImage = CType(resources.GetObject("GalleryItem14.HoverImage"), System.Drawing.Image)
        GalleryItem29.Image = CType(resources.GetObject("GalleryItem14.Image"), System.Drawing.Image)
        GalleryItem29.Tag = "Seven Classic"
        GalleryItem30.Caption = "Visual Studio 2010"
        GalleryItem30.Hint = "Visual Studio 2010"
        GalleryItem30.HoverImage = CType(resources.GetObject("GalleryItem15.HoverImage"), System.Drawing.Image)
        GalleryItem30.Image = CType(resources.GetObject("GalleryItem15.Image"), System.Drawing.Image)
        GalleryItem30.Tag = "VS2010"
        GalleryItemGroup70.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {GalleryItem16, GalleryItem17, GalleryItem18, GalleryItem19, GalleryItem20, GalleryItem21, GalleryItem22, GalleryItem23, GalleryItem24, GalleryItem25, GalleryItem26, GalleryItem27, GalleryItem28, GalleryItem29, GalleryItem30})
        GalleryItemGroup71.Caption = "Bonus Skins"
        GalleryItemGroup71.Visible = False
        GalleryItemGroup72.Caption = "Theme Skins"
        GalleryItemGroup72.Visible = False
        GalleryItemGroup73.Caption = "Custom Skins"
        GalleryItemGroup73.Visible = False
        Me.DashboardSkinsBarItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup70, GalleryItemGroup71, GalleryItemGroup72, GalleryItemGroup73})
        Me.DashboardSkinsBarItem1.Gallery.ImageSize = New System.Drawing.Size(32, 16)
        Me.DashboardSkinsBarItem1.Gallery.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        Me.DashboardSkinsBarItem1.Gallery.ItemImageLayout = DevExpress.Utils.Drawing.ImageLayoutMode.Squeeze
        Me.DashboardSkinsBarItem1.Gallery.ItemImageLocation = DevExpress.Utils.Locations.Right
        Me.DashboardSkinsBarItem1.Glyph = CType(resources.GetObject("DashboardSkinsBarItem1.Glyph"), System.Drawing.Image)
        Me.DashboardSkinsBarItem1.Id = 28
        Me.DashboardSkinsBarItem1.Name = "DashboardSkinsBarItem1"
        '
        'pivotToolsBar1
        '
        Me.PivotToolsBar1.Control = Me.DashboardDesigner1
        Me.PivotToolsBar1.DockCol = 19
        Me.PivotToolsBar1.DockRow = 0
        Me.PivotToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.PivotToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotInitialStateBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowTotalsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotShowGrandTotalsBarItem1)})
        Me.PivotToolsBar1.Visible = False
        '
        'editFilterBarItem1
        '
        Me.EditFilterBarItem1.Id = 29
        Me.EditFilterBarItem1.Name = "EditFilterBarItem1"
        '
        'clearFilterBarItem1
        '
        Me.ClearFilterBarItem1.Id = 30
        Me.ClearFilterBarItem1.Name = "ClearFilterBarItem1"
        '
        'ignoreMasterFiltersBarItem1
        '
        Me.IgnoreMasterFiltersBarItem1.Id = 31
        Me.IgnoreMasterFiltersBarItem1.Name = "IgnoreMasterFiltersBarItem1"
        '
        'showItemCaptionBarItem1
        '
        Me.ShowItemCaptionBarItem1.Id = 32
        Me.ShowItemCaptionBarItem1.Name = "ShowItemCaptionBarItem1"
        '
        'editItemNamesBarItem1
        '
        Me.EditItemNamesBarItem1.Id = 33
        Me.EditItemNamesBarItem1.Name = "EditItemNamesBarItem1"
        '
        'pivotInitialStateBarItem1
        '
        Me.PivotInitialStateBarItem1.Id = 34
        Me.PivotInitialStateBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PivotAutoExpandColumnBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PivotAutoExpandRowBarItem1)})
        Me.PivotInitialStateBarItem1.Name = "PivotInitialStateBarItem1"
        Me.PivotInitialStateBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'pivotAutoExpandColumnBarItem1
        '
        Me.PivotAutoExpandColumnBarItem1.Id = 35
        Me.PivotAutoExpandColumnBarItem1.Name = "PivotAutoExpandColumnBarItem1"
        '
        'pivotAutoExpandRowBarItem1
        '
        Me.PivotAutoExpandRowBarItem1.Id = 36
        Me.PivotAutoExpandRowBarItem1.Name = "PivotAutoExpandRowBarItem1"
        '
        'gridToolsBar1
        '
        Me.GridToolsBar1.Control = Me.DashboardDesigner1
        Me.GridToolsBar1.DockCol = 18
        Me.GridToolsBar1.DockRow = 0
        Me.GridToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.GridToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.GridHorizontalLinesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridVerticalLinesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridMergeCellsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridBandedRowsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridColumnHeadersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridWordWrapBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridAutoFitToContentsColumnWidthModeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GridAutoFitToGridColumnWidthModeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ManualGridColumnWidthModeBarItem1)})
        Me.GridToolsBar1.Visible = False
        '
        'masterFilterBarItem1
        '
        Me.MasterFilterBarItem1.Id = 37
        Me.MasterFilterBarItem1.Name = "MasterFilterBarItem1"
        '
        'multipleValuesMasterFilterBarItem1
        '
        Me.MultipleValuesMasterFilterBarItem1.Id = 38
        Me.MultipleValuesMasterFilterBarItem1.Name = "MultipleValuesMasterFilterBarItem1"
        '
        'drillDownBarItem1
        '
        Me.DrillDownBarItem1.Id = 39
        Me.DrillDownBarItem1.Name = "DrillDownBarItem1"
        '
        'crossDataSourceFilteringBarItem1
        '
        Me.CrossDataSourceFilteringBarItem1.Id = 40
        Me.CrossDataSourceFilteringBarItem1.Name = "CrossDataSourceFilteringBarItem1"
        '
        'gridHorizontalLinesBarItem1
        '
        Me.GridHorizontalLinesBarItem1.Id = 41
        Me.GridHorizontalLinesBarItem1.Name = "GridHorizontalLinesBarItem1"
        '
        'gridVerticalLinesBarItem1
        '
        Me.GridVerticalLinesBarItem1.Id = 42
        Me.GridVerticalLinesBarItem1.Name = "GridVerticalLinesBarItem1"
        '
        'gridMergeCellsBarItem1
        '
        Me.GridMergeCellsBarItem1.Id = 43
        Me.GridMergeCellsBarItem1.Name = "GridMergeCellsBarItem1"
        '
        'gridBandedRowsBarItem1
        '
        Me.GridBandedRowsBarItem1.Id = 44
        Me.GridBandedRowsBarItem1.Name = "GridBandedRowsBarItem1"
        '
        'gridColumnHeadersBarItem1
        '
        Me.GridColumnHeadersBarItem1.Id = 45
        Me.GridColumnHeadersBarItem1.Name = "GridColumnHeadersBarItem1"
        '
        'gridWordWrapBarItem1
        '
        Me.GridWordWrapBarItem1.Id = 163
        Me.GridWordWrapBarItem1.Name = "GridWordWrapBarItem1"
        '
        'gridAutoFitToContentsColumnWidthModeBarItem1
        '
        Me.GridAutoFitToContentsColumnWidthModeBarItem1.Id = 164
        Me.GridAutoFitToContentsColumnWidthModeBarItem1.Name = "GridAutoFitToContentsColumnWidthModeBarItem1"
        '
        'gridAutoFitToGridColumnWidthModeBarItem1
        '
        Me.GridAutoFitToGridColumnWidthModeBarItem1.Id = 165
        Me.GridAutoFitToGridColumnWidthModeBarItem1.Name = "GridAutoFitToGridColumnWidthModeBarItem1"
        '
        'manualGridColumnWidthModeBarItem1
        '
        Me.ManualGridColumnWidthModeBarItem1.Id = 166
        Me.ManualGridColumnWidthModeBarItem1.Name = "ManualGridColumnWidthModeBarItem1"
        '
        'chartToolsBar1
        '
        Me.ChartToolsBar1.Control = Me.DashboardDesigner1
        Me.ChartToolsBar1.DockCol = 17
        Me.ChartToolsBar1.DockRow = 0
        Me.ChartToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ChartToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartTargetDimensionsArgumentsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartTargetDimensionsSeriesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartRotateBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartXAxisSettingsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartYAxisSettingsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartShowLegendBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryChartLegendPositionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GalleryChartSeriesTypeItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseGlobalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseLocalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditActualColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ChartTargetDimensionsPointsBarItem1)})
        Me.ChartToolsBar1.Visible = False
        '
        'chartTargetDimensionsArgumentsBarItem1
        '
        Me.ChartTargetDimensionsArgumentsBarItem1.Id = 46
        Me.ChartTargetDimensionsArgumentsBarItem1.Name = "ChartTargetDimensionsArgumentsBarItem1"
        '
        'chartTargetDimensionsSeriesBarItem1
        '
        Me.ChartTargetDimensionsSeriesBarItem1.Id = 47
        Me.ChartTargetDimensionsSeriesBarItem1.Name = "ChartTargetDimensionsSeriesBarItem1"
        '
        'chartRotateBarItem1
        '
        Me.ChartRotateBarItem1.Id = 48
        Me.ChartRotateBarItem1.Name = "ChartRotateBarItem1"
        '
        'chartXAxisSettingsBarItem1
        '
        Me.ChartXAxisSettingsBarItem1.Id = 49
        Me.ChartXAxisSettingsBarItem1.Name = "ChartXAxisSettingsBarItem1"
        '
        'chartYAxisSettingsBarItem1
        '
        Me.ChartYAxisSettingsBarItem1.Id = 50
        Me.ChartYAxisSettingsBarItem1.Name = "ChartYAxisSettingsBarItem1"
        '
        'chartShowLegendBarItem1
        '
        Me.ChartShowLegendBarItem1.Id = 51
        Me.ChartShowLegendBarItem1.Name = "ChartShowLegendBarItem1"
        '
        'galleryChartLegendPositionItem1
        '
        Me.GalleryChartLegendPositionItem1.Gallery.ColumnCount = 3
        GalleryItemGroup74.Caption = "Inside Horizontal"
        GalleryItemGroup75.Caption = "Inside Vertical"
        GalleryItemGroup76.Caption = "Outside Horizontal"
        GalleryItemGroup77.Caption = "Outside Vertical"
        Me.GalleryChartLegendPositionItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup74, GalleryItemGroup75, GalleryItemGroup76, GalleryItemGroup77})
        Me.GalleryChartLegendPositionItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryChartLegendPositionItem1.Gallery.RowCount = 8
        Me.GalleryChartLegendPositionItem1.Id = 52
        Me.GalleryChartLegendPositionItem1.Name = "GalleryChartLegendPositionItem1"
        '
        'galleryChartSeriesTypeItem1
        '
        GalleryItemGroup78.Caption = "Bar"
        ChartSeriesTypeGalleryItem10.Hint = "Bar"
        ChartSeriesTypeGalleryItem10.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem1.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem10.SeriesTypeCaption = "Bar"
        ChartSeriesTypeGalleryItem11.Hint = "Stacked Bar"
        ChartSeriesTypeGalleryItem11.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem2.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem11.SeriesTypeCaption = "Stacked Bar"
        ChartSeriesTypeGalleryItem12.Hint = "Full-Stacked Bar"
        ChartSeriesTypeGalleryItem12.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem3.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem12.SeriesTypeCaption = "Full-Stacked Bar"
        GalleryItemGroup78.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem10, ChartSeriesTypeGalleryItem11, ChartSeriesTypeGalleryItem12})
        GalleryItemGroup79.Caption = "Point / Line"
        ChartSeriesTypeGalleryItem13.Hint = "Point"
        ChartSeriesTypeGalleryItem13.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem4.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem13.SeriesTypeCaption = "Point"
        ChartSeriesTypeGalleryItem14.Hint = "Line"
        ChartSeriesTypeGalleryItem14.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem5.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem14.SeriesTypeCaption = "Line"
        ChartSeriesTypeGalleryItem15.Hint = "Stacked Line"
        ChartSeriesTypeGalleryItem15.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem6.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem15.SeriesTypeCaption = "Stacked Line"
        ChartSeriesTypeGalleryItem16.Hint = "Full-Stacked Line"
        ChartSeriesTypeGalleryItem16.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem7.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem16.SeriesTypeCaption = "Full-Stacked Line"
        ChartSeriesTypeGalleryItem17.Hint = "Step Line"
        ChartSeriesTypeGalleryItem17.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem8.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem17.SeriesTypeCaption = "Step Line"
        ChartSeriesTypeGalleryItem18.Hint = "Spline"
        ChartSeriesTypeGalleryItem18.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem9.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem18.SeriesTypeCaption = "Spline"
        GalleryItemGroup79.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem13, ChartSeriesTypeGalleryItem14, ChartSeriesTypeGalleryItem15, ChartSeriesTypeGalleryItem16, ChartSeriesTypeGalleryItem17, ChartSeriesTypeGalleryItem18})
        GalleryItemGroup80.Caption = "Area"
        ChartSeriesTypeGalleryItem19.Hint = "Area"
        ChartSeriesTypeGalleryItem19.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem10.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem19.SeriesTypeCaption = "Area"
        ChartSeriesTypeGalleryItem20.Hint = "Stacked Area"
        ChartSeriesTypeGalleryItem20.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem11.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem20.SeriesTypeCaption = "Stacked Area"
        ChartSeriesTypeGalleryItem21.Hint = "Full-Stacked Area"
        ChartSeriesTypeGalleryItem21.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem12.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem21.SeriesTypeCaption = "Full-Stacked Area"
        ChartSeriesTypeGalleryItem22.Hint = "Step Area"
        ChartSeriesTypeGalleryItem22.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem13.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem22.SeriesTypeCaption = "Step Area"
        ChartSeriesTypeGalleryItem23.Hint = "Spline Area"
        ChartSeriesTypeGalleryItem23.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem14.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem23.SeriesTypeCaption = "Spline Area"
        ChartSeriesTypeGalleryItem24.Hint = "Stacked Spline Area"
        ChartSeriesTypeGalleryItem24.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem15.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem24.SeriesTypeCaption = "Stacked Spline Area"
        ChartSeriesTypeGalleryItem25.Hint = "Full-Stacked Spline Area"
        ChartSeriesTypeGalleryItem25.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem16.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem25.SeriesTypeCaption = "Full-Stacked Spline Area"
        GalleryItemGroup80.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem19, ChartSeriesTypeGalleryItem20, ChartSeriesTypeGalleryItem21, ChartSeriesTypeGalleryItem22, ChartSeriesTypeGalleryItem23, ChartSeriesTypeGalleryItem24, ChartSeriesTypeGalleryItem25})
        GalleryItemGroup81.Caption = "Range"
        ChartSeriesTypeGalleryItem26.Hint = "Range Bar Side-by-Side"
        ChartSeriesTypeGalleryItem26.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem17.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem26.SeriesTypeCaption = "Range Bar Side-by-Side"
        ChartSeriesTypeGalleryItem27.Hint = "Range Area"
        ChartSeriesTypeGalleryItem27.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem18.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem27.SeriesTypeCaption = "Range Area"
        GalleryItemGroup81.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem26, ChartSeriesTypeGalleryItem27})
        GalleryItemGroup82.Caption = "Bubble"
        ChartSeriesTypeGalleryItem28.Hint = "Bubble"
        ChartSeriesTypeGalleryItem28.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem19.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem28.SeriesTypeCaption = "Bubble"
        GalleryItemGroup82.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem28})
        GalleryItemGroup83.Caption = "Financial"
        ChartSeriesTypeGalleryItem29.Hint = "High-Low-Close"
        ChartSeriesTypeGalleryItem29.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem20.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem29.SeriesTypeCaption = "High-Low-Close"
        ChartSeriesTypeGalleryItem30.Hint = "Open-High-Low-Close (Candle Stick)"
        ChartSeriesTypeGalleryItem30.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem21.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem30.SeriesTypeCaption = "Open-High-Low-Close (Candle Stick)"
        ChartSeriesTypeGalleryItem31.Hint = "Open-High-Low-Close (Stock)"
        ChartSeriesTypeGalleryItem31.Image = CType(resources.GetObject("ChartSeriesTypeGalleryItem22.Image"), System.Drawing.Image)
        ChartSeriesTypeGalleryItem31.SeriesTypeCaption = "Open-High-Low-Close (Stock)"
        GalleryItemGroup83.Items.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItem() {ChartSeriesTypeGalleryItem29, ChartSeriesTypeGalleryItem30, ChartSeriesTypeGalleryItem31})
        Me.GalleryChartSeriesTypeItem1.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup78, GalleryItemGroup79, GalleryItemGroup80, GalleryItemGroup81, GalleryItemGroup82, GalleryItemGroup83})
        Me.GalleryChartSeriesTypeItem1.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.GalleryChartSeriesTypeItem1.Gallery.RowCount = 8
        Me.GalleryChartSeriesTypeItem1.Id = 53
        Me.GalleryChartSeriesTypeItem1.Name = "GalleryChartSeriesTypeItem1"
        '
        'useGlobalColorsBarItem1
        '
        Me.UseGlobalColorsBarItem1.Id = 167
        Me.UseGlobalColorsBarItem1.Name = "UseGlobalColorsBarItem1"
        '
        'useLocalColorsBarItem1
        '
        Me.UseLocalColorsBarItem1.Id = 168
        Me.UseLocalColorsBarItem1.Name = "UseLocalColorsBarItem1"
        '
        'editActualColorsBarItem1
        '
        Me.EditActualColorsBarItem1.Id = 169
        Me.EditActualColorsBarItem1.Name = "EditActualColorsBarItem1"
        '
        'piesToolsBar1
        '
        Me.PiesToolsBar1.Control = Me.DashboardDesigner1
        Me.PiesToolsBar1.DockCol = 16
        Me.PiesToolsBar1.DockRow = 0
        Me.PiesToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.PiesToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieTargetDimensionsArgumentsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieTargetDimensionsSeriesBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentAutoArrangeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInColumnsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInRowsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangementCountBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieTooltipsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieStylePieBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieStyleDonutBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieShowCaptionsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseGlobalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.UseLocalColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.EditActualColorsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieTargetDimensionsPointsBarItem1)})
        Me.PiesToolsBar1.Visible = False
        '
        'pieTargetDimensionsArgumentsBarItem1
        '
        Me.PieTargetDimensionsArgumentsBarItem1.Id = 54
        Me.PieTargetDimensionsArgumentsBarItem1.Name = "PieTargetDimensionsArgumentsBarItem1"
        '
        'pieTargetDimensionsSeriesBarItem1
        '
        Me.PieTargetDimensionsSeriesBarItem1.Id = 55
        Me.PieTargetDimensionsSeriesBarItem1.Name = "PieTargetDimensionsSeriesBarItem1"
        '
        'contentAutoArrangeBarItem1
        '
        Me.ContentAutoArrangeBarItem1.Id = 56
        Me.ContentAutoArrangeBarItem1.Name = "ContentAutoArrangeBarItem1"
        '
        'contentArrangeInColumnsBarItem1
        '
        Me.ContentArrangeInColumnsBarItem1.Id = 57
        Me.ContentArrangeInColumnsBarItem1.Name = "ContentArrangeInColumnsBarItem1"
        '
        'contentArrangeInRowsBarItem1
        '
        Me.ContentArrangeInRowsBarItem1.Id = 58
        Me.ContentArrangeInRowsBarItem1.Name = "ContentArrangeInRowsBarItem1"
        '
        'contentArrangementCountBarItem1
        '
        Me.ContentArrangementCountBarItem1.Edit = Me.RepositoryItemSpinEdit1
        Me.ContentArrangementCountBarItem1.Id = 59
        Me.ContentArrangementCountBarItem1.Name = "ContentArrangementCountBarItem1"
        '
        'repositoryItemSpinEdit1
        '
        Me.RepositoryItemSpinEdit1.AutoHeight = False
        Me.RepositoryItemSpinEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemSpinEdit1.IsFloatValue = False
        Me.RepositoryItemSpinEdit1.Mask.EditMask = "N00"
        Me.RepositoryItemSpinEdit1.MaxValue = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.RepositoryItemSpinEdit1.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RepositoryItemSpinEdit1.Name = "RepositoryItemSpinEdit1"
        '
        'pieLabelsDataLabelsBarItem1
        '
        Me.PieLabelsDataLabelsBarItem1.Id = 60
        Me.PieLabelsDataLabelsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentAndValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsValueAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1)})
        Me.PieLabelsDataLabelsBarItem1.Name = "PieLabelsDataLabelsBarItem1"
        Me.PieLabelsDataLabelsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'pieLabelsDataLabelsNoneBarItem1
        '
        Me.PieLabelsDataLabelsNoneBarItem1.Id = 61
        Me.PieLabelsDataLabelsNoneBarItem1.Name = "PieLabelsDataLabelsNoneBarItem1"
        '
        'pieLabelsDataLabelArgumentBarItem1
        '
        Me.PieLabelsDataLabelArgumentBarItem1.Id = 62
        Me.PieLabelsDataLabelArgumentBarItem1.Name = "PieLabelsDataLabelArgumentBarItem1"
        '
        'pieLabelsDataLabelsValueBarItem1
        '
        Me.PieLabelsDataLabelsValueBarItem1.Id = 63
        Me.PieLabelsDataLabelsValueBarItem1.Name = "PieLabelsDataLabelsValueBarItem1"
        '
        'pieLabelsDataLabelsArgumentAndValueBarItem1
        '
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1.Id = 64
        Me.PieLabelsDataLabelsArgumentAndValueBarItem1.Name = "PieLabelsDataLabelsArgumentAndValueBarItem1"
        '
        'pieLabelsDataLabelsPercentBarItem1
        '
        Me.PieLabelsDataLabelsPercentBarItem1.Id = 65
        Me.PieLabelsDataLabelsPercentBarItem1.Name = "PieLabelsDataLabelsPercentBarItem1"
        '
        'pieLabelsDataLabelsValueAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsValueAndPercentBarItem1.Id = 66
        Me.PieLabelsDataLabelsValueAndPercentBarItem1.Name = "PieLabelsDataLabelsValueAndPercentBarItem1"
        '
        'pieLabelsDataLabelsArgumentAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1.Id = 67
        Me.PieLabelsDataLabelsArgumentAndPercentBarItem1.Name = "PieLabelsDataLabelsArgumentAndPercentBarItem1"
        '
        'pieLabelsDataLabelsArgumentValueAndPercentBarItem1
        '
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1.Id = 68
        Me.PieLabelsDataLabelsArgumentValueAndPercentBarItem1.Name = "PieLabelsDataLabelsArgumentValueAndPercentBarItem1"
        '
        'pieTooltipsBarItem1
        '
        Me.PieTooltipsBarItem1.Id = 69
        Me.PieTooltipsBarItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsNoneBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentAndValueBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsValueAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentAndPercentBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1)})
        Me.PieTooltipsBarItem1.Name = "PieTooltipsBarItem1"
        Me.PieTooltipsBarItem1.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu
        '
        'pieLabelsTooltipsNoneBarItem1
        '
        Me.PieLabelsTooltipsNoneBarItem1.Id = 70
        Me.PieLabelsTooltipsNoneBarItem1.Name = "PieLabelsTooltipsNoneBarItem1"
        '
        'pieLabelsTooltipsArgumentBarItem1
        '
        Me.PieLabelsTooltipsArgumentBarItem1.Id = 71
        Me.PieLabelsTooltipsArgumentBarItem1.Name = "PieLabelsTooltipsArgumentBarItem1"
        '
        'pieLabelsTooltipsValueBarItem1
        '
        Me.PieLabelsTooltipsValueBarItem1.Id = 72
        Me.PieLabelsTooltipsValueBarItem1.Name = "PieLabelsTooltipsValueBarItem1"
        '
        'pieLabelsTooltipsArgumentAndValueBarItem1
        '
        Me.PieLabelsTooltipsArgumentAndValueBarItem1.Id = 73
        Me.PieLabelsTooltipsArgumentAndValueBarItem1.Name = "PieLabelsTooltipsArgumentAndValueBarItem1"
        '
        'pieLabelsTooltipsPercentBarItem1
        '
        Me.PieLabelsTooltipsPercentBarItem1.Id = 74
        Me.PieLabelsTooltipsPercentBarItem1.Name = "PieLabelsTooltipsPercentBarItem1"
        '
        'pieLabelsTooltipsValueAndPercentBarItem1
        '
        Me.PieLabelsTooltipsValueAndPercentBarItem1.Id = 75
        Me.PieLabelsTooltipsValueAndPercentBarItem1.Name = "PieLabelsTooltipsValueAndPercentBarItem1"
        '
        'pieLabelsTooltipsArgumentAndPercentBarItem1
        '
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1.Id = 76
        Me.PieLabelsTooltipsArgumentAndPercentBarItem1.Name = "PieLabelsTooltipsArgumentAndPercentBarItem1"
        '
        'pieLabelsTooltipsArgumentValueAndPercentBarItem1
        '
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1.Id = 77
        Me.PieLabelsTooltipsArgumentValueAndPercentBarItem1.Name = "PieLabelsTooltipsArgumentValueAndPercentBarItem1"
        '
        'pieStylePieBarItem1
        '
        Me.PieStylePieBarItem1.Id = 78
        Me.PieStylePieBarItem1.Name = "PieStylePieBarItem1"
        '
        'pieStyleDonutBarItem1
        '
        Me.PieStyleDonutBarItem1.Id = 79
        Me.PieStyleDonutBarItem1.Name = "PieStyleDonutBarItem1"
        '
        'pieShowCaptionsBarItem1
        '
        Me.PieShowCaptionsBarItem1.Id = 80
        Me.PieShowCaptionsBarItem1.Name = "PieShowCaptionsBarItem1"
        '
        'gaugesToolsBar1
        '
        Me.GaugesToolsBar1.Control = Me.DashboardDesigner1
        Me.GaugesToolsBar1.DockCol = 15
        Me.GaugesToolsBar1.DockRow = 0
        Me.GaugesToolsBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.GaugesToolsBar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ClearFilterBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.MasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.MultipleValuesMasterFilterBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DrillDownBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.CrossDataSourceFilteringBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.IgnoreMasterFiltersBarItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ShowItemCaptionBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.EditItemNamesBarItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentAutoArrangeBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInColumnsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangeInRowsBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ContentArrangementCountBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleFullCircularBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleHalfCircularBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleLeftQuarterCircularBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleRightQuarterCircularBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleThreeForthCircularBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleLinearHorizontalBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeStyleLinearVerticalBarItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.GaugeShowCaptionsBarItem1)})
        Me.GaugesToolsBar1.Visible = False
        '
        'gaugeStyleFullCircularBarItem1
        '
        Me.GaugeStyleFullCircularBarItem1.Id = 81
        Me.GaugeStyleFullCircularBarItem1.Name = "GaugeStyleFullCircularBarItem1"
        '
        'gaugeStyleHalfCircularBarItem1
        '
        Me.GaugeStyleHalfCircularBarItem1.Id = 82
        Me.GaugeStyleHalfCircularBarItem1.Name = "GaugeStyleHalfCircularBarItem1"
        '
        'gaugeStyleLeftQuarterCircularBarItem1
        '
        Me.GaugeStyleLeftQuarterCircularBarItem1.Id = 83
        Me.GaugeStyleLeftQuarterCircularBarItem1.Name = "GaugeStyleLeftQuarterCircularBarItem1"
        '
        'gaugeStyleRightQuarterCircularBarItem1
        '
        Me.GaugeStyleRightQuarterCircularBarItem1.Id = 84
    End Sub

End Class
