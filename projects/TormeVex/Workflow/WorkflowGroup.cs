using System.Drawing;

namespace TormeVex
{
    /// <summary>A group of workflow users; its tasks are open to users who hold its security setting.</summary>
    public class WorkflowGroup
    {
        public int GroupID { get; set; }
        public string Name { get; set; }
        public string SecuritySetting { get; set; }
        public Color Color { get; set; }
        public string Description { get; set; }

        /// <summary>The workflow task tab's group filter (TorraTo) lists the groups by name.</summary>
        public override string ToString()
        {
            return Name ?? string.Empty;
        }
    }
}
