/*
 * Small static helpers: a null test, a check that a DataSet has at least one row in any table, the
 * list of base unit types the BOM generator handles, and the mapping from a base unit type to its
 * BOM rule target flag.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Collections;
using WeltaRiaEditor;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.Logic
{
    public class HelperRoutines
    {
        public static bool ObjectExists(object TestObject)
        {
            if (TestObject != null)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns true as soon as any table has a row; a DataSet with no tables, or only empty
        /// tables, gives false.
        /// </summary>
        public static bool DataSetHasRecords(DataSet oDataSet)
        {
            if (oDataSet.Tables.Count > 0)
            {
                foreach (DataTable dt in oDataSet.Tables)
                {
                    if (dt.Rows.Count > 0)
                    {
                        return true;
                    }   // if (dt.Rows.Count > 0)
                }   // foreach (DataTable dt in oDataSet.Tables)
            }   // if (oDataSet.Tables.Count > 0)

            return false;
        }   // DataSetHasRecords()

        /// <summary>
        /// Yields Wrapping, Window and Mull, in that order, lazily on each enumeration.
        /// </summary>
        public static IEnumerable<BaseUnitTypes> GetBaseUnitsImplementedInBOMGenerator()
        {
            yield return BaseUnitTypes.Wrapping;
            yield return BaseUnitTypes.Window;
            yield return BaseUnitTypes.Mull;
        }

        public static BOMRuleTargetTypesFlags GetBOMRuleTargetType(BaseUnitTypes BaseUnitType)
        {
            // None doubles as the not-matched marker: any base unit type other than the three
            // handled cases leaves it unchanged and ends in the exception below. Mull, for
            // example, maps to the Mull flag.
            BOMRuleTargetTypesFlags obrttf = BOMRuleTargetTypesFlags.None;

            switch (BaseUnitType)
            {
                case BaseUnitTypes.Window:
                    obrttf = BOMRuleTargetTypesFlags.Window;
                    break;
                case BaseUnitTypes.Wrapping:
                    obrttf = BOMRuleTargetTypesFlags.Wrapping;
                    break;
                case BaseUnitTypes.Mull:
                    obrttf = BOMRuleTargetTypesFlags.Mull;
                    break;

            }   // switch (BaseUnitType)

            if (obrttf == BOMRuleTargetTypesFlags.None)
            {
                throw new Exception("Invalid BOM rule BOM template target type");
            }   // if (obrttf == BOMRuleTargetTypesFlags.None)

            return obrttf;
        }   // GetBOMRuleTargetType()
    }
}
