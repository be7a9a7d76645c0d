using System;
using System.Collections.Generic;

namespace ZALDETIA.ApplicationPrefs
{
    /// <summary>
    /// The options XML each report was last run with, by report ID, so the report options dialog
    /// can offer the same choices next time.
    /// </summary>
    public class ReportSettingsList : Dictionary<Guid, string>
    {
        /// <summary>Stores a report's options XML, replacing what was stored for it.</summary>
        public void SetReportSettings(Guid reportID, string reportOptionsXml)
        {
            this[reportID] = reportOptionsXml;
        }
    }
}
