using System.Collections;

namespace WeltaRia
{
    /// <summary>
    /// The quoting program's window group: the hooks a product's window group class
    /// (WeltaRia.VSAWindowGroup.WindowGroup) overrides. Its serialization and mulling are
    /// WindowGroup.cs and WindowGroup.GenerateWindowGroupingXML.cs.
    /// </summary>
    public partial class WindowGroup : AWindowGroup
    {
        /// <summary>The limitations the program's own checks found for this group.</summary>
        public LimitationList InclusionLimitations { get; } = new LimitationList();

        /// <summary>The drawing of the group (see WindowGroup.WindowDrawing.cs).</summary>
        public override ArrayList GetPrimeContainers()
        {
            return GetDrawnPrimeContainers();
        }

        public virtual DrawingSectionList GetAvailableDrawings()
        {
            return new DrawingSectionList();
        }

        /// <summary>Whether the mull may join the wrapping; the program itself sets no bar.</summary>
        protected virtual bool MullSplitsWrapping(Mull mull, bool LookAtWrapUnitSeparately)
        {
            return true;
        }

        public virtual LimitationList CalcCustomInclusionLimitations()
        {
            LimitationList list = new LimitationList();
            list.AddRange(InclusionLimitations);
            return list;
        }

        public virtual void CalculateBOM()
        {
        }

        public virtual void GenerateDescription()
        {
        }
    }
}
