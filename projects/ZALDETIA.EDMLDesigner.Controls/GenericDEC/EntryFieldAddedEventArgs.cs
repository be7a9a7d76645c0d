/*
 * Event data that passes a single EntryFieldControl, fixed when the object is built, to the
 * handlers of an event.
 */
using System;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    public class EntryFieldAddedEventArgs : EventArgs
    {
        private EntryFieldControl oNewEntryField;

        public EntryFieldAddedEventArgs(EntryFieldControl NewNewEntryField)
        {
            oNewEntryField = NewNewEntryField;
        }

        /// <summary>
        /// Read-only, so handlers only read the control given to the constructor and cannot replace
        /// it.
        /// </summary>
        public EntryFieldControl NewEntryField
        {
            get
            {
                return oNewEntryField;
            }
        }
    }
}
