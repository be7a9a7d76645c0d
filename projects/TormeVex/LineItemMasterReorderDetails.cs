/*
 * Details of a reorder: the previous order and serial number, a defect description, comments and
 * contact data. It also holds the list of lines being reordered.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemMasterReorderDetails
    {
        public int ReorderDetailsID { get; set; }
        public string PreviousOrderNumber { get; set; }
        public string SerialNumber { get; set; }
        public string DefectDescription { get; set; }
        public string AdditionalComments { get; set; }
        public string ContactPerson { get; set; }
        public string OfficePhone { get; set; }
        public string CellPhone { get; set; }
        public string Email { get; set; }
        /// <summary>
        /// This has no initializer, so it is null until a list is assigned.
        /// </summary>
        public LineItemMasterReorderLineList ReorderLines { get; set; }

    }
}
