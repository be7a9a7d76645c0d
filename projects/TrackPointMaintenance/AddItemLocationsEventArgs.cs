/*
 * Event data that carries a list of branch IDs; the constructor stores the given list itself, not
 * a copy.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    public class AddItemLocationsEventArgs : EventArgs
    {
        public AddItemLocationsEventArgs(List<int> alBranchIDs)
        {
            this.BranchIDs = alBranchIDs;
        }

        public List<int> BranchIDs { get; set; }
    }
}
