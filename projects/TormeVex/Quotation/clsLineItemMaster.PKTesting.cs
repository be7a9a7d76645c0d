using System.Xml.Linq;

namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>
        /// The limitations XML of every line, under one Limitations root; empty when no line has any.
        /// </summary>
        public string GetAllLimitations()
        {
            XElement all = new XElement("Limitations");
            foreach (clsLineItem line in LineItems)
            {
                if (!string.IsNullOrEmpty(line.Limitations))
                    all.Add(XElement.Parse(line.Limitations));
            }
            return all.HasElements ? all.ToString() : string.Empty;
        }
    }
}
