using TormeVex.Preferences;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The group's text (WeltaRia.WindowClassLibrary's WindowGroup writes it).</summary>
        public virtual string GetSerialization(bool LookAtWrapUnitSeparately, bool RecalculateGrouping, int PKVersion, PKSerializationParams SerParams)
        {
            return string.Empty;
        }

        public virtual bool UpdatePKRunning { get; set; }

        /// <summary>
        /// Regroups the windows mulled together: one group per window set, over its windows and
        /// the mulls between them, or one per window when each wrap unit is looked at separately.
        /// A group is the data access's unit of the first window's wrap ID, with the brand's
        /// common and wrapping classes over the same windows, which become the windows' and the
        /// set's parents (the PK library reads a unit's wrapping and common there); a plain unit
        /// without a data access or a wrap ID (a window read back from a line's text keeps none).
        /// </summary>
        public virtual void CalcMullWindowGroups(bool LookAtWrapUnitSeparately)
        {
            AMullWindowGroup NewUnit(AWindowset windowset, System.Collections.Generic.List<AWindow> windows, MullList mulls)
            {
                int wrapID = windows.Count > 0 ? windows[0].WrapID : 0;
                AMullWindowGroup unit = (DataAccess == null || wrapID == 0 ? null : DataAccess.GetMullWindowGroup(wrapID, windows[0].WID, windowset.WSID) as AMullWindowGroup)
                    ?? new AMullWindowGroup { ID = System.Guid.NewGuid(), WrapID = wrapID };
                unit.Windows.AddRange(windows);
                unit.Mulls.AddRange(mulls);
                if (unit.CommonDLL != null)
                {
                    unit.CommonDLL.Windows.AddRange(windows);
                    unit.CommonDLL.WindowSets.Add(windowset);
                    unit.CommonDLL.Mulls.AddRange(mulls);
                    windows.ForEach(window => window.ParentCommon = unit.CommonDLL);
                    windowset.ParentCommon.Add(unit.CommonDLL);
                }
                if (unit.WrappingDLL != null)
                {
                    unit.WrappingDLL.Windows.AddRange(windows);
                    unit.WrappingDLL.WindowSets.Add(windowset);
                    windows.ForEach(window => window.ParentWrapping = unit.WrappingDLL);
                    windowset.ParentWrapping.Add(unit.WrappingDLL);
                }
                return unit;
            }

            // The sets leave the units made before (WeltaRia.VSAWindowGroup, WeltaRia.PKLibrary and WeltaRia.PKLibrary.Derived detach the wrappings they attach for a while the same way).
            foreach (AWindowset windowset in WindowSets)
            {
                windowset.ParentCommon.RemoveAll(common => mullWindowGroups.Exists(unit => unit.CommonDLL == common));
                windowset.ParentWrapping.RemoveAll(wrapping => mullWindowGroups.Exists(unit => unit.WrappingDLL == wrapping));
            }
            mullWindowGroups.Clear();
            foreach (AWindowset windowset in WindowSets)
            {
                if (LookAtWrapUnitSeparately)
                {
                    foreach (AWindow window in windowset.Windows)
                        mullWindowGroups.Add(NewUnit(windowset, new System.Collections.Generic.List<AWindow> { window }, new MullList()));
                    continue;
                }
                mullWindowGroups.Add(NewUnit(windowset, new System.Collections.Generic.List<AWindow>(windowset.Windows), windowset.mulls));
            }
        }

        public virtual string LoadSerialization(string sXML, bool CheckPKUpdate)
        {
            return string.Empty;
        }

        public virtual string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs)
        {
            return string.Empty;
        }

        public virtual string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs, clsPreferencesList oPrefs)
        {
            return string.Empty;
        }

        public virtual string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs, clsPreferencesList oPrefs, bool writeMessagesNode)
        {
            return string.Empty;
        }
    }
}
