using System;
using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TormeVex
{
    /// <summary>
    /// The PK DLLs of a PK version, indexed as they are added by base name and kind: the key is the
    /// base DLL name, a colon and the kind's number, lower-cased ("acme.w12.dll:3").
    /// </summary>
    public partial class PKDLLInfoByVersionList : Collection<PKDLLInfoByVersion>
    {
        private readonly Dictionary<string, PKDLLInfoByVersion> m_dctByBaseNameAndType = new Dictionary<string, PKDLLInfoByVersion>();

        public Dictionary<string, PKDLLInfoByVersion> PKDLLInfoByBaseNameAndType
        {
            get { return m_dctByBaseNameAndType; }
        }

        /// <summary>A new list of the entries of one brand.</summary>
        public PKDLLInfoByVersionList GetBrandSpecificPKDLLInfo(int BrandID)
        {
            PKDLLInfoByVersionList lstBrand = new PKDLLInfoByVersionList();
            foreach (PKDLLInfoByVersion oInfo in this)
            {
                if (oInfo.BrandID == BrandID)
                {
                    lstBrand.Add(oInfo);
                }
            }
            return lstBrand;
        }

        /// <summary>The first entry of that kind, ID and brand, else null.</summary>
        public PKDLLInfoByVersion GetPKInfoByTypeAndID(PKDLLTypes DLLType, int ID, int BrandID)
        {
            foreach (PKDLLInfoByVersion oInfo in this)
            {
                if (oInfo.PKDLLType == DLLType && oInfo.ID == ID && oInfo.BrandID == BrandID)
                {
                    return oInfo;
                }
            }
            return null;
        }

        /// <summary>Adds the entries of a list's XML serialization.</summary>
        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        private static string GetKey(PKDLLInfoByVersion oInfo)
        {
            return (oInfo.BaseDLLName + ":" + ((int)oInfo.PKDLLType).ToString()).ToLower();
        }

        protected override void InsertItem(int index, PKDLLInfoByVersion item)
        {
            base.InsertItem(index, item);
            m_dctByBaseNameAndType[GetKey(item)] = item;
        }

        protected override void SetItem(int index, PKDLLInfoByVersion item)
        {
            m_dctByBaseNameAndType.Remove(GetKey(this[index]));
            base.SetItem(index, item);
            m_dctByBaseNameAndType[GetKey(item)] = item;
        }

        protected override void RemoveItem(int index)
        {
            m_dctByBaseNameAndType.Remove(GetKey(this[index]));
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            m_dctByBaseNameAndType.Clear();
        }

        public PKDLLInfoByVersion Find(Predicate<PKDLLInfoByVersion> match)
        {
            foreach (PKDLLInfoByVersion oInfo in this)
            {
                if (match(oInfo))
                {
                    return oInfo;
                }
            }
            return null;
        }
    }
}
