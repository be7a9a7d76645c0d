/*
 * Holds one report's values as plain properties, and gives a list type for reports; neither type
 * has logic of its own.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.UserManagement
{
    /// <summary>A report that managers may run, as the Reports table holds it.</summary>
    public class Report
    {
        public Guid ReportID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Definition { get; set; }
        public string RecordSetPattern { get; set; }
        public string DataSourceFileName { get; set; }
        public int ReportOrder { get; set; }
        public bool ManufacturerOnly { get; set; }
        public int LayoutType { get; set; }
        /// <summary>
        /// This list has no initializer, so it is null until set, and a caller must assign a list
        /// before adding to it.
        /// </summary>
        public List<string> ScriptReferences { get; set; }
    }

    public class ReportList : List<Report>
    {
    }
}
