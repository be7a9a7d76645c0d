using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Class storing information about an assembly instance that needs
    /// to scrapped/shorted and replaced with an alternate.
    /// </summary>
    public class AssemblyAlternatesInfo
    {
        /// <summary>
        /// Instruction keys under which the alternate ID and whether an alternate may replace the
        /// original are looked up.
        /// </summary>
        public const string AlternateIDAssemblyInstructionKey = "AlternateID";
        public const string CanReplaceAlternateInstructionKey = "CanReplaceAlternateID";

        /// <summary>
        /// Rework cause text recorded for a designated alternate and for the original it replaces.
        /// </summary>
        public const string DesignatedAlternateInstructionKey = "DesignatedAlternate";
        public const string DesignatedAlternateReworkCause = "Designated alternate";
        public const string ReplacedByAlternateReworkCause = "Replaced by alternate";

        public AssemblyAlternatesInfo()
        {
            // Both child ID lists start empty rather than null so callers can add to them without
            // a null check.
            OriginalChildAssemblyInstanceIDs = new List<int>();
            AlternateChildAssemblyInstanceIDs = new List<int>();
        }

        /// <summary>
        /// Assembly instance to be scrapped and replaced by alternate.
        /// </summary>
        public int OriginalAssemblyInstanceID { get; set; }
        public int OriginalAssemblyInstanceNumber { get; set; }
        public string OriginalAssemblyName { get; set; }
        public List<int> OriginalChildAssemblyInstanceIDs { get; set; }

        /// <summary>
        /// Alternate that will be used in place of the original assembly.
        /// </summary>
        public string AlternateID { get; set; }
        public int AlternateAssemblyInstanceID { get; set; }
        public int AlternateAssemblyInstanceNumber { get; set; }
        public string AlternateAssemblyName { get; set; }
        public List<int> AlternateChildAssemblyInstanceIDs { get; set; }            

        //Work order number and line item ID for the original assembly instance.
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; }
        public Guid LineItemID { get; set; }

        //Indicates if the alternate should be applied to the work order line item or not.
        public bool Apply { get; set; }
    }
}
