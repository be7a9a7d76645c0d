/*
 * Loads and saves the names and versions of integration files as one encrypted XML File element
 * per file, and finds a file by name. Only Name and Version go to the file. FileData is never
 * written, so loaded entries have empty data.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>The integration's files by name and version, cached in Integration\IntegrationFiles.config.enc.</summary>
    public class BaseCampIntegrationFileList : List<BaseCampIntegrationFile>
    {
        public void LoadFromConfig(string FilePath)
        {
            // Clearing first makes a reload replace the list, and a missing file leaves it empty.
            Clear();
            XmlElement oRoot = Encryption.LoadXml(FilePath);
            if (oRoot == null) return;
            foreach (XmlElement oNode in oRoot.SelectNodes("File"))
            {
                BaseCampIntegrationFile oFile = new BaseCampIntegrationFile();
                oFile.FileName = oNode.GetAttribute("Name");
                oFile.FileVersion = oNode.GetAttribute("Version");
                Add(oFile);
            }
        }

        public void WriteConfig(string FilePath)
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("IntegrationFiles");
            oDoc.AppendChild(oRoot);
            foreach (BaseCampIntegrationFile oFile in this)
            {
                XmlElement oNode = oDoc.CreateElement("File");
                oNode.SetAttribute("Name", oFile.FileName);
                oNode.SetAttribute("Version", oFile.FileVersion);
                oRoot.AppendChild(oNode);
            }
            Encryption.WriteXml(FilePath, oDoc.OuterXml);
        }

        /// <returns>The index of the file of that name, or -1.</returns>
        public int FindFile(string FileName)
        {
            // The match ignores case, so names differing only in letter case are the same file,
            // and the first match in list order wins.
            return FindIndex(f => f.FileName.Equals(FileName, StringComparison.OrdinalIgnoreCase));
        }
    }
}
