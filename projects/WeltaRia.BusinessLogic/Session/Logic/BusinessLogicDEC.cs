using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WeltaRia.Data;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configurator's DEC mode (the questions, drawing and mulling of a product once chosen).</summary>
    public class BusinessLogicDEC
    {
        public BusinessLogicDEC(ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck)
        {
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        /// <summary>What shows a computed price: it is handed the pricing and the state its caller passed beside it.</summary>
        public delegate void ComputePricingForDisplayDisplayLogic(CustomerPricingOutput pricing, object state);

        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }

        /// <summary>The session prices a configuration for the customer when the settings show customer pricing.</summary>
        public static bool IsCustomerPricingEnabled(clsUser user, ParadigmPlusAppConfig appConfig)
        {
            return appConfig.ShowCustomerPricing;
        }

        /// <summary>A custom mulled unit may be made in debug mode, or by a user granted CreateCustomMulledUnit (as the configurator checks it).</summary>
        public static bool CanCreateCustomMulledUnit(IAppDataAccess dataAccess, clsUser user, bool debugMode)
        {
            return debugMode || (user != null && user.ValidateSecurity("CreateCustomMulledUnit"));
        }

        /// <summary>
        /// A unit is complete in DEC mode when none of its limitations stops it: no hard, required
        /// or error limitation stands.
        /// </summary>
        public static bool DetermineIfUnitComplete(LimitationList limitations, CurrentConfiguratorState state, AWindowGroup windowGroup)
        {
            if (state != CurrentConfiguratorState.DEC)
            {
                return false;
            }

            return !limitations.Any(x => x.LimitationLevel == LimitationLevels.Hard
                                         || x.LimitationLevel == LimitationLevels.Required
                                         || x.LimitationLevel == LimitationLevels.Error);
        }

        /// <summary>
        /// The window set whose product the session offers to change: the one unit shown, that is
        /// the group's only window set, or, with units selected, the one window set all of them
        /// stand in. With none or several, no window set is selected and no product selection is shown.
        /// </summary>
        public static bool DetermineSelectedWindowset(AWindowGroup windowGroup, bool selectedQandAForUnits, List<Guid> selectedWindowIDs,
            out AWindowset selectedWindowset, out int selectedWindowsetIndex)
        {
            selectedWindowset = null;
            selectedWindowsetIndex = -1;

            for (var i = 0; i < windowGroup.WindowSets.Count; i++)
            {
                var windowset = windowGroup.WindowSets[i];
                if (selectedQandAForUnits && !windowset.Windows.Cast<AWindow>().Any(w => selectedWindowIDs.Contains(w.ID)
                                                                                      || BusinessLogicQandA.GetSubUnitIDs(w).Any(selectedWindowIDs.Contains)))
                {
                    continue;
                }

                if (selectedWindowset != null)
                {
                    selectedWindowset = null;
                    selectedWindowsetIndex = -1;
                    return false;
                }

                selectedWindowset = windowset;
                selectedWindowsetIndex = i;
            }

            return selectedWindowset != null;
        }

        /// <summary>A unit is removed from its group with the mulls that joined it to the others.</summary>
        public static void DeleteUnit(AWindowGroup windowGroup, AWindowset unit)
        {
            windowGroup.WindowSets.Remove(unit);
            windowGroup.mulls.RemoveAll(m => m.LeftWindows.Cast<AWindow>().Any(w => w.ParentWindowset == unit)
                                             || m.RightWindows.Cast<AWindow>().Any(w => w.ParentWindowset == unit));
        }

        /// <summary>A unit may be deleted while another stays in the group; else the message says why not.</summary>
        public static bool CanDeleteWindowset(AWindowGroup windowGroup, AWindowset windowset, out string invalidSelectionMessage)
        {
            invalidSelectionMessage = windowGroup.WindowSets.Count(ws => ws != windowset) == 0 ? Resources.Strings.CannotDeleteTheOnlyUnit : null;
            return invalidSelectionMessage == null;
        }

        /// <summary>The soft stops (soft limitations and warnings) the user went past are cleared from each unit before the line is finished.</summary>
        public static void ClearSoftStops(AWindowGroup windowGroup)
        {
            foreach (var limitations in UnitLimitations(windowGroup))
            {
                limitations.RemoveAll(x => x.LimitationLevel == LimitationLevels.Soft || x.LimitationLevel == LimitationLevels.SoftWarning);
            }
        }

        /// <summary>A line is custom when a unit of it is made by custom process.</summary>
        public static bool HaveCustomLine(AWindowGroup windowGroup)
        {
            return windowGroup.mullWindowGroups.Any(m => m.CommonDLL != null && m.CommonDLL.CustomProcess);
        }

        /// <summary>A hard limitation on a unit stops the line; the flag tells whether it stands on a sunroom (configurator) rule.</summary>
        public static bool CheckForHardStop(AWindowGroup windowGroup, bool sunroomOnly, out bool isSunroomLimitation)
        {
            var hard = UnitLimitations(windowGroup).SelectMany(x => x).Where(x => x.LimitationLevel == LimitationLevels.Hard).ToList();
            isSunroomLimitation = hard.Any(x => x.LimitationType == LimitationTypes.Configurator);
            return sunroomOnly ? isSunroomLimitation : hard.Count > 0;
        }

        private static IEnumerable<LimitationList> UnitLimitations(AWindowGroup windowGroup)
        {
            return windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null && m.CommonDLL.LimitationErrors != null)
                .Select(m => m.CommonDLL.LimitationErrors);
        }

        /// <summary>The product of a unit may be changed in DEC mode while the group holds that one unit (the session changes only the first).</summary>
        public static bool AllowChangeWorkflow(AWindowGroup windowGroup)
        {
            return windowGroup.WindowSets.Count == 1;
        }

        /// <summary>The window standards of a window set standard all carry the same wrapping question group.</summary>
        public static bool AllStandardsHaveSameWrapping(IAppDataAccess dataAccess, AWindowGroup windowGroup)
        {
            return windowGroup.WindowSets.Count == 0
                   || windowGroup.WindowSets[0].Windows.Cast<AWindow>().Select(w => w.WrappingQAGroup == null ? (int?)null : w.WrappingQAGroup.GroupID).Distinct().Count() <= 1;
        }

        /// <summary>The bill of materials of each unit of the group: its assemblies with their parts and quantities.</summary>
        public static string GetMultiBOMXML(AWindowGroup windowGroup)
        {
            var root = new XElement("MultiLevelBOM");
            foreach (var unit in windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null))
            {
                var unitElement = new XElement("Unit", new XAttribute("ID", unit.ID));
                foreach (TormeVex.MultilevelBom assembly in unit.CommonDLL.MultiLevelBOM)
                {
                    unitElement.Add(new XElement("Assembly", new XAttribute("Name", assembly.Name ?? string.Empty), new XAttribute("Value", assembly.Value),
                        assembly.Parts.Cast<TormeVex.MultilevelBomPart>().Select(p => new XElement("Part", new XAttribute("ID", p.ID ?? string.Empty), new XAttribute("Value", p.Value)))));
                }
                root.Add(unitElement);
            }
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
