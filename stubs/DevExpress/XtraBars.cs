// Stand-in for DevExpress's WinForms controls (no registry serves them): DevExpress.XtraBars, the
// bars of LegalDocumentSign's main window, built over System.Windows.Forms tool and status strips.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarItemPaintStyle { CaptionGlyph }
    public enum BarDockStyle { Bottom = 4, Standalone }
    public enum BarCanDockStyle { Bottom }
    public enum BarItemLinkAlignment { Right = 2 }

    /// <summary>
    /// Carries nothing in this stub, while the DevExpress ItemClickEventArgs gives the clicked Item
    /// and Link.
    /// </summary>
    public class ItemClickEventArgs : EventArgs
    {
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItemImageOptions
    {
        private Image image;
        internal event Action Changed;
        public Image Image { get => image; set { image = value; Changed?.Invoke(); } }
    }

    /// <summary>An item of a bar: shown as a strip item whose text follows Caption.</summary>
    public class BarItem : Component
    {
        private string caption = "";
        internal readonly List<ToolStripItem> Shown = new List<ToolStripItem>();

        protected BarItem() { ImageOptions.Changed += Update; }

        public string Caption { get => caption; set { caption = value; Update(); } }
        public int Id { get; set; }
        public string Name { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public BarItemPaintStyle PaintStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }

        public event ItemClickEventHandler ItemClick;

        public void PerformClick() => ItemClick?.Invoke(this, new ItemClickEventArgs());

        /// <summary>
        /// Only BarButtonItem overrides this, so a BarStaticItem shows as a status label that
        /// raises no ItemClick when clicked. DevExpress raises ItemClick for a static item too.
        /// </summary>
        internal virtual ToolStripItem CreateShown() => new ToolStripStatusLabel();

        private void Update()
        {
            foreach (var shown in Shown)
            {
                shown.Text = caption;
                shown.Image = ImageOptions.Image;
            }
        }
    }

    public class BarButtonItem : BarItem
    {
        internal override ToolStripItem CreateShown()
        {
            var button = new ToolStripButton { DisplayStyle = ToolStripItemDisplayStyle.ImageAndText };
            button.Click += (s, e) => PerformClick();
            return button;
        }
    }

    public class BarStaticItem : BarItem
    {
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false) { }
        public LinkPersistInfo(BarItem item, bool beginGroup)
        {
            Item = item;
            BeginGroup = beginGroup;
        }

        internal BarItem Item { get; }
        internal bool BeginGroup { get; }
    }

    /// <summary>
    /// These options are kept and never read here. Each bar shows as a plain tool or status strip,
    /// whatever is set.
    /// </summary>
    public class OptionsBar
    {
        public bool AllowQuickCustomization { get; set; }
        public bool DisableClose { get; set; }
        public bool DisableCustomization { get; set; }
        public bool DrawBorder { get; set; }
        public bool DrawDragBorder { get; set; }
        public bool UseWholeRow { get; set; }
    }

    public class Bar
    {
        public string BarName { get; set; }
        public string Text { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; }
        public Point FloatLocation { get; set; }
        public ItemCollection<LinkPersistInfo> LinksPersistInfo { get; } = new ItemCollection<LinkPersistInfo>();
        public OptionsBar OptionsBar { get; } = new OptionsBar();
        public StandaloneBarDockControl StandaloneBarDockControl { get; set; }
    }

    public class BarDockControl : Control
    {
        public BarManager Manager { get; set; }
    }

    /// <summary>Shows the bar whose StandaloneBarDockControl it is.</summary>
    public class StandaloneBarDockControl : BarDockControl
    {
    }

    /// <summary>
    /// Puts its bars on the form at EndInit: a Standalone bar in its StandaloneBarDockControl, the
    /// status bar at the bottom of the form, any other bar at the top.
    /// </summary>
    public class BarManager : Component, ISupportInitialize
    {
        public BarManager(IContainer container) { container?.Add(this); }

        public ItemCollection<Bar> Bars { get; } = new ItemCollection<Bar>();
        public ItemCollection<BarDockControl> DockControls { get; } = new ItemCollection<BarDockControl>();
        public ItemCollection<BarItem> Items { get; } = new ItemCollection<BarItem>();
        public Control Form { get; set; }
        public int MaxItemId { get; set; }
        public Bar StatusBar { get; set; }

        public void BeginInit() { }

        public void EndInit()
        {
            foreach (var bar in Bars)
            {
                ToolStrip strip = bar == StatusBar ? new StatusStrip { SizingGrip = false } : new ToolStrip { GripStyle = ToolStripGripStyle.Hidden };
                strip.ImageScalingSize = new Size(16, 16);
                foreach (var link in bar.LinksPersistInfo)
                {
                    if (link.BeginGroup) strip.Items.Add(new ToolStripSeparator());
                    var shown = link.Item.CreateShown();
                    shown.Text = link.Item.Caption;
                    shown.Image = link.Item.ImageOptions.Image;
                    if (link.Item.Alignment == BarItemLinkAlignment.Right) shown.Alignment = ToolStripItemAlignment.Right;
                    link.Item.Shown.Add(shown);
                    strip.Items.Add(shown);
                }
                var host = bar.DockStyle == BarDockStyle.Standalone && bar.StandaloneBarDockControl != null ? (Control)bar.StandaloneBarDockControl : Form;
                if (host == null) continue;
                strip.Dock = host == Form ? (bar == StatusBar || bar.DockStyle == BarDockStyle.Bottom ? DockStyle.Bottom : DockStyle.Top) : DockStyle.Fill;
                if (host != Form) host.Height = strip.PreferredSize.Height;
                host.Controls.Add(strip);
            }
        }
    }
}

