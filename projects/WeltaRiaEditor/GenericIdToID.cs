/*
 * Pairs an integer ID with a target ToID, each with an optional tag object, plus a description.
 * The list type filters, compares and copies these pairs: the RemoveNonMatching methods prune
 * items whose ID or ToID is missing from a given set, ListMatches uses FindMatch to check that two
 * lists hold the same ID/ToID pairs, and both Clone methods build new pair objects.
 */
using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public class GenericIDToID
    {
        /// <summary>
        /// The parameterless form gives ID and ToID of -1, null tags and an empty description;
        /// every shorter constructor forwards to the five-argument one.
        /// </summary>
        public GenericIDToID()
            : this(-1, -1, null, null, string.Empty)
        {
        }

        public GenericIDToID(int iID, int iToID): this(iID, iToID, null, null, string.Empty)
        { 
        }

        public GenericIDToID(int iID, int iToID, string sDescription) : this(iID, iToID, null, null, sDescription)
        {
        }

        public GenericIDToID(int iID, int iToID, object oTag, object oToTag): this(iID, iToID, oTag, oToTag, string.Empty)
        {
        }

        public GenericIDToID(int iID, int iToID, object oTag, object oToTag, string sDescription)
        {
            this.ID = iID;
            this.ToID = iToID;
            this.Tag = oTag;
            this.ToTag = oToTag;
            this.Description = sDescription;
        }

        public int ID { get; set; }
        public int ToID { get; set; }
        public object Tag { get; set; }
        public object ToTag { get; set; }
        public string Description { get; set; }

        /// <summary>
        /// The tag references are passed on as they are, so a clone shares its Tag and ToTag
        /// objects with the original.
        /// </summary>
        public GenericIDToID Clone()
        {
            return new GenericIDToID(ID, ToID, Tag, ToTag, Description);
        }
    }

    public class GenericIDToIDList : List<GenericIDToID>
    {
        public string Description { get; set; }

        public GenericIDToIDList():this(string.Empty)
        { 
        }

        public GenericIDToIDList(string sDescription)
        {
            this.Description = sDescription;
        }

        /// <summary>
        /// Keeps only items whose ID is in IDs: for IDs {1, 3} and items with IDs 1, 2, 3, the item
        /// with ID 2 is removed and true is returned. A null argument returns false and changes
        /// nothing.
        /// </summary>
        public bool RemoveNonMatchingIDs(List<int> IDs)
        {
            if (IDs == null)
                return false;
            // Items to drop are gathered first and removed afterwards, because removing from the
            // list inside its own foreach would throw InvalidOperationException.
            GenericIDToIDList nonMatchingIdValues = new GenericIDToIDList();
            bool bSuccess = false;
            foreach (GenericIDToID id in this)
            {
                if (!IDs.Contains(id.ID))
                    nonMatchingIdValues.Add(id);
            }

            if (nonMatchingIdValues.Count > 0)
            {
                bSuccess = true;
                foreach (GenericIDToID id in nonMatchingIdValues)
                {
                    // Remove locates items by reference, since GenericIDToID does not override
                    // Equals.
                    this.Remove(id);
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// The same procedure as RemoveNonMatchingIDs, tested against each item's ToID.
        /// </summary>
        public bool RemoveNonMatchingToIDs(List<int> ToIDs)
        {
            if (ToIDs == null)
                return false;
            GenericIDToIDList nonMatchingIdValues = new GenericIDToIDList();
            bool bSuccess = false;
            foreach (GenericIDToID id in this)
            {
                if (!ToIDs.Contains(id.ToID))
                    nonMatchingIdValues.Add(id);
            }

            if (nonMatchingIdValues.Count > 0)
            {
                bSuccess = true;
                foreach (GenericIDToID id in nonMatchingIdValues)
                {
                    this.Remove(id);
                }
            }
            return bSuccess;
        }

        public bool ListMatches(GenericIDToIDList list)
        {
            // Equal counts are required first; then each item of the argument must have a
            // counterpart here with the same ID and ToID. Tags and descriptions are ignored, and
            // order does not matter.
            if (list == null || list.Count != this.Count)
                return false;

            GenericIDToIDList matchingItems = new GenericIDToIDList();
            foreach (GenericIDToID item in list)
            {
                var foundItem = this.FindMatch(f => { return (f.ID == item.ID && f.ToID == item.ToID); });
                if (foundItem != null)
                    matchingItems.Add(foundItem);
            }

            return (matchingItems.Count == this.Count);
        }

        public GenericIDToID FindMatch(Predicate<GenericIDToID> condition)
        {
            foreach (GenericIDToID item in this)
            {
                if (condition(item))
                    return item;
            }

            return null;
        }
        
        /// <summary>
        /// Copies the description and clones each pair, so items in the new list can be edited
        /// without changing this list's items.
        /// </summary>
        public GenericIDToIDList Clone()
        {
            GenericIDToIDList clone = new GenericIDToIDList(Description);
            foreach (GenericIDToID id in this)
            {
                clone.Add(id.Clone());
            }
            return clone;
        }
    }
}
