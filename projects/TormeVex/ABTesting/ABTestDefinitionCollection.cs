/*
 * Keeps ABTestDefinition objects keyed by each one's Code and converts the set to and from two
 * forms: an XML string under an abtestdefinitions root, and a versioned binary stream of a
 * version, a count and each definition's own bytes. Both loaders add through
 * Add(ABTestDefinition), so loaded entries are keyed by Code, and the binary reader must read
 * fields in the order the writer wrote them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WeltaRia.WebCommon;
using System.Xml.Linq;

namespace TormeVex.ABTesting
{
    [Serializable]
    public class ABTestDefinitionCollection : AWTSBinarySerializationDictionary<
        string, ABTestDefinition>,
       IEnumerable<ABTestDefinition>
    {
        public ABTestDefinitionCollection() : base() { }

        /// <summary>
        /// A null definition fails when Code is read, before anything is added; duplicate codes get
        /// whatever the base keyed Add does.
        /// </summary>
        public void Add(ABTestDefinition definition)
        {
            this.Add(definition.Code, definition);
        }

        public static ABTestDefinitionCollection LoadSerialization(string serialization)
        {
            ABTestDefinitionCollection definitionCollection = new ABTestDefinitionCollection();
            XElement element = XElement.Parse(serialization);
            // Any other root name yields an empty collection; malformed XML has already made
            // XElement.Parse throw.
            if (element.Name == "abtestdefinitions")
            {
                // Descendants matches abtestdefinition elements at any depth, in document order.
                foreach (var descendant in element.Descendants("abtestdefinition"))
                {
                    definitionCollection.Add(new ABTestDefinition(descendant));
                }
            }
            return definitionCollection;
        }

        public string GetSerialization()
        {
            // An empty collection gives an empty abtestdefinitions element, which
            // LoadSerialization(string) reads back as an empty collection.
            return new XElement("abtestdefinitions", Values.Select(e => e.GetElement())).ToString();
        }

        #region Do Not Use In Prod
        public static ABTestDefinitionCollection LoadSerialization(byte[] value)
        {
            ABTestDefinitionCollection tempCollection = new ABTestDefinitionCollection();
            tempCollection.LoadBinarySerialization(value);
            return tempCollection;
        }
        #endregion

        #region IWTSBinarySerializableCollection Overrides

        /// <summary>
        /// Gets the binary serialization version.
        /// </summary>
        /// <value>The binary serialization version.</value>
        protected override short BinarySerializeVersion { get { return 1; } }
        /// <summary>
        /// Gets the Type used for the child
        /// </summary>
        /// <value>The type of the child object.</value>
        protected override Type ChildObjectType { get { return typeof(ABTestDefinition); } }

        /// <summary>
        /// Gets the binary serialization.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="CalledFromParent">if set to <c>true</c> [called from parent].</param>
        /// <returns></returns>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // Version Number
            writer.WriteOptimized(this.BinarySerializeVersion);

            // Data
            writer.WriteOptimized(this.Count);
            // Layout: an optimized short version, then Count, then one typed array per definition;
            // LoadBinarySerialization reads them back in this order.
            foreach (ABTestDefinition definition in this.Values)
            {
                writer.WriteTypedArray(definition.GetBinarySerialization());
            }

            //Return the data
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Loads the binary serialization.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <param name="CalledFromParent">if set to <c>true</c> [called from parent].</param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // Data written with any other version is rejected, so raising BinarySerializeVersion
            // makes streams written earlier unloadable here.
            if (reader.ReadOptimizedInt16() != this.BinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }

            int count = reader.ReadOptimizedInt32();
            for (int ii = 0; ii < count; ii++)
            {
                ABTestDefinition definition = new ABTestDefinition();
                definition.LoadBinarySerialization(reader.ReadByteArray());
                this.Add(definition);
            }


            // When called from a parent, the reader belongs to that parent and is left open; only
            // a standalone load closes it.
            if (CalledFromParent == false)
            {
                reader.Close();
            }
        }
        #endregion

        /// <summary>
        /// Implemented explicitly, so it is reachable only through an
        /// IEnumerable&lt;ABTestDefinition&gt; reference; it yields the definitions in Values
        /// order.
        /// </summary>
        IEnumerator<ABTestDefinition> IEnumerable<ABTestDefinition>.GetEnumerator()
        {
            foreach (ABTestDefinition def in Values)
            {
                yield return def;
            }
        }

    }

}
