using System;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    public abstract partial class AProgrammingPoints
    {
        /// <summary>
        /// Whether the line's lead times predate the configurators' last change (LastSetLeadTime):
        /// the line was last configured before it.
        /// </summary>
        protected bool CheckIfLeadTimesOutOfDateForLine(clsLineItemMaster Line, DateTime LastSetLeadTime, clsQuotation Quote, clsApplicationObject AppObject)
        {
            return Line.UnitConfigLastModified < LastSetLeadTime;
        }
    }
}
