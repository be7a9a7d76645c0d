/*
 * A report ID and a flag for whether it has associations.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class ReportAssociation
    {
        public Guid ReportID { get; set; }
        public bool HasAssoications { get; set; }


    }
}
