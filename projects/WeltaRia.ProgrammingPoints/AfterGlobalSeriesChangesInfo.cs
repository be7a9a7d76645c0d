/*
 * Parameter object built from the application object and quotation; callers set the affected item
 * master IDs, line item master and result afterwards.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class AfterGlobalSeriesChangesInfo : BaseQuoteProgrammingPointParams
    {
        public AfterGlobalSeriesChangesInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        /// <summary>
        /// Stays null until a caller assigns it.
        /// </summary>
        public List<Guid> AffectedItemMasters { get; set; }
        public clsLineItemMaster AffectedLineItemMaster { get; set; }

        public bool CurrentResult
        {
            get;
            set;
        }
    }
}
