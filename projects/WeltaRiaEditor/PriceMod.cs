/*
 * Describes price mods, each with an ID, name, type, value range, category and default quantity,
 * and gathers them in a list with simple filters and lookups. Static helpers classify the type
 * enum: which types are per-subunit or mull mods, how a subunit type maps to its per-subunit price
 * mod type, and how a type reads as lower-case text. A separate comparer orders price mods by
 * name, with nulls first.
 */
using System;
using System.Collections;
using System.Collections.Generic; 
using System.ComponentModel;
using System.Linq;
using TormeVex;
using WeltaRiaEditor.PKToolsBusinessLogic; 

namespace WeltaRiaEditor
{
    public class PriceMod
    {
        private int m_iID;
        private string m_sName;
        private PriceModTypes m_eType;
        private bool m_bTemp;
        private double m_dMin;
        private double m_dMax;
        private string m_sProfileCategoryBackendName;

        public const int MaxNameLength = 50;
        public const int MaxGrouperLength = 50;
        public int ID { get { return m_iID; } set { m_iID = value; } }
        public string Name { get { return m_sName; } set { m_sName = value; } }
        public PriceModTypes Type { get { return m_eType; } set { m_eType = value; } }
        public bool Temporary { get { return m_bTemp; } set { m_bTemp = value; } }
        public double MinValue { get { return m_dMin; } set { m_dMin = value; } }
        public double MaxValue { get { return m_dMax; } set { m_dMax = value; } }
        /// <summary>
        /// Zero shows as an empty string, and other values use the round-trip "R" format, so 2.5
        /// gives "2.5". The constructor's default minimum, double.MinValue, is not zero, so it
        /// shows as a number.
        /// </summary>
        public string MinStringValue { get { if (m_dMin == 0) return ""; else return m_dMin.ToString("R"); } }
        public string MaxStringValue { get { if (m_dMax == 0) return ""; else return m_dMax.ToString("R"); } }
        /// <summary>
        /// The default quantity associated with a price mod, used
        /// to calculate the line item quantity of all per-subunit
        /// price mods
        /// </summary>
        public float DefaultQuantity { get; set; }
        /// <summary>
        /// This is the back end name of the category that this price mod is
        /// surfaced in. This is opposed to the front end text that is 
        /// displayed to the user for this category.
        /// </summary>
        public string ProfileCategoryBackendName
        {
            get { return m_sProfileCategoryBackendName; }
            set { m_sProfileCategoryBackendName = value; }
        }

        public PriceModCategory Category { get; set; }
        public string Grouper { get; set; }
        /// <summary>
        /// Both display texts are resolved from the enum value with the business-logic Strings
        /// resource manager, not stored on the mod.
        /// </summary>
        public string CategoryDisplayText { get { return EnumUIStaticLibrary.GetLocalizedName(Category, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager); } }
        public string TypeDisplayText { get { return EnumUIStaticLibrary.GetLocalizedName(Type, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager); } }

        public PriceMod()
        {
            // A new mod starts temporary, with an unbounded range (double.MinValue to
            // double.MaxValue), type NotSet, ID 0 and DefaultQuantity -1. Name, category backend
            // name and grouper start empty rather than null.
            m_bTemp = true;
            m_dMax = double.MaxValue;
            m_dMin = double.MinValue;
            m_eType = PriceModTypes.NotSet;
            m_iID = 0;
            m_sName = string.Empty;
            DefaultQuantity = -1;
            m_sProfileCategoryBackendName = string.Empty;
            Category = PriceModCategory.CatalogListPrice;
            Grouper = string.Empty;
        }

        public override string ToString()
        {
            return m_sName;
        }

        public static bool IsSubUnitMod(PriceModTypes Type)
        {
            // These are exactly the eight types that ConvertSubUnitTypeToPriceModType can produce
            // besides NotSet. Any other type, including PerUnit and the mull types, gives false.
            var result = false;
            switch (Type)
            {
                case PriceModTypes.PerGlass:
                case PriceModTypes.PerSlab:
                case PriceModTypes.PerIntermediateStile:
                case PriceModTypes.PerIntermediateRail:
                case PriceModTypes.PerStile:
                case PriceModTypes.PerRail:
                case PriceModTypes.PerWoodPanel:
                case PriceModTypes.PerSash:
                    result = true;
                    break;
            }
            return result;
        }

        public static string GetPriceModTypeDisplayNameLowerCase(PriceModTypes PMType)
        {
            switch (PMType)
            {
                case PriceModTypes.PerUnit:
                case PriceModTypes.PerGlass:
                case PriceModTypes.PerSlab:
                case PriceModTypes.PerStile:
                case PriceModTypes.PerRail:
                case PriceModTypes.PerWindowset:
                case PriceModTypes.PerSash:
                    // Lower-cases the enum name and inserts a space after the three letters of
                    // "Per": PerGlass becomes "perglass", then "per glass".
                    return PMType.ToString().ToLower().Insert("Per".Length, " ");

                // Named here: the generator's aliases (Common, StandardMull) share their values, and ToString may give those.
                case PriceModTypes.PerWrapping:
                    return "per wrapping";

                case PriceModTypes.PerMull:
                    return "per mull";

                case PriceModTypes.PerContinuousMull:
                    return "per continuous mull";

                case PriceModTypes.PerUnitToUnitMull:
                    return "per unit-to-unit mull";

                // Multi-word names are spelled out, because the single-space insertion above would
                // give "per intermediaterail".
                case PriceModTypes.PerIntermediateRail:
                    return "per intermediate rail";

                case PriceModTypes.PerIntermediateStile:
                    return "per intermediate stile";

                case PriceModTypes.PerWoodPanel:
                    return "per wood panel";

                default:
                    // Any other type returns its enum name unchanged, without lower-casing or an
                    // added space.
                    return PMType.ToString();
            }
        }

