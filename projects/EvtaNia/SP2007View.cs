/*
 * Holds a view's name and GUID read from an XML View element's Name and ID attributes; a missing
 * attribute or an ID that is not a GUID throws in the constructor.
 */
using System;
using System.Xml;

namespace EvtaNia
{
    class SP2007View
    {
        Guid _gID;
        string _sName;
        
        
        public SP2007View(XmlNode ViewNode)
        {
            _sName = ViewNode.Attributes["Name"].Value;
            _gID = new Guid(ViewNode.Attributes["ID"].Value);
            
        }

        public Guid ID
        {
            get
            {
                return _gID;
            }
        }

        public string Name
        {
            get
            {
                return _sName;
            }
        }


   
    }
}
