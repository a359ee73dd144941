// Stand-in for DevExpress.XtraEditors, .XtraEditors.Controls and .XtraEditors.Repository (DevExpress
// WinForms editors): XtraForm, the edit controls (built on the standard WinForms controls they resemble),
// their Properties/repository items, editor buttons and XtraInputBox.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum HighlightStyle { Default, Standard, Skinned }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }

    /// <summary>Icon options of a form; setting them sets the form's Icon/ShowIcon.</summary>
    public class FormIconOptions
    {
        private readonly Form form;
        internal FormIconOptions(Form form) { this.form = form; }
        public Icon Icon { get => form.Icon; set { if (value != null) form.Icon = value; } }
        public bool ShowIcon { get => form.ShowIcon; set => form.ShowIcon = value; }
        public Image Image { get; set; }
    }

    public class XtraForm : Form
    {
        public XtraForm() { IconOptions = new FormIconOptions(this); }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public FormIconOptions IconOptions { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
    }

    /// <summary>Applies the Use* parts of an appearance to a control.</summary>
    internal static class AppearanceHelper
    {
        internal static void Apply(AppearanceObject a, Control c)
        {
            if (a == null || c == null) return;
            if (a.Font != null && a.Options.UseFont) c.Font = a.Font;
            if (!a.ForeColor.IsEmpty && a.Options.UseForeColor) c.ForeColor = a.ForeColor;
            if (!a.BackColor.IsEmpty && a.Options.UseBackColor) c.BackColor = a.BackColor;
        }
    }

    public class SimpleButtonImageOptions
    {
        public Image Image { get; set; }
        public ImageAlignToText ImageToTextAlignment { get; set; }
    }

    public class SimpleButton : Button
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public object StyleController { get; set; }
        public SuperToolTip SuperTip { get; set; }

        /// <summary>Raises Click when enabled, also while the form is not shown.</summary>
        public new void PerformClick()
        {
            if (Enabled) OnClick(EventArgs.Empty);
        }

        /// <summary>
        /// Appearance and ImageOptions are read only when the handle is created, so later changes
        /// to them have no visible effect, unlike DevExpress, which repaints the button when they
        /// change.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            AppearanceHelper.Apply(Appearance, this);
            if (ImageOptions.Image != null && Image == null)
            {
                Image = ImageOptions.Image;
                TextImageRelation = ImageOptions.ImageToTextAlignment == ImageAlignToText.TopCenter ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            }
            base.OnHandleCreated(e);
        }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public object StyleController { get; set; }

        protected override void OnHandleCreated(EventArgs e)
        {
            AppearanceHelper.Apply(Appearance, this);
            base.OnHandleCreated(e);
        }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        public new BorderStyles BorderStyle { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SplitGroupPanel : Panel { }

    /// <summary>Two panels side by side (or stacked) with a splitter; Collapsed hides the second.</summary>
    public class SplitContainerControl : Panel, ISupportInitialize
    {
        private readonly Splitter splitter = new Splitter();
        private bool horizontal = true;
        private bool collapsed;
        private int position = 100;

        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel();
            Panel2 = new SplitGroupPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel2);
            Controls.Add(splitter);
            Controls.Add(Panel1);
            Arrange();
        }

        public SplitGroupPanel Panel1 { get; }
        public SplitGroupPanel Panel2 { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool Horizontal { get => horizontal; set { horizontal = value; Arrange(); } }
        public int SplitterPosition { get => position; set { position = value; Arrange(); } }
        public bool Collapsed { get => collapsed; set { collapsed = value; Arrange(); } }

        private void Arrange()
        {
            Panel1.Dock = horizontal ? DockStyle.Left : DockStyle.Top;
            splitter.Dock = Panel1.Dock;
            // Only the stored position is used; dragging the splitter resizes Panel1 but leaves
            // the value that SplitterPosition returns unchanged, unlike DevExpress, where it
            // reports the current position.
            if (horizontal) Panel1.Width = position; else Panel1.Height = position;
            Panel2.Visible = !collapsed;
            splitter.Visible = !collapsed;
            if (collapsed) Panel1.Dock = DockStyle.Fill;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Common base of the editors: a value (EditValue), its text and the Properties bag.</summary>
    public abstract class BaseEdit : UserControl
    {
        protected BaseEdit() { Size = new Size(100, 20); }

        public object MenuManager { get; set; }
        public object StyleController { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public string ToolTip { get; set; }
        public string ErrorText { get; set; } = "";

        public event EventHandler EditValueChanged;

        public abstract RepositoryItem PropertiesBase { get; }

        /// <summary>The edited value.</summary>
        [Bindable(true)]
        public virtual object EditValue
        {
            get => GetValue();
            set { SetValue(value); }
        }

        protected abstract object GetValue();
        protected abstract void SetValue(object value);

        protected virtual void OnEditValueChanged() => EditValueChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>Re-raises the inner control's events as this editor's own.</summary>
        protected void Forward(Control inner)
        {
            inner.KeyDown += (s, e) => OnKeyDown(e);
            inner.KeyPress += (s, e) => OnKeyPress(e);
            inner.KeyUp += (s, e) => OnKeyUp(e);
            inner.DoubleClick += (s, e) => OnDoubleClick(e);
            inner.Click += (s, e) => OnClick(e);
            inner.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            inner.Enter += (s, e) => OnEnter(e);
            inner.Leave += (s, e) => OnLeave(e);
            inner.Dock = DockStyle.Fill;
            Controls.Add(inner);
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            foreach (Control c in Controls) c.Enabled = Enabled;
            base.OnEnabledChanged(e);
        }
    }

    public class TextEdit : BaseEdit
    {
        protected readonly TextBox Box;
        private object value;
        private bool setting;

        public TextEdit() : this(new RepositoryItemTextEdit()) { }

        protected TextEdit(RepositoryItemTextEdit properties)
        {
            Properties = properties;
            Box = new TextBox();
            Box.TextChanged += (s, e) =>
            {
                if (!setting) { value = Box.Text; OnEditValueChanged(); }
                OnTextChanged(e);
            };
            Forward(Box);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemTextEdit Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        [Browsable(true)]
        public override string Text
        {
            get => Box.Text;
            set { Box.Text = value ?? ""; }
        }

        protected override object GetValue() => value;

        protected override void SetValue(object v)
        {
            value = v;
            setting = true;
            try { Box.Text = Properties.DisplayFormat.GetDisplayText(v); }
            finally { setting = false; }
            OnEditValueChanged();
        }

        public new bool Focus() => Box.Focus();

        protected override void OnHandleCreated(EventArgs e)
        {
            // ReadOnly, MaxLength and the appearance reach the box only here, when the handle is
            // created, so later changes to Properties are not shown; Mask and NullValuePrompt are
            // never applied, unlike a DevExpress TextEdit.
            Box.ReadOnly = Properties.ReadOnly;
            if (Properties.MaxLength > 0) Box.MaxLength = Properties.MaxLength;
            AppearanceHelper.Apply(Properties.Appearance, Box);
            base.OnHandleCreated(e);
        }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() : base(new RepositoryItemMemoEdit())
        {
            Box.Multiline = true;
            Box.ScrollBars = ScrollBars.Vertical;
            Size = new Size(100, 96);
        }
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
    }

    /// <summary>A text editor with buttons at its right; a click raises ButtonClick.</summary>
    public class ButtonEdit : TextEdit
    {
        private readonly FlowLayoutPanel buttonPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = Padding.Empty, Padding = Padding.Empty };

        public ButtonEdit() : this(new RepositoryItemButtonEdit()) { }

        protected ButtonEdit(RepositoryItemButtonEdit properties) : base(properties)
        {
            Controls.Add(buttonPanel);
            properties.Buttons.Changed += (s, e) => BuildButtons();
            BuildButtons();
        }

        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;

        public event ButtonPressedEventHandler ButtonClick;

        private void BuildButtons()
        {
            buttonPanel.Controls.Clear();
            foreach (EditorButton b in Properties.Buttons)
            {
                if (!b.Visible) continue;
                // Kind, Width, IsLeft and the image are ignored: each button is 24 pixels wide at
                // the right and shows its caption or "...", whereas DevExpress draws the glyph for
                // Kind and puts IsLeft buttons on the left.
                var btn = new Button { Text = string.IsNullOrEmpty(b.Caption) ? "..." : b.Caption, Width = 24, Height = 20, Margin = Padding.Empty, Enabled = b.Enabled, Tag = b };
                btn.Click += (s, e) => PerformClick(b);
                buttonPanel.Controls.Add(btn);
            }
        }

        /// <summary>Raises ButtonPressed and ButtonClick for a button (the first one when Nothing).</summary>
        public void PerformClick(EditorButton button)
        {
            if (button == null && Properties.Buttons.Count > 0) button = Properties.Buttons[0];
            var e = new ButtonPressedEventArgs(button);
            ButtonClick?.Invoke(this, e);
            Properties.RaiseButtonClick(this, e);
        }
    }

    /// <summary>A drop-down list of Properties.Items.</summary>
    public class ComboBoxEdit : BaseEdit
    {
        protected readonly ComboBox Combo = new ComboBox();
        private bool filling;

        public ComboBoxEdit() : this(new RepositoryItemComboBox()) { }

        protected ComboBoxEdit(RepositoryItemComboBox properties)
        {
            Properties = properties;
            properties.Items.Changed += (s, e) => FillItems();
            Combo.SelectedIndexChanged += (s, e) => { if (!filling) { OnSelectedIndexChanged(e); OnEditValueChanged(); } };
            Combo.TextChanged += (s, e) => OnTextChanged(e);
            Forward(Combo);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemComboBox Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        public event EventHandler SelectedIndexChanged;

        protected virtual void OnSelectedIndexChanged(EventArgs e) => SelectedIndexChanged?.Invoke(this, e);

        private void FillItems()
        {
            object current = Combo.SelectedItem;
            filling = true;
            try
            {
                Combo.Items.Clear();
                foreach (var item in Properties.Items) Combo.Items.Add(item);
                if (current != null && Combo.Items.Contains(current)) Combo.SelectedItem = current;
            }
            finally { filling = false; }
        }

        public int SelectedIndex
        {
            get => Combo.SelectedIndex;
            set { Combo.SelectedIndex = value < Combo.Items.Count ? value : -1; }
        }

        public object SelectedItem
        {
            get => Combo.SelectedItem;
            set
            {
                if (value != null && Combo.Items.Contains(value)) Combo.SelectedItem = value;
                else { Combo.SelectedIndex = -1; Combo.Text = Convert.ToString(value); }
            }
        }

        [Browsable(true)]
        public override string Text
        {
            get => Combo.Text;
            set { Combo.Text = value ?? ""; }
        }

        protected override object GetValue() => Combo.SelectedItem ?? (Combo.Text.Length > 0 ? Combo.Text : null);
        protected override void SetValue(object value) => SelectedItem = value;

        public new bool Focus() => Combo.Focus();

        protected override void OnHandleCreated(EventArgs e)
        {
            // DisableTextEditor and HideTextEditor both give a drop-down list whose text cannot be
            // typed; DevExpress hides the text area entirely for HideTextEditor.
            if (Properties.TextEditStyle != TextEditStyles.Standard) Combo.DropDownStyle = ComboBoxStyle.DropDownList;
            base.OnHandleCreated(e);
        }
    }

    /// <summary>A drop-down bound to Properties.DataSource; EditValue is the ValueMember of the chosen row.</summary>
    public class LookUpEdit : BaseEdit
    {
        /// <summary>
        /// The choices appear as a plain list of display text; DropDownRows, SearchMode and
        /// BestFitMode are ignored, whereas a DevExpress LookUpEdit opens a popup grid of columns.
        /// </summary>
        private readonly ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private object pendingValue;

        public LookUpEdit()
        {
            Properties = new RepositoryItemLookUpEdit();
            Properties.DataChanged += (s, e) => Bind();
            combo.SelectedIndexChanged += (s, e) => OnEditValueChanged();
            Forward(combo);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemLookUpEdit Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        private void Bind()
        {
            combo.DisplayMember = Properties.DisplayMember ?? "";
            combo.ValueMember = Properties.ValueMember ?? "";
            combo.DataSource = Properties.DataSource;
            if (pendingValue != null) SetValue(pendingValue);
        }

        protected override object GetValue()
        {
            if (combo.SelectedIndex < 0) return pendingValue;
            return string.IsNullOrEmpty(combo.ValueMember) ? combo.SelectedItem : combo.SelectedValue;
        }

        protected override void SetValue(object value)
        {
            pendingValue = value;
            if (combo.DataSource == null) return;
            if (value == null || value is DBNull) { combo.SelectedIndex = -1; return; }
            if (string.IsNullOrEmpty(combo.ValueMember)) combo.SelectedItem = value;
            else combo.SelectedValue = value;
        }

        [Browsable(true)]
        public override string Text
        {
            get => combo.SelectedIndex >= 0 ? combo.Text : Properties.NullText ?? "";
            set { combo.Text = value; }
        }
    }

    /// <summary>A date picker; EditValue is a Date or Nothing.</summary>
    public class DateEdit : BaseEdit
    {
        protected readonly DateTimePicker Picker = new DateTimePicker { ShowCheckBox = false, Format = DateTimePickerFormat.Short };
        private object value;
        private bool setting;

        public DateEdit() : this(new RepositoryItemDateEdit()) { }

        protected DateEdit(RepositoryItemDateEdit properties)
        {
            Properties = properties;
            Picker.ValueChanged += (s, e) => { if (!setting) { value = Picker.Value; OnEditValueChanged(); } };
            Forward(Picker);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemDateEdit Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        public DateTime DateTime
        {
            get => value is DateTime d ? d : DateTime.MinValue;
            set => EditValue = value;
        }

        protected override object GetValue() => value;

        protected override void SetValue(object v)
        {
            if (v is string s && DateTime.TryParse(s, out var parsed)) v = parsed;
            value = v is DateTime || v == null ? v : null;
            setting = true;
            // For a null value or a date outside the picker's range, the picker keeps showing its
            // previous date, whereas a DevExpress DateEdit shows empty text for a null value.
            try { if (value is DateTime d && d >= Picker.MinDate && d <= Picker.MaxDate) Picker.Value = d; }
            finally { setting = false; }
            OnEditValueChanged();
        }

        [Browsable(true)]
        public override string Text
        {
            get => value is DateTime d ? Properties.DisplayFormat.GetDisplayText(d) is string t && t.Length > 0 ? t : d.ToShortDateString() : "";
            set => SetValue(value);
        }
    }

    public class TimeEdit : DateEdit
    {
        public TimeEdit() : base(new RepositoryItemTimeEdit())
        {
            Picker.Format = DateTimePickerFormat.Time;
            Picker.ShowUpDown = true;
        }
        public new RepositoryItemTimeEdit Properties => (RepositoryItemTimeEdit)base.Properties;
    }

    /// <summary>A numeric up/down editor; Value is a Decimal.</summary>
    public class SpinEdit : BaseEdit
    {
        private readonly NumericUpDown spin = new NumericUpDown { Minimum = decimal.MinValue, Maximum = decimal.MaxValue };
        private bool setting;

        public SpinEdit()
        {
            Properties = new RepositoryItemSpinEdit();
            Properties.RangeChanged += (s, e) => ApplyRange();
            spin.ValueChanged += (s, e) => { if (!setting) OnEditValueChanged(); };
            spin.TextChanged += (s, e) => OnTextChanged(e);
            Forward(spin);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemSpinEdit Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        private void ApplyRange()
        {
            bool hasRange = Properties.MinValue != 0m || Properties.MaxValue != 0m;
            spin.Minimum = hasRange ? Properties.MinValue : decimal.MinValue;
            spin.Maximum = hasRange && Properties.MaxValue > Properties.MinValue ? Properties.MaxValue : decimal.MaxValue;
            spin.DecimalPlaces = Properties.IsFloatValue ? 2 : 0;
        }

        public decimal Value
        {
            get => spin.Value;
            set
            {
                setting = true;
                try { spin.Value = Math.Max(spin.Minimum, Math.Min(spin.Maximum, value)); }
                finally { setting = false; }
                OnEditValueChanged();
            }
        }

        protected override object GetValue() => spin.Value;
        protected override void SetValue(object v)
        {
            if (v == null || v is DBNull) { Value = 0m; return; }
            Value = Convert.ToDecimal(v, CultureInfo.CurrentCulture);
        }

        [Browsable(true)]
        public override string Text
        {
            get => spin.Value.ToString(CultureInfo.CurrentCulture);
            set { if (decimal.TryParse(value, out var d)) Value = d; }
        }
    }

    /// <summary>A check box; EditValue is the Boolean state.</summary>
    public class CheckEdit : BaseEdit
    {
        private readonly CheckBox box = new CheckBox();

        public CheckEdit()
        {
            Properties = new RepositoryItemCheckEdit();
            Properties.CaptionChanged += (s, e) => box.Text = Properties.Caption;
            box.CheckedChanged += (s, e) => { OnCheckedChanged(e); OnEditValueChanged(); };
            Forward(box);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemCheckEdit Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        public event EventHandler CheckedChanged;
        protected virtual void OnCheckedChanged(EventArgs e) => CheckedChanged?.Invoke(this, e);

        public bool Checked { get => box.Checked; set => box.Checked = value; }

        protected override object GetValue() => box.Checked;
        protected override void SetValue(object v) => box.Checked = v != null && !(v is DBNull) && Convert.ToBoolean(v, CultureInfo.InvariantCulture);

        [Browsable(true)]
        public override string Text { get => box.Text; set => box.Text = value; }
    }

    public class ProgressBarControl : BaseEdit
    {
        /// <summary>
        /// ShowTitle is ignored and the bar always runs from 0 to 100; a DevExpress progress bar
        /// draws a title over the bar when ShowTitle is set.
        /// </summary>
        private readonly ProgressBar bar = new ProgressBar { Minimum = 0, Maximum = 100 };

        public ProgressBarControl()
        {
            Properties = new RepositoryItemProgressBar();
            Forward(bar);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItemProgressBar Properties { get; }
        public override RepositoryItem PropertiesBase => Properties;

        protected override object GetValue() => bar.Value;
        protected override void SetValue(object v)
        {
            int n = v == null || v is DBNull ? 0 : Convert.ToInt32(v, CultureInfo.InvariantCulture);
            bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, n));
            OnEditValueChanged();
        }
    }

    public class XtraMessageShowingArgs : EventArgs
    {
        public XtraMessageShowingArgs(Form form) { Form = form; }
        public Form Form { get; }
    }

    public delegate void XtraMessageShowingEventHandler(object sender, XtraMessageShowingArgs e);

    public class XtraInputBoxArgs
    {
        public string Caption { get; set; } = "";
        public string Prompt { get; set; } = "";
        public int DefaultButtonIndex { get; set; }
        public BaseEdit Editor { get; set; }
        public event XtraMessageShowingEventHandler Showing;
        internal void RaiseShowing(Form form) => Showing?.Invoke(this, new XtraMessageShowingArgs(form));
    }

    /// <summary>A modal box asking for one value: the Editor's EditValue on OK, Nothing on Cancel.</summary>
    public static class XtraInputBox
    {
        public static object Show(XtraInputBoxArgs args)
        {
            var editor = args.Editor ?? new TextEdit();
            using (var form = new XtraForm())
            {
                form.Text = args.Caption;
                form.FormBorderStyle = FormBorderStyle.FixedDialog;
                form.MinimizeBox = false;
                form.MaximizeBox = false;
                form.StartPosition = FormStartPosition.CenterParent;
                form.ClientSize = new Size(360, 110);
                var prompt = new Label { Text = args.Prompt, Location = new Point(12, 10), AutoSize = true };
                editor.Location = new Point(12, 32);
                editor.Width = 336;
                // DefaultButtonIndex is ignored, so OK is always the accept button, whereas
                // DevExpress uses DefaultButtonIndex to choose which button is the default.
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(192, 72) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(273, 72) };
                form.Controls.AddRange(new Control[] { prompt, editor, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                args.RaiseShowing(form);
                var result = form.ShowDialog();
                form.Controls.Remove(editor);
                return result == DialogResult.OK ? editor.EditValue ?? editor.Text : null;
            }
        }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum BestFitMode { None, BestFit, BestFitResizePopup }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Combo, Delete, OK, Plus, Minus, Redo, Undo, SpinRight, SpinLeft, SpinUp, SpinDown, DropDown, Search, Clear, Separator }
    public enum CheckBoxStyle { Default, Custom, SvgCheckBox1, SvgCheckBox2, SvgToggle1, SvgRadio1, SvgRadio2, SvgStar1, SvgStar2, SvgFlag1, SvgFlag2, SvgHeart1, SvgHeart2, SvgLock1, SvgThumb1 }
    public enum CheckStyles { Standard, Radio, UserDefined, Style1, Style2, Style3, Style4, Style5, Style6, Style7, Style8, Style9, Style10, Style11, Style12, Style13, Style14, Style15, Style16, UserDefined2 }
    public enum SearchMode { OnlyInPopup, AutoFilter, AutoComplete, AutoSearch }
    public enum StyleIndeterminate { Unchecked, Grayed, Inactive }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }

    public class EditorButtonImageOptions
    {
        public Image Image { get; set; }
    }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }

        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            EditorButtonImageOptions imageOptions, KeyShortcut shortcut, AppearanceObject appearance, AppearanceObject appearanceHovered,
            AppearanceObject appearancePressed, AppearanceObject appearanceDisabled, string toolTip, object tag, SuperToolTip superTip,
            ToolTipAnchor toolTipAnchor)
        {
            Kind = kind;
            Caption = caption;
            Width = width;
            Enabled = enabled;
            Visible = visible;
            IsLeft = isLeft;
            ImageOptions = imageOptions ?? new EditorButtonImageOptions();
            Shortcut = shortcut;
            ToolTip = toolTip;
            Tag = tag;
            SuperTip = superTip;
        }

        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public int Width { get; set; } = -1;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool IsLeft { get; set; }
        public EditorButtonImageOptions ImageOptions { get; set; } = new EditorButtonImageOptions();
        public KeyShortcut Shortcut { get; set; }
        public string ToolTip { get; set; }
        public object Tag { get; set; }
        public SuperToolTip SuperTip { get; set; }
    }

    /// <summary>The buttons of a button editor; Changed tells the editor to rebuild them.</summary>
    public class EditorButtonCollection : CollectionBase
    {
        internal event EventHandler Changed;
        public EditorButton this[int index] => (EditorButton)List[index];
        public int Add(EditorButton button) { int i = List.Add(button); Changed?.Invoke(this, EventArgs.Empty); return i; }
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) List.Add(b); Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnClearComplete() => Changed?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>The items of a combo box editor.</summary>
    public class ComboBoxItemCollection : CollectionBase
    {
        internal event EventHandler Changed;
        public object this[int index] => List[index];
        public int Add(object item) { int i = List.Add(item); Changed?.Invoke(this, EventArgs.Empty); return i; }
        public void AddRange(object[] items) { foreach (var o in items) List.Add(o); Changed?.Invoke(this, EventArgs.Empty); }
        public bool Contains(object item) => List.Contains(item);
        public int IndexOf(object item) => List.IndexOf(item);
        public void Remove(object item) { List.Remove(item); Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnClearComplete() => Changed?.Invoke(this, EventArgs.Empty);
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }

    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class QueryCheckStateByValueEventArgs : EventArgs
    {
        public QueryCheckStateByValueEventArgs(object value) { Value = value; }
        public object Value { get; }
        public CheckState CheckState { get; set; }
        public bool Handled { get; set; }
    }

    public delegate void QueryCheckStateByValueEventHandler(object sender, QueryCheckStateByValueEventArgs e);
}

namespace DevExpress.XtraEditors.Mask
{
    public class MaskProperties
    {
        public string EditMask { get; set; } = "";
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Settings of an editor; also used alone as a grid column's in-place editor.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; } = "";
        public bool AutoHeight { get; set; } = true;
        public bool ReadOnly { get; set; }
        public object Tag { get; set; }
        public string NullText { get; set; } = "";
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public string NullValuePrompt { get; set; } = "";
        public bool NullValuePromptShowForEmptyValue { get; set; }
        public int MaxLength { get; set; }
        public bool UseReadOnlyAppearance { get; set; } = true;
        public DevExpress.XtraEditors.Mask.MaskProperties Mask { get; } = new DevExpress.XtraEditors.Mask.MaskProperties();
        public TextEditStyles TextEditStyle { get; set; }
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit { }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public event ButtonPressedEventHandler ButtonClick;
        internal void RaiseButtonClick(object sender, ButtonPressedEventArgs e) => ButtonClick?.Invoke(sender, e);
        /// <summary>Clicks a button of this in-place editor (a grid cell's button).</summary>
        internal void PerformButtonClick(object sender, EditorButton button) => RaiseButtonClick(sender, new ButtonPressedEventArgs(button));
    }

    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public DefaultBoolean AllowDropDownWhenReadOnly { get; set; }
        public DevExpress.XtraEditors.HighlightStyle HighlightedItemStyle { get; set; }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemButtonEdit
    {
        private object dataSource;
        private string displayMember = "";
        private string valueMember = "";
        internal event EventHandler DataChanged;

        public object DataSource { get => dataSource; set { dataSource = value; DataChanged?.Invoke(this, EventArgs.Empty); } }
        public string DisplayMember { get => displayMember; set { displayMember = value; DataChanged?.Invoke(this, EventArgs.Empty); } }
        public string ValueMember { get => valueMember; set { valueMember = value; DataChanged?.Invoke(this, EventArgs.Empty); } }
        public BestFitMode BestFitMode { get; set; }
        public int DropDownRows { get; set; } = 7;
        public SearchMode SearchMode { get; set; }
        public int AutoSearchColumnIndex { get; set; }

        /// <summary>The DisplayMember text of the row whose ValueMember equals a value.</summary>
        internal string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return NullText ?? "";
            var list = DevExpress.Data.ListHelper.GetList(dataSource, "");
            if (list == null || string.IsNullOrEmpty(valueMember)) return Convert.ToString(value);
            var props = DevExpress.Data.ListHelper.GetProperties(list);
            var vp = props.Find(valueMember, true);
            var dp = props.Find(displayMember ?? "", true);
            if (vp == null || dp == null) return Convert.ToString(value);
            foreach (var row in list)
                if (Equals(Convert.ToString(vp.GetValue(row)), Convert.ToString(value))) return Convert.ToString(dp.GetValue(row));
            return Convert.ToString(value);
        }
    }

    public class RepositoryItemDateEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemTimeEdit CalendarTimeProperties => calendar ?? (calendar = new RepositoryItemTimeEdit());
        private RepositoryItemTimeEdit calendar;
    }

    public class RepositoryItemTimeEdit : RepositoryItemDateEdit { }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        private decimal min, max;
        private bool isFloat = true;
        internal event EventHandler RangeChanged;
        public decimal MinValue { get => min; set { min = value; RangeChanged?.Invoke(this, EventArgs.Empty); } }
        public decimal MaxValue { get => max; set { max = value; RangeChanged?.Invoke(this, EventArgs.Empty); } }
        public bool IsFloatValue { get => isFloat; set { isFloat = value; RangeChanged?.Invoke(this, EventArgs.Empty); } }
    }

    public class CheckBoxOptions
    {
        public CheckBoxStyle Style { get; set; }
    }

    public class CheckEditImageOptions
    {
        public Image ImageChecked { get; set; }
    }

    /// <summary>Check box settings; maps a cell value to a check state (QueryCheckStateByValue first).</summary>
    public class RepositoryItemCheckEdit : RepositoryItem
    {
        private string caption = "";
        internal event EventHandler CaptionChanged;

        public string Caption { get => caption; set { caption = value; CaptionChanged?.Invoke(this, EventArgs.Empty); } }
        public CheckStyles CheckStyle { get; set; }
        public StyleIndeterminate NullStyle { get; set; }
        public string DisplayValueChecked { get; set; } = "";
        public string DisplayValueGrayed { get; set; } = "";
        public string DisplayValueUnchecked { get; set; } = "";
        public CheckBoxOptions CheckBoxOptions { get; } = new CheckBoxOptions();
        public CheckEditImageOptions ImageOptions { get; } = new CheckEditImageOptions();

        public event QueryCheckStateByValueEventHandler QueryCheckStateByValue;

        internal CheckState GetCheckState(object value)
        {
            var e = new QueryCheckStateByValueEventArgs(value);
            QueryCheckStateByValue?.Invoke(this, e);
            if (e.Handled) return e.CheckState;
            if (value == null || value is DBNull) return NullStyle == StyleIndeterminate.Unchecked ? CheckState.Unchecked : CheckState.Indeterminate;
            if (value is bool b) return b ? CheckState.Checked : CheckState.Unchecked;
            try { return Convert.ToBoolean(value, CultureInfo.InvariantCulture) ? CheckState.Checked : CheckState.Unchecked; }
            catch (FormatException) { return CheckState.Indeterminate; }
            catch (InvalidCastException) { return CheckState.Indeterminate; }
        }

        internal string GetDisplayText(object value)
        {
            switch (GetCheckState(value))
            {
                case CheckState.Checked: return DisplayValueChecked ?? "";
                case CheckState.Unchecked: return DisplayValueUnchecked ?? "";
                default: return DisplayValueGrayed ?? "";
            }
        }
    }

    public class RepositoryItemProgressBar : RepositoryItem
    {
        public bool ShowTitle { get; set; }
    }
}
