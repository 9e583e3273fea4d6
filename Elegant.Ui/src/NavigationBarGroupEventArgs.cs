namespace Elegant.Ui
{
    using System;

    /// <summary>
    /// Represents arguments for the events of <see cref="NavigationBarGroup"/>.
    /// </summary>
    public class NavigationBarGroupEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarGroupEventArgs"/> class.
        /// </summary>
        /// <param name="group"><see cref="NavigationBarGroup"/> instance.</param>
        public NavigationBarGroupEventArgs(NavigationBarGroup group)
        {
            // Group is stored as given, including null.
            this.Group = group;
        }

        /// <summary>Gets related <see cref="NavigationBarGroup"/>.</summary>
        public readonly NavigationBarGroup Group;
    }
}
