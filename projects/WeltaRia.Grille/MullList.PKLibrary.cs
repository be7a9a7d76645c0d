using System.Linq;

namespace WeltaRia
{
    public partial class MullList
    {
        /// <summary>The mulls of that orientation, in their order.</summary>
        public MullList FilterByOrientation(MullOrientations Orientation)
        {
            return new MullList(this.Where(m => m.Orientation == Orientation));
        }
    }
}
