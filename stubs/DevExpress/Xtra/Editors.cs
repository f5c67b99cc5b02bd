// Stand-in for the vendor's Windows editors (DevExpress.XtraEditors, .Repository, .Controls,
// XtraFilterEditor, DXErrorProvider): each editor is a plain Windows Forms control that holds and
// shows the value the code gives it; repository items hold the settings the code sets.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// Each editor here wraps one plain Windows Forms control and keeps its own EditValue. Setting
    /// EditValue shows the value through ShowValue, and changes made in the inner control flow back
    /// into EditValue. Repository items raise Changed when some of their settings change. The combo
    /// box, look-up and progress bar editors listen for that event and reload their inner control.
    /// </summary>
    public enum SplitFixedPanel { None, Panel1, Panel2 }
    public enum FilterEditorViewMode { Visual, Text, VisualAndText, TextAndVisual }

    /// <summary>A form of the vendor's look; a plain form here.</summary>
    public class XtraForm : Form { }

    public class XtraUserControl : UserControl { }

    public class PanelControl : Panel { public BorderStyles BorderStyle { get; set; } }

    public class GroupControl : GroupBox { }

    public class SplitContainerControl : SplitContainer
    {
        public new SplitFixedPanel FixedPanel
        {
            get { return (SplitFixedPanel)(int)base.FixedPanel; }
            set { base.FixedPanel = (FixedPanel)(int)value; }
        }
        public int SplitterPosition { get { return SplitterDistance; } set { if (value > 0) SplitterDistance = value; } }
    }

    /// <summary>
    /// Every overload shows the standard Windows message box and not the library's skinned dialog,
    /// so the message box does not follow the application's look.
    /// </summary>
    public static class XtraMessageBox
    {
        public static DialogResult Show(string text) { return MessageBox.Show(text); }
        public static DialogResult Show(string text, string caption) { return MessageBox.Show(text, caption); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(text, caption, buttons); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(text, caption, buttons, icon); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) { return MessageBox.Show(text, caption, buttons, icon, defaultButton); }
        public static DialogResult Show(IWin32Window owner, string text) { return MessageBox.Show(owner, text); }
        public static DialogResult Show(IWin32Window owner, string text, string caption) { return MessageBox.Show(owner, text, caption); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(owner, text, caption, buttons); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(owner, text, caption, buttons, icon); }
    }

    /// <summary>Shares appearance among editors; holds nothing the editors read here.</summary>
    public class StyleController : Component
    {
        public StyleController() { }
        public StyleController(IContainer container) { container?.Add(this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
        private AppearanceObject appearance;
        public AppearanceObject Appearance { get { return appearance ?? (appearance = new AppearanceObject(this)); } }
        public new BorderStyles BorderStyle { get; set; }
    }

    public class SimpleButton : Button
    {
        public Image Image { get { return base.Image; } set { base.Image = value; } }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    /// <summary>Base of the editors: a control holding an edit value shown by an inner Windows Forms control.</summary>
    public class BaseEdit : UserControl
    {
        private object editValue;
        private RepositoryItem properties;
        protected readonly Control Inner;

        public BaseEdit() : this(new TextBox()) { }
        protected BaseEdit(Control inner)
        {
            Inner = inner;
            Inner.Dock = DockStyle.Fill;
            Controls.Add(Inner);
            Size = new Size(150, 21);
            Inner.TextChanged += (s, e) => OnInnerTextChanged();
            Inner.KeyDown += (s, e) => OnKeyDown(e);
            Inner.KeyUp += (s, e) => OnKeyUp(e);
            Inner.LostFocus += (s, e) => OnLostFocus(e);
        }

        public RepositoryItem Properties { get { return properties ?? (properties = CreateProperties()); } }
        protected virtual RepositoryItem CreateProperties() { return new RepositoryItem(); }

        public virtual object EditValue
        {
            get { return editValue; }
            set
            {
                if (Equals(editValue, value)) return;
                editValue = value;
                ShowValue(value);
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        protected virtual void ShowValue(object value) { Inner.Text = value == null ? "" : Convert.ToString(value); }
        protected virtual void OnInnerTextChanged()
        {
            if (Inner.Text == Convert.ToString(editValue)) return;
            editValue = Inner.Text;
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            OnTextChanged(EventArgs.Empty);
        }

        public override string Text { get { return Inner.Text; } set { Inner.Text = value; } }
        public bool ReadOnly { get { return Properties.ReadOnly; } set { Properties.ReadOnly = value; Inner.Enabled = !value; } }
        public StyleController StyleController { get; set; }

        public event EventHandler EditValueChanged;
    }

    public class TextEdit : BaseEdit
    {
        public TextEdit() : base(new TextBox()) { }
        protected TextEdit(Control inner) : base(inner) { }
        public new RepositoryItemTextEdit Properties { get { return (RepositoryItemTextEdit)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemTextEdit(); }
        public void SelectAll() { (Inner as TextBox)?.SelectAll(); }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() : base(new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, AcceptsReturn = true }) { }
    }

    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() { }
        protected ButtonEdit(Control inner) : base(inner) { }
        public event ButtonPressedEventHandler ButtonClick;
        protected void OnButtonClick(EditorButton b) { ButtonClick?.Invoke(this, new ButtonPressedEventArgs(b)); }
    }

    /// <summary>An editor with a drop-down: here a combo box whose list opens as the popup.</summary>
    public class PopupBaseEdit : TextEdit
    {
        public PopupBaseEdit() : this(new ComboBox()) { }
        protected PopupBaseEdit(ComboBox combo) : base(combo)
        {
            Combo = combo;
            combo.DropDown += (s, e) => Popup?.Invoke(this, EventArgs.Empty);
            combo.DropDownClosed += (s, e) => CloseUp?.Invoke(this, new CloseUpEventArgs(EditValue));
        }
        protected ComboBox Combo { get; }
        public bool IsPopupOpen { get { return Combo.DroppedDown; } }
        public void ShowPopup() { Combo.DroppedDown = true; }
        public void ClosePopup() { Combo.DroppedDown = false; }
        public event EventHandler Popup;
        public event CloseUpEventHandler CloseUp;
    }

    public class ComboBoxEdit : PopupBaseEdit
    {
        public ComboBoxEdit()
        {
            Properties.Items.Changed += (s, e) => { Combo.Items.Clear(); foreach (object o in Properties.Items) Combo.Items.Add(o); Combo.Sorted = Properties.Sorted; };
            Combo.SelectedIndexChanged += (s, e) => { if (Combo.SelectedItem != null) EditValue = Combo.SelectedItem; };
        }
        public new RepositoryItemComboBox Properties { get { return (RepositoryItemComboBox)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemComboBox(); }
        public int SelectedIndex { get { return Combo.SelectedIndex; } set { Combo.SelectedIndex = value; } }
        public object SelectedItem { get { return Combo.SelectedItem; } set { Combo.SelectedItem = value; } }
    }

    /// <summary>Picks a row of its data source; shows DisplayMember, holds ValueMember.</summary>
    public class LookUpEdit : PopupBaseEdit
    {
        public LookUpEdit()
        {
            Combo.DropDownStyle = ComboBoxStyle.DropDownList;
            Properties.Changed += (s, e) => Bind();
            Combo.SelectedIndexChanged += (s, e) => { if (Combo.SelectedIndex >= 0) EditValue = Combo.SelectedValue ?? Combo.SelectedItem; };
        }
        public new RepositoryItemLookUpEdit Properties { get { return (RepositoryItemLookUpEdit)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemLookUpEdit(); }
        private void Bind()
        {
            Combo.DisplayMember = Properties.DisplayMember ?? "";
            Combo.ValueMember = Properties.ValueMember ?? "";
            Combo.DataSource = Properties.DataSource;
        }
        protected override void ShowValue(object value) { if (Combo.DataSource != null && !string.IsNullOrEmpty(Combo.ValueMember)) Combo.SelectedValue = value ?? DBNull.Value; else base.ShowValue(value); }
    }

    public class CheckEdit : BaseEdit
    {
        public CheckEdit() : base(new CheckBox()) { ((CheckBox)Inner).CheckedChanged += (s, e) => { EditValue = Checked; CheckedChanged?.Invoke(this, e); }; }
        public bool Checked { get { return ((CheckBox)Inner).Checked; } set { ((CheckBox)Inner).Checked = value; } }
        protected override void ShowValue(object value) { ((CheckBox)Inner).Checked = value is bool b && b; }
        public event EventHandler CheckedChanged;
    }

    /// <summary>
    /// A date editor: a text box taking a typed date (the culture's or another plain date form), with a
    /// picker beside it whose calendar picks one; an empty date shows blank; the date alone is stored unless EditTime.
    /// </summary>
    public class DateEdit : BaseEdit
    {
        private bool showing, editTime, dropped;
        private readonly DateTimePicker Picker = new DateTimePicker { Dock = DockStyle.Right, Width = 22, Format = DateTimePickerFormat.Custom, CustomFormat = " ", TabStop = false };
        public DateEdit() : base(new TextBox())
        {
            Controls.Add(Picker);
            Picker.ValueChanged += (s, e) => Pick();
            Picker.CloseUp += (s, e) => PickShown();
            // Mono's picker raises no CloseUp: the focus coming back from its calendar closes it
            Picker.DropDown += (s, e) => dropped = true;
            Picker.GotFocus += (s, e) => { if (dropped) { dropped = false; PickShown(); } };
            Inner.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { Typed(false); ShowValue(EditValue); } };
            Inner.Leave += (s, e) => { Typed(false); ShowValue(EditValue); };
        }
        private string DateFormat { get { var f = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat; return EditTime ? f.ShortDatePattern + " " + f.ShortTimePattern : f.ShortDatePattern; } }
        /// <summary>The time of day is shown and kept.</summary>
        public bool EditTime { get { return editTime; } set { editTime = value; ShowValue(EditValue); } }
        private void Pick() { if (!showing) EditValue = EditTime ? Picker.Value : Picker.Value.Date; }
        /// <summary>The date the closed calendar shows is the one picked, also when it was shown already.</summary>
        private void PickShown() { if (EditValue == null || Equals(EditValue, DateTime.MinValue)) Pick(); }
        public DateTime DateTime { get { return Picker.Value; } set { Picker.Value = value; } }
        protected override void OnInnerTextChanged() { if (!showing) Typed(true); }
        /// <summary>Stores the typed date (while typing, once its day, month and whole year are typed); a cleared text stores no date.</summary>
        private void Typed(bool typing)
        {
            string text = Inner.Text.Trim();
            DateTime d;
            if (text.Length == 0) EditValue = null;
            else if (DateTime.TryParse(text, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.AllowWhiteSpaces, out d) && d >= DateTimePicker.MinimumDateTime
                && (!typing || (text.Contains(d.Year.ToString()) && System.Text.RegularExpressions.Regex.Matches(text, @"\d+").Count >= 3)))
            {
                showing = typing; // the text being typed stays as it is
                try { EditValue = EditTime ? d : d.Date; } finally { showing = false; }
            }
        }
        protected override void ShowValue(object value)
        {
            bool empty = !(value is DateTime d && d >= DateTimePicker.MinimumDateTime);
            bool typing = showing;
            showing = true;
            try
            {
                if (!typing) Inner.Text = empty ? "" : ((DateTime)value).ToString(DateFormat);
                if (!empty) Picker.Value = (DateTime)value;
            }
            finally { showing = false; }
        }
    }

    public class SpinEdit : BaseEdit
    {
        public SpinEdit() : base(new NumericUpDown { DecimalPlaces = 2, Minimum = decimal.MinValue, Maximum = decimal.MaxValue }) { ((NumericUpDown)Inner).ValueChanged += (s, e) => EditValue = Value; }
        public new RepositoryItemSpinEdit Properties { get { return (RepositoryItemSpinEdit)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemSpinEdit(); }
        public decimal Value { get { return ((NumericUpDown)Inner).Value; } set { ((NumericUpDown)Inner).Value = value; } }
        protected override void ShowValue(object value) { if (value != null && value != DBNull.Value) ((NumericUpDown)Inner).Value = Convert.ToDecimal(value); }
    }

    /// <summary>A number editor; the calculator itself is the plain numeric box.</summary>
    public class CalcEdit : SpinEdit { }

    public class PictureEdit : BaseEdit
    {
        public PictureEdit() : base(new PictureBox { SizeMode = PictureBoxSizeMode.Zoom }) { }
        public new RepositoryItemPictureEdit Properties { get { return (RepositoryItemPictureEdit)base.Properties; } }
        protected override RepositoryItem CreateProperties() { return new RepositoryItemPictureEdit(); }
        public Image Image { get { return ((PictureBox)Inner).Image; } set { ((PictureBox)Inner).Image = value; } }
        protected override void ShowValue(object value)
        {
            if (value is Image img) Image = img;
            else if (value is byte[] bytes && bytes.Length > 0) using (var ms = new System.IO.MemoryStream(bytes)) Image = new Bitmap(Image.FromStream(ms));
            else Image = null;
        }
    }

    public class ProgressBarControl : BaseEdit
    {
        public ProgressBarControl() : this(new ProgressBar()) { }
        protected ProgressBarControl(ProgressBar bar) : base(bar) { }
        public new RepositoryItemProgressBar Properties { get { return (RepositoryItemProgressBar)base.Properties; } }
        protected override RepositoryItem CreateProperties() { var p = new RepositoryItemProgressBar(); p.Changed += (s, e) => Apply(); return p; }
        private void Apply() { var bar = (ProgressBar)Inner; bar.Minimum = Properties.Minimum; bar.Maximum = Math.Max(Properties.Minimum, Properties.Maximum); }
        protected override void ShowValue(object value)
        {
            var bar = (ProgressBar)Inner;
            if (value == null || value == DBNull.Value) return;
            int v = Convert.ToInt32(value);
            bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, v));
        }
        public int Position { get { return ((ProgressBar)Inner).Value; } set { EditValue = value; } }
        /// <summary>
        /// The bar steps by its own Windows Forms Step, not by Properties.Step, which is never
        /// copied to it. EditValue is left as it was, unlike the library, which moves Position by
        /// Properties.Step.
        /// </summary>
        public void PerformStep() { ((ProgressBar)Inner).PerformStep(); }
    }

    public class MarqueeProgressBarControl : ProgressBarControl
    {
        public MarqueeProgressBarControl() : base(new ProgressBar { Style = ProgressBarStyle.Marquee }) { }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Combo, Delete, OK, Plus, Minus, Redo, Undo, Search, Clear }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }

    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
    }

    public class EditorButtonCollection : List<EditorButton> { }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class CloseUpEventArgs : EventArgs
    {
        public CloseUpEventArgs(object value) { Value = value; AcceptValue = true; }
        public object Value { get; set; }
        public bool AcceptValue { get; set; }
    }
    public delegate void CloseUpEventHandler(object sender, CloseUpEventArgs e);

    /// <summary>The items of a combo box; tells its editor when they change.</summary>
    public class ComboBoxItemCollection : CollectionBase
    {
        public event EventHandler Changed;
        public int Add(object item) { int i = List.Add(item); return i; }
        public void AddRange(object[] items) { foreach (object o in items) List.Add(o); }
        public object this[int index] { get { return List[index]; } set { List[index] = value; } }
        public bool Contains(object item) { return List.Contains(item); }
        public void Remove(object item) { List.Remove(item); }
        /// <summary>
        /// This method does nothing, so each item added or removed before EndUpdate still raises
        /// Changed on its own and makes the editor reload its list every time. The library holds
        /// change notices until EndUpdate. AddRange raises Changed once per item for the same
        /// reason.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnInsertComplete(int index, object value) { Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnRemoveComplete(int index, object value) { Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnClearComplete() { Changed?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom }
    public class MaskProperties
    {
        public string EditMask { get; set; }
        public MaskType MaskType { get; set; }
        public bool UseMaskAsDisplayFormat { get; set; }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Editor settings shared by a standalone editor or a grid column.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        private bool readOnly;
        public string Name { get; set; }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; OnChanged(); } }
        public bool AutoHeight { get; set; } = true;
        public bool AllowFocused { get; set; } = true;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public XtraEditors.Controls.EditorButtonCollection Buttons { get; } = new XtraEditors.Controls.EditorButtonCollection();
        /// <summary>
        /// Mask, DisplayFormat, EditFormat and NullText are only stored here. No editor reads them,
        /// so the text shows in the inner control's plain form. In the library, these settings mask
        /// and format the shown and typed text.
        /// </summary>
        public XtraEditors.Mask.MaskProperties Mask { get; } = new XtraEditors.Mask.MaskProperties();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public object NullText { get; set; }
        public event EventHandler Changed;
        public event EventHandler EditValueChanged;
        protected void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
        internal void RaiseEditValueChanged(object sender) { EditValueChanged?.Invoke(sender, EventArgs.Empty); }
        /// <summary>The editor a grid cell of the item's column is edited in; none: the grid's own text cell.</summary>
        public virtual BaseEdit CreateEditor() { return null; }
        public void BeginInit() { }
        public void EndInit() { OnChanged(); }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public XtraEditors.Controls.TextEditStyles TextEditStyle { get; set; }
        /// <summary>
        /// MaxLength is only stored and never reaches a text box, so typing is not limited, unlike
        /// the library.
        /// </summary>
        public int MaxLength { get; set; }
    }
    public class RepositoryItemMemoEdit : RepositoryItemTextEdit { }
    public class RepositoryItemButtonEdit : RepositoryItemTextEdit { }
    public class RepositoryItemPopupBase : RepositoryItemButtonEdit { }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public RepositoryItemComboBox() { Items.Changed += (s, e) => OnChanged(); }
        public XtraEditors.Controls.ComboBoxItemCollection Items { get; } = new XtraEditors.Controls.ComboBoxItemCollection();
        public bool Sorted { get; set; }
        public bool ImmediatePopup { get; set; }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemPopupBase
    {
        private object dataSource;
        public object DataSource { get { return dataSource; } set { dataSource = value; OnChanged(); } }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
    }

    public class RepositoryItemCheckEdit : RepositoryItem { }
    public class RepositoryItemDateEdit : RepositoryItemPopupBase { }
    public class RepositoryItemPictureEdit : RepositoryItem { public bool ShowMenu { get; set; } = true; }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public bool IsFloatValue { get; set; } = true;
        /// <summary>
        /// MinValue, MaxValue, Increment and IsFloatValue are only stored. The numeric box keeps
        /// its full decimal range, its two decimal places and its default step. In the library,
        /// these settings bound and step the value.
        /// </summary>
        public decimal MaxValue { get; set; }
        public decimal MinValue { get; set; }
        public decimal Increment { get; set; } = 1;
    }
    public class RepositoryItemCalcEdit : RepositoryItemSpinEdit { }

    public class RepositoryItemProgressBar : RepositoryItem
    {
        private int minimum, maximum = 100;
        public int Minimum { get { return minimum; } set { minimum = value; OnChanged(); } }
        public int Maximum { get { return maximum; } set { maximum = value; OnChanged(); } }
        public int Step { get; set; } = 10;
        public bool ShowTitle { get; set; }
    }
    public class RepositoryItemMarqueeProgressBar : RepositoryItemProgressBar { }

    public class RepositoryItemCollection : List<RepositoryItem>
    {
        public new void AddRange(IEnumerable<RepositoryItem> items) { base.AddRange(items); }
    }
}

namespace DevExpress.XtraFilterEditor
{
    /// <summary>Shows a filter as text that the user can edit.</summary>
    public class FilterEditorControl : UserControl
    {
        private readonly TextBox box = new TextBox { Dock = DockStyle.Fill, Multiline = true };
        public FilterEditorControl() { Controls.Add(box); }
        /// <summary>
        /// ViewMode is ignored, and the filter is always edited as raw text. The library offers a
        /// visual condition tree in the visual modes.
        /// </summary>
        public XtraEditors.FilterEditorViewMode ViewMode { get; set; }
        public string FilterString { get { return box.Text; } set { box.Text = value; } }
    }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical, User1 }
    public class DXErrorProvider : ErrorProvider
    {
        public DXErrorProvider() { }
        public DXErrorProvider(IContainer container) : base(container) { }
        /// <summary>
        /// The error type is dropped, so every type shows the standard Windows Forms error icon.
        /// The library picks the icon by type.
        /// </summary>
        public void SetError(Control control, string text, ErrorType type) { SetError(control, text); }
    }
}
