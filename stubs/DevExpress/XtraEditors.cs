// Stand-in for DevExpress's WinForms controls (no registry serves them): DevExpress.XtraEditors,
// the editors and containers of LegalDocumentSign's forms, built over System.Windows.Forms.
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { NoBorder }
    public enum PictureSizeMode { Zoom }
    public enum PaintStyles { Light }
    public enum ButtonPredefines { Combo }

    public class RadioGroupItem
    {
        public RadioGroupItem(object value, string description)
        {
            Value = value;
            Description = description;
        }

        internal object Value { get; }
        internal string Description { get; }
    }

    public class LookUpColumnInfo
    {
        /// <summary>
        /// Both constructors ignore their arguments, so Columns never shapes the list. LookUpEdit
        /// shows one DisplayMember text per item, where DevExpress shows these columns in its
        /// drop-down.
        /// </summary>
        public LookUpColumnInfo(string fieldName, string caption) { }

        public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString, bool visible,
            HorzAlignment alignment, Data.ColumnSortOrder sortOrder, DefaultBoolean allowSort) { }
    }

    public class EditorButton
    {
        /// <summary>
        /// The kind is ignored here; the arrow shown is the ComboBox's own.
        /// </summary>
        public EditorButton(ButtonPredefines kind) { }
    }
}

namespace DevExpress.XtraEditors
{
    public enum SplitPanelVisibility { Both, Panel1, Panel2 }
    public enum SplitFixedPanel { None, Panel1, Panel2 }

    public class FormIconOptions
    {
        private readonly Form form;
        internal FormIconOptions(Form form) { this.form = form; }
        public Icon Icon { get => form.Icon; set { if (value != null) form.Icon = value; } }
        public bool ShowIcon { get => form.ShowIcon; set => form.ShowIcon = value; }
    }

    public class XtraForm : Form
    {
        public XtraForm() { IconOptions = new FormIconOptions(this); }
        public FormIconOptions IconOptions { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class ButtonImageOptions
    {
        private readonly ButtonBase button;
        internal ButtonImageOptions(ButtonBase button) { this.button = button; }
        public Image Image { get => button.Image; set { button.Image = value; button.TextImageRelation = TextImageRelation.ImageBeforeText; } }
    }

    public class SimpleButton : Button
    {
        public SimpleButton() { ImageOptions = new ButtonImageOptions(this); }
        public ButtonImageOptions ImageOptions { get; }
        public bool AllowFocus { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
        public PaintStyles PaintStyle { get; set; }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
    }

    /// <summary>Editor settings; those with a meaning here reach the control.</summary>
    public class RepositoryItem : ISupportInitialize
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public BorderStyles BorderStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        private readonly TextBox box;
        internal RepositoryItemTextEdit(TextBox box) { this.box = box; }
        public int MaxLength { get => box.MaxLength; set => box.MaxLength = value; }
        public char PasswordChar { get => box.PasswordChar; set => box.PasswordChar = value; }
    }

    public class TextEdit : TextBox
    {
        public TextEdit() { Properties = new RepositoryItemTextEdit(this); }
        public RepositoryItemTextEdit Properties { get; }
        public bool EnterMoveNextControl { get; set; }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (EnterMoveNextControl && !Multiline && e.KeyCode == Keys.Enter)
            {
                Parent?.SelectNextControl(this, true, true, true, true);
                e.Handled = true;
            }
        }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit()
        {
            Multiline = true;
            ScrollBars = ScrollBars.Vertical;
            AcceptsReturn = true;
        }
    }

    public class GroupControl : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        public new BorderStyles BorderStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        private readonly PictureBox box;
        internal RepositoryItemPictureEdit(PictureBox box) { this.box = box; }
        /// <summary>
        /// AllowFocused and ShowMenu are kept and not applied. In DevExpress, ShowMenu turns the
        /// picture's context menu on or off.
        /// </summary>
        public bool AllowFocused { get; set; }
        public bool ShowMenu { get; set; }
        /// <summary>Zoom, the one mode the forms set, shows the whole picture.</summary>
        public PictureSizeMode SizeMode { set => box.SizeMode = PictureBoxSizeMode.Zoom; }
    }

    public class PictureEdit : PictureBox
    {
        public PictureEdit() { Properties = new RepositoryItemPictureEdit(this); }
        public RepositoryItemPictureEdit Properties { get; }
        /// <summary>The image shown.</summary>
        public object EditValue { get => Image; set => Image = value as Image; }
    }

