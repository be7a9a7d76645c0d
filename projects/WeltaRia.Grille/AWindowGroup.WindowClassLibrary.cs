using TormeVex.Preferences;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The group's text (part 112's WindowGroup writes it).</summary>
        public virtual string GetSerialization(bool LookAtWrapUnitSeparately, bool RecalculateGrouping, int PKVersion, PKSerializationParams SerParams)
        {
            return string.Empty;
        }

        public virtual bool UpdatePKRunning { get; set; }

        /// <summary>
        /// Regroups the windows mulled together: one group per window set, over its windows and
        /// the mulls between them, or one per window when each wrap unit is looked at separately.
        /// </summary>
        public virtual void CalcMullWindowGroups(bool LookAtWrapUnitSeparately)
        {
            mullWindowGroups.Clear();
            foreach (AWindowset windowset in WindowSets)
            {
                if (LookAtWrapUnitSeparately)
                {
                    foreach (AWindow window in windowset.Windows)
                    {
                        AMullWindowGroup single = new AMullWindowGroup { ID = System.Guid.NewGuid(), WrapID = window.WrapID };
                        single.Windows.Add(window);
                        mullWindowGroups.Add(single);
                    }
                    continue;
                }
                AMullWindowGroup group = new AMullWindowGroup { ID = System.Guid.NewGuid() };
                group.Windows.AddRange(windowset.Windows);
                group.Mulls.AddRange(windowset.mulls);
                mullWindowGroups.Add(group);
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
