using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Notifications, each with the notifications it triggers.</summary>
    public partial class NotificationList : List<Notification>
    {
        /// <summary>The notification with that ID; null when none has it.</summary>
        public Notification this[Guid notificationID]
        {
            get { return Find(n => n.NotificationID == notificationID); }
        }

        /// <summary>Orders notifications by target date, earliest first.</summary>
        public static int CompareByNotificationsTargetDate(Notification x, Notification y)
        {
            return x.TargetDate.CompareTo(y.TargetDate);
        }

        /// <summary>The notification the list's notifications belong to; empty for the top of a tree.</summary>
        public Guid ParentID { get; }

        public NotificationList()
        {
        }

        public NotificationList(Guid parentID)
        {
            ParentID = parentID;
        }

        /// <summary>Moves each notification whose ParentID is another's NotificationID under that one.</summary>
        public void BuildTree()
        {
            Notification[] all = ToArray();
            foreach (Notification child in all)
            {
                Notification parent = Array.Find(all, n => n != child && n.NotificationID == child.ParentID);
                if (child.ParentID != Guid.Empty && parent != null)
                {
                    Remove(child);
                    parent.NotificationList.Add(child);
                }
            }
        }

        /// <summary>
        /// Brings every child notification up into this list, so that the list holds them all, each
        /// recording the notification that triggered it and that one's task, as BuildTree and the
        /// stored notifications read them.
        /// </summary>
        public void UnbuildTree()
        {
            for (int i = 0; i < Count; i++)
            {
                foreach (Notification child in this[i].NotificationList)
                {
                    child.ParentID = this[i].NotificationID;
                    child.TriggeringTaskID = this[i].AffectedTaskID;
                }
                AddRange(this[i].NotificationList);
                this[i].NotificationList.Clear();
            }
        }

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
