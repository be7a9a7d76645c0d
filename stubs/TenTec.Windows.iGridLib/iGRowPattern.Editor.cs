// Members of the iGrid stand-in's row pattern (see iGrid.cs) that WeltaRiaEditor.Screens's nomenclature mapping
// report sets: the level in the tree of rows and the style a row made from it takes.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRowPattern
    {
        public iGCellStyle CellStyle { get; set; }

        public int Level { get; set; }

        public iGTreeButtonState TreeButton { get; set; }

        /// <summary>A copy with the same settings; its style is the same object until another is set.</summary>
        public iGRowPattern Clone()
        {
            return (iGRowPattern)MemberwiseClone();
        }
    }
}
