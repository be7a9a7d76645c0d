using System;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// A vendor system's request to the remoting host, as the XML it sends to RunFunction: a
    /// RunFunction element whose Action attribute names the RunFunctionAction.
    /// </summary>
    public class RunFunctionBaseClass
    {
        public RunFunctionAction Action { get; set; }

        /// <summary>Reads the request; an unknown or missing action reads as InvalidAction.</summary>
        public virtual void LoadSerialization(string Serialization)
        {
            XmlDocument oDocument = new XmlDocument();
            oDocument.XmlResolver = null;
            oDocument.LoadXml(Serialization);
            Load(oDocument.DocumentElement);
        }

        protected virtual void Load(XmlElement Element)
        {
            RunFunctionAction eAction;
            Action = Enum.TryParse(Element.GetAttribute("Action"), out eAction) ? eAction : RunFunctionAction.InvalidAction;
        }
    }
}
