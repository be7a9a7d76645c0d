using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The values a project tree row shows besides the quote's own, by field.</summary>
    public class ProjectTreeFieldValues : Dictionary<ProjectTreeFieldType, object>
    {
        public void AddNew(ProjectTreeFieldType field, object value)
        {
            this[field] = value;
        }
    }
}