namespace DevExpress.XtraBars.Navigation
{
    public enum CustomizationButtonVisibility { None }
    public enum OfficeNavigationBarViewMode { Popup }

    public class NavigationBarItem : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public object Tag { get; set; }
        /// <summary>
        /// Visible and Text are read only when Items changes. Setting them on an item already added
        /// leaves its label as it was, while DevExpress updates the bar at once.
        /// </summary>
        public bool Visible { get; set; } = true;
    }

    public class NavigationBarItemEventArgs : EventArgs
    {
    }

    public delegate void NavigationBarItemEventHandler(object sender, NavigationBarItemEventArgs e);

    /// <summary>Its items as clickable labels; a click selects the item and raises SelectedItemChanged.</summary>
    public class OfficeNavigationBar : FlowLayoutPanel, ISupportInitialize
    {
        private NavigationBarItem selectedItem;

        public OfficeNavigationBar()
        {
            Items.Changed += Build;
        }

        public ItemCollection<NavigationBarItem> Items { get; } = new ItemCollection<NavigationBarItem>();
        public CustomizationButtonVisibility CustomizationButtonVisibility { get; set; }
        public OfficeNavigationBarViewMode ViewMode { get; set; }
        public event NavigationBarItemEventHandler SelectedItemChanged;

        public NavigationBarItem SelectedItem
        {
            get => selectedItem;
            set
            {
                if (value == selectedItem) return;
                selectedItem = value;
                foreach (LinkLabel label in Controls) label.LinkColor = label.Tag == value ? Color.Black : Color.Blue;
                SelectedItemChanged?.Invoke(this, new NavigationBarItemEventArgs());
            }
        }

        private void Build()
        {
            if (selectedItem != null && Items.IndexOf(selectedItem) < 0) selectedItem = null;
            Controls.Clear();
            foreach (var item in Items.Where(i => i.Visible))
            {
                var label = new LinkLabel { Text = item.Text, Tag = item, AutoSize = true, Margin = new Padding(8, 6, 8, 6), LinkColor = item == selectedItem ? Color.Black : Color.Blue };
                label.LinkClicked += (s, e) => SelectedItem = item;
                Controls.Add(label);
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
