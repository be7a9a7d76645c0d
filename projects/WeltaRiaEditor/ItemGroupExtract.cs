/*
 * Holds an item group's ID and name with a reference to its item master extracts, plus a list type
 * that clones group by group.
 */
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public class ItemGroupExtract
    {
        public int GroupID { get; set; }
        public string Name { get; set; }
        public ItemMasterExtractList ItemMasterExtracts { get; set; }

        /// <summary>
        /// Neither constructor sets ItemMasterExtracts, so it stays null until assigned.
        /// </summary>
        public ItemGroupExtract()
            : this(-1, string.Empty)
        { }

        public ItemGroupExtract(int iGroupID, string sName)
        {
            this.GroupID = iGroupID;
            this.Name = sName;
        }

        /// <summary>
        /// ItemMasterExtracts is copied by reference, so the clone and its source share one extract
        /// list.
        /// </summary>
        public ItemGroupExtract Clone()
        {
            return new ItemGroupExtract()
            {
                GroupID = this.GroupID,
                Name = this.Name,
                ItemMasterExtracts = this.ItemMasterExtracts
            };
        }

        public override string ToString()
        {
            return this.Name;
        }
    }

    public class ItemGroupExtractList : List<ItemGroupExtract>
    {
        public ItemGroupExtractList Clone()
        {
            ItemGroupExtractList retval = new ItemGroupExtractList();
            foreach (ItemGroupExtract itemGroup in this)
            {
                retval.Add(itemGroup.Clone());
            }
            return retval;
        }
    }
}
