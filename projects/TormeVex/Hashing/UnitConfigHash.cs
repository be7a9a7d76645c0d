using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using TormeVex.Quotation;

namespace TormeVex.Hashing
{
    /// <summary>
    /// A unit configuration stored under its hash is shared by every line with the same configuration, so
    /// the line item IDs in it are another line's. FixUnitConfig writes this line's IDs into the
    /// &lt;LineItem ID=".."&gt; elements (nested as the sub-lines are), position by position.
    /// </summary>
    public static class UnitConfigHash
    {
        public static string FixUnitConfig(LineItemIDList lineItemIDs, string unitConfiguration, ref string message, ref bool needFix)
        {
            return Fix(unitConfiguration, FromIDList(lineItemIDs), ref message, ref needFix);
        }

        /// <summary>Canceled line items are left out unless loadForCanceledLines is set. Nothing in the tree tells what the
        /// PO option changes in a repair, so enablePOFunctionality changes nothing here.</summary>
        public static string FixUnitConfig(clsLineItemMaster lineItemMaster, string unitConfiguration, ref string message, ref bool needFix, bool enablePOFunctionality, bool loadForCanceledLines)
        {
            return Fix(unitConfiguration, FromLineItems(lineItemMaster.LineItems, loadForCanceledLines), ref message, ref needFix);
        }

        private static List<KeyValuePair<Guid, object>> FromIDList(LineItemIDList ids)
        {
            return ids.Cast<LineItemID>().Select(id => new KeyValuePair<Guid, object>(id.ParentLineItemID, FromIDList(id.ChildIDs))).ToList();
        }

        private static List<KeyValuePair<Guid, object>> FromLineItems(List<clsLineItem> items, bool loadForCanceledLines)
        {
            return items.Where(item => loadForCanceledLines || item.Canceled != CanceledStatus.Canceled)
                .Select(item => new KeyValuePair<Guid, object>(item.LineItemID, FromLineItems(item.LineItems, loadForCanceledLines))).ToList();
        }

        private static string Fix(string unitConfiguration, List<KeyValuePair<Guid, object>> ids, ref string message, ref bool needFix)
        {
            if (string.IsNullOrEmpty(unitConfiguration))
            {
                return unitConfiguration;
            }
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(unitConfiguration);
            bool changed = false;
            string mismatch = Fix(doc.DocumentElement, ids, ref changed);
            if (mismatch != null)
            {
                message = mismatch;
            }
            needFix |= changed;
            return changed ? doc.OuterXml : unitConfiguration;
        }

        private static string Fix(XmlElement parent, List<KeyValuePair<Guid, object>> ids, ref bool changed)
        {
            List<XmlElement> lines = parent.ChildNodes.OfType<XmlElement>().Where(e => e.Name == "LineItem").ToList();
            string mismatch = lines.Count == ids.Count ? null : $"The unit configuration holds {lines.Count} line items where the line has {ids.Count}.";
            for (int i = 0; i < Math.Min(lines.Count, ids.Count); i++)
            {
                string id = ids[i].Key.ToString();
                if (lines[i].GetAttribute("ID") != id)
                {
                    lines[i].SetAttribute("ID", id);
                    changed = true;
                }
                mismatch = Fix(lines[i], (List<KeyValuePair<Guid, object>>)ids[i].Value, ref changed) ?? mismatch;
            }
            return mismatch;
        }
    }
}
