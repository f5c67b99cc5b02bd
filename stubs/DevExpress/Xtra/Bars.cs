// Stand-in for the vendor's toolbars and menus (DevExpress.XtraBars, .Ribbon galleries, .Alerter):
// a BarManager turns its bars into Windows Forms tool strips on its form; clicking an item raises
// ItemClick. The alert control shows a small notification window.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    /// <summary>
    /// Imitates the DevExpress bar, gallery and alert classes with plain Windows Forms controls.
    /// BarManager.EndInit first hooks each item in Items so that its ItemClick is raised again on
    /// the manager. It then builds one ToolStrip per bar, working from the highest DockRow down.
    /// The bar set as MainMenu becomes a MenuStrip. Each strip goes into the first dock control on
    /// its side, or onto Form when there is none. AlertControl.Show opens a plain topmost window
    /// that closes when clicked or after AutoFormDelay.
    /// </summary>
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarLinkUserDefines { None, Caption, PaintStyle, Glyph, Width, KeyTip }
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    /// <summary>A command of a bar or menu.</summary>
    public class BarItem : Component
    {
        public string Caption { get; set; }
        public string Name { get; set; }
        public int Id { get; set; }
        public string Hint { get; set; }
        public object Tag { get; set; }
        public bool Enabled { get; set; } = true;
        public BarItemVisibility Visibility { get; set; }
        public Image Glyph { get; set; }
        public Image LargeGlyph { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public Ribbon.RibbonItemStyles RibbonStyle { get; set; }
        public BarManager Manager { get; set; }
        public event ItemClickEventHandler ItemClick;
        public void PerformClick() { ItemClick?.Invoke(this, new ItemClickEventArgs(this, null)); }
        /// <summary>
        /// The strip item copies Caption, Enabled, Hint and Glyph once and ignores Visibility, so
        /// later changes never reach it; in DevExpress, links follow their item's changes and items
        /// set to Never are hidden.
        /// </summary>
        internal virtual ToolStripItem CreateStripItem()
        {
            var b = new ToolStripButton(Caption ?? Name) { Enabled = Enabled, ToolTipText = Hint, Image = Glyph, Tag = this };
            b.Click += (s, e) => PerformClick();
            return b;
        }
    }

    public class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Manager = manager; Caption = caption; manager?.Items.Add(this); }
        public BarButtonStyle ButtonStyle { get; set; }
    }
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }

    /// <summary>
    /// Checked is never toggled by a click in this stub, whereas clicking a DevExpress BarCheckItem
    /// toggles it.
    /// </summary>
    public class BarCheckItem : BarItem { public bool Checked { get; set; } }
    public class BarStaticItem : BarItem { }
    public class BarEditItem : BarItem { public object EditValue { get; set; } public XtraEditors.Repository.RepositoryItem Edit { get; set; } public int Width { get; set; } }

    /// <summary>A link of an item into a bar or menu.</summary>
    public class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public string Caption { get { return Item.Caption; } }
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public LinkPersistInfo(BarLinkUserDefines userDefines, BarItem item, BarItemPaintStyle paintStyle) { Item = item; PaintStyle = paintStyle; }
        /// <summary>
        /// userDefines, caption, visible, enabled, width and glyph are dropped here, whereas
        /// DevExpress keeps them as the link's own settings.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefines, BarItem item, string caption, bool beginGroup, bool visible, bool enabled, int width, Image glyph, BarItemPaintStyle paintStyle) { Item = item; BeginGroup = beginGroup; PaintStyle = paintStyle; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public BarItemPaintStyle PaintStyle { get; }
    }

    public class LinksInfo : List<LinkPersistInfo>
    {
        public new void AddRange(IEnumerable<LinkPersistInfo> links) { base.AddRange(links); }
    }

    public class BarItemLinkCollection : List<BarItemLink> { }

    /// <summary>A bar item showing a gallery of items in groups.</summary>
    public class RibbonGalleryBarItem : BarItem { public Ribbon.BaseGallery Gallery { get; } = new Ribbon.BaseGallery(); }

    /// <summary>A menu item that opens the items linked into it.</summary>

    public class BarSubItem : BarItem
    {
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        /// <summary>
        /// A new list is built on every read, so adding to it changes nothing, unlike DevExpress's
        /// live ItemLinks collection.
        /// </summary>
        public BarItemLinkCollection ItemLinks { get { var c = new BarItemLinkCollection(); c.AddRange(LinksPersistInfo.Select(l => new BarItemLink(l.Item) { BeginGroup = l.BeginGroup })); return c; } }
        public void AddItem(BarItem item) { LinksPersistInfo.Add(new LinkPersistInfo(item)); }
        internal override ToolStripItem CreateStripItem()
        {
            var d = new ToolStripDropDownButton(Caption ?? Name) { Enabled = Enabled, Tag = this };
            foreach (LinkPersistInfo l in LinksPersistInfo)
            {
                if (l.BeginGroup && d.DropDownItems.Count > 0) d.DropDownItems.Add(new ToolStripSeparator());
                ToolStripItem sub = l.Item is BarSubItem ? ((BarSubItem)l.Item).CreateMenuItem() : l.Item.CreateStripItem();
                d.DropDownItems.Add(sub);
            }
            return d;
        }
        internal ToolStripMenuItem CreateMenuItem()
        {
            var m = new ToolStripMenuItem(Caption ?? Name) { Enabled = Enabled, Tag = this };
            foreach (LinkPersistInfo l in LinksPersistInfo)
                m.DropDownItems.Add(l.Item is BarSubItem s ? s.CreateMenuItem() : MenuItemFor(l.Item));
            return m;
        }
        private static ToolStripItem MenuItemFor(BarItem item)
        {
            var m = new ToolStripMenuItem(item.Caption ?? item.Name) { Enabled = item.Enabled, Image = item.Glyph, Tag = item };
            m.Click += (s, e) => item.PerformClick();
            return m;
        }
    }

    public class PopupMenu : Component, ISupportInitialize
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public BarManager Manager { get; set; }
        public string Name { get; set; }
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public void ShowPopup(Point p)
        {
            var menu = new ContextMenuStrip();
            // The popup ignores BeginGroup, Enabled, glyphs and nested BarSubItem menus, all of
            // which DevExpress shows.
            foreach (LinkPersistInfo l in LinksPersistInfo) { var item = l.Item; var m = new ToolStripMenuItem(item.Caption ?? item.Name); m.Click += (s, e) => item.PerformClick(); menu.Items.Add(m); }
            menu.Show(p);
        }
    }

    public class OptionsBar
    {
        public bool MultiLine { get; set; }
        public bool UseWholeRow { get; set; }
        public bool DrawDragBorder { get; set; } = true;
        public bool AllowQuickCustomization { get; set; } = true;
    }

    /// <summary>A toolbar: the items linked into it, docked on a side of the manager's form.</summary>
    public class Bar : Component
    {
        public Bar() { }
        public Bar(BarManager manager) { Manager = manager; }
        public BarManager Manager { get; set; }
        public string BarName { get; set; }
        public string Text { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; } = BarDockStyle.Top;
        public bool Visible { get; set; } = true;
        public Control Control { get; set; }
        public OptionsBar OptionsBar { get; } = new OptionsBar();
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemLinkCollection ItemLinks { get { var c = new BarItemLinkCollection(); c.AddRange(LinksPersistInfo.Select(l => new BarItemLink(l.Item) { BeginGroup = l.BeginGroup })); return c; } }
        public void AddItem(BarItem item) { LinksPersistInfo.Add(new LinkPersistInfo(item)); }

        internal ToolStrip CreateStrip()
        {
            ToolStrip strip = Manager != null && Manager.MainMenu == this ? new MenuStrip() : new ToolStrip();
            strip.Text = Text; strip.Visible = Visible;
            foreach (LinkPersistInfo l in LinksPersistInfo)
            {
                if (l.BeginGroup && strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                ToolStripItem item = strip is MenuStrip && l.Item is BarSubItem s ? s.CreateMenuItem() : l.Item.CreateStripItem();
                strip.Items.Add(item);
            }
            return strip;
        }
    }

    public class Bars : List<Bar>
    {
        public new void AddRange(IEnumerable<Bar> bars) { base.AddRange(bars); }
    }
    public class BarItems : List<BarItem>
    {
        public new void AddRange(IEnumerable<BarItem> items) { base.AddRange(items); }
    }

    /// <summary>The area on a side of the form where the docked bars appear.</summary>
    public class BarDockControl : Panel
    {
        public BarDockControl() { AutoSize = true; AutoSizeMode = AutoSizeMode.GrowAndShrink; }
        public BarManager Manager { get; set; }
    }

    public class BarDockControls : List<BarDockControl> { }

    public class BarAndDockingControllerPropertiesBar { public Size DefaultGlyphSize { get; set; } public Size DefaultLargeGlyphSize { get; set; } }
    public class BarAndDockingController : Component, ISupportInitialize
    {
        public BarAndDockingController() { }
        public BarAndDockingController(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public BarAndDockingControllerPropertiesBar PropertiesBar { get; } = new BarAndDockingControllerPropertiesBar();
    }

    /// <summary>Owns the bars and items of a form; puts the bars on the form when initialized.</summary>
    public class BarManager : Component, ISupportInitialize
    {
        public BarManager() { }
        public BarManager(IContainer container) { container?.Add(this); }
        public Control Form { get; set; }
        public Bars Bars { get; } = new Bars();
        public BarItems Items { get; } = new BarItems();
        public BarDockControls DockControls { get; } = new BarDockControls();
        public XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new XtraEditors.Repository.RepositoryItemCollection();
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public int MaxItemId { get; set; }
        public BarAndDockingController Controller { get; set; }
        public object Images { get; set; }
        public object LargeImages { get; set; }
        public bool AllowCustomization { get; set; } = true;
        public event ItemClickEventHandler ItemClick;

        public void BeginInit() { }

        /// <summary>Shows each bar as a tool strip in the dock control of its side.</summary>
        public void EndInit()
        {
            foreach (BarItem item in Items) { item.Manager = this; item.ItemClick -= Forward; item.ItemClick += Forward; }
            foreach (Bar bar in Bars.OrderByDescending(b => b.DockRow))
            {
                bar.Manager = this;
                ToolStrip strip = bar.CreateStrip();
                // Left, Right, None and Standalone bars all land at the top here, whereas
                // DevExpress places them by their own dock style.
                strip.Dock = bar.DockStyle == BarDockStyle.Bottom ? DockStyle.Bottom : DockStyle.Top;
                BarDockControl dock = DockControls.FirstOrDefault(d => d.Dock == strip.Dock);
                if (dock != null) dock.Controls.Add(strip);
                else Form?.Controls.Add(strip);
            }
        }

        private void Forward(object sender, ItemClickEventArgs e) { ItemClick?.Invoke(this, e); }
    }
}

namespace DevExpress.XtraBars.Ribbon
{
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }

    public class GalleryItem
    {
        public GalleryItem() { }
        public GalleryItem(Image image, string caption, string description) { Image = image; Caption = caption; Description = description; }
        public string Caption { get; set; }
        public string Description { get; set; }
        public string Hint { get; set; }
        public Image Image { get; set; }
        public Image HoverImage { get; set; }
        public object Tag { get; set; }
        public bool Checked { get; set; }
        public object Value { get; set; }
    }

    public class GalleryItemCollection : List<GalleryItem>
    {
        public new void AddRange(IEnumerable<GalleryItem> items) { base.AddRange(items); }
    }

    public class GalleryItemGroup
    {
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public GalleryItemCollection Items { get; } = new GalleryItemCollection();
    }

    public class GalleryItemGroupCollection : List<GalleryItemGroup>
    {
        public new void AddRange(IEnumerable<GalleryItemGroup> groups) { base.AddRange(groups); }
    }

    /// <summary>The items of a gallery, in groups; the layout settings are held.</summary>
    public class BaseGallery
    {
        public GalleryItemGroupCollection Groups { get; } = new GalleryItemGroupCollection();
        public Size ImageSize { get; set; }
        public int RowCount { get; set; }
        public int ColumnCount { get; set; }
        public bool FixedHoverImageSize { get; set; }
        public bool AllowHoverImages { get; set; }
        public Utils.Locations ItemImageLocation { get; set; }
        public Utils.Drawing.ImageLayoutMode ItemImageLayout { get; set; }
        public Gallery.ItemCheckMode ItemCheckMode { get; set; }
    }
}

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    public enum ItemCheckMode { None, SingleCheck, SingleRadio, Multiple, SingleRadioInGroup, SingleCheckInGroup }
}

