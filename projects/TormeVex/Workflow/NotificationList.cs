using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Notifications, each with the notifications it triggers.</summary>
    public partial class NotificationList : List<Notification>
    {
        /// <summary>Removes the notification from this list or, where it was triggered, from its parent's list.</summary>
        public bool RemoveNotification(Notification oNote)
        {
            if (Remove(oNote))
                return true;
            foreach (Notification oParent in this)
            {
                if (oParent.NotificationList.RemoveNotification(oNote))
                    return true;
            }
            return false;
        }
    }
}
