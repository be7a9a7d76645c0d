using System.Collections.Generic;
using System;
using System.Xml.Linq;
using WeltaRia.WebCommon;

namespace TormeVex.ABTesting
{
    /// <summary>One A/B test, known by its code; kept as an abtestdefinition element or in the binary form.</summary>
    [Serializable]
    public class ABTestDefinition : AWTSBinarySerialization
    {
        /// <summary>The definitions of the reader's rows, each filled from the columns named as its properties, its code from TestCode.</summary>
        public static ABTestDefinitionCollection FillABTestDefinitions(System.Data.IDataReader reader)
        {
            ABTestDefinitionCollection definitions = new ABTestDefinitionCollection();
            while (reader.Read())
            {
                ABTestDefinition definition = new ABTestDefinition();
                ModelData.Fill(definition, reader);
                definition.Code = reader["TestCode"] as string;
                definitions.Add(definition);
            }
            return definitions;
        }

        private const short m_iBinarySerializeVersion = 1;

        public ABTestDefinition() { }

        /// <summary>Reads the code attribute of an abtestdefinition element.</summary>
        public ABTestDefinition(XElement element)
        {
            Code = (string)element.Attribute("code");
        }

        public string Code { get; set; }

        public XElement GetElement()
        {
            return new XElement("abtestdefinition", new XAttribute("code", Code ?? string.Empty));
        }

        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.Write(Code);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            Code = reader.ReadString();
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