    public class SplitGroupPanel : Panel, ISupportInitialize
    {
        public SplitGroupPanel() { Dock = DockStyle.Fill; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Two panels side by side; PanelVisibility Panel1 hides the second one.</summary>
    public class SplitContainerControl : SplitContainer, ISupportInitialize
    {
        private int splitterPosition = -1;
        private SplitPanelVisibility panelVisibility;

        public SplitContainerControl()
        {
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
        }

        public new SplitGroupPanel Panel1 { get; } = new SplitGroupPanel();
        public new SplitGroupPanel Panel2 { get; } = new SplitGroupPanel();

        public new SplitFixedPanel FixedPanel
        {
            get => (SplitFixedPanel)base.FixedPanel;
            set => base.FixedPanel = (FixedPanel)value;
        }

        /// <summary>The fixed panel's size (the first panel's when none is fixed).</summary>
        public int SplitterPosition
        {
            get => splitterPosition;
            set { splitterPosition = value; ApplySplitter(); }
        }

        public SplitPanelVisibility PanelVisibility
        {
            get => panelVisibility;
            set
            {
                panelVisibility = value;
                Panel1Collapsed = value == SplitPanelVisibility.Panel2;
                Panel2Collapsed = value == SplitPanelVisibility.Panel1;
            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            ApplySplitter();
        }

        private void ApplySplitter()
        {
            if (splitterPosition < 0) return;
            var distance = FixedPanel == SplitFixedPanel.Panel2 ? Width - splitterPosition - SplitterWidth : splitterPosition;
            if (distance > Panel1MinSize && distance < Width - Panel2MinSize - SplitterWidth) SplitterDistance = distance;
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        public ItemCollection<RadioGroupItem> Items { get; } = new ItemCollection<RadioGroupItem>();
    }

    /// <summary>Radio buttons made from Properties.Items; EditValue is the chosen item's value.</summary>
    public class RadioGroup : Panel
    {
        private int selectedIndex = -1;

        public RadioGroup()
        {
            Properties.Items.Changed += Build;
        }

        public RepositoryItemRadioGroup Properties { get; } = new RepositoryItemRadioGroup();
        public event EventHandler SelectedIndexChanged;

        private int SelectedIndex
        {
            get => selectedIndex;
            set
            {
                if (value == selectedIndex) return;
                selectedIndex = value;
                for (int i = 0; i < Controls.Count; i++) ((RadioButton)Controls[i]).Checked = i == value;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// A value that matches no item unchecks every button and reads back as null. A DevExpress
        /// RadioGroup keeps any EditValue set on it.
        /// </summary>
        public object EditValue
        {
            get => selectedIndex >= 0 && selectedIndex < Properties.Items.Count ? Properties.Items[selectedIndex].Value : null;
            set => SelectedIndex = Properties.Items.ToList().FindIndex(item => Equals(item.Value, value));
        }

        private void Build()
        {
            Controls.Clear();
            int top = 2;
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                int index = i;
                var button = new RadioButton { Text = Properties.Items[i].Description, AutoSize = true, Left = 4, Top = top, Checked = i == selectedIndex };
                button.CheckedChanged += (s, e) => { if (button.Checked) SelectedIndex = index; };
                Controls.Add(button);
                top += 24;
            }
        }
    }

    public class RepositoryItemLookUpEdit : RepositoryItem
    {
        private object dataSource;
        private string displayMember, valueMember;
        internal event Action Changed;

        public object DataSource { get => dataSource; set { dataSource = value; Changed?.Invoke(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value; Changed?.Invoke(); } }
        public string ValueMember { get => valueMember; set { valueMember = value; Changed?.Invoke(); } }
        public ItemCollection<LookUpColumnInfo> Columns { get; } = new ItemCollection<LookUpColumnInfo>();
        public ItemCollection<EditorButton> Buttons { get; } = new ItemCollection<EditorButton>();
        /// <summary>
        /// NullText, ShowFooter, ShowHeader and DropDownRows are kept and not applied. An empty
        /// choice shows a blank box rather than NullText.
        /// </summary>
        public string NullText { get; set; }
        public bool ShowFooter { get; set; }
        public bool ShowHeader { get; set; }
        public int DropDownRows { get; set; }
    }

    /// <summary>
    /// A drop-down list over Properties.DataSource (a DataTable or a list); EditValue is the chosen
    /// item's ValueMember, GetSelectedDataRow the chosen item itself (a DataRowView for a table).
    /// </summary>
    public class LookUpEdit : ComboBox
    {
        private IList source = new object[0];

        public LookUpEdit()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            Properties.Changed += Fill;
        }

        public RepositoryItemLookUpEdit Properties { get; } = new RepositoryItemLookUpEdit();
        /// <summary>
        /// Kept and never read: Enter does not move focus out of this box, as it does in DevExpress
        /// when this is true.
        /// </summary>
        public bool EnterMoveNextControl { get; set; }
        public object MenuManager { get; set; }

        /// <summary>
        /// A value found in no item clears the choice and reads back as null, while a DevExpress
        /// LookUpEdit keeps the EditValue it was given.
        /// </summary>
        public object EditValue
        {
            get => SelectedIndex >= 0 ? Member(source[SelectedIndex], Properties.ValueMember) : null;
            set
            {
                for (int i = 0; i < source.Count; i++)
                    if (Equals(Member(source[i], Properties.ValueMember), value) || (value != null && Equals(Member(source[i], Properties.ValueMember)?.ToString(), value.ToString())))
                    { SelectedIndex = i; return; }
                SelectedIndex = -1;
            }
        }

        public object GetSelectedDataRow() => SelectedIndex >= 0 ? source[SelectedIndex] : null;

        private void Fill()
        {
            var ds = Properties.DataSource;
            source = ds is DataTable table ? (IList)table.DefaultView : ds as IList ?? new object[0];
            Items.Clear();
            foreach (var item in source) Items.Add(Member(item, Properties.DisplayMember)?.ToString() ?? "");
        }

        private static object Member(object item, string name)
        {
            if (item == null || string.IsNullOrEmpty(name)) return item;
            if (item is DataRowView view) return view.Row.Table.Columns.Contains(name) ? view[name] : null;
            return item.GetType().GetProperty(name)?.GetValue(item) ?? item.GetType().GetField(name)?.GetValue(item);
        }
    }
}
