// Stand-in for DevExpress.XtraLayout and DevExpress.XtraLayout.Utils (DevExpress WinForms layout control):
// a LayoutControl places each item's control at the item's bounds inside its groups, with the item's
// caption to its left (or right) and hides the items whose Visibility is Never.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }

    public struct Padding
    {
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left { get; set; }
        public int Right { get; set; }
        public int Top { get; set; }
        public int Bottom { get; set; }
    }
}

namespace DevExpress.XtraLayout
{
    using DevExpress.XtraLayout.Utils;

    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }
    public enum TextAlignModeItem { UseParentOptions, AutoSize, CustomSize }

    public class BaseLayoutItemOptionsToolTip
    {
        public string ToolTip { get; set; } = "";
        public string ToolTipTitle { get; set; } = "";
        public string IconToolTip { get; set; } = "";
        public string IconToolTipTitle { get; set; } = "";
    }

    /// <summary>Common base of layout items and groups: bounds inside the parent group, caption, visibility.</summary>
    public abstract class BaseLayoutItem : Component, ISupportInitialize
    {
        private LayoutVisibility visibility;

        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public string CustomizationFormText { get; set; } = "";
        public bool TextVisible { get; set; } = true;
        public Size TextSize { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        public TextAlignModeItem TextAlignMode { get; set; }
        public Locations TextLocation { get; set; }
        public int TextToControlDistance { get; set; } = 5;
        public Padding Spacing { get; set; }
        public Padding Padding { get; set; }
        public bool AllowHotTrack { get; set; } = true;
        public AppearanceObject AppearanceItemCaption { get; } = new AppearanceObject();
        /// <summary>
        /// The tooltip texts are kept but never shown in this stub, whereas DevExpress shows them
        /// when the pointer rests on the item.
        /// </summary>
        public BaseLayoutItemOptionsToolTip OptionsToolTip { get; } = new BaseLayoutItemOptionsToolTip();
        public LayoutControlGroup Parent { get; internal set; }

        public LayoutVisibility Visibility
        {
            get => visibility;
            set { visibility = value; Owner?.PerformLayout(); }
        }

        /// <summary>
        /// Only Never hides an item in this stub, so OnlyInCustomization items show at runtime,
        /// whereas DevExpress shows them only in customization mode.
        /// </summary>
        public bool Visible => visibility != LayoutVisibility.Never && (Parent == null || Parent.Visible);

        internal LayoutControl Owner => Parent?.Owner ?? (this as LayoutControlGroup)?.RootOf;

        /// <summary>The item's bounds in the layout control's coordinates.</summary>
        internal Rectangle Bounds
        {
            get
            {
                var origin = Parent == null ? Point.Empty : Parent.ContentOrigin;
                return new Rectangle(origin.X + Location.X, origin.Y + Location.Y, Size.Width, Size.Height);
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class LayoutControlItem : BaseLayoutItem
    {
        public LayoutControlItem() { }

        public Control Control { get; set; }
        /// <summary>
        /// ControlAlignment and ContentVertAlignment are never read by Place, so the control always
        /// fills its area, unlike DevExpress, which can align a smaller control inside the item.
        /// </summary>
        public ContentAlignment ControlAlignment { get; set; } = ContentAlignment.MiddleCenter;
        public VertAlignment ContentVertAlignment { get; set; }
        internal Label CaptionLabel;
    }

    /// <summary>
    /// Place has no case for these three items, so nothing appears for them in this stub: no line
    /// is drawn for SimpleSeparator, and SplitterItem cannot be dragged to resize its neighbours,
    /// unlike in DevExpress.
    /// </summary>
    public class EmptySpaceItem : BaseLayoutItem { }
    public class SimpleSeparator : BaseLayoutItem { }
    public class SplitterItem : BaseLayoutItem { }
    public class SimpleLabelItem : BaseLayoutItem { internal Label CaptionLabel; }

    public class LayoutGroupItemCollection : CollectionBase
    {
        private readonly LayoutControlGroup group;
        internal LayoutGroupItemCollection(LayoutControlGroup group) { this.group = group; }
        public BaseLayoutItem this[int index] => (BaseLayoutItem)List[index];
        public int Add(BaseLayoutItem item) => List.Add(item);
        public void AddRange(BaseLayoutItem[] items) { foreach (var i in items) List.Add(i); }
        protected override void OnInsertComplete(int index, object value) => ((BaseLayoutItem)value).Parent = group;
    }

    /// <summary>A group of items; a group with borders shows its caption and indents its items.</summary>
    public class LayoutControlGroup : BaseLayoutItem
    {
        public LayoutControlGroup() { Items = new LayoutGroupItemCollection(this); }

        public LayoutGroupItemCollection Items { get; }
        public bool GroupBordersVisible { get; set; } = true;
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; } = DefaultBoolean.Default;
        public AppearanceObject AppearanceGroup { get; } = new AppearanceObject();
        internal LayoutControl RootOf;
        internal GroupBox Frame;

        internal Point ContentOrigin
        {
            get
            {
                var b = Bounds;
                return GroupBordersVisible && Parent != null ? new Point(b.X + 12, b.Y + 24) : new Point(b.X + (Parent == null ? 0 : 2), b.Y + (Parent == null ? 0 : 2));
            }
        }

        internal IEnumerable<BaseLayoutItem> AllItems()
        {
            foreach (BaseLayoutItem i in Items)
            {
                yield return i;
                if (i is LayoutControlGroup g) foreach (var x in g.AllItems()) yield return x;
            }
        }
    }

    public class LayoutControlOptionsView
    {
        public bool UseDefaultDragAndDropRendering { get; set; } = true;
    }

    public class LayoutControlOptionsCustomizationForm
    {
        public Rectangle? DesignTimeCustomizationFormPositionAndSize { get; set; }
    }

    public class HiddenItemsCollection : CollectionBase
    {
        public BaseLayoutItem this[int index] => (BaseLayoutItem)List[index];
        public void AddRange(BaseLayoutItem[] items) { foreach (var i in items) List.Add(i); }
    }

    /// <summary>Places each item's control at the item's bounds, its caption beside it.</summary>
    public class LayoutControl : Control, ISupportInitialize
    {
        private LayoutControlGroup root;

        public LayoutControl() { }

        public LayoutControlGroup Root
        {
            get => root;
            set { root = value; if (value != null) value.RootOf = this; PerformLayout(); }
        }

        public LayoutControlOptionsView OptionsView { get; } = new LayoutControlOptionsView();
        public LayoutControlOptionsCustomizationForm OptionsCustomizationForm { get; } = new LayoutControlOptionsCustomizationForm();
        public HiddenItemsCollection HiddenItems { get; } = new HiddenItemsCollection();

        public void BeginInit() { }
        public void EndInit() { PerformLayout(); }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            if (root == null) return;
            root.Location = Point.Empty;
            designWidth = root.Size.Width > 0 ? root.Size.Width : ClientSize.Width;
            foreach (var item in root.AllItems()) Place(item);
        }

        private int designWidth;

        /// <summary>An item's bounds, stretched from the designed width to the control's width.</summary>
        private Rectangle Scaled(Rectangle b)
        {
            // Only horizontal positions and widths stretch here, in proportion to the control's
            // width. MinSize, MaxSize, SizeConstraintsType, Padding and Spacing are ignored,
            // whereas DevExpress honours them when it resizes items.
            if (designWidth <= 0 || ClientSize.Width <= 0) return b;
            double f = (double)ClientSize.Width / designWidth;
            int x = (int)Math.Round(b.X * f);
            return new Rectangle(x, b.Y, (int)Math.Round(b.Right * f) - x, b.Height);
        }

        private void Place(BaseLayoutItem item)
        {
            var b = Scaled(item.Bounds);
            bool visible = item.Visible;
            switch (item)
            {
                case LayoutControlItem li when li.Control != null:
                    {
                        bool caption = li.TextVisible && !string.IsNullOrEmpty(li.Text);
                        int textWidth = caption ? Math.Max(li.TextSize.Width, TextRenderer.MeasureText(li.Text, Font).Width) + li.TextToControlDistance : 0;
                        if (caption && li.CaptionLabel == null)
                        {
                            li.CaptionLabel = new Label { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft };
                            Controls.Add(li.CaptionLabel);
                            li.CaptionLabel.BringToFront();
                        }
                        if (li.CaptionLabel != null)
                        {
                            li.CaptionLabel.Text = li.Text;
                            li.CaptionLabel.Visible = caption && visible;
                            if (li.AppearanceItemCaption.Font != null && li.AppearanceItemCaption.Options.UseFont) li.CaptionLabel.Font = li.AppearanceItemCaption.Font;
                            if (!li.AppearanceItemCaption.ForeColor.IsEmpty && li.AppearanceItemCaption.Options.UseForeColor) li.CaptionLabel.ForeColor = li.AppearanceItemCaption.ForeColor;
                        }
                        if (li.Control.Parent != this) Controls.Add(li.Control);
                        li.Control.BringToFront();
                        int h = Math.Max(1, b.Height - 4);
                        if (li.TextLocation == Locations.Top && caption)
                        {
                            li.CaptionLabel.Bounds = new Rectangle(b.X + 2, b.Y + 2, b.Width - 4, 16);
                            li.Control.Bounds = new Rectangle(b.X + 2, b.Y + 20, b.Width - 4, Math.Max(1, b.Height - 22));
                        }
                        else if (li.TextLocation == Locations.Right && caption)
                        {
                            li.Control.Bounds = new Rectangle(b.X + 2, b.Y + 2, Math.Max(1, b.Width - textWidth - 4), h);
                            li.CaptionLabel.Bounds = new Rectangle(b.Right - textWidth, b.Y + 2, textWidth, h);
                        }
                        else
                        {
                            // Any TextLocation other than Top or Right takes this left-caption
                            // path in this stub, whereas DevExpress can also place a caption below
                            // its control.
                            if (caption) li.CaptionLabel.Bounds = new Rectangle(b.X + 2, b.Y + 2, textWidth, Math.Min(h, 20));
                            li.Control.Bounds = new Rectangle(b.X + 2 + textWidth, b.Y + 2, Math.Max(1, b.Width - textWidth - 4), h);
                        }
                        li.Control.Visible = visible;
                        break;
                    }
                case LayoutControlGroup g when g.GroupBordersVisible:
                    if (g.Frame == null)
                    {
                        g.Frame = new GroupBox();
                        Controls.Add(g.Frame);
                        g.Frame.SendToBack();
                    }
                    g.Frame.Text = g.TextVisible ? g.Text : "";
                    g.Frame.Bounds = b;
                    g.Frame.Visible = visible;
                    break;
                case SimpleLabelItem sl:
                    if (sl.CaptionLabel == null) { sl.CaptionLabel = new Label { AutoSize = false }; Controls.Add(sl.CaptionLabel); sl.CaptionLabel.BringToFront(); }
                    sl.CaptionLabel.Text = sl.Text;
                    sl.CaptionLabel.Bounds = b;
                    sl.CaptionLabel.Visible = visible;
                    break;
            }
        }
    }
}
