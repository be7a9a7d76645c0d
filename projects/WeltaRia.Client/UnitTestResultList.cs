using TormeVex;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// A collection of UnitTestResult
    /// </summary>    
    public class UnitTestResultList : ZALDETIAArrayList3
    {
        /// <summary>
        /// Default Constructor.
        /// </summary>
        public UnitTestResultList() { }

        /// <summary>
        /// Constructor with initial capacity.
        /// </summary>
        /// <param name="capacity"></param>
        public UnitTestResultList(int capacity) : base(capacity) { }

        /// <summary>
        /// Construct using a previously existing ICollection.
        /// </summary>
        /// <param name="collection">Previously existing ICollection</param>
        public UnitTestResultList(System.Collections.ICollection collection) : base(collection) { }
        /// <summary>
        /// The indexer of the collection which retrieves a UnitTestResult
        /// using WSID object Key. 
        /// </summary>
        public UnitTestResult this[int WSID]
        {
            get
            {
                // The WSID is looked up as its decimal string, so the key for 12 is "12"; a setter
                // that stores under a different key form would not be found here.
                return (UnitTestResult)this.GetValueForKey(WSID.ToString());
            }
            set
            {
                this.SetValueForKey(WSID.ToString(), value);
            }
        }

        /// <summary>
        /// Generate serialization string for this object.
        /// </summary>
        /// <returns>Serialization string for this object</returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter xw = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            xw.WriteStartElement("UnitTestResults");

            foreach (UnitTestResult utr in this)
            {
                // Each result's own serialization is inserted unescaped, so it must already be
                // well-formed XML or the whole document becomes unreadable.
                xw.WriteRaw(utr.GetSerialization());
            }
            xw.WriteEndElement(); //Unit Test Results
            xw.Flush();
            xw.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Load object serialization from given string.
        /// </summary>
        /// <param name="sXML">Serialization string with object representation</param>
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            XmlNode rootNode = doc.DocumentElement;
            // Every child of the root becomes a result, whatever its name, so whitespace or
            // comment nodes kept by the loader would also reach UnitTestResult.LoadSerialization.
            foreach (XmlNode utrNode in rootNode.ChildNodes)
            {
                UnitTestResult utr = new UnitTestResult();
                utr.LoadSerialization(utrNode);
                // Results are appended, not replaced, so loading twice into the same list doubles
                // its contents.
                this.Add(utr);
            }
        }
    }
}
