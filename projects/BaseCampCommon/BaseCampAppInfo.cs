/*
 * Keeps three run times in an encrypted XML file. LoadFromConfig reads them through
 * Encryption.LoadXml and ReadDate, and WriteConfig builds a new document and writes all three back
 * through Encryption.WriteXml. Dates are written in the "o" round-trip form, so reading them back
 * restores both the value and its DateTimeKind.
 */
using System;
using System.Globalization;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>Base Camp's own state in BaseCampInfo.enc (encrypted XML): when it last ran each process.</summary>
    public class BaseCampAppInfo
    {
        public DateTime LastAutoload = DateTime.MinValue;
        public DateTime LastAutoFind = DateTime.MinValue;
        public DateTime LastFENMEROConnection = DateTime.MinValue;

        public void LoadFromConfig(string FilePath)
        {
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            // A missing file leaves the fields as they were, which is MinValue on a new object.
            if (oRoot == null) return;
            LastAutoload = ReadDate(oRoot, "LastAutoload");
            LastAutoFind = ReadDate(oRoot, "LastAutoFind");
            LastFENMEROConnection = ReadDate(oRoot, "LastFENMEROConnection");
        }

        public void WriteConfig(string FilePath)
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("BaseCampInfo");
            oDoc.AppendChild(oRoot);
            ClientConfigList.Add(oRoot, "LastAutoload", LastAutoload.ToString("o", CultureInfo.InvariantCulture));
            ClientConfigList.Add(oRoot, "LastAutoFind", LastAutoFind.ToString("o", CultureInfo.InvariantCulture));
            ClientConfigList.Add(oRoot, "LastFENMEROConnection", LastFENMEROConnection.ToString("o", CultureInfo.InvariantCulture));
            Encryption.WriteXml(FilePath, oDoc.OuterXml);
        }

        private static DateTime ReadDate(XmlElement Root, string Name)
        {
            DateTime dt;
            // A missing or unparseable element gives MinValue, so a process with no record reads
            // as having the earliest possible date.
            return DateTime.TryParse(ClientConfigList.Text(Root, Name), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out dt) ? dt : DateTime.MinValue;
        }
    }
}
