/*
 * Holds a data definition's settings: its ID, name, record pattern, flags, assembly types,
 * instructions and parts. It converts the flags and the three lists to and from XML.
 * GetSerialization writes the flags as child elements of a root element. It then appends three
 * fragments, each built by a separate writer into its own string. LoadSerialization parses that
 * text, reads the flags directly and passes each list element's outer XML to a loader that
 * rebuilds the matching list. DataDefinitionID, Name and RecordPattern are not written to or read
 * from the XML, so they survive a load unchanged.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A plain settings holder whose only behaviour beyond property access is the XML round trip in
    /// the Persistence region.
    /// </summary>
    public class DataDefinition
    {
        /// <summary>
        /// Written as the Version attribute on the root and on each child list. LoadSerialization
        /// never checks it.
        /// </summary>
        private const int SERIALIZATION_VERSION = 1;

        #region ctor
        /// <summary>
        /// Every list starts empty so that the serializers can enumerate them without null checks.
        /// DisplayImage starts true while the other flags start false, and Name stays null until
        /// set.
        /// </summary>
        public DataDefinition()
        {
            this.m_iDataDefinitionID = 0;
            this.m_alInstructions = new List<DataDefinitionInstruction>();
            this.m_oAssemblies = new List<BomAssemblyTypes>();
            this.m_oParts = new List<DataDefinitionPart>();
            this.m_bIncludeParts = false;
            this.m_iMaxParts = 0;
            this.m_bAllInstructions = false;
            this.m_bUseTrackWorkOrders = false;
            this.m_bDisplayImage = true;
        }
        #endregion

        #region Properties
        public int DataDefinitionID
        {
            get { return m_iDataDefinitionID; }
            set { m_iDataDefinitionID = value; }
        }

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        /// <summary>
        /// The setter accepts any list, including null, and GetSerializedAssemblies would then
        /// throw when it enumerates it; the same holds for the instruction and part lists.
        /// </summary>
        public List<BomAssemblyTypes> Assemblies
        {
            get { return m_oAssemblies; }
            set { m_oAssemblies = value; }
        }

        public List<DataDefinitionInstruction> DataDefinitionInstructions
        {
            get { return m_alInstructions; }
            set { m_alInstructions = value; }
        }

        public List<DataDefinitionPart> Parts
        {
            get { return m_oParts; }
            set { m_oParts = value; }
        }

        public bool AllInstructions
        {
            get { return m_bAllInstructions; }
            set { m_bAllInstructions = value; }
        }

        /// <summary>
        /// RecordPattern starts at the enum's zero value and is not part of the XML.
        /// </summary>
        public DataDefinitionRecordPattern RecordPattern
        {
            get { return m_eRecordPattern; }
            set { m_eRecordPattern = value; }
        }

        public bool IncludeParts
        {
            get { return m_bIncludeParts; }
            set { m_bIncludeParts = value; }
        }

        /// <summary>
        /// No range is enforced; the value is written as text and read back with Int32.Parse.
        /// </summary>
        public int MaxNumberOfParts
        {
            get { return m_iMaxParts; }
            set { m_iMaxParts = value; }
        }

        /// <summary>
        /// Returns null for a definition whose Name has not been set.
        /// </summary>
        public override string ToString()
        {
            return m_sName;
        }
        #endregion


        public bool UseTrackWorkOrders
        {
            get { return m_bUseTrackWorkOrders; }
            set { m_bUseTrackWorkOrders = value; }
        }

        public bool DisplayImage
        {
            get { return m_bDisplayImage; }
            set { m_bDisplayImage = value; }
        }

        private int m_iDataDefinitionID;
        private string m_sName;

        private List<BomAssemblyTypes> m_oAssemblies;
        private List<DataDefinitionInstruction> m_alInstructions;
        private List<DataDefinitionPart> m_oParts;

        private DataDefinitionRecordPattern m_eRecordPattern;

        private bool m_bIncludeParts;
        private int m_iMaxParts;
        private bool m_bAllInstructions;
        private bool m_bUseTrackWorkOrders;
        private bool m_bDisplayImage;

        #region Persistence

        /// <summary>
        /// Writes the root element with its flags, then assemblies, instructions and parts.
        /// LoadSerialization finds each child by name, so this order does not matter to the loader.
        /// </summary>
        public string GetSerialization()
        {
            StringBuilder serialStr = new StringBuilder();
            // Each serializer writes into its own StringBuilder, so every fragment is a complete
            // string before it is embedded.
            XmlWriter Writer = XmlWriter.Create(serialStr, XmlSettingHelper.GetSettings());
            
            Writer.WriteStartElement("datadefinition");
            Writer.WriteAttributeString("Version", SERIALIZATION_VERSION.ToString());

            Writer.WriteStartElement("includeparts");
            Writer.WriteString(this.IncludeParts.ToString());
            Writer.WriteEndElement();

            Writer.WriteStartElement("maxparts");
            Writer.WriteString(this.MaxNumberOfParts.ToString());
            Writer.WriteEndElement();

            Writer.WriteStartElement("allinstructions");
            Writer.WriteString(this.AllInstructions.ToString());
            Writer.WriteEndElement();

            Writer.WriteStartElement("usetrackworkorders");
            Writer.WriteString(this.UseTrackWorkOrders.ToString());
            Writer.WriteEndElement();
            
            Writer.WriteStartElement("displayimage");
            Writer.WriteString(this.DisplayImage.ToString());
            Writer.WriteEndElement();                                    

            // WriteRaw copies each child document into the output without escaping it. The child
            // writers must therefore produce well-formed fragments, and must not emit an XML
            // declaration, which depends on the settings in XmlSettingHelper.
            Writer.WriteRaw(this.GetSerializedAssemblies());
            Writer.WriteRaw(this.GetSerializedInstructions());
            Writer.WriteRaw(this.GetSerializedParts());

            // Closing the root after the raw fragments makes them children of datadefinition,
            // which is where LoadSerialization looks for them.
            Writer.WriteEndElement();

            // Flush must come before reading the StringBuilder, or buffered output may be missing
            // from the returned string.
            Writer.Flush();
            Writer.Close();

            return serialStr.ToString();
        }

        /// <summary>
        /// includeparts, maxparts, datadefinitioninstructions and datadefinitionassemblies are
        /// required, and a missing one throws a NullReferenceException. allinstructions,
        /// usetrackworkorders, displayimage and parts are optional, and when absent those fields
        /// keep their current values.
        /// </summary>
        public void LoadSerialization(string sXml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXml);

            XmlElement e = doc.DocumentElement;
            // A bare element name here matches only a direct child of the root, so a flag nested
            // deeper is not found.
            XmlNode n = e.SelectSingleNode("includeparts");
            // Boolean.Parse accepts "True" and "False" without regard to case, which is what
            // bool.ToString writes.
            IncludeParts = Boolean.Parse(n.InnerText);
            n = e.SelectSingleNode("maxparts");
            // Non-numeric or out-of-range text throws here, before any list is loaded, so a failed
            // load can leave the flags partly updated.
            MaxNumberOfParts = Int32.Parse(n.InnerText);

            n = e.SelectSingleNode("allinstructions");
            if (n != null)
                AllInstructions = Boolean.Parse(n.InnerText);

            n = e.SelectSingleNode("usetrackworkorders");
            if (n != null)
                UseTrackWorkOrders = Boolean.Parse(n.InnerText);

            n = e.SelectSingleNode("displayimage");
            if (n != null)
                DisplayImage = Boolean.Parse(n.InnerText);                        

            n = e.SelectSingleNode("datadefinitioninstructions");
            // OuterXml passes the whole element, including its Version attribute, which the loader
            // ignores.
            this.LoadSerializedInstructions(n.OuterXml);

            n = e.SelectSingleNode("datadefinitionassemblies");
            // Instructions are replaced before assemblies; an exception here leaves the new
            // instructions in place with the old assemblies.
            this.LoadSerializedAssemblies(n.OuterXml);

            n = e.SelectSingleNode("parts");
            // Loaded parts replace the current Parts list, as instructions and assemblies do.
            if (n != null)
                this.LoadSerializedParts(n.OuterXml);
        }

        /// <summary>
        /// Writes one instruction element per entry, in list order. For example, an entry whose
        /// type has the numeric value 3 and whose MaxOccurs is 1 becomes an instruction element
        /// containing instructiontype 3 and maxoccurs 1.
        /// </summary>
        private string GetSerializedInstructions()
        {
            StringBuilder serialStr = new StringBuilder();
            XmlWriter Writer = XmlWriter.Create(serialStr, XmlSettingHelper.GetSettings());            
            DataDefinitionInstruction di;

            Writer.WriteStartElement("datadefinitioninstructions");
            Writer.WriteAttributeString("Version", SERIALIZATION_VERSION.ToString());

            for (int i = 0; i < this.m_alInstructions.Count; ++i)
            {
                di = (DataDefinitionInstruction)this.m_alInstructions[i];

                Writer.WriteStartElement("instruction");
                Writer.WriteStartElement("instructiontype");
                // The enum is stored as its number, so reordering or renumbering InstructionTypes
                // changes the meaning of saved definitions.
                Writer.WriteString(Convert.ToInt32(di.InstructionType).ToString());
                Writer.WriteEndElement();

                Writer.WriteStartElement("maxoccurs");
                Writer.WriteString(di.MaxOccurs.ToString());
                Writer.WriteEndElement();
                // Closes the instruction element opened for this entry.
                Writer.WriteEndElement();
            }

            Writer.WriteEndElement();

            Writer.Flush();
            Writer.Close();

            return serialStr.ToString();
        }


        /// <summary>
        /// Writes one assembly element per list entry, keeping duplicates and order, and the loader
        /// reads them back the same way.
        /// </summary>
        private string GetSerializedAssemblies()
        {
            //Create XML Serialization for procedure call...
            StringBuilder serialStr = new StringBuilder();
            XmlWriter Writer = XmlWriter.Create(serialStr, XmlSettingHelper.GetSettings());

            Writer.WriteStartElement("datadefinitionassemblies");
            Writer.WriteAttributeString("Version", SERIALIZATION_VERSION.ToString());

            foreach (BomAssemblyTypes t in this.Assemblies)
            {
                Writer.WriteStartElement("assembly");
                Writer.WriteStartElement("assemblytype");
                // Stored as a number, like the instruction type.
                Writer.WriteString(((int)t).ToString());
                Writer.WriteEndElement();
                Writer.WriteEndElement();
            }

            Writer.WriteEndElement();

            Writer.Flush();
            Writer.Close();

            return serialStr.ToString();
        }


        /// <summary>
        /// A null PartNumber writes an empty element, because XmlWriter.WriteString writes nothing
        /// for null. The loader then reads it back as an empty string, not null.
        /// </summary>
        private string GetSerializedParts()
        {
            //Create XML Serialization for procedure call...
            StringBuilder serialStr = new StringBuilder();
            XmlWriter Writer = XmlWriter.Create(serialStr, XmlSettingHelper.GetSettings());

            Writer.WriteStartElement("parts");
            Writer.WriteAttributeString("Version", SERIALIZATION_VERSION.ToString());

            foreach (DataDefinitionPart p in this.Parts)
            {
                Writer.WriteStartElement("part");
                Writer.WriteStartElement("partnumber");
                Writer.WriteString(p.PartNumber);
                Writer.WriteEndElement();
                Writer.WriteEndElement();
            }

            Writer.WriteEndElement();

            Writer.Flush();
            Writer.Close();

            return serialStr.ToString();
        }

        private void LoadSerializedInstructions(string InstructionsXml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(InstructionsXml);
            XmlElement ins = doc.DocumentElement;
            // Replaces the list, so loading twice does not produce duplicates.
            this.DataDefinitionInstructions = new List<DataDefinitionInstruction>();
            DataDefinitionInstruction di;

            // Every child node is read as an instruction. A comment or whitespace node in the XML
            // would make SelectSingleNode return null and throw.
            foreach (XmlNode n in ins.ChildNodes)
            {
                // Casting an integer to an enum does not check that the value is defined, so an
                // unknown number loads as an undefined InstructionTypes value instead of failing.
                di = new DataDefinitionInstruction((InstructionTypes)Convert.ToInt32(n.SelectSingleNode("instructiontype").InnerText));
                // The stored value overrides the constructor's default of 1.
                di.MaxOccurs = Convert.ToInt32(n.SelectSingleNode("maxoccurs").InnerText);
                this.DataDefinitionInstructions.Add(di);
            }
        }

        /// <summary>
        /// Rebuilds Assemblies from the fragment, under the same rule as the instruction loader
        /// that every child node must be a full entry element.
        /// </summary>
        private void LoadSerializedAssemblies(string AssemblyXml)
        {
            XmlDocument doc = new XmlDocument();

            doc.LoadXml(AssemblyXml);
            XmlElement docElement = doc.DocumentElement;
            this.Assemblies = new List<BomAssemblyTypes>();

            foreach (XmlNode n in docElement.ChildNodes)
            {
                // As with instructions, an undefined number is accepted by the cast.
                BomAssemblyTypes iat = (BomAssemblyTypes)Convert.ToInt32(n.SelectSingleNode("assemblytype").InnerText);
                this.Assemblies.Add(iat);
            }
        }

        private void LoadSerializedParts(string PartsXml)
        {
            XmlDocument doc = new XmlDocument();

            doc.LoadXml(PartsXml);
            XmlElement docElement = doc.DocumentElement;
            // The list is replaced before the loop, so an exception partway leaves Parts holding
            // only the entries read so far.
            this.Parts = new List<DataDefinitionPart>();
            DataDefinitionPart p;

            foreach (XmlNode n in docElement.ChildNodes)
            {
                p = new DataDefinitionPart();
                // An empty partnumber element yields an empty string, and a missing one throws.
                p.PartNumber = n.SelectSingleNode("partnumber").InnerText;
                this.Parts.Add(p);
            }
        }

        #endregion
    }

    /// <summary>
    /// The attribute affects only runtime serializers; the XML in DataDefinition is written field
    /// by field and does not depend on it.
    /// </summary>
    [Serializable()]
    public class DataDefinitionInstruction
    {
        /// <summary>
        /// There is no parameterless constructor, so every instruction is created with a type;
        /// LoadSerializedInstructions passes the stored type here.
        /// </summary>
        public DataDefinitionInstruction(InstructionTypes InstructionType)
        {
            m_eInstructionType = InstructionType;
            // An instruction occurs at most once unless MaxOccurs is set to a higher value.
            m_iMaxOccurs = 1;
        }

        public InstructionTypes InstructionType
        {
            get { return m_eInstructionType; }
            set { m_eInstructionType = value; }
        }

        /// <summary>
        /// Zero or negative values are accepted and round-trip through the XML unchanged.
        /// </summary>
        public int MaxOccurs
        {
            get { return m_iMaxOccurs; }
            set { m_iMaxOccurs = value; }
        }

        private InstructionTypes m_eInstructionType;
        private int m_iMaxOccurs;
    }

    public class DataDefinitionPart
    {
        /// <summary>
        /// Leaves PartNumber null; LoadSerializedParts uses this constructor and sets the number
        /// immediately afterwards.
        /// </summary>
        public DataDefinitionPart()
        {
        }

        public DataDefinitionPart(string PartNumber)
        {
            m_sPartNumber = PartNumber;
        }

        public string PartNumber
        {
            get { return m_sPartNumber; }
            set { m_sPartNumber = value; }
        }

        private string m_sPartNumber;
    }
}
