/*
 * Defines two list types that carry group metadata alongside their items. InventoryItemGroup adds
 * an ID, name, item count, GL account number and an automation flag to a list of InventoryItem.
 * InventoryItemGroupLimitedInfo holds InventoryItemLimitedInfo items and a list of comparers;
 * SortMe applies them as a multi-key sort where the first comparer added is the primary key,
 * building a new list and leaving this list's order as it was.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// A list of InventoryItem classes.
    /// </summary>
    public class InventoryItemGroup : List<InventoryItem>
    {
        private int m_iGroupID;
        private string m_sName;
        /// <summary>
        /// Stored separately from the list's own Count, so it can differ from the number of items
        /// actually held.
        /// </summary>
        private int m_nItemCount = 0;

        public int GroupID
        {
            get { return m_iGroupID; }
            set { m_iGroupID = value; }
        }

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }


        public int ItemCount
        {
            get { return m_nItemCount; }
            set { m_nItemCount = value; }
        }

        /// <summary>
        /// Display text is the group name, which is null until Name is set.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }

        public string GLAccountNumber
        {
            get;
            set;
        }
        
        public bool AutomateInventoryCalculations
        {
            get;
            set;
        }

    }

    
    /// <summary>
    /// A list of InventoryItemLimitedInfo classes.
    /// </summary>
    public class InventoryItemGroupLimitedInfo : List<InventoryItemLimitedInfo>
    {

        /// <summary>
        /// Created lazily by the sort-column methods; CloneMe hands this same list instance to the
        /// clone, so sort columns added to either affect both.
        /// </summary>
        private List<IComparer> alSortOrder;
        private int m_iGroupID;
        private string m_sName;

        public int GroupID
        {
            get { return m_iGroupID; }
            set { m_iGroupID = value; }
        }

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }


        public override string ToString()
        {
            return m_sName;
        }

        #region special sorts
        /// <summary>
        /// Copies the ID and name and clones every item through its CloneMe, so reordering the copy
        /// does not reorder this list.
        /// </summary>
        public InventoryItemGroupLimitedInfo CloneMe()
        {
            InventoryItemGroupLimitedInfo retlist = new InventoryItemGroupLimitedInfo();

            retlist.GroupID = this.GroupID;
            retlist.Name = this.Name;
            retlist.alSortOrder = this.alSortOrder;
            for (int i = 0; i < this.Count; i++)
            {
                InventoryItemLimitedInfo o = (InventoryItemLimitedInfo)this[i];
                retlist.Add(o.CloneMe());
            }

            return retlist;
        }
        private void InitializeSortOrder()
        {
            alSortOrder = new List<IComparer>();
        }

        public void ClearSortOrder()
        {
            if (alSortOrder == null)
            {
                InitializeSortOrder();
            }

            this.alSortOrder.Clear();
        }
        public void AddSortColumn(IComparer oIC)
        {
            if (alSortOrder == null)
            {
                InitializeSortOrder();
            }

            this.alSortOrder.Add(oIC);
        }

        /// <summary>
        /// Returns true only if the comparer was in the list; List.Remove takes out just its first
        /// occurrence.
        /// </summary>
        public bool RemoveSortColumn(IComparer oIC)
        {
            bool bRet = false;
            if (alSortOrder == null)
            {
                InitializeSortOrder();
            }

            if (this.alSortOrder.Contains(oIC))
            {
                this.alSortOrder.Remove(oIC);
                bRet = true;
            }
            return bRet;
        }

        /// <summary>
        /// Returns zero until a sort column has been added or cleared, because
        /// the list is created lazily.
        /// </summary>
        public int SortOrderCount
        {
            get { return alSortOrder == null ? 0 : alSortOrder.Count; }
        }



        /// <summary>
        /// Returns this list itself when no sort columns exist, otherwise a new sorted list. It
        /// first sorts by the last comparer added, then for each earlier comparer regroups the
        /// previous result: it walks a copy sorted by that comparer and, for each item there, moves
        /// the first remaining item of the previous result whose key field equals it. Items are
        /// thus ordered by the earlier comparer while ties keep the order from later ones. Example:
        /// comparers Category then Code give items ordered by Category, with Code order inside each
        /// category.
        /// </summary>
        public InventoryItemGroupLimitedInfo SortMe()
        {

            if (alSortOrder == null || alSortOrder.Count == 0)
            {
                return this;
            }
            else
            {
                IComparer oSorter;

                InventoryItemGroupLimitedInfo ret = this.CloneMe();

                oSorter = (IComparer)this.alSortOrder[this.alSortOrder.Count - 1];

                // List.Sort is not stable, so items that tie under every comparer may end up in
                // any order.
                ret.Sort(oSorter.Compare);

                for (int j = this.alSortOrder.Count - 2; j >= 0; j--)
                {

                    InventoryItemGroupLimitedInfo oTmpDI;
                    oTmpDI = ret;
                    // A clone of the previous result is emptied to receive the regrouped items,
                    // keeping the group ID, name and sort list.
                    ret = (InventoryItemGroupLimitedInfo)oTmpDI.CloneMe();
                    ret.Clear();


                    InventoryItemGroupLimitedInfo Secondary = (InventoryItemGroupLimitedInfo)this.CloneMe();

                    oSorter = (IComparer)this.alSortOrder[j];
                    Secondary.Sort(oSorter.Compare);

                    InventoryItemLimitedInfo oTmp;
                    InventoryItemLimitedInfo oSecondary;

                    for (int k = 0; k < Secondary.Count; k++)
                    {
                        bool bFound = false;
                        oSecondary = (InventoryItemLimitedInfo)Secondary[k];
                        // The loop runs one step past the end: a match found at index i is taken
                        // on the following step, and reaching the end with no match takes the
                        // first remaining item instead, so each Secondary item moves exactly one
                        // item; both lists have the same size, so the previous result is never
                        // empty here.
                        for (int i = 0; i <= oTmpDI.Count; i++)
                        {
                            if (bFound)
                            {
                                ret.Add(oTmpDI[i - 1]);
                                oTmpDI.Remove(oTmpDI[i - 1]);
                                break;
                            }
                            else
                            {
                                if (i == oTmpDI.Count)
                                {
                                    ret.Add(oTmpDI[0]);
                                    oTmpDI.Remove(oTmpDI[0]);
                                    break;
                                }
                                else
                                {
                                    oTmp = (InventoryItemLimitedInfo)oTmpDI[i];
                                    // Equality is tested on the field this comparer sorts by, so
                                    // only the listed comparer types can be used for any key but
                                    // the last; any other type throws here.
                                    if (oSorter is InventoryItemLimitedInfo.clsSortByCategory || oSorter is InventoryItemLimitedInfo.clsSortByCategoryDesc)
                                    {
                                        bFound = (oTmp.Category == oSecondary.Category);
                                    }
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortByCode || oSorter is InventoryItemLimitedInfo.clsSortByCodeDesc)
                                    {
                                        bFound = (oTmp.Code == oSecondary.Code);
                                    }
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortByItemType || oSorter is InventoryItemLimitedInfo.clsSortByItemTypeDesc)
                                    {
                                        bFound = (oTmp.ItemType == oSecondary.ItemType);
                                    }
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortByLocation || oSorter is InventoryItemLimitedInfo.clsSortByLocationDesc)
                                    {
                                        bFound = (oTmp.Location == oSecondary.Location);
                                    }                                  
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortByPurchasedItem || oSorter is InventoryItemLimitedInfo.clsSortByPurchasedItemDesc)
                                    {
                                        bFound = (oTmp.PurchasedItem == oSecondary.PurchasedItem);
                                    }
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortByResell || oSorter is InventoryItemLimitedInfo.clsSortByResellDesc)
                                    {
                                        bFound = (oTmp.Resell == oSecondary.Resell);
                                    }
                                    else if (oSorter is InventoryItemLimitedInfo.clsSortBySpecialOrder || oSorter is InventoryItemLimitedInfo.clsSortBySpecialOrderDesc)
                                    {
                                        bFound = (oTmp.SpecialOrder == oSecondary.SpecialOrder);
                                    }
                                    else
                                    {
                                        throw new Exception("Exception occurred while trying to sort InventoryItems.  Unknown sort type found in InventoryItemGroupLimitedInfo.Sort(): " + oSorter.GetType().ToString());
                                    }

                                }
                            }
                        }
                    }
                }
                return ret;
            }
        }
        #endregion
    }
}
