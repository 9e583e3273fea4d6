/*
 * In the Outlook behavior, shows the expanded group's content control in a popup while the bar is
 * minimized. It listens to the bar's MinimizedChanged and ExpandedGroupChanged events. It moves
 * the content control between the bar's Controls and the popup child's ContentControl slot, so the
 * control has one parent at a time. The popup, its child control and the child's horizontal
 * resizer are created once in the constructor and kept in readonly fields. Painting is delegated
 * to the bar's paint manager.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace Elegant.Ui
{
    [ToolboxItem(false)]
    public class NavigationBarOutlookMinimizedContentDropDown : DropDown
    {
        public readonly GroupedNavigationBar GroupedNavigationBar;

        public NavigationBarOutlookMinimizedContentDropDown(GroupedNavigationBar groupedNavigationBar)
        {
            GroupedNavigationBar = groupedNavigationBar;
            GroupedNavigationBar.MinimizedChanged += new EventHandler(GroupedNavigationBar_MinimizedChanged);
            GroupedNavigationBar.ExpandedGroupChanged += new PropertyChangedEventHandler<NavigationBarGroup>(GroupedNavigationBar_ExpandedGroupChanged);

            _Popup = new NavigationBarOutlookMinimizedContentPopup(this);
            Popup = _Popup;

            _PopupChildControl = new NavigationBarOutlookMinimizedContentPopupChildControl(this, _Popup);
            _PopupChildControl.HResizer = new NavigationBarOutlookMinimizedContentPopupHResizer(this, _PopupChildControl);

            _Popup.Child = _PopupChildControl;

            // Fixed placement. Clicks inside the popup do not hide it.
            PopupPlacementMode = PopupPlacementMode.Fixed;
            HidePopupOnClickMode = HidePopupMode.NotHide;
        }

        readonly NavigationBarOutlookMinimizedContentPopup _Popup;
        readonly NavigationBarOutlookMinimizedContentPopupChildControl _PopupChildControl;

        private void GroupedNavigationBar_ExpandedGroupChanged(object sender, PropertyChangedEventArgs<NavigationBarGroup> e)
        {
            // Only matters while the bar is minimized. The old group's control is returned to the
            // bar before the new one is moved in, because the popup child holds a single content
            // control. Layout is suspended across the swap, and the popup's bounds are recomputed.
            if(GroupedNavigationBar.Minimized)
            {
                Popup.Child.SuspendLayout();
                MoveContentControlFromPopup();
                MoveContentControlToPopup();
                Popup.InvalidateActualBounds();
                Popup.Child.ResumeLayout();
            }
        }

        private void GroupedNavigationBar_MinimizedChanged(object sender, EventArgs e)
        {
            if (GroupedNavigationBar.Minimized)
            {
                MoveContentControlToPopup();
            }
            else
            {
                MoveContentControlFromPopup();
            }
        }

        private void MoveContentControlToPopup()
        {
            // The control is removed from the bar before it is handed to the popup child. A null
            // content control moves nothing.
            Control expandedGroupContentControl = GroupedNavigationBar.ExpandedGroup.ContentControl;
            if (expandedGroupContentControl != null)
            {
                GroupedNavigationBar.Controls.Remove(expandedGroupContentControl);
                _PopupChildControl.ContentControl = expandedGroupContentControl;
            }
        }

        private void MoveContentControlFromPopup()
        {
            // The slot is cleared before the control is added back to the bar.
            Control contentControl = _PopupChildControl.ContentControl;
            if (contentControl != null)
            {
                _PopupChildControl.ContentControl = null;
                GroupedNavigationBar.Controls.Add(contentControl);
            }
        }

        protected override void OnPaintForeground(PaintEventArgs e)
        {
            GroupedNavigationBar.PaintManager.PaintNavigationBarMinimizedContentDropDownForeground(this, e.Graphics);
        }

        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);

            GroupedNavigationBar.PaintManager.PaintNavigationBarMinimizedContentDropDownBackground(this, e.Graphics);
        }
    }
}
