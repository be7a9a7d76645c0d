using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor.ProductLists
{
    /// <summary>
    /// Helpers that compare tile selections ignoring order, used to decide whether the screen has
    /// unsaved changes.
    /// </summary>
    public static class ProductListHelper
    {
        /// <summary>
        /// Compares two lists of integers.
        /// </summary>
        /// <returns>True if the lists are the same. False otherwise.</returns>
        public static bool CompareListsOfInts(List<int> sourceList, List<int> compareList)
        {
            // Two null lists count as equal, but a null list never equals a non-null one, even an
            // empty one.
            if (sourceList == null && compareList == null)
            {
                return true;
            }
            else if (sourceList != null && compareList != null)
            {
                // Both lists are not null.
                if (sourceList.OrderBy(x => x).SequenceEqual(compareList.OrderBy(x => x)))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Compares two mappings between product list questions and answers to their tiles.
        /// </summary>
        /// <returns>True if the mappings are the same. False otherwise</returns>
        public static bool CompareProductListQuestionAnswerMappings(Dictionary<Guid, HashSet<Guid>> sourceMapping, Dictionary<Guid, HashSet<Guid>> compareMapping)
        {
            if (sourceMapping == null && compareMapping == null)
            {
                return true;
            }
            else if (sourceMapping != null && compareMapping != null)
            {
                // Both sets are not null. Check if the number of keys are the same.
                if (sourceMapping.Count == compareMapping.Count)
                {
                    // With equal key counts, finding every source key in the other mapping proves
                    // both have the same key set.
                    foreach (Guid key in sourceMapping.Keys)
                    {
                        if (!compareMapping.ContainsKey(key))
                        {
                            // No match for key.
                            return false;
                        }

                        // SetEquals ignores order and duplicates, so {a,b} equals {b,a}.
                        if (!sourceMapping[key].SetEquals(compareMapping[key]))
                        {
                            // Values not equal.
                            return false;
                        }
                    }

                    return true;
                }
            }

            return false;
        }
    }
}
