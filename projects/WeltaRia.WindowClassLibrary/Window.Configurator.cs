using System.Xml;

namespace WeltaRia
{
    public partial class Window
    {
        public override AStainedGlass StainedGlassObj
        {
            get { return oStainedGlass; }
            set { oStainedGlass = value; }
        }

        /// <summary>The window reads back its own text (a window element), its mulls from its set's; no load messages.</summary>
        public override string LoadSerialization(string sXML, bool CheckPKUpdate)
        {
            var document = new XmlDocument();
            document.LoadXml(sXML);
            LoadSerialization(document.DocumentElement, ParentWindowset != null ? ParentWindowset.mulls : new MullList());
            return string.Empty;
        }
    }
}
