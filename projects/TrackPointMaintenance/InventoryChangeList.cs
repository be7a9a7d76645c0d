using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace TrackPointMaintenance
{
    /// <summary>
    /// The outer class that holds all the item specific changes to facilitate building the Change log Xml data for the LibraryInventory table
    /// </summary>
    public class InventoryChangeList
    {
        private Dictionary<string, ChangeRecordList> changes;

        public void LoadXml(XmlDocument doc)
        {
            XmlNode first = doc.SelectSingleNode("Items");  //Root Node "items"
            XmlNode temp = null;
            // These locals carry over between nodes, so a missing element reuses the value read
            // for the previous item or column instead of resetting to empty.
            string MID = "";
            string col = "";
            string oldValue = "";
            string newValue = "";

            if (first != null)  //well if it's not there, then we don't have anything to do here
            {
                foreach (XmlNode node in first.ChildNodes)
                {
                    temp = node.SelectSingleNode("ItemMasterID");
                    if (temp != null)
                        MID = temp.InnerText;
                    XmlNode columns = node.SelectSingleNode("Columns");
                    if (columns != null)
                    {

                        // Any child element name under Columns is read, matching the Change
                        // elements that GetXml writes.
                        foreach (XmlNode colChange in columns.ChildNodes)
                        {
                            temp = colChange.SelectSingleNode("Column");
                            if (temp != null)
                                col = temp.InnerText;

                            XmlNode change = colChange.SelectSingleNode("ChangeRecord");

                            if (change != null)
                            {
                                temp = change.SelectSingleNode("OldValue");
                                if (temp != null)
                                    oldValue = temp.InnerText;
                                temp = change.SelectSingleNode("NewValue");
                                if (temp != null)
                                    newValue = temp.InnerText;
                                // Goes through Add, so a repeated item and column keeps the first
                                // old value and the last new value.
                                Add(MID, col, oldValue, newValue);
                            }
                        }

                    }
                }
            }

        }

        /// <summary>
        /// Used to return the built Xml structure
        /// </summary>
        public string GetXml()
        {
            // Build xml to be saved later
            StringBuilder sb = new StringBuilder();
            // XmlWriter.Create on a StringBuilder writes an XML declaration first; Close flushes
            // it into the builder before ToString.
            XmlWriter xw = XmlWriter.Create(sb);
            xw.WriteStartElement("Items");          //beginning of the "Change" document root node
            // Items are written in dictionary enumeration order, which is not guaranteed to be
            // insertion order.
            foreach (string itemID in Changes.Keys) //Iterate through each change group
            {
                xw.WriteStartElement("Item");       //Write the root node for the change
                xw.WriteElementString("ItemMasterID", itemID);
                Changes[itemID].GetXml(xw);
                xw.WriteEndElement();
            }

            xw.WriteEndElement();           //End of the "Change" document root node
            xw.Close();

            return sb.ToString();
        }

        public InventoryChangeList()
        {
            changes = new Dictionary<string, ChangeRecordList>();
        }

        public InventoryChangeList(string itemMasterID, string column, string oldValue, string newValue)
        {
            changes = new Dictionary<string, ChangeRecordList>();
            changes.Add(itemMasterID, new ChangeRecordList(column, oldValue, newValue));
        }

        /// <summary>
        /// Adds change records to the inventory item change list.  Will create a new item if no change record already exists
        /// </summary>
        /// <param name="itemMasterID">Master id of the item</param>
        /// <param name="column">column that was changed</param>
        /// <param name="oldValue">value before the user changed it</param>
        /// <param name="newValue">value after the user changed it</param>
        public void Add(string itemMasterID, string column, string oldValue, string newValue)
        {
            // A new item starts with one column change; an existing item merges the change into
            // its list.
            if (!changes.Keys.Contains(itemMasterID))
            {
                changes.Add(itemMasterID, new ChangeRecordList(column, oldValue, newValue));
            }
            else
            {
                changes[itemMasterID].Add(column, oldValue, newValue);
            }


        }


        /// <summary>
        /// Replacing this dictionary swaps out every recorded change at once.
        /// </summary>
        public Dictionary<string,ChangeRecordList> Changes
        {
            get
            {
                return changes;
            }
            set
            {
                changes = value;
                
            }

        }

    }
}
