/*
 * Event data that passes a single EntryFieldGroupControl, fixed when the object is built, to the
 * handlers of an event.
 */
using System;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    public class EntryFieldGroupAddedEventArgs : EventArgs
    {
        private EntryFieldGroupControl oNewEntryFieldGroup;

        public EntryFieldGroupAddedEventArgs(EntryFieldGroupControl NewNewEntryFieldGroup)
        {
            oNewEntryFieldGroup = NewNewEntryFieldGroup;
        }

        /// <summary>
        /// There is no setter, so every handler of one raised event gets the group control passed
        /// to the constructor.
        /// </summary>
        public EntryFieldGroupControl NewEntryFieldGroup
        {
            get
            {
                return oNewEntryFieldGroup;
            }
        }
    }
}