        /// <summary>
        /// Determines if price mod type is a mull mod, since there are 3 types of mull mods, you can't
        /// simply test for a specific enumeration value
        /// </summary>
        /// <param name="Type"></param>
        /// <returns></returns>
        public static bool IsMullModType(PriceModTypes Type)
        {
            bool RetVal=false;

            if ((Type == PriceModTypes.PerContinuousMull)
                || (Type == PriceModTypes.PerUnitToUnitMull)
                || (Type == PriceModTypes.PerMull))
            {
                RetVal = true;
            }
                
            return RetVal;
        }

        /// <summary>
        /// Convert a sub-unit type to the appropriate per-sub-unit price mod type
        /// </summary>
        /// <param name="SubUnitType">the subunit type to convert</param>
        /// <returns>the converted price mod type</returns>
        public static PriceModTypes ConvertSubUnitTypeToPriceModType(SubUnitTypes SubUnitType)
        {
            PriceModTypes RetVal;

            // Maps each subunit type to its per-subunit mod type one to one; any other subunit
            // type gives NotSet, which IsSubUnitMod reports as false.
            switch (SubUnitType)
            {
                case SubUnitTypes.Slab:
                    RetVal = PriceModTypes.PerSlab;
                    break;
                case SubUnitTypes.Stile:
                    RetVal = PriceModTypes.PerStile;
                    break;
                case SubUnitTypes.IntermediateStile:
                    RetVal = PriceModTypes.PerIntermediateStile;
                    break;

                case SubUnitTypes.Rail:
                    RetVal = PriceModTypes.PerRail;
                    break;

                case SubUnitTypes.IntermediateRail:
                    RetVal = PriceModTypes.PerIntermediateRail;
                    break;

                case SubUnitTypes.WoodPanel:
                    RetVal = PriceModTypes.PerWoodPanel;
                    break;

                case SubUnitTypes.Glass:
                    RetVal = PriceModTypes.PerGlass;
                    break;

                case SubUnitTypes.Sash:
                    RetVal = PriceModTypes.PerSash;
                    break;

                default:
                    RetVal = PriceModTypes.NotSet;
                    break;
            }

            return RetVal;
        }
    }

    public class PriceModList : List<PriceMod>
    {
        public PriceModList()
        {
        }
        /// <summary>
        /// Copies the sequence into a new list, while the PriceMod objects themselves are shared
        /// with the source.
        /// </summary>
        public PriceModList(IEnumerable<PriceMod> initMods)
            : base(initMods)
        {
        }

        public List<PriceModTypes> GetTypes()
        {
            // Each type is listed once, in first-seen order; the capacity of 6 is only a starting
            // size, not a limit.
            var RetVal= new List<PriceModTypes>(6);

            foreach (var oTemp in this)
            {
                if (RetVal.Contains(oTemp.Type) == false)
                    RetVal.Add(oTemp.Type);
            }
            return RetVal;
        }

        /// <summary>
        /// This will get a list of the price mods falling under the specified
        /// type.</summary>
        /// <param name="Type">Represents the price mod type enumeration for
        /// which to search.</param>
        /// <returns>Represents the list of price mods of the specified type.
        /// </returns>
        public PriceModList GetByType(PriceModTypes Type)
        {
            // Builds a new list that holds the same PriceMod objects, so edits made through the
            // result change the originals. No match gives an empty list.
            var RetVal = new PriceModList();

            foreach (var oTemp in this)
            {
                if (oTemp.Type == Type)
                    RetVal.Add(oTemp);
            }

            return RetVal;
        }
        public PriceMod FindByID(int PriceModID)
        {
            foreach (var oTemp in this)
            {
                // The first mod with this ID in list order, or null.
                if (oTemp.ID == PriceModID)
                    return oTemp;
            }
            return null;
        }

        /// <param name="Name">The Name</param>
        /// <returns>Returns price mod with Name, null if not found</returns>
        public PriceMod GetByName(string Name)
        {
            foreach (var oTemp in this)
            {
                // Ordinal, case-sensitive match. A mod whose Name is null throws here, and a null
                // argument matches nothing.
                if (oTemp.Name.Equals(Name))
                    return oTemp;
            }
            return null;
        }
    }

    public class PriceModNameComparer : IComparer<PriceMod>
    {
        #region IComparer<PriceMod> Members

        /// <summary>
        /// Nulls sort first and two nulls compare equal. Names are compared with
        /// String.Compare(string, string), which is culture-sensitive and treats a null name as
        /// less than any other name.
        /// </summary>
        public int Compare(PriceMod x, PriceMod y)
        {
            if (x == null)
            {
                if (y == null)
                {
                    return 0;
                }
                else
                {
                    return -1;
                }
            }
            else
            {
                if (y == null)
                {
                    return 1;
                }
                else
                {
                    return String.Compare(x.Name, y.Name);
                }
            }
        }

        #endregion
    }
}
