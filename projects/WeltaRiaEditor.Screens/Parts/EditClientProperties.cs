/*
 * Defines four small data holders for brands, clients, security attributes and client groups, each
 * only storing values set at construction or afterwards; every one overrides ToString to return
 * its name, which is the text a Windows Forms list or combo box shows for an item.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PKTools;
using ApplicationObject;
using ZALDETIA.Errorhandler;
using ZALDETIA.BusinessLogic.Helpers;
using ZALDETIA.ApplicationObject;
using CommonLibrary;
using WeltaRiaEditor.Properties;

#pragma warning disable CA1416
namespace WeltaRiaEditor.Parts
{
    class BrandInfo
    {
        public int ID;
        public string Name;

        public BrandInfo()
        {
            // The parameterless constructor leaves ID at -1 and Name empty rather than 0 and null.
            ID = -1;
            Name = "";
        }

        public BrandInfo (int pID, string pName)
        {
            ID = pID;
            Name = pName;
        }

        public override string ToString()
        {
            return Name;
        }
    }

    class ClientInfo
    {
        public Guid ID;
        public string Name;
        public string SecurityXML;

        public ClientInfo ()
        {
            // Unlike BrandInfo, a default client gets a fresh random Guid, so two
            // default-constructed clients differ in ID.
            ID = Guid.NewGuid();
            Name = "";
            SecurityXML = "";
        }

        public ClientInfo (Guid pID, string pName, string pSecurityXML)
        {
            ID = pID;
            Name = pName;
            SecurityXML=pSecurityXML;
        }

        public override string ToString()
        {
            return Name;
        }
    }

    class SecurityAttribute
    {
        private string m_sName;
        private bool m_bValue;

        public SecurityAttribute() : this ("", false)
        {
        }

        public SecurityAttribute(string name, bool val)
        {
            Name = name;
            Value = val;
        }

        public override string ToString()
        {
            return m_sName;
        }

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        public bool Value
        {
            get { return m_bValue; }
            set { m_bValue = value; }
        }
    }

    class ClientGroupInfo
    {
        public ClientGroupInfo(int id, string name)
        {
            this.Id = id;
            this.Name = name;
            // Nothing in this class updates HasChanges when Name or BrandIds change; it holds only
            // what callers set.
            this.HasChanges = false;
            // Being a set, BrandIds keeps one entry when the same brand ID is added twice; it
            // starts empty, not null.
            this.BrandIds = new HashSet<int>();
        }

        public int Id { get; set; }
        public String Name { get; set; }
        public bool HasChanges { get; set; }
        public HashSet<int> BrandIds { get; set; }

        public override string ToString()
        {
            return this.Name;
        }
    }
}
