using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace TrackPointMaintenance
{
    /// <summary>
    /// Converted to a pseudo dictionary object to allow for multiple changes to already changed records
    /// </summary>
    public class ChangeRecordList
    {
        private Dictionary<string, ChangeRecord> changes;

        /// <summary>
        /// Writes Columns with one Change element per column. The caller owns the writer and its
        /// surrounding Item element.
        /// </summary>
        public void GetXml(XmlWriter w)
        {
            XmlWriter xw = w;
            xw.WriteStartElement("Columns");        //beginning of a single column change containing group

            foreach (string column in changes.Keys)       //write each individual column change record into the XML
            {
                xw.WriteStartElement("Change");     //Each individual change group tag
                xw.WriteElementString("Column", column);  //Column that was changed
                changes[column].GetXml(xw);         //Write the old and new values of this column change
                xw.WriteEndElement();               //End of a single column change group
            }

            xw.WriteEndElement();                   //End of a single column change containing group
        }

        public ChangeRecordList()
        {
            changes = new Dictionary<string, ChangeRecord>();
        }

        public ChangeRecordList(string column, string oldValue, string newValue)
        {
            changes = new Dictionary<string, ChangeRecord>();
            changes.Add(column, new ChangeRecord(oldValue, newValue));
        }

        /// <summary>
        /// Add a change to the change record list.  If a change record already exists for that column, only its new value is updated
        /// </summary>
        /// <param name="column">field the change is made on</param>
        /// <param name="oldValue">value before the change</param>
        /// <param name="newValue">value after the change</param>
        public void Add(string column, string oldValue, string newValue)
        {
            // The first change to a column fixes its OldValue. Later changes only move NewValue,
            // so A to B then B to C is stored as A to C.
            if (!changes.Keys.Contains(column))
            {
                changes.Add(column, new ChangeRecord(oldValue, newValue));
            }
            else
            {
                changes[column].NewValue = newValue;
            }

        }


    
        /// <summary>
        /// Columns whose net value is back to the original, such as A to B then back to A, are left
        /// out. The comparison is an ordinal string compare.
        /// </summary>
        public List<string> GetListOfChanges()
        {
            List<string> changesToReturn = new List<string>();

            foreach (string col in changes.Keys)
            {
                ChangeRecord rec = changes[col];

                if (rec.OldValue != rec.NewValue)
                {
                    // A column change from "x" to "y" gives "Qty changed from x to y".
                    changesToReturn.Add(col + " changed from " + rec.OldValue + " to " + rec.NewValue);
                }

            }

            return changesToReturn;

        }

        public Dictionary<string, ChangeRecord> Changes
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
