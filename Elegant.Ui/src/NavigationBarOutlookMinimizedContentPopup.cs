/*
 * Popup shown by the minimized-content drop-down. It keeps a reference to that drop-down and sizes
 * its height to its content.
 */
using System.Windows.Forms;

namespace Elegant.Ui
{
    public class NavigationBarOutlookMinimizedContentPopup : Popup
    {
        public readonly NavigationBarOutlookMinimizedContentDropDown DropDown;

        public NavigationBarOutlookMinimizedContentPopup(NavigationBarOutlookMinimizedContentDropDown dropDown)
        {
            DropDown = dropDown;

            SizeToContentMode = SizeToContentMode.Height;
        }
    }
}
