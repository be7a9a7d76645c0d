/*
 * Describes a list by its title, site address and optional ID. Its fields are held in a dictionary
 * keyed by a caller-chosen key, and each field keeps an internal name and a display name.
 */
using System;
using System.Collections.Generic;


namespace CydeTro
{
    public class SPList
    {
        private string sTitle;
        private string sSiteUrl;
        private Guid gID;
        /// <summary>
        /// AddField throws ArgumentException when the key is already present.
        /// </summary>
        private Dictionary<string, SPField> lstFields = new Dictionary<string, SPField>();
        
        public SPList(string Title, string SiteUrl, string ID)
        {
            sTitle = Title;
            sSiteUrl = SiteUrl;
            // With a null ID no Guid is parsed; a non-null ID that isn't a valid Guid throws
            // FormatException.
            if (ID != null)
            {
                gID = Guid.Parse(ID);
            }
        }

        public string Title
        {
            get { return sTitle; }
        }

        public string SiteUrl
        {
            get { return sSiteUrl; }
        }

        public Dictionary<string,SPField> Fields
        {
            // Returns the live dictionary, so callers can change it directly.
            get { return lstFields; }
        }

        public void AddField(string Key, string InternalName, string DisplayName)
        {
            lstFields.Add(Key, new SPField(InternalName, DisplayName));
        }
    }

    public class SPField
    {
        private string sDisplayName;
        private string sInternalName;

        public SPField(string InternalName, string DisplayName)
        {
            sDisplayName = DisplayName;
            sInternalName = InternalName;
        }

        public string InternalName
        {
            get { return sInternalName; }
        }

        public string DisplayName
        {
            get { return sDisplayName; }
        }
    }
}
