using WeltaRia.BusinessLogic;

namespace WeltaRia
{
    /// <summary>A unit copied into mulling sites of the group: what the PK library is handed to set the copy up.</summary>
    public class MullCopyWindowsetParameters
    {
        public MullCopyWindowsetParameters(AWindowGroup windowGroup, MullingSiteList sites, AWindowset unitToCopy, AWindowset windowsetToCopy)
        {
            WindowGroup = windowGroup;
            Sites = sites;
            UnitToCopy = unitToCopy;
            WindowsetToCopy = windowsetToCopy;
        }

        public AWindowGroup WindowGroup { get; private set; }
        public MullingSiteList Sites { get; private set; }
        /// <summary>The unit of the group being copied.</summary>
        public AWindowset UnitToCopy { get; private set; }
        /// <summary>The window set made from it that is mulled in.</summary>
        public AWindowset WindowsetToCopy { get; private set; }
    }
}
