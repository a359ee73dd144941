// Stand-in for DevExpress.Utils, DevExpress.Data and DevExpress.LookAndFeel (DevExpress WinForms):
// appearance and format objects, super tooltips, image collections and the shared enums the forms use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum ToolTipAnchor { Default, Object, Cursor }

    /// <summary>How a value turns into display text: a .NET format string applied by type.</summary>
    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";

        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return "";
            string fmt = FormatString ?? "";
            if (FormatType == FormatType.None || fmt.Length == 0) return Convert.ToString(value, CultureInfo.CurrentCulture);
            try
            {
                if (FormatType == FormatType.DateTime && !(value is DateTime) && value is string s && DateTime.TryParse(s, out var d)) value = d;
                if (FormatType == FormatType.Numeric && value is string n && decimal.TryParse(n, out var dec)) value = dec;
                if (fmt.Contains("{")) return string.Format(CultureInfo.CurrentCulture, fmt, value);
                if (value is IFormattable f) return f.ToString(fmt, CultureInfo.CurrentCulture);
            }
            catch (FormatException) { }
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }
    }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
    }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseImage { get; set; }
    }

    /// <summary>Colours, font and alignment of one visual element.</summary>
    public class AppearanceObject
    {
        public Font Font { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;
        /// <summary>
        /// Assigning a colour here leaves the matching Options flag such as UseBackColor false,
        /// whereas DevExpress sets that flag on assignment; XtraTabPage applies
        /// PageClient.BackColor only when UseBackColor is also set explicitly.
        /// </summary>
        public Color BackColor { get; set; } = Color.Empty;
        public Color BackColor2 { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public Image Image { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
    }

    public class SerializableAppearanceObject : AppearanceObject { }

    /// <summary>Common base of the items a SuperToolTip holds.</summary>
    public abstract class BaseToolTipItem
    {
        public int LeftIndent { get; set; }
    }

    public class ToolTipItem : BaseToolTipItem
    {
        public string Text { get; set; } = "";
    }

    public class ToolTipTitleItem : ToolTipItem { }

    public class ToolTipSeparatorItem : BaseToolTipItem { }

    public class ToolTipItemCollection : List<BaseToolTipItem> { }

    /// <summary>A tooltip made of title, text and separator items; shown as plain text.</summary>
    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();

        public override string ToString()
        {
            var lines = new List<string>();
            foreach (var item in Items)
                if (item is ToolTipItem t && !string.IsNullOrEmpty(t.Text)) lines.Add(t.Text);
            return string.Join(Environment.NewLine, lines);
        }
    }

    /// <summary>The images of an ImageCollection as a designer resource carries them.</summary>
    [Serializable]
    [TypeConverter(typeof(ImageCollectionStreamerConverter))]
    public class ImageCollectionStreamer
    {
        public List<Image> Images { get; } = new List<Image>();
    }

    /// <summary>Reads an ImageCollectionStreamer from resource bytes: zero or more PNG files one after another.</summary>
    public class ImageCollectionStreamerConverter : TypeConverter
    {
        private static readonly byte[] Signature = { 137, 80, 78, 71, 13, 10, 26, 10 };

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) =>
            sourceType == typeof(byte[]) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (!(value is byte[] bytes)) return base.ConvertFrom(context, culture, value);
            var result = new ImageCollectionStreamer();
            int pos = 0;
            while (pos + Signature.Length <= bytes.Length)
            {
                for (int i = 0; i < Signature.Length; i++)
                    if (bytes[pos + i] != Signature[i]) throw new FormatException("ImageCollectionStreamer: PNG image expected at byte " + pos + ".");
                int end = pos + Signature.Length;
                string type = "";
                while (type != "IEND")
                {
                    if (end + 12 > bytes.Length) throw new FormatException("ImageCollectionStreamer: PNG image cut short.");
                    int length = (bytes[end] << 24) | (bytes[end + 1] << 16) | (bytes[end + 2] << 8) | bytes[end + 3];
                    type = System.Text.Encoding.ASCII.GetString(bytes, end + 4, 4);
                    end += 12 + length;
                }
                using (var ms = new System.IO.MemoryStream(bytes, pos, end - pos))
                using (var img = Image.FromStream(ms))
                    result.Images.Add(new Bitmap(img));
                pos = end;
            }
            return result;
        }
    }

    /// <summary>The images of an ImageCollection, each with an optional key.</summary>
    public class ImageCollectionImages : IEnumerable<Image>
    {
        private readonly List<Image> images = new List<Image>();
        private readonly Dictionary<int, string> keys = new Dictionary<int, string>();

        public int Count => images.Count;
        public Image this[int index] => index >= 0 && index < images.Count ? images[index] : null;
        public Image this[string key]
        {
            get
            {
                foreach (var kv in keys) if (kv.Value == key) return this[kv.Key];
                return null;
            }
        }

        public void SetKeyName(int index, string name) { keys[index] = name; }
        public void Add(Image image) { images.Add(image); }
        public void Insert(int index, Image image) { images.Insert(Math.Max(0, Math.Min(index, images.Count)), image); }
        public void Clear() { images.Clear(); keys.Clear(); }
        public IEnumerator<Image> GetEnumerator() => images.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => images.GetEnumerator();
    }

    public class ImageCollection : Component, ISupportInitialize
    {
        private ImageCollectionStreamer stream;

        public ImageCollection() { }
        public ImageCollection(IContainer container) { container?.Add(this); }

        public Size ImageSize { get; set; } = new Size(16, 16);
        public ImageCollectionImages Images { get; } = new ImageCollectionImages();

        public ImageCollectionStreamer ImageStream
        {
            get => stream;
            set
            {
                stream = value;
                Images.Clear();
                if (value != null) foreach (var img in value.Images) Images.Add(img);
            }
        }

        public void InsertImage(Image image, string name, Type resourceType, int index)
        {
            Images.Insert(index, image);
            Images.SetKeyName(index, name);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class KeyShortcut
    {
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
    }

    /// <summary>What a ToolTipController shows for the object under the mouse.</summary>
    public class ToolTipControlInfo
    {
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public object Object { get; set; }
        public string Text { get; set; }
    }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control, Point mousePosition)
        {
            SelectedControl = control;
            ControlMousePosition = mousePosition;
        }
        public Control SelectedControl { get; }
        public Point ControlMousePosition { get; }
        public ToolTipControlInfo Info { get; set; }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    /// <summary>Raises GetActiveObjectInfo so that its handlers say what tooltip a position shows.</summary>
    public class ToolTipController : Component
    {
        public ToolTipController() { }
        public ToolTipController(IContainer container) { container?.Add(this); }

        /// <summary>
        /// Declared but never raised in this stub, so handlers never run and no tooltip appears;
        /// DevExpress raises it when the mouse rests over a control the controller serves.
        /// </summary>
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;
    }
}

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }

    /// <summary>Selection change of a view: Add/Remove of one row (ControllerRow) or Refresh.</summary>
    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs() : this(CollectionChangeAction.Refresh, int.MinValue) { }
        public SelectionChangedEventArgs(CollectionChangeAction action, int controllerRow)
        {
            Action = action;
            ControllerRow = controllerRow;
        }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }

    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    /// <summary>The rows and fields of a data source (DataTable, DataView, DataSet, IListSource or IList).</summary>
    internal static class ListHelper
    {
        internal static IList GetList(object source, string member)
        {
            if (source is System.Data.DataSet ds)
            {
                if (ds.Tables.Count == 0) return new ArrayList();
                var table = !string.IsNullOrEmpty(member) && ds.Tables.Contains(member) ? ds.Tables[member] : ds.Tables[0];
                return table.DefaultView;
            }
            if (source is IListSource ls) return ls.GetList();
            if (source is IList list) return list;
            if (source is IEnumerable en && !(source is string))
            {
                var copy = new ArrayList();
                foreach (var o in en) copy.Add(o);
                return copy;
            }
            return source == null ? null : new ArrayList { source };
        }

        internal static PropertyDescriptorCollection GetProperties(IList list)
        {
            if (list is ITypedList typed) return typed.GetItemProperties(null);
            foreach (var p in list.GetType().GetProperties())
                if (p.GetIndexParameters().Length == 1 && p.GetIndexParameters()[0].ParameterType == typeof(int) && p.PropertyType != typeof(object))
                    return TypeDescriptor.GetProperties(p.PropertyType);
            return list.Count > 0 && list[0] != null ? TypeDescriptor.GetProperties(list[0]) : new PropertyDescriptorCollection(null);
        }
    }
}

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public class UserLookAndFeel
    {
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        public string SkinName { get; set; } = "";
        public bool UseDefaultLookAndFeel { get; set; } = true;
    }

    /// <summary>
    /// Style and SkinName are only stored; DevExpress applies the chosen look to its controls,
    /// while this stub changes nothing on screen.
    /// </summary>
    public class DefaultLookAndFeel : System.ComponentModel.Component
    {
        public DefaultLookAndFeel() { }
        public DefaultLookAndFeel(System.ComponentModel.IContainer container) { container?.Add(this); }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }
}
