// Stands in for the Elegant.Ui control library (not served by any registry): the button family
// (ButtonBase, Button, ToggleButton, SplitButton, DropDown), built on WinForms buttons.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>A WinForms button that shows its small or large "Normal" image and may drop a popup.</summary>
    public class ButtonBase : System.Windows.Forms.Button, Control
    {
        Image defaultSmall, defaultLarge;

        public ButtonBase()
        {
            ScreenTip = new ScreenTip(this);
            DropDownScreenTip = new ScreenTip(null);
            SmallImages = new ControlImages(PickImage);
            LargeImages = new ControlImages(PickImage);
            TextImageRelation = TextImageRelation.ImageBeforeText;
        }

        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public ScreenTip DropDownScreenTip { get; }
        public string KeyTip { get; set; }
        public string DescriptionText { get; set; }
        public bool WordWrap { get; set; }
        public object InformativenessMinimumLevel { get; set; }
        public object InformativenessMaximumLevel { get; set; }
        public object InformativenessFixedLevel { get; set; }
        public ControlImages SmallImages { get; }
        public ControlImages LargeImages { get; }
        public Image DefaultSmallImage { get => defaultSmall ?? SmallImages.Normal; set { defaultSmall = value; PickImage(); } }
        public Image DefaultLargeImage { get => defaultLarge ?? LargeImages.Normal; set { defaultLarge = value; PickImage(); } }
        /// <summary>The popup dropped below the button when it is clicked.</summary>
        public PopupMenu Popup { get; set; }

        /// <summary>Buttons 40 pixels high or more are the large ribbon layout: large image above the text.</summary>
        protected bool Large => Height >= 40;
        protected virtual bool DropsOnClick => true;

        void PickImage()
        {
            Image image = Large ? DefaultLargeImage ?? DefaultSmallImage : DefaultSmallImage ?? DefaultLargeImage;
            Image = image;
            if (image != null) TextImageRelation = Large ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
        }

        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); PickImage(); }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (Popup != null && DropsOnClick) Popup.ShowFor(this);
        }

        /// <summary>The small arrow of buttons that drop a popup.</summary>
        protected void PaintArrow(Graphics g, Rectangle r)
        {
            int x = r.X + r.Width / 2, y = r.Y + r.Height / 2;
            g.FillPolygon(Enabled ? Brushes.Black : Brushes.Gray, new[] { new Point(x - 3, y - 1), new Point(x + 4, y - 1), new Point(x, y + 3) });
        }
    }

    public class Button : ButtonBase { }

    /// <summary>A button that stays pressed until clicked again (or, in a radio group, until another is pressed).</summary>
    public class ToggleButton : ButtonBase
    {
        bool pressed;
        public event EventHandler PressedChanged;
        public string RadioGroupName { get; set; }

        public bool Pressed
        {
            get => pressed;
            set
            {
                if (pressed == value) return;
                pressed = value;
                if (value && !string.IsNullOrEmpty(RadioGroupName)) RadioGroup.Release(this, RadioGroupName);
                Invalidate();
                PressedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void OnClick(EventArgs e)
        {
            if (!pressed || string.IsNullOrEmpty(RadioGroupName)) Pressed = !pressed;
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!pressed) return;
            using (var b = new SolidBrush(Color.FromArgb(60, SystemColors.Highlight))) e.Graphics.FillRectangle(b, ClientRectangle);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.Highlight, ButtonBorderStyle.Solid);
        }
    }

    /// <summary>A button with an arrow part: the button part raises ButtonClick and Click, the arrow drops the Popup.</summary>
    public class SplitButton : ButtonBase
    {
        bool onArrow;
        public event EventHandler ButtonClick;
        protected override bool DropsOnClick => false;

        Rectangle ArrowArea => Large ? new Rectangle(0, Height - 14, Width, 14) : new Rectangle(Width - 14, 0, 14, Height);

        protected override void OnMouseDown(MouseEventArgs e) { onArrow = ArrowArea.Contains(e.Location); base.OnMouseDown(e); }

        protected override void OnClick(EventArgs e)
        {
            if (onArrow) { onArrow = false; Popup?.ShowFor(this); return; }
            ButtonClick?.Invoke(this, e);
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle a = ArrowArea;
            if (Large) e.Graphics.DrawLine(SystemPens.ControlDark, a.Left + 2, a.Top, a.Right - 3, a.Top);
            else e.Graphics.DrawLine(SystemPens.ControlDark, a.Left, a.Top + 3, a.Left, a.Bottom - 4);
            PaintArrow(e.Graphics, a);
        }
    }

    /// <summary>A button whose click drops its Popup (a click outside the open popup closes it).</summary>
    public class DropDown : ButtonBase
    {
        public bool TogglePopupByClickWhenOpen { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            PaintArrow(e.Graphics, Large ? new Rectangle(0, Height - 12, Width, 12) : new Rectangle(Width - 12, 0, 12, Height));
        }
    }
}
