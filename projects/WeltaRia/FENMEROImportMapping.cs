/*
 * Models a set of named import conditions, each owning a collection of matches, and turns the
 * whole tree into XML and back. Writing flows top-down: FENMEROImportMapping writes its root
 * element, FENMEROImportConditions writes a Conditions wrapper, and each FENMEROImportCondition
 * writes a Condition element with a Name attribute and hands its Matches to FENMEROImportMatches.
 * Loading walks the same tree, with each level reading its own element and delegating its
 * children. Element names must therefore stay in step between the write and read sides.
 */
using System.Xml;
using TormeVex;
using System.Collections.Generic;

namespace WeltaRia
{
	/// <summary>
	/// Holds the import conditions and provides their XML serialization
	/// and deserialization operators
	/// </summary>
    public class FENMEROImportMapping
    {
        public FENMEROImportMapping()
        {
            // Conditions is created up front so both serialization paths can call it without a
            // null check.
            this.Conditions = new FENMEROImportConditions();
        }
        public FENMEROImportConditions Conditions { get; set; }

        /// <summary>
        /// Writes into a StringBuilder using the settings from XmlSettingHelper and returns the
        /// text. The writer is flushed and closed before ToString so that no buffered output is
        /// lost.
        /// </summary>
        public string GetSerialization()
        {
            System.Text.StringBuilder swRecordXml = new System.Text.StringBuilder();
            System.Xml.XmlWriter xtwMyXmlTextWriter = System.Xml.XmlWriter.Create(swRecordXml, XmlSettingHelper.GetSettings());
            GetSerialization(xtwMyXmlTextWriter);
            xtwMyXmlTextWriter.Flush();
            xtwMyXmlTextWriter.Close();
            return swRecordXml.ToString();
        }

        public void GetSerialization(System.Xml.XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("FENMEROImportMapping");
            Conditions.GetSerialization("Conditions", myXmlTextWriter);
            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Parses the whole string and loads from its root element; LoadXml throws on malformed
        /// XML.
        /// </summary>
        public void LoadSerialization(string serialization)
        {
            System.Xml.XmlDocument ansXmlDoc = new System.Xml.XmlDocument();
            ansXmlDoc.LoadXml(serialization);
            LoadSerialization(ansXmlDoc.DocumentElement);
        }

        /// <summary>
        /// Only element children named Conditions are read and all others are ignored. The existing
        /// Conditions list is not cleared, so loading twice into one object appends the conditions
        /// a second time.
        /// </summary>
        public void LoadSerialization(System.Xml.XmlNode node)
        {
            foreach (System.Xml.XmlNode childNode in node.ChildNodes)
            {
                if (childNode.NodeType == System.Xml.XmlNodeType.Element)
                {
                    switch (childNode.Name)
                    {
                        case "Conditions": { Conditions.LoadSerialization(childNode); break; }
                    }
                }
            }
        }
    }

    public class FENMEROImportConditions : List<FENMEROImportCondition>
    {
        public void GetSerialization(string elementName, System.Xml.XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement(elementName);
            foreach (FENMEROImportCondition item in this)
            {
                item.GetSerialization(myXmlTextWriter);
            }
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(string serialization)
        {
            System.Xml.XmlDocument ansXmlDoc = new System.Xml.XmlDocument();
            ansXmlDoc.LoadXml(serialization);
            LoadSerialization(ansXmlDoc.DocumentElement);
        }

        /// <summary>
        /// Creates and adds one condition per child node without filtering by node type. It appends
        /// to whatever the list already holds.
        /// </summary>
        public void LoadSerialization(System.Xml.XmlNode node)
        {
            foreach (System.Xml.XmlNode childNode in node)
            {
                FENMEROImportCondition cond = new FENMEROImportCondition();
                cond.LoadSerialization(childNode);
                this.Add(cond);
            }
        }
    }

    public class FENMEROImportCondition
    {
        public FENMEROImportCondition()
        {
            // Matches is created up front so that serialization and loading can use it without
            // null checks.
            this.Matches = new FENMEROImportMatches();
        }
        
        public string Name { get; set; }
        public FENMEROImportMatches Matches { get; set; }

        public override string ToString()
        {
            // Returns null until a Name has been set or loaded.
            return this.Name;
        }

        public void GetSerialization(System.Xml.XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("Condition");
            myXmlTextWriter.WriteAttributeString("Name", this.Name);
            this.Matches.GetSerialization("Matches", myXmlTextWriter);
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(string serialization)
        {
            System.Xml.XmlDocument ansXmlDoc = new System.Xml.XmlDocument();
            ansXmlDoc.LoadXml(serialization);
            LoadSerialization(ansXmlDoc.DocumentElement);
        }

        public void LoadSerialization(System.Xml.XmlNode node)
        {
            // A node that is not an element has a null Attributes collection, so indexing it
            // throws; this is what happens for the unfiltered children passed in by
            // FENMEROImportConditions.
            if (node.Attributes["Name"] != null) 
            {
                // Name is overwritten only when the attribute is present; otherwise the previous
                // value stays.
                this.Name = node.Attributes["Name"].Value;
            }

            foreach (System.Xml.XmlNode childNode in node.ChildNodes)
            {
                if (childNode.NodeType == System.Xml.XmlNodeType.Element)
                {
                    switch (childNode.Name)
                    {
                        // Loads into the existing Matches object rather than replacing it.
                        case "Matches": { this.Matches.LoadSerialization(childNode); break; }
                    }
                }
            }
        }
    }
}
