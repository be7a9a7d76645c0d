using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// One extra client data entry: caption, text length limit and the programming field index it
    /// maps to.
    /// </summary>
    public class ClientExtraData
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="lengthLimit">Length Limit for Text Field</param>
        /// <param name="caption">Caption to be used on screen</param>
        /// <param name="fieldIndex">programming field value</param>
        public ClientExtraData(int lengthLimit, string caption, int fieldIndex)
        {
            this.LengthLimit = lengthLimit;
            this.Caption = caption;
            this.FieldIndex = fieldIndex;
        }

        /// <summary>
        /// The length Limit of the Custom Text box
        /// </summary>
        public int LengthLimit { get; private set; }

        /// <summary>
        /// Caption for the Custom field on the Quote
        /// </summary>
        public string Caption { get; private set; }

        /// <summary>
        /// Programming Field
        /// </summary>
        public int FieldIndex { get; private set; }

        /// <summary>
        /// To string
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.Caption;
        }
    }

    internal class ClientExtraDataConfiguration
    {
        private List<ClientExtraData> m_lExtraDataList;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="node"></param>
        public ClientExtraDataConfiguration(XmlNode node)
        {
            m_lExtraDataList = new List<ClientExtraData>();
            LoadXML(node);
        }


        /// <summary>
        /// Method to parse the ClientExtraData data from the Custom configuration Xml
        /// </summary>
        /// <param name="rootnode"></param>
        private void LoadXML(XmlNode rootnode)
        {
            XmlNode TempNode;

            int intlengthLimit = 0;
            string strcaption = "";
            string strOriginalCaption = "";
            // intlengthLimit and strcaption are reset for each entry, so an entry without
            // MaxLength or Caption gets 0 or "".
            foreach (XmlNode Node in rootnode.ChildNodes)
            {
                int intIndex = -1;
                intlengthLimit = 0;
                strcaption = "";

                TempNode = Node.SelectSingleNode("ActualIndexValue");
                if (TempNode != null)
                {
                    intIndex = Convert.ToInt32(TempNode.Attributes["value"].Value);
                }

                // An ActualIndexValue of 0 or less, or a missing one, falls back to IndexValue
                // offset by 5, e.g. IndexValue 2 gives field index 7. If neither is present the
                // index stays -1. A node without a "value" attribute throws
                // NullReferenceException.
                if (intIndex <= 0)
                {
                    TempNode = Node.SelectSingleNode("IndexValue");
                    if (TempNode != null)
                    {
                        intIndex = Convert.ToInt32(TempNode.Attributes["value"].Value) + 5;
                    }
                }

                if (Node.SelectSingleNode("MaxLength") != null)
                {
                    intlengthLimit = Convert.ToInt32(Node.SelectSingleNode("MaxLength").Attributes["value"].Value);
                    // Length limits are capped at 50, e.g. a configured 80 is stored as 50.
                    if (intlengthLimit > 50)
                    {
                        intlengthLimit = 50;
                    }
                }

                if (Node.SelectSingleNode("Caption") != null)
                {
                    strOriginalCaption = Node.SelectSingleNode("Caption").Attributes["value"].Value;
                    // A trailing colon is added for display, so "Account" is shown as "Account:".
                    strcaption = strOriginalCaption + ":";
                }

                m_lExtraDataList.Add(new ClientExtraData(intlengthLimit, strcaption, intIndex));
            }
        }

        public IReadOnlyList<ClientExtraData> ExtraDataList
        {
            get { return m_lExtraDataList; }
        }
    }

    
}
