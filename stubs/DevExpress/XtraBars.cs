// Stand-in for DevExpress.XtraBars and DevExpress.XtraBars.Ribbon (DevExpress WinForms bars and ribbon):
// bar items raise ItemClick; a RibbonControl shows its pages as tabs, its groups as boxes and its item
// links as buttons; BarManager bars and popup menus show their links as tool strips and menus.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarCanDockStyle { None = 0, Floating = 1, Left = 2, Top = 4, Right = 8, Bottom = 16, Standalone = 32, All = 63 }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarItemLinkAlignment { Default, Left, Right, Near, Far }
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    [Flags] public enum BarLinkUserDefines { None = 0, Caption = 1, Glyph = 2, PaintStyle = 4, Width = 8, KeyTip = 16 }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItemImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
        public int ImageIndex { get; set; } = -1;
        public int LargeImageIndex { get; set; } = -1;
        public DefaultBoolean AllowGlyphSkinning { get; set; } = DefaultBoolean.Default;
    }

    /// <summary>A command of a bar, menu or ribbon; PerformClick raises ItemClick.</summary>
    public class BarItem : Component
    {
        private string caption = "";
        private bool enabled = true;
        private BarItemVisibility visibility;

        internal event EventHandler Changed;

        public string Caption { get => caption; set { caption = value ?? ""; OnChanged(); } }
        public string Name { get; set; } = "";
        public int Id { get; set; }
        public string Description { get; set; } = "";
        public bool Enabled { get => enabled; set { enabled = value; OnChanged(); } }
        public BarItemVisibility Visibility { get => visibility; set { visibility = value; OnChanged(); } }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public int ImageIndex { get => ImageOptions.ImageIndex; set => ImageOptions.ImageIndex = value; }
        public int LargeImageIndex { get => ImageOptions.LargeImageIndex; set => ImageOptions.LargeImageIndex = value; }
        public SuperToolTip SuperTip { get; set; }
        public DevExpress.XtraBars.Ribbon.RibbonItemStyles RibbonStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }

        public event ItemClickEventHandler ItemClick;

        /// <summary>
        /// IsShown hides only items set to Never, so items set to OnlyInCustomizing still appear at
        /// runtime in this stub, whereas DevExpress hides them outside customization.
        /// </summary>
        internal bool IsShown => visibility != BarItemVisibility.Never;

        protected void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        /// <summary>Raises ItemClick, as a click on one of the item's links does.</summary>
        public void PerformClick() => PerformClick(null);

        internal virtual void PerformClick(BarItemLink link)
        {
            if (!enabled) return;
            ItemClick?.Invoke(this, new ItemClickEventArgs(this, link));
        }
    }

    public class BarButtonItem : BarItem
    {
    }

    public class BarStaticItem : BarItem { }

    public class BarSubItem : BarItem
    {
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();

        internal IEnumerable<BarItemLink> Links()
        {
            foreach (BarItemLink l in ItemLinks) yield return l;
            foreach (LinkPersistInfo i in LinksPersistInfo) yield return i.ToLink();
        }
    }

    /// <summary>One appearance of an item in a bar, group or menu.</summary>
    public class BarItemLink
    {
        internal BarItemLink(BarItem item, bool beginGroup, string caption)
        {
            Item = item;
            BeginGroup = beginGroup;
            UserCaption = caption;
        }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        internal string UserCaption { get; }
        public string Caption => string.IsNullOrEmpty(UserCaption) ? Item.Caption : UserCaption;
    }

    public class BarItemLinkCollection : CollectionBase
    {
        internal event EventHandler Changed;
        public BarItemLink this[int index] => (BarItemLink)List[index];
        public BarItemLink Add(BarItem item) => Add(item, false);
        public BarItemLink Add(BarItem item, bool beginGroup)
        {
            var link = new BarItemLink(item, beginGroup, null);
            List.Add(link);
            item.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
            Changed?.Invoke(this, EventArgs.Empty);
            return link;
        }
        protected override void OnClearComplete() => Changed?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>A designer-saved link of a bar or sub menu (item, optional caption, group start).</summary>
    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption)
        {
            Item = item;
            UserDefine = userDefine;
            UserCaption = caption;
        }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public BarLinkUserDefines UserDefine { get; }
        public string UserCaption { get; }
        internal BarItemLink ToLink() => new BarItemLink(Item, BeginGroup, (UserDefine & BarLinkUserDefines.Caption) != 0 ? UserCaption : null);
    }

    public class LinksInfo : CollectionBase
    {
        public LinkPersistInfo this[int index] => (LinkPersistInfo)List[index];
        public int Add(LinkPersistInfo info) => List.Add(info);
        public void AddRange(LinkPersistInfo[] infos) { foreach (var i in infos) List.Add(i); }
    }

    public class BarItems : CollectionBase
    {
        public BarItem this[int index] => (BarItem)List[index];
        public int Add(BarItem item) => List.Add(item);
        public void AddRange(BarItem[] items) { foreach (var i in items) if (!List.Contains(i)) List.Add(i); }
        public bool Contains(BarItem item) => List.Contains(item);
    }

    /// <summary>Builds WinForms menu/tool strip items for bar item links.</summary>
    internal static class BarRender
    {
        internal static ToolStripItem MenuItem(BarItemLink link)
        {
            var item = link.Item;
            if (item is BarStaticItem) return new ToolStripLabel(link.Caption);
            var mi = new ToolStripMenuItem(link.Caption) { Enabled = item.Enabled, Image = item.ImageOptions.Image, ToolTipText = item.SuperTip?.ToString() };
            if (item is BarSubItem sub)
            {
                foreach (var child in sub.Links()) if (child.Item.IsShown) mi.DropDownItems.Add(MenuItem(child));
                return mi;
            }
            mi.Click += (s, e) => item.PerformClick(link);
            return mi;
        }

        internal static void Fill(ToolStripItemCollection target, IEnumerable<BarItemLink> links)
        {
            foreach (var link in links)
            {
                if (!link.Item.IsShown) continue;
                if (link.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(MenuItem(link));
            }
        }
    }

    public class OptionsBar
    {
        public bool AllowQuickCustomization { get; set; } = true;
        public bool DrawDragBorder { get; set; } = true;
        public bool MultiLine { get; set; }
        public bool UseWholeRow { get; set; }
    }

    public class Bar
    {
        public string BarName { get; set; } = "";
        public string Text { get; set; } = "";
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; } = BarCanDockStyle.All;
        public OptionsBar OptionsBar { get; } = new OptionsBar();
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();

        internal IEnumerable<BarItemLink> Links()
        {
            foreach (LinkPersistInfo i in LinksPersistInfo) yield return i.ToLink();
        }
    }

    public class Bars : CollectionBase
    {
        public Bar this[int index] => (Bar)List[index];
        public int Add(Bar bar) => List.Add(bar);
        public void AddRange(Bar[] bars) { foreach (var b in bars) List.Add(b); }
    }

    /// <summary>An edge area of a form where a BarManager puts its bars.</summary>
    public class BarDockControl : Panel
    {
        public BarDockControl() { AutoSize = true; AutoSizeMode = AutoSizeMode.GrowAndShrink; }
    }

    public class BarDockControls : CollectionBase
    {
        public BarDockControl this[int index] => (BarDockControl)List[index];
        public int Add(BarDockControl control) => List.Add(control);
    }

    /// <summary>Bars of a form: on EndInit each bar becomes a tool strip in the dock control of its edge.</summary>
    public class BarManager : Component, ISupportInitialize
    {
        public BarManager() { }
        public BarManager(IContainer container) { container?.Add(this); }

        public Bars Bars { get; } = new Bars();
        public BarDockControls DockControls { get; } = new BarDockControls();
        public BarItems Items { get; } = new BarItems();
        public Control Form { get; set; }
        public object Images { get; set; }
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public int MaxItemId { get; set; }

        public void BeginInit() { }

        /// <summary>
        /// Each bar is rendered once, here; later changes to items, captions or links do not reach
        /// the tool strips, unlike DevExpress, which updates bars as their items change.
        /// </summary>
        public void EndInit()
        {
            foreach (Bar bar in Bars)
            {
                BarDockControl host = null;
                // Only Top, Bottom, Left and Right bars can find a host; a Floating or Standalone
                // bar, or one whose edge has no dock control, is skipped rather than shown as
                // DevExpress would show it.
                foreach (BarDockControl dc in DockControls)
                    if ((bar.DockStyle == BarDockStyle.Top && dc.Dock == DockStyle.Top) || (bar.DockStyle == BarDockStyle.Bottom && dc.Dock == DockStyle.Bottom)
                        || (bar.DockStyle == BarDockStyle.Left && dc.Dock == DockStyle.Left) || (bar.DockStyle == BarDockStyle.Right && dc.Dock == DockStyle.Right))
                        host = dc;
                if (host == null) continue;
                ToolStrip strip = bar == MainMenu ? new MenuStrip() : bar == StatusBar ? new StatusStrip() : new ToolStrip();
                // Every strip docks to the top of its host, so a bar on a left or right edge runs
                // horizontally instead of vertically as in DevExpress.
                strip.Dock = DockStyle.Top;
                strip.Text = bar.Text;
                BarRender.Fill(strip.Items, bar.Links());
                host.Controls.Add(strip);
            }
        }
    }

    /// <summary>A context menu of bar items (the ribbon's application menu).</summary>
    public class PopupMenu : Component, ISupportInitialize
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) { container?.Add(this); }

        public string Name { get; set; } = "";
        public DevExpress.XtraBars.Ribbon.RibbonControl Ribbon { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();

        public void ShowPopup(Point screenPoint)
        {
            var menu = new ContextMenuStrip();
            var links = new List<BarItemLink>();
            foreach (BarItemLink l in ItemLinks) links.Add(l);
            BarRender.Fill(menu.Items, links);
            menu.Show(screenPoint);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraBars.Ribbon
{
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }

    public class RibbonPageGroup : Component
    {
        private bool visible = true;
        private bool enabled = true;
        private string text = "";
        internal event EventHandler Changed;

        public RibbonPageGroup() { ItemLinks.Changed += (s, e) => OnChanged(); }

        public string Name { get; set; } = "";
        public string Text { get => text; set { text = value ?? ""; OnChanged(); } }
        public bool Visible { get => visible; set { visible = value; OnChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; OnChanged(); } }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();

        private void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
    }

    public class RibbonPageGroupCollection : CollectionBase
    {
        internal event EventHandler Changed;
        public RibbonPageGroup this[int index] => (RibbonPageGroup)List[index];
        public int Add(RibbonPageGroup group) { int i = List.Add(group); Hook(group); return i; }
        public void AddRange(RibbonPageGroup[] groups) { foreach (var g in groups) { List.Add(g); Hook(g); } }
        private void Hook(RibbonPageGroup g) { g.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty); Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class RibbonPage : Component
    {
        private string text = "";
        private bool visible = true;
        internal event EventHandler Changed;

        public RibbonPage() { Groups.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty); }

        public string Name { get; set; } = "";
        public string Text { get => text; set { text = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool Visible { get => visible; set { visible = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public RibbonPageGroupCollection Groups { get; } = new RibbonPageGroupCollection();
    }

    public class RibbonPageCollection : CollectionBase
    {
        internal event EventHandler Changed;
        public RibbonPage this[int index] => (RibbonPage)List[index];
        public int Add(RibbonPage page) { int i = List.Add(page); Hook(page); return i; }
        public void AddRange(RibbonPage[] pages) { foreach (var p in pages) { List.Add(p); Hook(p); } }
        private void Hook(RibbonPage p) { p.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty); Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class RibbonQuickAccessToolbar
    {
        public bool ShowCustomizeItem { get; set; } = true;
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public class RibbonApplicationButtonImageOptions
    {
        public Image Image { get; set; }
    }

    public class RibbonSearchEditItem : BarItem
    {
        public int EditWidth { get; set; }
    }

    /// <summary>
    /// The ribbon: one tab per visible page, one box per visible group, one button per shown item link;
    /// a button click raises the item's ItemClick. The application button opens its drop-down menu.
    /// </summary>
    public class RibbonControl : Control, ISupportInitialize
    {
        private readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        /// <summary>
        /// The application button is a plain button with fixed text;
        /// ApplicationButtonImageOptions.Image is never shown, unlike the DevExpress ribbon, which
        /// draws that image on the button.
        /// </summary>
        private readonly Button appButton = new Button { Dock = DockStyle.Left, Width = 28, Text = "≡" };
        private bool initializing;
        private bool dirty = true;

        public RibbonControl()
        {
            Dock = DockStyle.Top;
            Height = 120;
            Controls.Add(tabs);
            Controls.Add(appButton);
            appButton.Click += (s, e) => (ApplicationButtonDropDownControl as PopupMenu)?.ShowPopup(appButton.PointToScreen(new Point(0, appButton.Height)));
            Pages.Changed += (s, e) => MarkDirty();
        }

        public RibbonPageCollection Pages { get; } = new RibbonPageCollection();
        public BarItems Items { get; } = new BarItems();
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
        public object ApplicationButtonDropDownControl { get; set; }
        public RibbonApplicationButtonImageOptions ApplicationButtonImageOptions { get; } = new RibbonApplicationButtonImageOptions();
        public BarButtonItem ExpandCollapseItem { get; } = new BarButtonItem();
        public RibbonSearchEditItem SearchEditItem { get; } = new RibbonSearchEditItem();
        /// <summary>
        /// The quick access toolbar's links are never rendered in this stub, whereas the DevExpress
        /// ribbon shows them in its quick access toolbar.
        /// </summary>
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();
        public ImageCollection LargeImages { get; set; }
        public int MaxItemId { get; set; }
        public RibbonStatusBar StatusBar { get; set; }

        public void BeginInit() { initializing = true; }
        public void EndInit() { initializing = false; dirty = true; if (IsHandleCreated) Rebuild(); }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Rebuild();
        }

        private void MarkDirty()
        {
            if (dirty) return;
            dirty = true;
            if (IsHandleCreated && !initializing) BeginInvoke(new Action(Rebuild));
        }

        private Image LargeImageOf(BarItem item)
        {
            if (item.ImageOptions.LargeImage != null) return item.ImageOptions.LargeImage;
            if (LargeImages != null && item.LargeImageIndex >= 0) return LargeImages.Images[item.LargeImageIndex];
            return item.ImageOptions.Image;
        }

        /// <summary>Lays the pages, groups and item links out again.</summary>
        private void Rebuild()
        {
            if (!dirty || initializing) return;
            dirty = false;
            int selected = tabs.SelectedIndex;
            tabs.TabPages.Clear();
            foreach (RibbonPage page in Pages)
            {
                if (!page.Visible) continue;
                var tab = new TabPage(page.Text) { Tag = page };
                var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false };
                foreach (RibbonPageGroup group in page.Groups)
                {
                    if (!group.Visible) continue;
                    var box = new GroupBox { Text = group.Text, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Enabled = group.Enabled, Tag = group };
                    var items = new FlowLayoutPanel { Location = new Point(3, 16), AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false };
                    foreach (BarItemLink link in group.ItemLinks)
                    {
                        var item = link.Item;
                        if (!item.IsShown) continue;
                        Control c;
                        if (item is BarSubItem sub)
                        {
                            var strip = new MenuStrip { Dock = DockStyle.None, AutoSize = true };
                            strip.Items.Add(BarRender.MenuItem(link));
                            c = strip;
                        }
                        else
                        {
                            // Every item becomes a button with its large image above its text,
                            // whatever its RibbonStyle; DevExpress draws small-style items with
                            // the image beside the text or without text.
                            var b = new Button { Text = link.Caption, AutoSize = true, Enabled = item.Enabled, Image = LargeImageOf(item), TextImageRelation = TextImageRelation.ImageAboveText, Tag = item };
                            b.Click += (s, e) => item.PerformClick(link);
                            c = b;
                        }
                        items.Controls.Add(c);
                    }
                    box.Controls.Add(items);
                    flow.Controls.Add(box);
                }
                tab.Controls.Add(flow);
                tabs.TabPages.Add(tab);
            }
            if (selected >= 0 && selected < tabs.TabPages.Count) tabs.SelectedIndex = selected;
        }
    }

    /// <summary>The ribbon's application menu: a popup menu of bar items.</summary>
    public class ApplicationMenu : PopupMenu
    {
        public ApplicationMenu() { }
        public ApplicationMenu(IContainer container) : base(container) { }
    }

    /// <summary>A status bar showing the captions of its item links.</summary>
    public class RibbonStatusBar : Control
    {
        private readonly StatusStrip strip = new StatusStrip { Dock = DockStyle.Fill, SizingGrip = false };

        public RibbonStatusBar()
        {
            Dock = DockStyle.Bottom;
            Height = 24;
            Controls.Add(strip);
            ItemLinks.Changed += (s, e) => Fill();
        }

        public RibbonControl Ribbon { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();

        private void Fill()
        {
            // Links appear only as text labels, and clicking them raises no ItemClick, unlike the
            // DevExpress status bar, which shows and runs its items as it does in bars.
            strip.Items.Clear();
            foreach (BarItemLink link in ItemLinks)
                if (link.Item.IsShown) strip.Items.Add(new ToolStripStatusLabel(link.Caption));
        }

        public override void Refresh()
        {
            Fill();
            base.Refresh();
        }
    }

    /// <summary>A form whose top is a RibbonControl.</summary>
    public class RibbonForm : DevExpress.XtraEditors.XtraForm
    {
        private RibbonControl ribbon;

        public RibbonControl Ribbon
        {
            get
            {
                if (ribbon != null) return ribbon;
                foreach (Control c in Controls) if (c is RibbonControl r) return r;
                return null;
            }
            set => ribbon = value;
        }

        public RibbonStatusBar StatusBar { get; set; }
    }
}
