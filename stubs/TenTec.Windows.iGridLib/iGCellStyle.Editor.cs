// Members of the iGrid stand-in's cell style (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question
// assignment and nomenclature mapping report call.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCellStyle
    {
        public iGCellStyle()
            : this(false)
        {
        }

        /// <summary>Where a check cell's box or an image stands in the cell.</summary>
        public iGContentAlignment ImageAlign { get; set; }

        /// <summary>What the cell's empty text is stored as (see iGrid.Editor.cs).</summary>
        public iGEmptyStringAs EmptyStringAs { get; set; }

        /// <summary>A copy with the same settings, whose changes reach no cell of the original's.</summary>
        public iGCellStyle Clone()
        {
            iGCellStyle clone = (iGCellStyle)MemberwiseClone();
            clone.Changed = null;
            return clone;
        }
    }
}
