using System;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
	/// Settings that affect buffering.
	/// In adding a setting here, you must also must:
	///   * Add logic to LoadSerialization to read the setting from the settings XML
	/// </summary>
	public class SQLiteBufferSettings
    {
        ///<summary>Indicates whether buffering is enabled</summary>
        public bool Enabled { get; set; }

        public int RequiredMemory { get; set; }

        public int Size { get; set; }

        public int BrandThreshold { get; set; }

        /// <summary>
        /// Initializes an instance of the buffer settings to defaults
        /// </summary>
        public SQLiteBufferSettings()
        {
            // Defaults apply whenever the XML omits an attribute.
            Enabled = true;
            RequiredMemory = 1024;
            Size = 100;
            BrandThreshold = 5;
		}

        /// <summary>
        /// Loads the settings from an xmlnode
        /// </summary>
        /// <param name="node">XmlNode containing the serialized settings</param>
        public void LoadSerialization(XmlNode node)
        {
            // Only element nodes are read; any other node type leaves every setting unchanged. A
            // null node throws NullReferenceException.
            if (node.NodeType == XmlNodeType.Element)
            {
                // Attributes missing from the node keep their constructor defaults. Unrecognised
                // names are ignored, and name matching is case-sensitive.
                foreach (XmlNode settingNode in node.Attributes)
                {
                    switch (settingNode.Name)
                    {
                        case "Enabled":
                            // Boolean.Parse accepts only "true" or "false", ignoring case, and
                            // throws FormatException otherwise. Settings read before a failing
                            // attribute stay changed.
                            Enabled = Boolean.Parse(settingNode.Value);
							break;
                        case "RequiredMemory":
                            // Int32.Parse throws on non-numeric text and throws OverflowException
                            // outside the Int32 range. No range check is applied here, so zero or
                            // negative values are accepted.
                            RequiredMemory = Int32.Parse(settingNode.Value);
							break;
                        case "Size":
                            Size = Int32.Parse(settingNode.Value);
                            break;
                        case "BrandThreshold":
                            BrandThreshold = Int32.Parse(settingNode.Value);
                            break;
                    }
                }
            }
        }
    }
}
