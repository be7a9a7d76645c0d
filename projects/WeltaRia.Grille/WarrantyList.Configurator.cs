using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// The warranties the configurator takes: ZALDETIA.CallOldParadigm hands it the server's TormeVex.WarrantyList, WindowAndDoorConfigurator keeps this
    /// copy of the class and reads and writes it serialized.
    /// </summary>
    public partial class WarrantyList : List<Warranty>
    {
        public static implicit operator WarrantyList(TormeVex.WarrantyList warranties)
        {
            if (warranties == null)
                return null;
            WarrantyList list = new WarrantyList();
            list.AddRange(warranties);
            return list;
        }

        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }
    }
}
