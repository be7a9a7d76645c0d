// Members of the iGrid stand-in's cell style (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers read: the
// drop-down a cell's value is chosen from, the value's type and the type flags.
using System;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCellStyle
    {
        public IiGDropDownControl DropDownControl { get; set; }

        public Type ValueType { get; set; }

        public iGCellTypeFlags TypeFlags { get; set; }
    }
}
