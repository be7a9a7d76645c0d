using System.Linq;

namespace WeltaRia.Grille
{
    public abstract partial class AGrilleEngine
    {
        /// <summary>The windows of the engine's steps, in step order.</summary>
        public WindowList Windows
        {
            get { return new WindowList(Steps.Select(s => s.window).Where(w => w != null).Distinct()); }
        }

        /// <summary>The window sets those windows stand in.</summary>
        public WindowsetList WindowSets
        {
            get
            {
                WindowsetList sets = new WindowsetList();
                sets.AddRange(Steps.Where(s => s.window != null && s.window.ParentWindowset != null).Select(s => s.window.ParentWindowset).Distinct());
                return sets;
            }
        }
    }
}
