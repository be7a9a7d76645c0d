using System.Collections;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A configured product selection: its windowsets, the objects the program hands it, its
    /// mull window groups and its dimensions.
    /// </summary>
    public abstract class AWindowGroup
    {
        public AVSALibrary LibraryObject { get; set; }

        public AVSADataAccess DataAccess { get; set; }

        public WindowsetList WindowSets { get; } = new WindowsetList();

        public List<AMullWindowGroup> mullWindowGroups { get; } = new List<AMullWindowGroup>();

        public DimensionList Dimensions { get; } = new DimensionList();

        /// <summary>The windows of every windowset, in order.</summary>
        public List<AWindow> GetAllWindows()
        {
            List<AWindow> windows = new List<AWindow>();
            foreach (AWindowset windowset in WindowSets)
                windows.AddRange(windowset.Windows);
            return windows;
        }

        /// <summary>The drawing of the group, as the render control's prime containers.</summary>
        public abstract ArrayList GetPrimeContainers();
    }
}
