using System.Xml;

namespace TormeVex.Quotation
{
    /// <summary>The project a quote belongs to; ProjectID is -1 until it is known.</summary>
    public partial class ProjectData
    {
        public int ProjectID { get; set; } = -1;
        public string ProjectName { get; set; } = string.Empty;
        public string OpportunityID { get; set; } = "-1";

        /// <summary>Reads &lt;Project ProjectID=".." ProjectName=".." OpportunityID=".."/&gt;.</summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            XmlElement project = doc.DocumentElement;
            ProjectID = int.Parse(project.GetAttribute("ProjectID"));
            ProjectName = project.GetAttribute("ProjectName");
            OpportunityID = project.GetAttribute("OpportunityID");
        }
    }
}
