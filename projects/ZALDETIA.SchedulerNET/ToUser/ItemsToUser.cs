/*
 * Holds records that pair a user's id, user name and full name with an item's id and byte-sized
 * type. Each record serializes its public properties through the reflection-driven
 * BaseSerialization base inside an itemtouser element. ItemsToUserList collects the records and
 * can find one by user id. It writes an itemtouserlist root with a version attribute, then the
 * list's own properties, then an itemtousers element around the entries. Loading runs the base
 * helper over the whole text first and, only on success, rebuilds each entry from its own markup.
 * GetLinkText turns a list's size into a short label.
 */
using System;
using System.Collections.Generic;
using System.Text;
using TormeVex;
using System.Reflection;
using System.Xml;

namespace ZALDETIA.SchedulerNET.ToUser
{
    #region ItemsToUser
    public class ItemsToUser : BaseSerialization
    {
        /// <summary>
        /// Guid.Empty marks an unset user; the Guid indexer of ItemsToUserList would match such an
        /// entry when asked for Guid.Empty.
        /// </summary>
        private Guid m_UserId = Guid.Empty;
        public Guid UserId
        {
            get { return this.m_UserId; }
            set { this.m_UserId = value; }
        }

        private string m_UserName = String.Empty;
        public string UserName
        {
            get { return this.m_UserName; }
            set { this.m_UserName = value; }
        }

        private String m_FirstName = String.Empty;
        public String FirstName
        {
            get { return this.m_FirstName; }
            set { this.m_FirstName = value; }
        }

        private String m_LastName = String.Empty;
        public String LastName
        {
            get { return this.m_LastName; }
            set { this.m_LastName = value; }
        }

        private int m_ItemId;
        public int ItemId
        {
            get { return this.m_ItemId; }
            set { this.m_ItemId = value; }
        }

        /// <summary>
        /// Being a byte, ItemType ranges from 0 to 255.
        /// </summary>
        private byte m_ItemType;
        public byte ItemType
        {
            get { return this.m_ItemType; }
            set { this.m_ItemType = value; }
        }

        public override string ToString()
        {
            // Joins first and last name with one space, so "X" and "Y" give "X Y" and two empty
            // names give " ". Both names must be non-null here; they start empty unless a caller
            // sets null.
            return (this.m_FirstName.ToString() + " " + this.m_LastName.ToString()).ToString();
        }

        #region Serialization
        public void LoadSerialization(string sXml)
        {
            System.Reflection.PropertyInfo[] pi = this.GetType().GetProperties();
            base.LoadSerialization(sXml, this.GetType(), this, pi);
        }

        public void GetSerialization(System.Xml.XmlWriter oXmlTextWriter)
        {
            // The element name itemtouser must match the last step of the path that
            // ItemsToUserList.LoadSerialization selects.
            oXmlTextWriter.WriteStartElement("itemtouser");
            System.Reflection.PropertyInfo[] pi = this.GetType().GetProperties();
            base.GetSerialization(oXmlTextWriter, this.GetType(), this, pi);
            oXmlTextWriter.WriteEndElement();
        }
        #endregion
    }
    #endregion

    #region ItemsToUserList
    public class ItemsToUserList : List<ItemsToUser>
    {
        /// <summary>
        /// Created at the start of each serialization call and set back to null at its end.
        /// </summary>
        private BaseSerialization m_BaseSerialization;

        /// <summary>
        /// Hides the int indexer of List&lt;ItemsToUser&gt; and simply forwards to it.
        /// </summary>
        public ItemsToUser this[int indexin]
        {
            get { return base[indexin]; }
            set { base[indexin] = value; }
        }

        /// <summary>
        /// Read-only lookup that scans from the start and returns the first entry with that UserId,
        /// so later entries with a duplicate id are never found. It returns null when nothing
        /// matches, including on an empty list.
        /// </summary>
        public ItemsToUser this[Guid UserId]
        {
            get
            {
                for (int iCounter = 0; iCounter < this.Count; iCounter++)
                {
                    ItemsToUser oItemsToUser = base[iCounter];
                    if (oItemsToUser.UserId == UserId)
                        return oItemsToUser;
                }
                return null;
            }
        }

        #region Serialization
        public void LoadSerialization(string sXML)
        {
            if (m_BaseSerialization == null)
                m_BaseSerialization = new BaseSerialization();

            PropertyInfo[] oListPropertyInfo = this.GetType().GetProperties();
            // Entries are read only if the base load succeeds, and they are appended to the
            // current contents rather than replacing them.
            if (m_BaseSerialization.LoadSerialization(sXML, this.GetType(), this, oListPropertyInfo))
            {
                XmlDocument oXmlDocument = new XmlDocument();
                oXmlDocument.LoadXml(sXML);

                // The path is relative to the document node, so it matches only when the root
                // element is itemtouserlist, unlike FilterList's // search, which looks at any
                // depth.
                XmlNodeList oXmlNodeList = oXmlDocument.SelectNodes("itemtouserlist/itemtousers/itemtouser");
                for (int iCounter = 0; iCounter < oXmlNodeList.Count; iCounter++)
                {
                    XmlNode _XmlNode = oXmlNodeList[iCounter];

                    ItemsToUser oItemsToUser = new ItemsToUser();
                    // Each entry's own markup is reparsed, giving it a document whose root is
                    // itemtouser.
                    oItemsToUser.LoadSerialization(_XmlNode.OuterXml);
                    
                    base.Add(oItemsToUser);
                }

                oXmlNodeList = null;
            }
            m_BaseSerialization = null;
        }

        public string GetSerialization()
        {
            string sReturn = string.Empty;

            if (m_BaseSerialization == null)
                m_BaseSerialization = new BaseSerialization();

            StringBuilder oStringBuilder = new StringBuilder();
            XmlWriter oXmlTextWriter = XmlWriter.Create(oStringBuilder, XmlSettingHelper.GetSettings());
            oXmlTextWriter.WriteStartElement("itemtouserlist"); ;
            // The attribute is spelled version in lower case here, while FilterList writes
            // Version.
            oXmlTextWriter.WriteAttributeString("version", m_BaseSerialization.Version.ToString());
            PropertyInfo[] MeasuredListProperties = this.GetType().GetProperties();
            m_BaseSerialization.GetSerialization(oXmlTextWriter, this.GetType(), this, MeasuredListProperties);

            oXmlTextWriter.WriteStartElement("itemtousers");
            foreach (ItemsToUser oItemsToUser in this)
            {
                oItemsToUser.GetSerialization(oXmlTextWriter);
            }
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteEndElement();

            // Flush and Close must come before reading the StringBuilder, or buffered output may
            // be missing.
            oXmlTextWriter.Flush();
            oXmlTextWriter.Close();
            m_BaseSerialization = null;
            sReturn = oStringBuilder.ToString();

            return sReturn;
        }
        #endregion

        #region StaticMethods
        /// <summary>
        /// A null list counts as empty: null or 0 entries give "No user restriction", 1 gives "1
        /// associated user", and 3 gives "3 associated users".
        /// </summary>
        static public string GetLinkText(ItemsToUserList List)
        {
            int _Count = List == null ? 0 : List.Count;
            string _LinkText;

            if (_Count == 0)
            {
                _LinkText = "No user restriction";
            }
            else if (_Count == 1)
            {
                _LinkText = "1 associated user";
            }
            else
            {
                _LinkText = _Count.ToString() + " associated users";
            }

            return _LinkText;
        }
        #endregion
    }
    #endregion
}
