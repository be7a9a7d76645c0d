using System.Xml;

namespace TormeVex.Scheduling
{
    /// <summary>A trailer a shipment is loaded on: its weight and area capacity, size and
    /// registration. Serialized as one "truck" element of simple properties.</summary>
    public partial class Truck : BaseSerialization
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Type { get; set; } = string.Empty;
        public string Size { get; set; } = string.Empty;
        public double Capacity { get; set; }
        public double AreaCapacity { get; set; }
        public string VinNumber { get; set; } = string.Empty;
        public string PlateNumber { get; set; } = string.Empty;
        public string BranchName { get; set; } = string.Empty;

        public Truck CloneMe()
        {
            return (Truck)MemberwiseClone();
        }

        public void GetSerialization(XmlWriter writer)
        {
            writer.WriteStartElement("truck");
            GetSerialization(writer, GetType(), this, GetType().GetProperties());
            writer.WriteEndElement();
        }

        /// <summary>Reads a "truck" element written by GetSerialization.</summary>
        public void LoadSerialization(string sXml)
        {
            LoadSerialization(sXml, GetType(), this, GetType().GetProperties());
        }
    }
}
