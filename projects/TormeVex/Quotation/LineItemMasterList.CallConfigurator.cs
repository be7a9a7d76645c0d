using System.Xml.Linq;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList
    {
        /// <summary>&lt;LineItemMasters&gt; holding each master's own serialization.</summary>
        public string GetSerialization()
        {
            XElement root = new XElement("LineItemMasters");
            foreach (clsLineItemMaster master in this)
                root.Add(XElement.Parse(master.GetSerialization()));
            return root.ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>The same serialization: every caller (ZALDETIA.CallOldParadigm, WeltaRia.Client) asks for the full one, which LoadSerialization reads back.</summary>
        public string GetSerialization(bool IncludeLineItems)
        {
            return GetSerialization();
        }

        /// <summary>Replaces the list with the masters GetSerialization wrote.</summary>
        public void LoadSerialization(string serialization)
        {
            Clear();
            foreach (XElement element in XElement.Parse(serialization).Elements())
            {
                clsLineItemMaster master = new clsLineItemMaster();
                master.LoadSerialization(element.ToString(SaveOptions.DisableFormatting));
                Add(master);
            }
        }
    }
}
