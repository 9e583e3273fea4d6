/*
 * Event data that pairs a navigation bar group with a header height that handlers may read or
 * assign.
 */
namespace Elegant.Ui {
    public class NavigationBarGroupHeaderHeightEventArgs : NavigationBarGroupEventArgs {
        public NavigationBarGroupHeaderHeightEventArgs(NavigationBarGroup group) : base(group) {
        }

        /// <summary>
        /// Stays null unless a value is assigned.
        /// </summary>
        private int? _groupHeaderHeight;
        public int? GroupHeaderHeight {
            get {
                return _groupHeaderHeight;
            }
            set {
                _groupHeaderHeight = value;
            }
        }
    }
}
