using System;
using System.Linq;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of adding a product to a window group: product selection, quick codes, stacking and mulling.</summary>
    public partial class AddFormBusinessLogic
    {
        public AddFormBusinessLogic(MultiBrandDataAccess allDataAccess, ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck = false)
        {
            AllDataAccess = allDataAccess;
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }

        /// <summary>
        /// Adds the chosen window set to the group as a unit. A window set of another brand than the
        /// group's starts a new group on its brand's data access (over the line being edited, where
        /// there is one), and the flag says so.
        /// </summary>
        public void RunLogicForWindowSetAdd(out bool newWindowGroup, ref AWindowGroup windowGroup, AWindowset windowset, EUnitType unitType,
            Standard standard, Guid standardID, AWindowGroup originalEditWindowGroup)
        {
            newWindowGroup = windowGroup.DataAccess != null && windowset.DataAccess != null
                             && windowGroup.DataAccess.CurrentBrandID != windowset.DataAccess.CurrentBrandID;
            if (newWindowGroup)
            {
                windowGroup = GetNewWindowGroupFromExistingGroup((IAppDataAccess)windowset.DataAccess, originalEditWindowGroup ?? windowGroup);
            }

            windowset.ParentWindowGroup = windowGroup;
            windowGroup.WindowSets.Add(windowset);
        }

        /// <summary>The add without the group being edited, whose flag (a new group) the caller does not take.</summary>
        public void RunLogicForWindowSetAdd(ref bool errorOccured, ref AWindowGroup windowGroup, AWindowset windowset, EUnitType unitType,
            Standard standard, Guid standardID)
        {
            RunLogicForWindowSetAdd(out _, ref windowGroup, windowset, unitType, standard, standardID, null);
        }

        /// <summary>An empty group of the same kind on another brand's data access, for the same line of the same quote.</summary>
        public AWindowGroup GetNewWindowGroupFromExistingGroup(IAppDataAccess dataAccess, AWindowGroup existing)
        {
            var windowGroup = (AWindowGroup)Activator.CreateInstance(existing.GetType());
            windowGroup.DataAccess = dataAccess;
            windowGroup.ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig;
            windowGroup.UserObject = existing.UserObject;
            windowGroup.DebugMode = existing.DebugMode;
            windowGroup.Quote = existing.Quote;
            windowGroup.WebContext = existing.WebContext;
            windowGroup.BaseNumber = existing.BaseNumber;
            windowGroup.Quantity = existing.Quantity;
            return windowGroup;
        }

        /// <summary>After a unit is added or changed, the group keeps only the mulls that join windows standing in it.</summary>
        public void PerformMullValidation(AWindowGroup windowGroup, AWindowset windowset)
        {
            var windows = windowGroup.GetAllWindows().Cast<AWindow>().ToList();
            windowGroup.mulls.RemoveAll(m => !m.LeftWindows.Cast<AWindow>().Concat(m.RightWindows.Cast<AWindow>()).Any(windows.Contains));
        }

        /// <summary>A unit is being changed: the old unit at that place and the new one that takes its place in the drawing.</summary>
        public void PerformChangeUnitStart(AWindowGroup windowGroup, int windowsetIndex, AWindowset newWindowset,
            out AWindowset oldPhantomWindowset, out AWindowset newPhantomWindowset)
        {
            windowGroup.ChangingUnit = true;
            oldPhantomWindowset = windowGroup.WindowSets[windowsetIndex];
            newPhantomWindowset = newWindowset;
            newWindowset.StartX = oldPhantomWindowset.StartX;
            newWindowset.StartY = oldPhantomWindowset.StartY;
        }

        /// <summary>A unit changed outside side-by-side stacking stands alone: it keeps no mulls to other units.</summary>
        public void PerformChangeUnitNotStacking(AWindowset newWindowset)
        {
            newWindowset.LeftMulls.Clear();
            newWindowset.RightMulls.Clear();
            newWindowset.TopMulls.Clear();
            newWindowset.BottomMulls.Clear();
        }

        /// <summary>The new unit replaces the old one at its place, and the mulls of the old unit go with it.</summary>
        public void PerformChangeUnitFinish(AWindowGroup windowGroup, AWindowset newWindowset, int windowsetIndex)
        {
            var old = windowGroup.WindowSets[windowsetIndex];
            BusinessLogicDEC.DeleteUnit(windowGroup, old);
            newWindowset.ParentWindowGroup = windowGroup;
            windowGroup.WindowSets.Insert(windowsetIndex, newWindowset);
        }

        /// <summary>A new unit stacked with custom alignment is placed on stacking points the user picks.</summary>
        public bool PerformSideBySideStackCheckCustom(SideBySideStackingParams parameters)
        {
            return parameters.BeforeStackingRulesDisplayed.StackingType == StackingTypes.CustomAlignment;
        }

        /// <summary>A stacking the user cancels takes the new unit, and its mulls, back out of the group.</summary>
        public void PerformUserCanceledSideBySideStack(SideBySideStackingParams parameters)
        {
            var windowGroup = parameters.BeforeStackingRulesDisplayed.WindowGroup;
            if (windowGroup.WindowSets.Contains(parameters.NewWindowset))
            {
                BusinessLogicDEC.DeleteUnit(windowGroup, parameters.NewWindowset);
            }
        }
    }
}
