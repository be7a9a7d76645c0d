/*
 * Event data that passes one EntryFieldControl, the field reported as updated, to the handlers of
 * an event.
 */
using System;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    public class EntryFieldValueChangedEventArgs : EventArgs
    {
        private EntryFieldControl oUpdatedField;

        public EntryFieldValueChangedEventArgs(EntryFieldControl NewUpdatedField)
        {
            oUpdatedField = NewUpdatedField;
        }

        /// <summary>
        /// Read-only, so the field set in the constructor stays the same for every handler.
        /// </summary>
        public EntryFieldControl UpdatedField
        {
            get
            {
                return oUpdatedField;
            }
        }
    }
}
