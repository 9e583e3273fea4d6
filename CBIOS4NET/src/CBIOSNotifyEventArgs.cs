/*
 * Immutable event payload carrying a notification count and a CBIOSBoxNotificationType; both are
 * fixed at construction and exposed only through read-only properties, so no handler can change
 * what others receive.
 */
using System;

namespace CBIOS4NET
{
    public class CBIOSNotifyEventArgs : EventArgs
    {
        private int _notificationsCount;

        private CBIOSBoxNotificationType _type;

        public CBIOSNotifyEventArgs( 
            int notificationsCount, 
            CBIOSBoxNotificationType type)
        {
            this._notificationsCount = notificationsCount;
            this._type = type;
        }

        public int NotificationsCount
        {
            get { return _notificationsCount; }
        }
        public CBIOSBoxNotificationType NotificationType
        {
            get { return _type; }
        }
    };
}
