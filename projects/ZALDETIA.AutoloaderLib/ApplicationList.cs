using System;
using System.Collections;
using System.Xml;
using System.IO;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Summary description for ApplicationList.
    /// </summary>
    public class ApplicationList : ArrayList
    {

        #region [Initialization of this class]

        /// <summary>
        /// Typed indexer over the untyped list; reading an entry that is not a clsApplication
        /// throws InvalidCastException.
        /// </summary>
        public clsApplication this[int indexin]
        {
            get 
            {
                return (clsApplication)base[indexin]; 
            }
            set 
            {
                base[indexin] = value; 
            }
        }

        #endregion [Initialization of this class]

        #region [Serialization Class]

        /// <summary>
        /// Builds one &lt;Applications&gt; element holding each application's own XML, written raw
        /// and unchecked, so a bad fragment yields bad XML.
        /// </summary>
        public string GetSerialization()
        {
            string strConfig = "";
            byte[] byteata = null;

            MemoryStream stream = new MemoryStream();
            XmlTextWriter myXMLFile = new XmlTextWriter(stream, null);
	            
            //Format the Xml file.  This ensures correct white spaces and
            //carriage returns
            myXMLFile.Formatting = Formatting.Indented;        
	        
            //Write down the primary element
            //<Applications>
            myXMLFile.WriteStartElement("Applications");



            for(int i = 0; i < this.Count; i++)
            {
                clsApplication oApp = (clsApplication)this[i];
                string strValue = oApp.GetSerialization();
                myXMLFile.WriteRaw(strValue);
            }

            //Close the primary element which was opened
            myXMLFile.WriteEndElement();
	            
            myXMLFile.Flush();
            byteata = stream.ToArray();
            // Bytes are decoded as UTF-8, the encoding the writer uses when none is given.
            strConfig = System.Text.Encoding.UTF8.GetString(byteata);
	                
            //Close and lose the variable holding our file
            myXMLFile.Close() ;
            myXMLFile = null;
            stream.Close();
            stream = null;
            return strConfig;
        }

        /// <summary>
        /// Appends to the current contents rather than replacing them; every child of the root,
        /// whatever its name, becomes one application.
        /// </summary>
        public void LoadSerialization(string serializedData)
        {

            XmlDocument myXMLFile = new XmlDocument();
            // No resolver, so external entities and DTDs are never fetched while parsing.
            myXMLFile.XmlResolver = null;
            myXMLFile.LoadXml(serializedData);

            //Drill down until we get to the primary section area
            XmlNode rootNode = myXMLFile.DocumentElement;
            XmlNode pNode = null;
            //read all application list
            for(int i=0 ; i < rootNode.ChildNodes.Count;i++)
            {
                pNode =rootNode.ChildNodes[i];
                clsApplication oApp = new clsApplication();
                oApp.LoadSerialization(pNode);
                this.Add(oApp);
            }
        }

		private string GetAttrValue(XmlNode node, int Count)
		{			
            XmlNamedNodeMap nodeMap = node.Attributes;
            return nodeMap.Item(Count).Value;
		}

        #endregion /*[Serialization Class]*/


    }
}
