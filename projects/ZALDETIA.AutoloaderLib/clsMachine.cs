using System;
using System.Collections;
using System.Xml;
using System.Globalization;
using System.IO;


namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Summary description for clsMachine.
	/// </summary>
    public class clsMachine
    {

        private const int SerializationVersion = 1;

        //Declare all variables
        private System.Guid m_gMachineID;
        private string m_sMachineName;
        private clsMachineInfo m_oMachineInfo;
        private DateTime m_dtLastUpdated;
        private int m_nAutoloaderStatus;
        private float m_fEstDownloadTime;
        private DateTime m_dtLastAutoloaderRun;

        #region [Class Constructor]

        /// <summary>
        /// Constructor
        /// </summary>
        public clsMachine()
        {
            m_gMachineID = System.Guid.Empty;
            m_sMachineName = "";
            m_oMachineInfo = null;
            m_dtLastUpdated = DateTime.Now;
            m_nAutoloaderStatus = 0;
            m_fEstDownloadTime = 0;
            m_dtLastAutoloaderRun = DateTime.Now;

        }

        #endregion /*[Class Constructor]*/

        #region [Class Properties]


        /// <summary>
        /// Gets or sets the machine id
        /// </summary>
        public Guid MachineID
        {
            get { return m_gMachineID; }
            set { m_gMachineID = value; }
        }


        /// <summary>
        /// Gets or sets the machine name
        /// </summary>
        public string MachineName
        {
            get { return m_sMachineName; }
            set { m_sMachineName = value; }
        }


        /// <summary>
        /// Gets or sets the machine information
        /// </summary>
        public clsMachineInfo MachineInfo
        {
            get { return m_oMachineInfo; }
            set { m_oMachineInfo = value; }
        }


        /// <summary>
        /// Gets or sets the autoloader status (enabled/disabled)
        /// </summary>
        public int AutoloaderStatus
        {
            get { return m_nAutoloaderStatus; }
            set { m_nAutoloaderStatus = value; }
        }


        /// <summary>
        /// Gets or sets the estimated download time
        /// </summary>
        public float EstDownloadTime
        {
            get { return m_fEstDownloadTime; }
            set { m_fEstDownloadTime = value; }
        }

        /// <summary>
        /// Gets or sets the time of the last autoloader run
        /// </summary>
        public DateTime LastAutoloaderRun
        {
            get { return m_dtLastAutoloaderRun; }
            set { m_dtLastAutoloaderRun = value; }
        }
        
        
        /// <summary>
        /// Gets or sets the date of the last time the info was updated
        /// </summary>
        public DateTime LastUpdated
        {
            get { return m_dtLastUpdated; }
            set { m_dtLastUpdated = value; }
        }

        #endregion /*[Class Properties]*/

        #region [Serialization Class]

        /// <summary>
        /// Instance method that writes the list it is given, not this object; the version and
        /// current culture go on the root so dates can be read back.
        /// </summary>
        public string GetSerialization(System.Collections.ArrayList alMachines)
        {
            string strConfig = "";
            byte[] byteata = null;

            MemoryStream stream = new MemoryStream();
            XmlTextWriter myXMLFile = new XmlTextWriter(stream, null);
	            
            //Format the Xml file.  This ensures correct white spaces and
            //carriage returns
            myXMLFile.Formatting = Formatting.Indented;        
	        
            //Write down the primary element
            //<MachineManagement>
            myXMLFile.WriteStartElement("MachineManagement");
            //store the version
            myXMLFile.WriteAttributeString("Version", SerializationVersion.ToString());
            //save the culture info
            myXMLFile.WriteAttributeString("CultureInfo", CultureInfo.CurrentCulture.Name);

            //open machines element
            myXMLFile.WriteStartElement("machines");
            for(int i = 0; i < alMachines.Count; i++)
            {
                clsMachine oMachine = (clsMachine)alMachines[i];
                //Write down one element per machine
                //<machine>
                myXMLFile.WriteStartElement("machine");
                {
                    //Write down the machine id
                    myXMLFile.WriteStartElement("machineID");
                            
                    //<machineID Value='...' />
                    myXMLFile.WriteAttributeString("Value", oMachine.MachineID.ToString());
                    
                    //Close the machine id tag
                    myXMLFile.WriteEndElement();
                    //<machinename Value='...' />
                    myXMLFile.WriteStartElement("machinename");
                    myXMLFile.WriteAttributeString("Value",oMachine.MachineName);
                    myXMLFile.WriteEndElement();
		            

                    // Each machine must have MachineInfo set, or this line throws
                    // NullReferenceException; its XML goes in raw and unchecked.
                    string strValue = oMachine.MachineInfo.GetSerialization();
                    myXMLFile.WriteRaw(strValue);

                    myXMLFile.WriteStartElement("autoloaderstatus");
                    myXMLFile.WriteAttributeString("Value", oMachine.AutoloaderStatus.ToString());
                    myXMLFile.WriteEndElement();

                    myXMLFile.WriteStartElement("lastupdated");
                    // Dates and the float are written in the current culture's format;
                    // LoadSerialization reads the dates back with the saved culture name.
                    myXMLFile.WriteAttributeString("Value", oMachine.LastUpdated.ToString());
                    myXMLFile.WriteEndElement();

                    myXMLFile.WriteStartElement("estdownloadtime");
                    myXMLFile.WriteAttributeString("Value", oMachine.EstDownloadTime.ToString());
                    myXMLFile.WriteEndElement();

                    myXMLFile.WriteStartElement("lastautoloaderrun");
                    myXMLFile.WriteAttributeString("Value", oMachine.LastAutoloaderRun.ToString());
                    myXMLFile.WriteEndElement();

                    //Close the machine element
                    myXMLFile.WriteEndElement();
                }
            }

            //Close the machines element
            myXMLFile.WriteEndElement();
	                        
            //Close the main element.  main element was opened as:
            //<MachineManagement>...this must be closed
            myXMLFile.WriteEndElement();
	            
	            
	            
            myXMLFile.Flush();
            byteata = stream.ToArray();
            // The UTF-8 output is decoded, so multi-byte characters such as in names come
            // through as the right chars.
            strConfig = System.Text.Encoding.UTF8.GetString(byteata);
	                
            //Close and lose the variable holding our file
            myXMLFile.Close() ;
            myXMLFile = null;
            stream.Close();
            stream = null;
            return strConfig;
        }

        /// <summary>
        /// Loads the machine list from a serialized string
        /// </summary>
        /// <param name="serializedData">The serialized xml data</param>
        public ArrayList LoadSerialization(string serializedData)
        {

            ArrayList alMachines = new ArrayList();

            XmlDocument myXMLFile = new XmlDocument();
            myXMLFile.XmlResolver = null;
            myXMLFile.LoadXml(serializedData);

            IFormatProvider culture;
            //Drill down until we get to the primary section area
            XmlNode rootNode = myXMLFile.DocumentElement;
            // The culture is read by position as the second attribute, so attribute order matters;
            // without one, the current culture is used.
            if(rootNode.Attributes.Count > 1)
            {
                culture = new CultureInfo(this.GetAttrValue(rootNode,1), true);
            }
            else
            {
                culture = new CultureInfo(CultureInfo.CurrentCulture.Name, true);

            }

            //read machine info node 
            
            XmlNode machineNode = null;
            XmlNode pNode = null;
            XmlNode ptNode = null;
            machineNode = rootNode.SelectSingleNode("machines");
            // With no <machines> element, an empty list comes back rather than an error.
            if((machineNode==null))
            {
                return alMachines;
            }
            //read all machine
            for(int i=0 ; i < machineNode.ChildNodes.Count; i++)
            {
                pNode = machineNode.ChildNodes[i];
                clsMachine nMachine = new clsMachine();
                ptNode =pNode.SelectSingleNode("machineID");
                // Every machine needs each element below with a value attribute; a missing one
                // throws, and only the download time falls back to 0.
                nMachine.MachineID = new Guid(this.GetAttrValue(ptNode, 0));
                ptNode =pNode.SelectSingleNode("machinename");
                nMachine.MachineName = this.GetAttrValue(ptNode, 0);
                ptNode =pNode.SelectSingleNode("MachineInformation");
                clsMachineInfo oMInfo = new clsMachineInfo();
                oMInfo.LoadSerilization( ptNode);
                nMachine.MachineInfo = oMInfo;
                ptNode =pNode.SelectSingleNode("lastupdated");
                nMachine.LastUpdated = System.DateTime.Parse(this.GetAttrValue(ptNode, 0),culture);
                ptNode =pNode.SelectSingleNode("autoloaderstatus");
                nMachine.AutoloaderStatus = Int32.Parse(this.GetAttrValue(ptNode, 0));

                ptNode =pNode.SelectSingleNode("estdownloadtime");
                try
                {
                    // Parsed with the saved culture, so its decimal separator is read correctly.
                    float tm = float.Parse(this.GetAttrValue(ptNode, 0), culture);
                    nMachine.EstDownloadTime = (float)Math.Round(tm,2);
                }
                catch(Exception)
                {
                    nMachine.EstDownloadTime = 0;
                }

                //last autoloder run
                ptNode =pNode.SelectSingleNode("lastautoloaderrun");
                nMachine.LastAutoloaderRun = System.DateTime.Parse(this.GetAttrValue(ptNode, 0),culture);
                alMachines.Add(nMachine);
            }

            return alMachines;
        }

        /// <summary>
        /// Returns a node's attribute value
        /// </summary>
        private string GetAttrValue(XmlNode node, int Count)
        {			
            XmlNamedNodeMap nodeMap = node.Attributes;
            return nodeMap.Item(Count).Value;
        }

        #endregion /*[Serialization Class]*/
    }
}