namespace DevExpress.XtraBars.Alerter
{
    /// <summary>What an alert shows, and what it stands for.</summary>
    public class AlertInfo
    {
        public AlertInfo(string caption, string text) { Caption = caption; Text = text; }
        public AlertInfo(string caption, string text, string hotTrackedText, Image image, object tag) : this(caption, text) { HotTrackedText = hotTrackedText; Image = image; Tag = tag; }
        public string Caption { get; set; }
        public string Text { get; set; }
        public string HotTrackedText { get; set; }
        public Image Image { get; set; }
        public object Tag { get; set; }
    }

    public class AlertClickEventArgs : EventArgs
    {
        public AlertClickEventArgs(AlertInfo info, Form alertForm) { Info = info; AlertForm = alertForm; }
        public AlertInfo Info { get; }
        public Form AlertForm { get; }
    }
    public delegate void AlertClickEventHandler(object sender, AlertClickEventArgs e);

    /// <summary>Shows alerts as small windows at the bottom right of the screen; a click raises AlertClick.</summary>
    public class AlertControl : Component
    {
        public AlertControl() { }
        public AlertControl(IContainer container) { container?.Add(this); }
        public bool AllowHtmlText { get; set; }
        public bool AllowHotTrack { get; set; }
        public int AutoFormDelay { get; set; } = 7000;
        public event AlertClickEventHandler AlertClick;

