/*
 * Describes a master schedule and round-trips it through XML. GetSerialization writes a
 * parentmasterschedulelist root element and lets the BaseSerialization base write the public
 * properties by reflection. It then appends the child schedule list's own XML inside that root.
 * LoadSerialization reverses this: the base fills properties from the XML, and the
 * OnEventLoadSerialization override converts the ScheduleTypes value. Only after that succeeds is
 * the child list parsed from its nested element. ChildSchedule carries
 * SerializationAttribute(false) and is written and read in these separate steps instead.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;
using System.Reflection;
using TormeVex.Scheduling;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public class ParentMasterSchedule : BaseSerialization
    {
        private int m_iScheduleID;
        private string m_sName;
        private int m_iLeadTime;
        private string m_sBatchingAssembly;
        private string m_sBatchingClass;
        private ScheduleTypes m_stScheduleType;
        private bool m_bHasBatching;
        private int m_iSequence;
        private string m_sBinningAssembly;
        private string m_sBinningClass;
        private int m_iDefaultViewID;
        private bool m_bHasLinealOptimization;
        private ParentMasterScheduleChildList m_ChildSchedule;
        private bool m_bInvisible;

        /// <summary>
        /// Converts attribute values whose property type is ScheduleTypes from their stored integer
        /// text into the enum, for example "0" becomes the member with value 0. The match is on the
        /// full type name string, so moving the enum to another namespace makes this case no longer
        /// apply. Other types are left untouched, and a non-numeric value makes Convert.ToInt32
        /// throw.
        /// </summary>
        protected override void OnEventLoadSerialization(Object Object, System.Type ClassName, String PropertyType, String PropertyName, SerializationType eSerializationType, String Value)
        {
            if (eSerializationType == SerializationType.AllAttribute)
            {
                switch (PropertyType)
                {
                    case "ZALDETIA.SchedulerNET.ScheduleTypes":
                        ClassName.GetProperty(PropertyName).SetValue(Object, (ScheduleTypes)Convert.ToInt32(Value), null);
                        break;
                }
            }
        }

        public void LoadSerialization(string sXML)
        {
            System.Reflection.PropertyInfo[] PropertyInfoCol = this.GetType().GetProperties();

            // The child list is read only when the base load returns true. On false, ChildSchedule
            // keeps its current value, by default the empty list from the constructor.
            if (base.LoadSerialization(sXML, this.GetType(), this, PropertyInfoCol))
            {

                // The XML is parsed again to reach the nested child element. The XPath finds
                // parentmasterschedulechildlist elements that sit directly under a
                // parentmasterschedulelist element anywhere in the document.
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(sXML);

                XmlNodeList oParentMasterScheduleChilds = doc.SelectNodes("//parentmasterschedulelist/parentmasterschedulechildlist");

                // Each match builds a fresh list and overwrites ChildSchedule, so with several
                // matches the last one wins. With no match the existing list is kept.
                for (int index = 0; index < oParentMasterScheduleChilds.Count;index++)
                {
                    XmlNode oParentMasterScheduleChild = oParentMasterScheduleChilds[index];
                    ParentMasterScheduleChildList os = new ParentMasterScheduleChildList();
                    os.LoadSerialization(oParentMasterScheduleChild.OuterXml);
                    this.ChildSchedule = os;
                }
                oParentMasterScheduleChilds = null;
            }
        }
        public string GetSerialization()
        {
            StringBuilder Memory = new StringBuilder();
            XmlWriter xoXML = XmlWriter.Create(Memory, CommonLibrary.XmlSettingHelper.GetSettings());

            xoXML.WriteStartElement("parentmasterschedulelist");
            // Version comes from the base class and is written as an attribute on the root, ahead
            // of the property output.
            xoXML.WriteAttributeString("Version", Version.ToString());

            System.Reflection.PropertyInfo[] PropertyInfoCol = this.GetType().GetProperties();

            this.GetSerialization(xoXML, this.GetType(), this, PropertyInfoCol);

            // WriteRaw inserts the child's XML text as is, inside the root element, which is where
            // LoadSerialization's XPath looks for it. A null ChildSchedule just omits the element.
            if (this.ChildSchedule != null)
            {
                xoXML.WriteRaw(this.ChildSchedule.GetSerialization());
            }

            // The end element, flush and close all happen before the builder is read, so no
            // buffered output is left out of the returned string.
            xoXML.WriteEndElement();
            xoXML.Flush();
            xoXML.Close();

            return Memory.ToString();
        }

        /// <summary>
        /// Defaults give a WorkOrder schedule with zero IDs, lead time and sequence, an empty name
        /// and an empty, non-null child list. The batching and binning names stay null.
        /// </summary>
        public ParentMasterSchedule()
        {
            m_iScheduleID = 0;
            m_iDefaultViewID = 0;
            m_sName = "";
            m_iLeadTime = 0;
            m_stScheduleType = ScheduleTypes.WorkOrder;
            m_bHasBatching = false;
            m_iSequence = 0;
            m_bHasLinealOptimization = false;
            m_ChildSchedule = new ParentMasterScheduleChildList();
            m_bInvisible = false;
        }

        /// <summary>
        /// Setting this to null makes GetSerialization write no child element.
        /// </summary>
        [SerializationAttribute(false)]
        public ParentMasterScheduleChildList ChildSchedule
        {
            get { return m_ChildSchedule; }
            set { m_ChildSchedule = value; }
        }
        public int ScheduleID
        {
            get
            {
                return m_iScheduleID;
            }
            set
            {
                m_iScheduleID = value;
            }
        }
        public string Name
        {
            get
            {
                return m_sName;
            }
            set
            {
                m_sName = value;
            }
        }
        public int LeadTime
        {
            get
            {
                return m_iLeadTime;
            }
            set
            {
                m_iLeadTime = value;
            }
        }
        public string BatchingAssembly
        {
            get
            {
                return m_sBatchingAssembly;
            }
            set
            {
                m_sBatchingAssembly = value;
            }
        }
        public string BatchingClass
        {
            get
            {
                return m_sBatchingClass;
            }
            set
            {
                m_sBatchingClass = value;
            }
        }
        public ScheduleTypes ScheduleType
        {
            get
            {
                return m_stScheduleType;
            }
            set
            {
                m_stScheduleType = value;
            }
        }
        public bool HasBatching
        {
            get
            {
                return m_bHasBatching;
            }
            set
            {
                m_bHasBatching = value;
            }
        }
        public bool HasLinealOptimization
        {
            get
            {
                return m_bHasLinealOptimization;
            }
            set
            {
                m_bHasLinealOptimization = value;
            }
        }
        public int Sequence
        {
            get
            {
                return m_iSequence;
            }
            set
            {
                m_iSequence = value;
            }
        }

        public override string ToString()
        {
            // Returns the name, empty by default, as the display text.
            return m_sName;
        }
        public string BinningAssembly
        {
            get
            {
                return m_sBinningAssembly;
            }
            set
            {
                m_sBinningAssembly = value;
            }
        }
        public string BinningClass
        {
            get
            {
                return m_sBinningClass;
            }
            set
            {
                m_sBinningClass = value;
            }
        }
        public int DefaultViewID
        {
            get
            {
                return m_iDefaultViewID;
            }
            set
            {
                m_iDefaultViewID = value;
            }
        }
        public bool Invisible
        {
            get
            {
                return m_bInvisible;
            }
            set
            {
                m_bInvisible = value;
            }
        }
    }
}
