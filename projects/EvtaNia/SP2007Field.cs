/*
 * Holds one field definition read from an XML Field element's Key, DisplayName and InternalName
 * attributes; Key is what SP2007List indexes fields by.
 */
using System.Xml;

namespace EvtaNia
{
    class SP2007Field
    {
        string _sKey;
        string _sInternalName;
        string _sDisplayName;


        public SP2007Field(XmlNode FieldNode)
        {
            // A missing attribute gives a null node here, so reading .Value throws and the field
            // is not built.
            _sKey = FieldNode.Attributes["Key"].Value;
            _sDisplayName = FieldNode.Attributes["DisplayName"].Value;
            _sInternalName = FieldNode.Attributes["InternalName"].Value;
        }

        public string DisplayName
        {
            get
            {
                return _sDisplayName;
            }
        }

        public string InternalName 
        {
            get
            {
                return _sInternalName;
            }
        }

        public string Key
        {
            get
            {
                return _sKey;
            }
        }

    }
}
