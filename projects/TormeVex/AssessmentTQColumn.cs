using System;

namespace TormeVex
{
    /// <summary>A column (section) of the touch quote assessment grid, which the assessment configurator opens on.</summary>
    public class AssessmentTQColumn
    {
        public Guid ColumnID { get; set; }
        public string Header { get; set; }
        public AssessmentTQSpecialColumnType SpecialColumnType { get; set; }
    }
}
