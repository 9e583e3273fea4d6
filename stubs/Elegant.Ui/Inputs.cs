// Stands in for the Elegant.Ui control library (not served by any registry): the input controls
// with a label (TextBox, ComboBox, NumericUpDown), each a WinForms editor beside a WinForms label.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WinControl = System.Windows.Forms.Control;

namespace Elegant.Ui
{
    /// <summary>
    /// A label (LabelText) on the left and the editor on the right, TextEditorWidth wide; with no
    /// label text the editor takes the whole width. The editor's Text, keys and focus are the control's.
    /// </summary>
    public class InputControlWithLabel : WinControl, Control
    {
        readonly System.Windows.Forms.Label label = new System.Windows.Forms.Label { TextAlign = ContentAlignment.MiddleLeft, AutoEllipsis = true };
        protected readonly WinControl Editor;
        int editorWidth;

        protected InputControlWithLabel(WinControl editor)
        {
            Editor = editor;
            Controls.Add(editor);
            Controls.Add(label);
            ScreenTip = new ScreenTip(this);
            editor.TextChanged += (s, e) => OnTextChanged(e);
            editor.KeyDown += (s, e) => OnKeyDown(e);
            editor.KeyUp += (s, e) => OnKeyUp(e);
            editor.KeyPress += (s, e) => OnKeyPress(e);
            editor.LostFocus += (s, e) => OnLostFocus(e);
        }

        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public object InformativenessMinimumLevel { get; set; }
        public object InformativenessMaximumLevel { get; set; }
        public object InformativenessFixedLevel { get; set; }
        public Image EditorImage { get; set; }
        public Size EditorImageSize { get; set; }
        public string LabelText { get => label.Text; set { label.Text = value; PerformLayout(); } }
        public int TextEditorWidth { get => editorWidth; set { editorWidth = value; PerformLayout(); } }
        public override string Text { get => Editor.Text; set => Editor.Text = value; }
        public new bool Focus() => Editor.Focus();

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            int w = string.IsNullOrEmpty(label.Text) || editorWidth <= 0 ? Width : Math.Min(editorWidth, Width);
            label.Visible = w < Width;
            label.SetBounds(0, 0, Width - w, Height);
            Editor.SetBounds(Width - w, 0, w, Height);
        }

        protected override void OnBackColorChanged(EventArgs e) { base.OnBackColorChanged(e); Editor.BackColor = BackColor; }
    }

    /// <summary>An input control whose editor is text based.</summary>
    public class TextEditorBasedControl<TEditor> : InputControlWithLabel where TEditor : WinControl
    {
        protected TextEditorBasedControl(WinControl editor) : base(editor) { }
    }

    public class TextBox : TextEditorBasedControl<System.Windows.Forms.TextBox>
    {
        public TextBox() : base(new System.Windows.Forms.TextBox()) { }
        System.Windows.Forms.TextBox Box => (System.Windows.Forms.TextBox)Editor;
        public bool ReadOnly { get => Box.ReadOnly; set => Box.ReadOnly = value; }
    }

    /// <summary>A WinForms combo box with a label; Editable = False makes it a drop-down list.</summary>
    public class ComboBox : TextEditorBasedControl<System.Windows.Forms.TextBox>
    {
        public ComboBox() : base(new System.Windows.Forms.ComboBox())
        {
            Box.SelectedIndexChanged += (s, e) => SelectedIndexChanged?.Invoke(this, e);
            Box.SelectedValueChanged += (s, e) => SelectedValueChanged?.Invoke(this, e);
            Box.SelectionChangeCommitted += (s, e) => SelectionChangeCommitted?.Invoke(this, e);
            Box.ValueMemberChanged += (s, e) => ValueMemberChanged?.Invoke(this, e);
        }
        System.Windows.Forms.ComboBox Box => (System.Windows.Forms.ComboBox)Editor;

        public event EventHandler SelectedIndexChanged, SelectedValueChanged, SelectionChangeCommitted, ValueMemberChanged;
        public System.Windows.Forms.ComboBox.ObjectCollection Items => Box.Items;
        public int SelectedIndex { get => Box.SelectedIndex; set => Box.SelectedIndex = value; }
        public object SelectedItem { get => Box.SelectedItem; set => Box.SelectedItem = value; }
        public ComboBoxStyle DropDownStyle { get => Box.DropDownStyle; set => Box.DropDownStyle = value; }
        public bool Editable { get => Box.DropDownStyle != ComboBoxStyle.DropDownList; set => Box.DropDownStyle = value ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList; }
        public bool FormattingEnabled { get => Box.FormattingEnabled; set => Box.FormattingEnabled = value; }
        public IFormatProvider FormatInfo { get => Box.FormatInfo; set => Box.FormatInfo = value; }
        public string FormatString { get => Box.FormatString; set => Box.FormatString = value; }
        public DrawMode DrawMode { get => Box.DrawMode; set => Box.DrawMode = value; }
        public bool DroppedDown { get => Box.DroppedDown; set => Box.DroppedDown = value; }
        public bool Sorted { get => Box.Sorted; set => Box.Sorted = value; }
    }

    public class NumericUpDown : InputControlWithLabel, ISupportInitialize
    {
        public NumericUpDown() : base(new System.Windows.Forms.NumericUpDown())
        {
            Box.ValueChanged += (s, e) => ValueChanged?.Invoke(this, e);
        }
        System.Windows.Forms.NumericUpDown Box => (System.Windows.Forms.NumericUpDown)Editor;

        public event EventHandler ValueChanged;
        public decimal Value { get => Box.Value; set => Box.Value = value; }
        public decimal Minimum { get => Box.Minimum; set => Box.Minimum = value; }
        public decimal Maximum { get => Box.Maximum; set => Box.Maximum = value; }
        public decimal Increment { get => Box.Increment; set => Box.Increment = value; }
        public int DecimalPlaces { get => Box.DecimalPlaces; set => Box.DecimalPlaces = value; }
        public FontStyle BannerTextStyle { get; set; }
        public void BeginInit() => Box.BeginInit();
        public void EndInit() => Box.EndInit();
    }
}
