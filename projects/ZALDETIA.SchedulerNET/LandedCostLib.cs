using System;
using System.ComponentModel;
using System.Data;
using TormeVex.Purchasing;
using System.Globalization;
using System.Reflection;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Helpers of the landed cost and vendor discount screens.</summary>
    public static class LandedCostLib
    {
        /// <summary>The enum value's Description attribute, or its name when it has none.</summary>
        public static string GetEnumDescription(Enum value)
        {
            FieldInfo field = value.GetType().GetField(value.ToString());
            DescriptionAttribute[] attributes = field == null ? new DescriptionAttribute[0]
                : (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : value.ToString();
        }

        /// <summary>Whether the value reads as a number in the current culture.</summary>
        public static bool IsNumeric(object value)
        {
            decimal number;
            return value != null && !(value is DBNull)
                && decimal.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, out number);
        }

        /// <summary>A landed cost from a template or purchase order row, with the filter rows of its template.</summary>
        public static LandedCost CreateLandedCostFromDataRow(DataRow Row, DataTable Filters)
        {
            LandedCost cost = BaseDataAccess.FillObject<LandedCost>(Row);
            if (Filters == null)
                return cost;
            foreach (DataRow filterRow in Filters.Rows)
            {
                if (filterRow.Table.Columns.Contains("LandedCostTemplateID") && !filterRow.IsNull("LandedCostTemplateID")
                    && Convert.ToInt32(filterRow["LandedCostTemplateID"]) != cost.LandedCostTemplateID)
                    continue;
                cost.Filters.Add(BaseDataAccess.FillObject<LandedCostFilter>(filterRow));
            }
            return cost;
        }
    }
}
