using System.Text;
using System.Xml;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>The window's text on its own (WeltaRia.Client's two-argument form), written as a window set's serialization writes it.</summary>
        public string GetSerialization(bool ForStandard, bool ForHashCode)
        {
            StringBuilder xmlSB = new StringBuilder();
            using (XmlWriter xmlWriter = XmlWriter.Create(xmlSB, TormeVex.XmlSettingHelper.GetSettings()))
            {
                GetSerialization(ForStandard, new PKSerializationParams { ForHashCode = ForHashCode }, xmlWriter);
            }
            return xmlSB.ToString();
        }
    }
}
