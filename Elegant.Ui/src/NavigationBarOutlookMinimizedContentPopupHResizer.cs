/*
 * Lets the user drag the width of the Outlook minimized content popup. A left-button press
 * captures the mouse and records the cursor's screen position and the popup's size. While
 * captured, each move turns the horizontal cursor offset into a new width, limited so the popup
 * stays inside its screen's working area. That width is written to the child control's
 * UserDefinedWidth and the child is laid out again. Releasing the left button ends the drag.
 */
namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing;

    /// <summary>
    /// Represents an hResizer for the <see cref="NavigationBarOutlookMinimizedContentPopupChildControl"/>.
    /// </summary>
    public class NavigationBarOutlookMinimizedContentPopupHResizer :
        Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarOutlookMinimizedContentPopupHResizer"/> class.
        /// </summary>
        /// <param name="dropDown">A parent <see cref="NavigationBarOutlookMinimizedContentDropDown"/> instance.</param>
        /// <param name="popupChildControl">A parent <see cref="NavigationBarOutlookMinimizedContentPopupChildControl"/> instance.</param>
        public NavigationBarOutlookMinimizedContentPopupHResizer(
            NavigationBarOutlookMinimizedContentDropDown dropDown,
            NavigationBarOutlookMinimizedContentPopupChildControl popupChildControl)
        {
            this.DropDown = dropDown;
            this.PopupChildControl = popupChildControl;
            // The west-east sizing cursor is the only visual cue; PaintBackground draws just the
            // standard background.
            this.Cursor = Cursors.SizeWE;
        }

        /// <summary>Gets a parent <see cref="NavigationBarOutlookMinimizedContentDropDown"/> instance.</summary>
        public readonly NavigationBarOutlookMinimizedContentDropDown DropDown;

        /// <summary>Gets a parent <see cref="NavigationBarOutlookMinimizedContentPopupChildControl"/> instance.</summary>
        public readonly NavigationBarOutlookMinimizedContentPopupChildControl PopupChildControl;

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.DropDown.GroupedNavigationBar.PaintManager;
                int w = paintManager.MeasureNavigationBarMinimizedContentPopupHResizerWidth(this, graphics);
                // Only the width matters; the child control stretches the resizer to the full
                // padded height.
                return new Size(w, 0);
            }
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
        }

        /// <summary>Overridden. See <see cref="Control.OnMouseDown"/>.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            if (this.Enabled == false) return;

            if (e.Button != MouseButtons.Left)
            {
                // Any other button drops capture, which also stops OnMouseMove from resizing.
                this.Capture = false;
                return;
            }

            this.Capture = true;
            // Screen coordinates are recorded because the resizer sits at the popup's edge and
            // moves as the popup widens, so client coordinates would drift during the drag.
            _DragStartPoint = Cursor.Position;
            _StartPopupSize = this.PopupChildControl.Popup.ActualBounds.Size;
        }
        private Point _DragStartPoint;
        private Size _StartPopupSize;

        /// <summary>Overridden. See <see cref="Control.OnMouseMove"/>.</summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            if (this.Enabled == false || this.Capture == false) return;
            Point mp = Cursor.Position;
            int dx = mp.X - _DragStartPoint.X;
            // In right-to-left layout, dragging left widens the popup, so the offset is negated.
            if (this.RightToLeft == RightToLeft.Yes) dx = -dx;
            Rectangle popupRectangle = this.PopupChildControl.Popup.ActualBounds;
            Rectangle workingArea = Screen.FromRectangle(popupRectangle).WorkingArea;
            // Example: a start width of 200 dragged 50 pixels right gives 250. If the popup starts
            // at X 1700 on a screen whose working area ends at 1920, the right edge 1950
            // overshoots and w becomes 220.
            int w = _StartPopupSize.Width + dx;
            Rectangle proposedPopupRectangle = new Rectangle(
                popupRectangle.Location,
                new Size(w, _StartPopupSize.Height));

            if (this.RightToLeft == RightToLeft.No)
            {
                if (proposedPopupRectangle.Right > workingArea.Right)
                {
                    w = workingArea.Right - proposedPopupRectangle.X;
                }
            }
            else
            {
                // The location is kept as is, so in right-to-left mode the check uses the left
                // edge instead, and w becomes the distance from the working area's left edge to
                // the proposed right edge.
                if (proposedPopupRectangle.Left < workingArea.Left)
                {
                    w = proposedPopupRectangle.Right - workingArea.Left;
                }
            }

            // The width goes to the bar through the child's UserDefinedWidth, so GetPreferredSize
            // picks it up on the next layout.
            this.PopupChildControl.UserDefinedWidth = w;
            Control.PassPaintMessages();
            this.PopupChildControl.PerformLayout();
        }

        /// <summary>Overridden. See <see cref="Control.OnMouseUp"/>.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            if (this.Enabled == false || e.Button != MouseButtons.Left) return;
            // Only a left-button release ends the drag; releasing another button leaves capture as
            // it is.
            this.Capture = false;
            _DragStartPoint = Point.Empty;
        }
    }
}
