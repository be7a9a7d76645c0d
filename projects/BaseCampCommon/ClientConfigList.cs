/*
 * Loads and saves the client installs as encrypted XML, with one ClientConfig element per install
 * and one child element per field. It copies the list record by record and merges the results of a
 * disk search into it. The static Text and Add helpers read and write a child element by name, and
 * the other config classes and DataAccess use them too. Booleans are stored as lowercase "true" or
 * "false".
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>The client installs of ClientConfig.config.enc (encrypted XML).</summary>
    public class ClientConfigList : List<ClientConfig>
    {
        public void LoadFromConfig(string FilePath)
        {
            // A reload replaces the list, and a missing file leaves it empty.
            Clear();
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            if (oRoot == null) return;

            foreach (XmlElement oNode in oRoot.SelectNodes("ClientConfig"))
            {
                ClientConfig oRec = new ClientConfig();
                oRec.Location = Text(oNode, "Location");
                oRec.ClientName = Text(oNode, "ClientName");
                oRec.UserName = Text(oNode, "UserName");
                oRec.Password = Text(oNode, "Password");
                oRec.Version = Text(oNode, "Version");
                // Only the exact text "true" sets a flag, so a missing element reads as false.
                oRec.LowVersion = Text(oNode, "LowVersion") == "true";
                oRec.IsRemoved = Text(oNode, "IsRemoved") == "true";
                oRec.UseBackup = Text(oNode, "UseBackup") == "true";
                // This flag is read the other way round: unless the element says exactly "false"
                // it is true, so a file without the element enables autoloader processing.
                oRec.ProcessAutoloadersEnabled = Text(oNode, "ProcessAutoloadersEnabled") != "false";
                Add(oRec);
            }
        }

        public void WriteConfig(string FilePath)
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("ClientConfigList");
            oDoc.AppendChild(oRoot);
            foreach (ClientConfig oRec in this)
            {
                XmlElement oNode = oDoc.CreateElement("ClientConfig");
                oRoot.AppendChild(oNode);
                Add(oNode, "Location", oRec.Location);
                Add(oNode, "ClientName", oRec.ClientName);
                Add(oNode, "UserName", oRec.UserName);
                Add(oNode, "Password", oRec.Password);
                Add(oNode, "Version", oRec.Version);
                Add(oNode, "LowVersion", oRec.LowVersion ? "true" : "false");
                Add(oNode, "IsRemoved", oRec.IsRemoved ? "true" : "false");
                Add(oNode, "UseBackup", oRec.UseBackup ? "true" : "false");
                Add(oNode, "ProcessAutoloadersEnabled", oRec.ProcessAutoloadersEnabled ? "true" : "false");
            }
            Encryption.WriteXml(FilePath, oDoc.OuterXml);
        }

        public ClientConfigList Clone()
        {
            // Each record is copied, so changing the clone's records leaves this list's records as
            // they were.
            ClientConfigList oClone = new ClientConfigList();
            foreach (ClientConfig oRec in this)
                oClone.Add(oRec.Clone());
            return oClone;
        }

        /// <summary>
        /// Adds the installs found by a search to the existing list; after a full search, installs that were
        /// not found again are marked removed, and found ones that were removed come back.
        /// </summary>
        /// <returns>Whether the existing list changed.</returns>
        public static bool MergeLists(ClientConfigList Existing, ClientConfigList FromScan, bool IsFullSearch)
        {
            bool bChanged = false;
            foreach (ClientConfig oFound in FromScan)
            {
                // Installs match by Location, ignoring case. The other fields of a matched record
                // are kept and are not taken from the scan.
                ClientConfig oRec = Existing.Find(r => r.Location.Equals(oFound.Location, StringComparison.OrdinalIgnoreCase));
                if (oRec == null)
                {
                    // The scanned object itself is added, so Existing and FromScan then share that
                    // record.
                    Existing.Add(oFound);
                    bChanged = true;
                }
                else if (oRec.IsRemoved)
                {
                    oRec.IsRemoved = false;
                    bChanged = true;
                }
            }

            if (IsFullSearch)
            {
                // Example: Existing holds A and a removed B, and the scan finds B and C. B comes
                // back, C is added, and on a full search A is marked removed, so the method
                // returns true. Records just added are in FromScan, so this loop never marks them.
                foreach (ClientConfig oRec in Existing)
                {
                    if (!oRec.IsRemoved && !FromScan.Exists(r => r.Location.Equals(oRec.Location, StringComparison.OrdinalIgnoreCase)))
                    {
                        oRec.IsRemoved = true;
                        bChanged = true;
                    }
                }
            }
            return bChanged;
        }

        /// <summary>Orders the installs by client name.</summary>
        public void ArrangeList()
        {
            // Sort is not stable, so installs with the same name may change places.
            Sort((a, b) => string.Compare(a.ClientName, b.ClientName, StringComparison.OrdinalIgnoreCase));
        }

        internal static string Text(XmlNode Node, string Name)
        {
            // A missing child element gives an empty string, never null, so callers can compare
            // the result without null checks.
            XmlNode oNode = Node.SelectSingleNode(Name);
            return oNode == null ? string.Empty : oNode.InnerText;
        }

        internal static void Add(XmlElement Node, string Name, string Value)
        {
            // The element is created by the node's own document, as XmlDocument requires before
            // appending it, and a null value is stored as empty text.
            XmlElement oNode = Node.OwnerDocument.CreateElement(Name);
            oNode.InnerText = Value ?? string.Empty;
            Node.AppendChild(oNode);
        }
    }
}
