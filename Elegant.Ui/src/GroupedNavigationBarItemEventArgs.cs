/*
 * Event data naming the NavigationBarItem that was clicked or whose selection changed.
 */
using System;

namespace Elegant.Ui
{
    public class GroupedNavigationBarItemEventArgs : EventArgs
    {
        public readonly NavigationBarItem Item;

        public GroupedNavigationBarItemEventArgs(NavigationBarItem item)
        {
            Item = item;
        }
    }
}
