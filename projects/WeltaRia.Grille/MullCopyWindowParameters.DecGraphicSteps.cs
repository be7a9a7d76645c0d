using WeltaRia.BusinessLogic;

namespace WeltaRia
{
    // The PK library hooks WeltaRia.DECGraphic.Steps's DEC graphic steps run when a single window of a unit is copied and mulled in.

    /// <summary>A window copied into mulling sites of the group: what the PK library is handed to set the copy up.</summary>
    public class MullCopyWindowParameters
    {
        public MullCopyWindowParameters(AWindowGroup windowGroup, MullingSiteList sites, AWindow windowToCopy, AWindow newWindow)
        {
            WindowGroup = windowGroup;
            Sites = sites;
            WindowToCopy = windowToCopy;
            NewWindow = newWindow;
        }

        public AWindowGroup WindowGroup { get; private set; }
        public MullingSiteList Sites { get; private set; }
        /// <summary>The window of the group being copied.</summary>
        public AWindow WindowToCopy { get; private set; }
        /// <summary>The window made for it that is mulled in.</summary>
        public AWindow NewWindow { get; private set; }
    }

    /// <summary>The window being copied, and the window set (0: none) a copy of it is made from.</summary>
    public class GetWindowsetIDForCopyAndMullSingleUnitParams
    {
        public AWindow SelectedWindow { get; set; }
        public int WindowsetIDToUse { get; set; }
    }

    public abstract partial class AVSALibrary
    {
        /// <summary>The window set a copy of the window is made from: the one it stands in, until a PK library picks another.</summary>
        public virtual void GetWindowsetIDForCopyAndMullSingleUnit(GetWindowsetIDForCopyAndMullSingleUnitParams parameters)
        {
            var windowset = parameters.SelectedWindow == null ? null : parameters.SelectedWindow.ParentWindowset;
            parameters.WindowsetIDToUse = windowset == null ? 0 : windowset.WSID;
        }

        public virtual void MullCopyWindowSetup(MullCopyWindowParameters parameters)
        {
        }
    }
}