        public void Show(Form owner, string caption, string text) { Show(owner, new AlertInfo(caption, text)); }
        public void Show(Form owner, AlertInfo info)
        {
            var form = new Form { FormBorderStyle = FormBorderStyle.FixedToolWindow, ShowInTaskbar = false, TopMost = true, Text = info.Caption, Size = new Size(300, 120), StartPosition = FormStartPosition.Manual };
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            form.Location = new Point(area.Right - form.Width - 10, area.Bottom - form.Height - 10);
            // AllowHtmlText is ignored, so any markup shows as raw text, whereas DevExpress
            // formats it when that option is on.
            var label = new Label { Dock = DockStyle.Fill, Text = info.Text + (string.IsNullOrEmpty(info.HotTrackedText) ? "" : Environment.NewLine + info.HotTrackedText), Cursor = Cursors.Hand };
            label.Click += (s, e) => { AlertClick?.Invoke(this, new AlertClickEventArgs(info, form)); form.Close(); };
            form.Controls.Add(label);
            var timer = new Timer { Interval = Math.Max(1000, AutoFormDelay) };
            timer.Tick += (s, e) => { timer.Stop(); form.Close(); };
            form.FormClosed += (s, e) => timer.Dispose();
            if (owner != null && !owner.IsDisposed) form.Show(owner); else form.Show();
            timer.Start();
        }
    }
}
