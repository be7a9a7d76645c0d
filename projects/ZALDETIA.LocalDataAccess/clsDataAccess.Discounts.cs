/*
 * Looks up, for a set of preset discount IDs, the dated percentage row in force on a given day and
 * returns it keyed by preset ID. It runs on a connection the caller owns: it neither opens, closes
 * nor locks it, so the caller must supply an open connection and handle any serialising.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The preset discounts' dated percentages, kept in the local database's PresetDiscountEffectiveDates table.</summary>
    public partial class clsDataAccess
    {
        /// <summary>
        /// The dated percentage of each preset discount valid on the effective date (both ends
        /// inclusive), by preset ID, read over the open connection given. A row with no EndDate
        /// does not match.
        /// </summary>
        public Dictionary<Guid, PresetDiscountEffectiveDate> GetEffectiveDatesForPresetDiscountIds(DateTime effectiveDate, List<Guid> presetIds, DbConnection conn)
        {
            Dictionary<Guid, PresetDiscountEffectiveDate> discountEffectiveDates = new Dictionary<Guid, PresetDiscountEffectiveDate>();
            // An empty ID list returns an empty dictionary without touching the connection. A null
            // list throws here.
            if (presetIds.Count > 0)
            {
                List<object> nameValues = new List<object> { "@EffectiveDate", effectiveDate };
                List<string> names = new List<string>();
                // Each ID gets its own numbered placeholder so the IN list stays parameterised.
                // With three IDs the clause reads "IN (@PresetID0,@PresetID1,@PresetID2)" and
                // nameValues holds @EffectiveDate, the date, then each placeholder followed by its
                // Guid.
                for (int i = 0; i < presetIds.Count; i++)
                {
                    names.Add("@PresetID" + i);
                    nameValues.Add("@PresetID" + i);
                    nameValues.Add(presetIds[i]);
                }
                using (DbCommand command = Command("SELECT PresetDiscountID, Value, StartDate, EndDate, LastUpdated FROM PresetDiscountEffectiveDates " +
                    "WHERE NOT StartDate > @EffectiveDate AND NOT EndDate < @EffectiveDate AND PresetDiscountID IN (" + string.Join(",", names) + ")", conn, nameValues.ToArray()))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PresetDiscountEffectiveDate pdEffectiveDate = new PresetDiscountEffectiveDate();
                        // The ID is rebuilt from the column's string form, which assumes the
                        // column holds a Guid in a text form new Guid accepts.
                        pdEffectiveDate.PresetDiscountID = new Guid(reader[0].ToString());
                        pdEffectiveDate.Percent = Convert.ToSingle(reader[1]);
                        pdEffectiveDate.StartDate = Convert.ToDateTime(reader[2]);
                        if (reader[3] != DBNull.Value)
                        {
                            pdEffectiveDate.EndDate = Convert.ToDateTime(reader[3]);
                        }
                        pdEffectiveDate.LastUpdated = Convert.ToDateTime(reader[4]);
                        // Dictionary.Add throws if two rows for the same preset both cover the
                        // date, so overlapping ranges for one preset must not be stored.
                        discountEffectiveDates.Add(pdEffectiveDate.PresetDiscountID, pdEffectiveDate);
                    }
                }
            }
            return discountEffectiveDates;
        }
    }
}
