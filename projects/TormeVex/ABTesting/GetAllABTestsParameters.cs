/*
 * Serializes to an XML fragment whose only content is a version number: GetObjectData writes it
 * under the name version and the streaming constructor reads it back, with DataContractSerializer
 * driving both directions through ISerializable. Create, both GetVersionedSerialization overloads
 * and GetSerialization form one chain that ignores any requested version, and the two conversion
 * hooks do nothing, so the output is always the current version's.
 */
using System;
using ZALDETIA.Versioning;
using System.Xml;
using System.Xml.Schema;
using System.Runtime.Serialization;
using System.IO;

namespace TormeVex.ABTesting
{
    [Serializable]
    public class GetAllABTestsParameters : ISerializable, IVersionConvertable
    {
        private const int VERSION_NUMBER = 1;
        private const string VERSIONING_NAME = "version";

        public GetAllABTestsParameters()
            : base() { }

        public static string Create(int? version)
        {
            return new GetAllABTestsParameters().GetVersionedSerialization(version);
        }

        #region ISerializable Members
        public GetAllABTestsParameters(SerializationInfo info, StreamingContext context)
        {
            // The version is read only to require it: a missing entry makes GetInt32 throw, and
            // the value itself is discarded.
            info.GetInt32(VERSIONING_NAME);
        }

        public static GetAllABTestsParameters LoadSerialization(string serialization)
        {
            DataContractSerializer dacs = new DataContractSerializer(typeof(GetAllABTestsParameters));
            // Fragment conformance lets the reader accept the output of GetSerialization, which is
            // written with the same setting and no XML declaration.
            using (StringReader stringReader = new StringReader(serialization))
            using (XmlReader xmlReader = XmlReader.Create(stringReader, new XmlReaderSettings() { ConformanceLevel = ConformanceLevel.Fragment }))
                return dacs.ReadObject(xmlReader) as GetAllABTestsParameters;
        }

        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue(VERSIONING_NAME, VERSION_NUMBER);
        }

        public string GetSerialization()
        {
            DataContractSerializer dacs = new DataContractSerializer(this.GetType());
            using (StringWriter stringWriter = new StringWriter())
            using (XmlWriter xmlWriter = XmlWriter.Create(stringWriter, new XmlWriterSettings() { ConformanceLevel = ConformanceLevel.Fragment, OmitXmlDeclaration = true }))
            {
                dacs.WriteObject(xmlWriter, this);
                // This flush pushes the XmlWriter's buffered output into the StringWriter; without
                // it, ToString could return incomplete text.
                xmlWriter.Flush();
                stringWriter.Flush();
                return stringWriter.ToString();
            }
        }
        #endregion

        #region IVersionConvertable Members
        /// <summary>
        /// The property is never assigned in this class and its setter is private, so it always
        /// reads null.
        /// </summary>
        public string ConversionData { get; private set; }

        public string VersioningName { get { return VERSIONING_NAME; } }

        public int VersioningNumber
        {
            get { return VERSION_NUMBER; }
        }

        public void ConvertToPreviousVersion(int? previousVersion)
        {
            // Currently Blank (no conversion needed)
        }

        public string GetVersionedSerialization()
        {
            return this.GetSerialization();
        }

        /// <summary>
        /// The version argument is ignored, and every version gets the current serialization.
        /// </summary>
        public string GetVersionedSerialization(int? version)
        {
            return this.GetVersionedSerialization();
        }

        public void RevertFromPreviousConversion(int? previousVersion)
        {
            // Currently Blank (no conversion needed)
        }
        #endregion


    }
}
