using System;
using System.Collections.Generic;
using TormeVex.Preferences;
using WeltaRia.Data;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Options for one conversion of glazing items to window groups. Reset defines every default,
    /// so an instance can be reused after calling it.
    /// </summary>
    public class ConvertLIMToWGParams
    {
        public IDataAccess DataAccess { get; set; }
        public bool ScreensRequired { get; set; }
        public bool CheckPKUpdate { get; set; }
        public clsPreferencesList Preferences { get; set; }
        public WindowGroupContexts Context { get; set; }
        /// <summary>
        /// Null means no parent configurator type; Reset restores that.
        /// </summary>
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }
        public string PKUpdateMessages { get; set; }
        public bool ForCopy { get; set; }
        public TQWinAssessmentTypes LoadAssessmentConfiguration { get; set; }
        public bool ResetIDs { get; set; }
        public List<Guid> TopLevelMullWindowGroupIDsToTrack { get; set; }
        public List<Guid> NewTopLevelMullWindowGroupIDs { get; set; }

        /// <summary>
        /// If true (the default), we must update every level of the selected Assembly's subhierarchy so that
        /// whenever it gets to a Glass Element, we convert that Glass Element's definintino to a Window Group.
        /// If false, then stop when we get to the first Window Group (but of course still convert any lower-level Glass Elements.
        /// This flag is only used when the Assembly is arranged in a "mull" configuration, so that all of the subcomponents 
        /// are stacked around a common Window Opening.
        /// Without this flag, all of the Glass Elements that will become Window Groups, also get converted to Window Groups.  
        /// However, we then essentially "flatten" the hierarchy, because they are all at the same level, which is not what the user wants.
        /// The user wants to keep the same central Window Opening level, with the child Window Groups one level below it.
        /// </summary>
        public bool UpdateTheWorld { get; set; }

        public ConvertLIMToWGParams()
        {
            // Sharing Reset keeps the constructor and reuse defaults identical.
            Reset();
        }

        /// <summary>
        /// Reset leaves PKUpdateMessages and both ID tracking lists as they are. After construction
        /// they are null, and a reused instance keeps their earlier contents.
        /// </summary>
        public void Reset()
        {
            DataAccess = null;
            ScreensRequired = false;
            CheckPKUpdate = false;
            Preferences = null;
            LoadAssessmentConfiguration = TQWinAssessmentTypes.None;
            Context = WindowGroupContexts.None;
            ParentConfiguratorType = null;
            ForCopy = false;
            UpdateTheWorld = true;
            ResetIDs = false;
        }
    }
}
